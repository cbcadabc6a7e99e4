' Edits a department's number and name through a WPF dialog, saving them with a DB2 for i stored
' procedure call. Assigning Avdeling fills the two text boxes. The save button checks the number,
' opens Conn, calls the procedure with three in/out parameters and closes Conn. The dialog closes
' as accepted only when the procedure returns "00". Cancel sets DialogResult to False, and the
' Avdeling object itself is never written back.
Imports IBM.Data.DB2.iSeries

Public Class RedigerAvdeling

    Public Property Avdeling As Avdeling
        Get
            Return _avdeling
        End Get
        Set(value As Avdeling)
            _avdeling = value
            ' The setter assumes a non-null value and copies its name and number into the text
            ' boxes, so the dialog opens showing the current department.
            tbAvdelingsnavn.Text() = _avdeling.AvdelingsNavn
            TbAvdelingsnr.Text = _avdeling.AvdelingsNr
        End Set
    End Property

    Private _avdeling As Avdeling

    Private Sub Button1_Click(sender As Object, e As RoutedEventArgs) Handles Button1.Click
        ' EndreAvdeling returns an empty string on every failure, so a non-empty result is the
        ' only signal to close the dialog as accepted.
        If EndreAvdeling(TbAvdelingsnr.Text, tbAvdelingsnavn.Text) <> "" Then
            Me.DialogResult = True
        End If
    End Sub

    Private Function EndreAvdeling(avdelingsnr As String, avdelingsnavn As String) As String

        Dim retur As String = ""

        ' OrElse keeps CInt from running on non-numeric text; for example "905" passes, while
        ' "899" or "abc" shows the message before any connection is opened.
        If Not IsNumeric(avdelingsnr) OrElse ((CInt(avdelingsnr) < 900) Or (CInt(avdelingsnr) > 999)) Then
            MsgBox("Avdelingsnr må være mellom 900 og 999", MsgBoxStyle.Information, "Feil i avdelingsnr.")
            Return ""
        End If

        Try
            ' If opening fails, nothing has been sent and Conn needs no closing.
            Conn.Open()
        Catch ex As Exception
            MsgBox("Feil ved tilkobling til server. Endringer ble ikke utført.", MsgBoxStyle.Exclamation, "Feil")
            Return ""
        End Try

        Try
            Using sCommand As New iDB2Command
                sCommand.Connection = Conn
                ' The three question marks are positional and bind to the parameters in the order
                ' they are added below.
                sCommand.CommandText = "call dP_Autos.dtp2681r(?,?,?)"
                Dim avdnr As New iDB2Parameter("avdnr", iDB2DbType.iDB2Char)
                avdnr.Direction = ParameterDirection.InputOutput
                avdnr.Value = avdelingsnr

                Dim avdnavn As New iDB2Parameter("avdnavn", iDB2DbType.iDB2Char)
                avdnavn.Direction = ParameterDirection.InputOutput
                avdnavn.Value = avdelingsnavn

                Dim returKode As New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
                returKode.Direction = ParameterDirection.InputOutput
                ' "21" is sent in and replaced by the procedure's result code, which is read back
                ' after execution.
                returKode.Value = "21"

                With sCommand.Parameters
                    .Add(avdnr)
                    .Add(avdnavn)
                    .Add(returKode)
                End With

                sCommand.ExecuteNonQuery()

                ' A code other than the four listed leaves retur empty and shows no message, so
                ' the dialog stays open without feedback.
                Select Case returKode.Value.ToString().Trim()
                    Case "00" 'OK
                        ' The number is read back from avdnr's output value and trimmed, since
                        ' fixed-length Char values can carry trailing spaces.
                        retur = avdnr.Value.ToString().Trim()
                    Case "50" 'Avdelingsnr. finnes allerede
                        retur = ""
                        MsgBox("Avdelingsnr. er allerede i bruk", MsgBoxStyle.Information, "Feil i avdelingsnr.")
                    Case "61" 'Feil i avdelingsnummer
                        retur = ""
                        MsgBox("Feil i avdelingsnr.", MsgBoxStyle.Information, "Feil i avdelingsnr.")
                    Case "62" 'Feil i avdelingstekst
                        retur = ""
                        MsgBox("Feil i avdelingstekst", MsgBoxStyle.Information, "Feil i tekst")
                End Select
            End Using
        Catch ex As Exception
            ' Closing before returning leaves Conn closed for the next open after a failed
            ' command.
            Conn.Close()
            MsgBox("Feil ved tilkobling til server. Endringer ble ikke utført.", MsgBoxStyle.Exclamation, "Feil")
            Return ""
        End Try
        Conn.Close()

        Return retur
    End Function

    Private Sub Button3_Click(sender As Object, e As RoutedEventArgs) Handles Button3.Click
        Me.DialogResult = False
    End Sub
End Class
