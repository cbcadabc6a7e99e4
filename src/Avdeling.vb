''' <summary>
''' Holds a department number and name; DisplayMember formats number "12" and name "Lager" as "[12]
''' Lager".
''' </summary>
Public Class Avdeling
    Public Property AvdelingsNr As String
    Public Property AvdelingsNavn As String

    Public ReadOnly Property DisplayMember As String
        Get
            Return "[" + AvdelingsNr + "] " + AvdelingsNavn
        End Get
    End Property
End Class
