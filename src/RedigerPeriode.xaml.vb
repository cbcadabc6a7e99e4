' Edits a work period's title and its from and to times, saving them as "HH:MM" strings to a DB2
' table and then to the Arbeidsperiode object. Assigning Periode fills five text boxes. The save
' button pads and range-checks the four time fields, opens Conn and runs an UPDATE keyed on
' Periode.Key. Only after that succeeds does it copy the values into the object and set
' DialogResult to True. Cancel sets it to False and leaves the object untouched.
Imports IBM.Data.DB2.iSeries

Public Class RedigerPeriode
    Public Property Periode As Arbeidsperiode
        Get
            Return _periode
        End Get
        Set(value As Arbeidsperiode)
            _periode = value
            TbPeriodeTittel.Text = _periode.Tittel
            ' Times are shown unpadded, for example 7 as "7"; EndreArbeidsperiode pads them again
            ' before saving.
            TbFraTime.Text = CStr(_periode.FraTime)
            TbFraMinutt.Text = CStr(_periode.FraMinutt)
            TbTilTime.Text = CStr(_periode.TilTime)
            TbTilMinutt.Text = CStr(_periode.TilMinutt)
        End Set
    End Property

    Private _periode As Arbeidsperiode

    Private Sub Button1_Click(sender As Object, e As RoutedEventArgs) Handles Button1.Click
        ' ok is True only after both the database update and the in-memory update have completed.
        Dim ok As Boolean = EndreArbeidsperiode()
        If ok Then
            Me.DialogResult = True
        End If
    End Sub

    Private Sub Button3_Click(sender As Object, e As RoutedEventArgs) Handles Button3.Click
        Me.DialogResult = False
    End Sub

    Private Function EndreArbeidsperiode() As Boolean
        Dim ok As Boolean = False
        '
        '   Sjekker tidsangivelsen
        '
        Dim fraTime As String = TbFraTime.Text
        ' Padding single-character entries gives two-digit parts, so "7" and "5" become "07" and
        ' "05". Empty or longer entries stay as typed.
        If fraTime.Length = 1 Then fraTime = "0" & fraTime
        Dim fraMinutt As String = TbFraMinutt.Text
        If fraMinutt.Length = 1 Then fraMinutt = "0" & fraMinutt
        Dim tilTime As String = TbTilTime.Text
        If tilTime.Length = 1 Then tilTime = "0" & tilTime
        Dim tilMinutt As String = TbTilMinutt.Text
        If tilMinutt.Length = 1 Then tilMinutt = "0" & tilMinutt
        ' OrElse keeps CInt from running unless all four parts are numeric. Hours must then be 0
        ' to 23 and minutes 0 to 59. From and to are checked separately, not against each other.
        If Not (IsNumeric(fraTime) And IsNumeric(fraMinutt) And _
                IsNumeric(tilTime) And IsNumeric(tilMinutt)) OrElse _
           ((CInt(fraTime) > 23 Or CInt(fraTime) < 0 Or CInt(fraMinutt) > 59 Or CInt(fraMinutt) < 0) Or _
           (CInt(tilTime) > 23 Or CInt(tilTime) < 0 Or CInt(tilMinutt) > 59 Or CInt(tilMinutt) < 0)) Then
            MsgBox("Angi et gyldig tidspunkt.", MsgBoxStyle.Information, "Feil i tidspunkt")
            Return False
        End If

        ' For example "08" and "30" give "08:30".
        Dim fraKlokkeslett As String = fraTime & ":" & fraMinutt
        Dim tilKlokkeslett As String = tilTime & ":" & tilMinutt

        '
        '   Kobler til, og oppdaterer arbeidsperioden
        '
        Try
            Conn.Open()
        Catch ex As Exception
            MsgBox("Feil ved tilkobling til server. Endringer ble ikke utført.", MsgBoxStyle.Exclamation, "Feil")
            Return False
        End Try

        Try
            Using sCommand As New iDB2Command
                sCommand.Connection = Conn
                ' The library name from Lib_Tid is concatenated in. The values bind positionally
                ' in the order added below, with the key last to match the where clause.
                sCommand.CommandText = "update " & Lib_Tid & ".dtiv001 set vtxtft=?, vfklft=?, vtklft=? where vkeyft=?"
                Dim tittel As New iDB2Parameter("vtxtft", iDB2DbType.iDB2VarChar)
                tittel.Value = TbPeriodeTittel.Text
                Dim fra As New iDB2Parameter("vfklft", iDB2DbType.iDB2VarChar)
                fra.Value = fraKlokkeslett
                Dim til As New iDB2Parameter("vtklft", iDB2DbType.iDB2VarChar)
                til.Value = tilKlokkeslett
                Dim key As New iDB2Parameter("vkeyft", iDB2DbType.iDB2VarChar)
                ' Periode must have been assigned before saving, since its Key selects the row to
                ' update.
                key.Value = Periode.Key
                With sCommand.Parameters
                    .Add(tittel)
                    .Add(fra)
                    .Add(til)
                    .Add(key)
                End With
                ' The affected-row count is not read; success here means only that no exception
                ' was raised.
                sCommand.ExecuteNonQuery()
            End Using
        Catch ex As Exception
            Conn.Close()
            MsgBox("Feil ved tilkobling til server. Endringer ble ikke utført.", MsgBoxStyle.Exclamation, "Feil")
            Return False
        End Try

        ' The object is changed only after the database write, so on any failure the caller's
        ' Arbeidsperiode keeps its old values.
        Periode.FraMinutt = CInt(fraMinutt)
        Periode.FraTime = CInt(fraTime)
        Periode.TilMinutt = CInt(tilMinutt)
        Periode.TilTime = CInt(tilTime)
        Periode.Tittel = TbPeriodeTittel.Text
        ' Conn is closed on this success path, just as it is in the catch block.
        Conn.Close()
        Return True
    End Function
End Class
