' Holds one person's record as plain string properties alongside references to the WPF controls
' that show it: a Person element, a hobby Button and a status Label, with Button and Label coming
' from the imported System.Windows.Controls namespace. Every property simply reads or writes its
' private field, with no validation, conversion or change notification, so a bound view does not
' refresh when a value is set. AvdelingDisplay is the one derived value, built from Avdeling and
' AvdelingNavn.
Imports System.Windows.Controls

Public Class MonstringsPerson
    Private _navn As String
    Private _nummer As String
    Private _fodselsnummer As String
    Private _status As String
    Private _avdeling As String
    Private _inndato As String
    Private _innkl As String
    Private _monstreOrdrenr As String
    Private _monstreAnsattnr As String
    Private _monstreJobbtype As String
    Private _mpGuiElement As Person
    Private _btnHobby As Button
    Private _lblHobbyStatus As Label


    ''' <summary>
    ''' Starts as an empty string, so AvdelingDisplay still yields "[12] - " when only Avdeling is
    ''' set to "12".
    ''' </summary>
    Public Property AvdelingNavn As String = ""
    Public ReadOnly Property AvdelingDisplay As String
        Get
            ' The separator is " - ", unlike Avdeling.DisplayMember; with Avdeling "12" and
            ' AvdelingNavn "Lager" this returns "[12] - Lager".
            Return "[" + Avdeling + "] - " + AvdelingNavn
        End Get
    End Property

    Public Property BtnHobby As Button
        Get
            Return _btnHobby
        End Get
        Set(value As Button)
            _btnHobby = value
        End Set
    End Property

    Public Property LblHobbyStatus As Label
        Get
            Return _lblHobbyStatus
        End Get
        Set(value As Label)
            _lblHobbyStatus = value
        End Set
    End Property

    ''' <summary>
    ''' Only the reference is stored, so assigning another element here does not change what is on
    ''' screen.
    ''' </summary>
    Public Property MpGuiElement As Person
        Get
            Return _mpGuiElement
        End Get
        Set(value As Person)
            _mpGuiElement = value
        End Set
    End Property

    Public Property MonstreOrdrenr As String
        Get
            Return _monstreOrdrenr
        End Get
        Set(value As String)
            _monstreOrdrenr = value
        End Set
    End Property

    Public Property MonstreAnsattnr As String
        Get
            Return _monstreAnsattnr
        End Get
        Set(value As String)
            _monstreAnsattnr = value
        End Set
    End Property

    Public Property MonstreJobbtype As String
        Get
            Return _monstreJobbtype
        End Get
        Set(value As String)
            _monstreJobbtype = value
        End Set
    End Property

    ''' <summary>
    ''' InnDato and InnKl are kept as raw strings and never parsed, so their format is whatever the
    ''' caller assigns.
    ''' </summary>
    Public Property InnDato As String
        Get
            Return _inndato
        End Get
        Set(value As String)
            _inndato = value
        End Set
    End Property

    Public Property InnKl As String
        Get
            Return _innkl
        End Get
        Set(value As String)
            _innkl = value
        End Set
    End Property

    Public Property Navn As String
        Get
            Return _navn
        End Get
        Set(value As String)
            _navn = value
        End Set
    End Property

    Public Property Nummer As String
        Get
            Return _nummer
        End Get
        Set(value As String)
            _nummer = value
        End Set
    End Property

    Public Property Fodselsnummer As String
        Get
            Return _fodselsnummer
        End Get
        Set(value As String)
            _fodselsnummer = value
        End Set
    End Property

    Public Property Status As String
        Get
            Return _status
        End Get
        Set(value As String)
            _status = value
        End Set
    End Property

    Public Property Avdeling As String
        Get
            Return _avdeling
        End Get
        Set(value As String)
            _avdeling = value
        End Set
    End Property
End Class
