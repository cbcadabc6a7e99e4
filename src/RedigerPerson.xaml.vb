' A WPF dialog that edits or removes one muster person stored in DB2 for i tables. Assigning
' MonstringsPerson loads the department list into the combo box and copies the person's name,
' personal number and department into the fields. Save writes these values back to two tables, and
' delete calls a stored program. Each database step opens the shared Conn, uses the library prefix
' Lib_Tid, and closes Conn before it returns. DialogResult is set to True only after a step
' succeeds.
Imports IBM.Data.DB2.iSeries
Imports System.Collections.ObjectModel
Public Class RedigerPerson

    ''' <summary>
    ''' Backing field for the property; assigning through the property is what fills the form.
    ''' </summary>
    Private _mp As MonstringsPerson
    ''' <summary>
    ''' Bound to cbAvdelinger as its ItemsSource. HentAvdelinger appends rows to it and never clears
    ''' it.
    ''' </summary>
    Private la As New ObservableCollection(Of Avdeling)

    ''' <summary>
    ''' Loads department codes 900 to 999 of type '02' from DTIX001, skipping rows whose xkodft is
    ''' 'U', in ascending code order. If the connection fails, it shows a message and leaves the
    ''' list unchanged.
    ''' </summary>
    Private Sub HentAvdelinger()
        Try
            Conn.Open()
        Catch ex As Exception
            MsgBox("Feil ved tilkobling til server. Endringer ble ikke utført.", MsgBoxStyle.Exclamation, "Feil")
            Exit Sub
        End Try

        Try
            Using cmd As New IBM.Data.DB2.iSeries.iDB2Command
                Dim sql As String = "select * from " & Lib_Tid & ".DTIX001 where xkodft <> 'U' and xtypft='02' and xkeyft >= 900 and xkeyft <= 999 order by xkeyft asc"
                cmd.Connection = Conn
                cmd.CommandText = sql
                Dim dr As IBM.Data.DB2.iSeries.iDB2DataReader = cmd.ExecuteReader()
                While dr.Read()
                    Dim a As New Avdeling
                    a.AvdelingsNr = dr("XKEYFT").ToString().Trim()
                    ' Substring(0, 24) needs text of at least 24 characters. A shorter value
                    ' throws, and the catch below ends the load, keeping the rows already added.
                    a.AvdelingsNavn = dr("XTXTFT").ToString().Substring(0, 24).Trim()
                    la.Add(a)
                End While
                dr.Close()
                dr = Nothing
            End Using
        Catch ex As Exception
            Conn.Close()
            MsgBox("Feil ved tilkobling til server. Endringer ble ikke utført.", MsgBoxStyle.Exclamation, "Feil")
            Exit Sub
        End Try
        Conn.Close()

    End Sub
    Public Property MonstringsPerson() As MonstringsPerson
        Get
            Return _mp
        End Get
        Set(ByVal value As MonstringsPerson)
            _mp = value
            ' ItemsSource is set before loading, so the ObservableCollection shows each row in the
            ' combo box as it is added.
            cbAvdelinger.ItemsSource = la
            cbAvdelinger.DisplayMemberPath = "DisplayMember"
            HentAvdelinger()

            Me.Title = "Vedlikehold " & _mp.Navn.Trim()
            tbPersonnr.Text = _mp.Fodselsnummer.Trim()
            tbNavn.Text = _mp.Navn.Trim()
            ' Matches by exact string comparison of the trimmed code against _mp.Avdeling as
            ' stored. If nothing matches, nothing is selected, and saving then uses "901".
            For Each f As Avdeling In cbAvdelinger.Items
                If f.AvdelingsNr = _mp.Avdeling Then
                    cbAvdelinger.SelectedItem = f
                End If
            Next
        End Set
    End Property

    Private Sub Button1_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles Button1.Click
        Dim avd As Avdeling = cbAvdelinger.SelectedItem
        ' Fallback department code, used when nothing is selected or the selected code is blank.
        ' Picking department "905" saves "905"; leaving the box empty saves "901".
        Dim avdnrDB As String = "901"
        If avd Is Nothing OrElse avd.AvdelingsNr.Trim() = "" Then
        Else
            avdnrDB = avd.AvdelingsNr
        End If

        Try
            Conn.Open()
        Catch ex As Exception
            MsgBox("Feil ved tilkobling til server. Endringer ble ikke utført.", MsgBoxStyle.Exclamation, "Feil")
            Exit Sub
        End Try

        ' The connection is already open here, so each validation exit must close it.
        If tbNavn.Text.Trim() = "" Then
            MsgBox("Du må skrive et navn.", MsgBoxStyle.Exclamation, "Navn mangler")
            Conn.Close()
            Exit Sub
        End If
        ' An empty personal number becomes "0", which passes IsNumeric and is saved as 0.
        If tbPersonnr.Text.Trim() = "" Then
            tbPersonnr.Text = "0"
        End If
        If Not IsNumeric(tbPersonnr.Text.Trim()) Then
            MsgBox("Personnummer må være numerisk.", MsgBoxStyle.Exclamation, "Feil i personnr.")
            Conn.Close()
            Exit Sub
        End If

        Try
            Using cmd As New IBM.Data.DB2.iSeries.iDB2Command
                cmd.Connection = Conn
                ' The ? markers are positional, so the parameters must be added in name,
                ' department, personal number order. The AddWithValue names serve only as labels.
                ' The employee number goes into the SQL text directly.
                cmd.CommandText = "update " & Lib_Tid & ".DTIA001 set anvnft=?, aavdft=?, apnrft=? where aansft=" & Me.MonstringsPerson.MonstreAnsattnr
                cmd.Parameters.AddWithValue("anvnft", tbNavn.Text)
                cmd.Parameters.AddWithValue("aavdft", avdnrDB)
                cmd.Parameters.AddWithValue("apnrft", tbPersonnr.Text)
                cmd.ExecuteNonQuery()
                ' Clearing the parameters is needed because the same command is reused; otherwise
                ' the second statement would receive five values.
                cmd.Parameters.Clear()
                ' Copies the new name onto the order row in DTIO001 whose oaonft matches the
                ' person's order number.
                cmd.CommandText = "update " & Lib_Tid & ".DTIO001 set onvnft=? where oaonft=?"
                cmd.Parameters.AddWithValue("onvnft", tbNavn.Text)
                cmd.Parameters.AddWithValue("oaonft", Me.MonstringsPerson.MonstreOrdrenr)
                cmd.ExecuteNonQuery()
                ' The in-memory object changes only after both updates have run, so the caller
                ' sees the new values only on success.
                Me.MonstringsPerson.Navn = tbNavn.Text
                Me.MonstringsPerson.Fodselsnummer = tbPersonnr.Text
                Me.MonstringsPerson.Avdeling = avdnrDB
            End Using
        Catch ex As Exception
            Conn.Close()
            MsgBox("Feil ved tilkobling til server. Endringer ble ikke utført.", MsgBoxStyle.Exclamation, "Feil")
            Exit Sub
        End Try
        Conn.Close()
        ' Closes the dialog and signals to the caller that the data changed.
        Me.DialogResult = True
    End Sub

    Private Sub Button3_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles Button3.Click
        Me.DialogResult = False
    End Sub

    Private Sub Button2_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles Button2.Click


        Try
            ' The connection opens before the user confirms, so answering No must close it.
            Conn.Open()
        Catch ex As Exception
            MsgBox("Feil ved tilkobling til server. Sletting kan ikke utføres.", MsgBoxStyle.Exclamation, "Feil")
            Exit Sub
        End Try

        If MsgBox("Er du sikker på at du vil slette denne ansatte fra mønstring?", MsgBoxStyle.YesNo, "Slette ansatt") = MsgBoxResult.No Then
            Conn.Close()
            Exit Sub
        End If

        Try
            Using cmd As New IBM.Data.DB2.iSeries.iDB2Command
                cmd.Connection = Conn
                ' Calls a program in library dP_Autos with nine positional char parameters, all
                ' InputOutput. Only the employee number carries input; the rest go in empty.
                cmd.CommandText = "call dP_Autos.dtp2401r(?,?,?,?,?,?,?,?,?)"
                Dim ansattnr As New iDB2Parameter("ansattnr", iDB2DbType.iDB2Char)
                ansattnr.Direction = ParameterDirection.InputOutput
                ansattnr.Value = Me.MonstringsPerson.MonstreAnsattnr
                Dim navn As New iDB2Parameter("navn", iDB2DbType.iDB2Char)
                navn.Direction = ParameterDirection.InputOutput
                navn.Value = ""
                Dim avdeling As New iDB2Parameter("avdeling", iDB2DbType.iDB2Char)
                avdeling.Direction = ParameterDirection.InputOutput
                avdeling.Value = ""
                Dim statuskode As New iDB2Parameter("statuskode", iDB2DbType.iDB2Char)
                statuskode.Direction = ParameterDirection.InputOutput
                statuskode.Value = ""
                Dim monansnr As New iDB2Parameter("monansnr", iDB2DbType.iDB2Char)
                monansnr.Direction = ParameterDirection.InputOutput
                monansnr.Value = ""
                Dim mononr As New iDB2Parameter("mononr", iDB2DbType.iDB2Char)
                mononr.Direction = ParameterDirection.InputOutput
                mononr.Value = ""
                Dim monjt As New iDB2Parameter("monjt", iDB2DbType.iDB2Char)
                monjt.Direction = ParameterDirection.InputOutput
                monjt.Value = ""
                Dim monpnr As New iDB2Parameter("monpnr", iDB2DbType.iDB2Char)
                monpnr.Direction = ParameterDirection.InputOutput
                monpnr.Value = ""
                Dim returKode As New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
                returKode.Direction = ParameterDirection.InputOutput
                ' Preset to a value other than "00", so the check below passes only if the called
                ' program writes "00".
                returKode.Value = "23"
                With cmd.Parameters
                    .Add(ansattnr)
                    .Add(navn)
                    .Add(avdeling)
                    .Add(statuskode)
                    .Add(monansnr)
                    .Add(mononr)
                    .Add(monjt)
                    .Add(monpnr)
                    .Add(returKode)
                End With
                cmd.ExecuteNonQuery()
                ' The last parameter comes back holding the result code, "00" when the person was removed.
                If returKode.Value.ToString.Trim <> "00" Then
                    Conn.Close()
                    MsgBox("Sletting kan ikke utføres.", MsgBoxStyle.Exclamation, "Feil")
                    Exit Sub
                End If
            End Using
        Catch ex As Exception
            Conn.Close()
            MsgBox("Feil ved tilkobling til server. Sletting kan ikke utføres.", MsgBoxStyle.Exclamation, "Feil")
            Exit Sub
        End Try
        Conn.Close()
        Me.DialogResult = True
    End Sub

    ''' <summary>
    ''' Does nothing; all setup happens when MonstringsPerson is assigned.
    ''' </summary>
    Private Sub Window_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded

    End Sub
End Class
