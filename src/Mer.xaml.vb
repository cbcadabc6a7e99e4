' Lets users view, add and delete departments and work periods stored in DB2 tables, and edit them
' through separate dialogs. Two observable collections are bound to the two grids when the window
' loads. They are then filled with departments numbered 900–999 from DTIX001 and with every period
' from DTIV001, and each later change goes to the server first and only then to the matching
' collection. Every database method opens the shared Conn itself and closes it before returning,
' so these methods must run one after another and never while another holds Conn open. Departments
' are created and removed through one stored procedure whose returned result code decides success,
' while periods are inserted and deleted with plain SQL keyed on vkeyft.
Imports System.Collections.ObjectModel
Imports IBM.Data.DB2.iSeries

Public Class Mer

    ''' <summary>
    ''' Departments shown in DgAvdelinger; because this is an ObservableCollection, Add, Remove and
    ''' Clear show up in the grid without rebinding.
    ''' </summary>
    Private la As New ObservableCollection(Of Avdeling)
    ''' <summary>
    ''' Work periods shown in DgPerioder, kept in step with the server the same way as la.
    ''' </summary>
    Private lp As New ObservableCollection(Of Arbeidsperiode)

    ''' <summary>
    ''' Appends rows to la without clearing it first, so any caller that reloads must clear la
    ''' beforehand or the grid shows duplicates. If the query fails partway, la keeps the rows
    ''' already read.
    ''' </summary>
    Private Sub HentAvdelinger()
        Try
            Conn.Open()
        Catch ex As Exception
            MsgBox("Feil ved tilkobling til server. Endringer ble ikke utført.", MsgBoxStyle.Exclamation, "Feil")
            Exit Sub
        End Try

        Try
            Using comm As New iDB2Command
                Dim dr As iDB2DataReader
                ' Uses the same filter as SuggestNewAvdelingsNr, so the suggested number is always
                ' based on the rows the grid lists.
                Dim query As String = "select * from " + Lib_Tid + ".DTIX001 where xkodft <> 'U' and xtypft='02' and xkeyft >= 900 and xkeyft <= 999 order by xkeyft asc"

                comm.Connection = Conn
                comm.CommandText = query
                dr = comm.ExecuteReader()

                Do While dr.Read()
                    Dim a As New Avdeling
                    a.AvdelingsNr = dr.Item("XKEYFT").ToString.Trim
                    ' The department name is the first 24 characters of XTXTFT, with padding
                    ' trimmed.
                    a.AvdelingsNavn = dr.Item("XTXTFT").ToString.Substring(0, 24).Trim
                    la.Add(a)
                Loop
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

    ''' <summary>
    ''' Appends every DTIV001 row to lp without clearing it; callers that reload clear lp first.
    ''' </summary>
    Private Sub HentPerioder()
        Try
            Conn.Open()
        Catch ex As Exception
            MsgBox("Feil ved tilkobling til server. Endringer ble ikke utført.", MsgBoxStyle.Exclamation, "Feil")
            Exit Sub
        End Try

        Try
            Using comm As New iDB2Command
                Dim dr As iDB2DataReader
                Dim query As String = "select * from " + Lib_Tid + ".DTIV001"

                comm.Connection = Conn
                comm.CommandText = query
                dr = comm.ExecuteReader()

                Do While dr.Read()
                    Dim p As New Arbeidsperiode
                    p.Key = dr.Item("vkeyft").ToString.Trim
                    p.Tittel = dr.Item("vtxtft").ToString.Trim
                    Dim fklft As String = dr.Item("vfklft").ToString.Trim
                    Dim tklft As String = dr.Item("vtklft").ToString.Trim
                    ' Implicit String-to-Date conversion parses the stored text, such as "07:05"
                    ' written by NyArbeidsperiode, and only its hour and minute are kept (7 and 5
                    ' here).
                    Dim fra As Date = fklft
                    Dim til As Date = tklft
                    p.FraTime = fra.Hour
                    p.FraMinutt = fra.Minute
                    p.TilTime = til.Hour
                    p.TilMinutt = til.Minute
                    lp.Add(p)
                Loop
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

    ''' <summary>
    ''' The grids are bound before loading, so rows appear as they are added, and the number
    ''' suggestion runs only after the departments are read.
    ''' </summary>
    Private Sub Window_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        DgAvdelinger.ItemsSource = la
        DgPerioder.ItemsSource = lp
        HentAvdelinger()
        HentPerioder()

        TbAvdelingsnr.Text = SuggestNewAvdelingsNr()
    End Sub

    ''' <summary>
    ''' Checks the name, then that a number is present and numeric; the 900–999 range is checked in
    ''' NyAvdeling. The row is added locally only when the server returns a non-empty number.
    ''' </summary>
    Private Sub BtnLeggTil_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles BtnLeggTil.Click
        If TbAvdelingsnavn.Text.Trim = "" Then
            MsgBox("Avdelingsnavn mangler.", MsgBoxStyle.Exclamation, "Feil")
        ElseIf TbAvdelingsnr.Text.Trim = "" Then
            MsgBox("Avdelingsnr. mangler.", MsgBoxStyle.Exclamation, "Feil")
        ElseIf Not IsNumeric(TbAvdelingsnr.Text) Then
            MsgBox("Avdelingsnr. er ikke nummerisk.", MsgBoxStyle.Exclamation, "Feil")
        Else
            Dim res As String = NyAvdeling(TbAvdelingsnr.Text, TbAvdelingsnavn.Text)
            If res <> "" Then
                Dim a As New Avdeling
                ' Uses the number the stored procedure hands back through its in/out parameter
                ' rather than the typed text.
                a.AvdelingsNr = res
                a.AvdelingsNavn = TbAvdelingsnavn.Text

                TbAvdelingsnavn.Text = ""
                la.Add(a)

                ' Suggests the next number again, because the row just added may now be the
                ' highest.
                TbAvdelingsnr.Text = SuggestNewAvdelingsNr()
                DgAvdelinger.ScrollIntoView(a)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the created department number, or "" when the range check, the connection or the
    ''' procedure rejects it. For example, "899" is refused before any connection is made.
    ''' </summary>
    Private Function NyAvdeling(avdelingsnr As String, avdelingsnavn As String) As String
        NyAvdeling = ""
        ' The caller has already checked IsNumeric, so CInt receives numeric text here.
        If CInt(avdelingsnr) < 900 Or CInt(avdelingsnr) > 999 Then
            MsgBox("Avdelingsnr må være mellom 900 og 999", MsgBoxStyle.Information, "Feil i avdelingsnr.")
            Return ""
        End If

        Try
            Conn.Open()
        Catch ex As Exception
            MsgBox("Feil ved tilkobling til server. Endringer ble ikke utført.", MsgBoxStyle.Exclamation, "Feil")
            Return ""
        End Try

        Try
            Using comm As New iDB2Command
                comm.Connection = Conn
                comm.CommandText = "call dP_Autos.dtp2681r(?,?,?)"

                ' The three in/out character parameters bind to the ? markers by position, so they
                ' must be added in this order.
                Dim avdnr As New iDB2Parameter("avdnr", iDB2DbType.iDB2Char)
                avdnr.Direction = ParameterDirection.InputOutput
                avdnr.Value = avdelingsnr

                Dim avdnavn As New iDB2Parameter("avdnavn", iDB2DbType.iDB2Char)
                avdnavn.Direction = ParameterDirection.InputOutput
                avdnavn.Value = avdelingsnavn

                Dim returKode As New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
                returKode.Direction = ParameterDirection.InputOutput
                ' This seed value is the only difference from the same procedure call in
                ' SlettAvdeling apart from the data passed.
                returKode.Value = "22"

                With comm.Parameters
                    .Add(avdnr)
                    .Add(avdnavn)
                    .Add(returKode)
                End With
                comm.ExecuteNonQuery()
                ' The result code is read back after execution: "00" means the number was
                ' accepted, while "50", "61" and "62" lead to the messages below. Any other code
                ' leaves the return value "".
                Dim returverdi As String = returKode.Value.ToString.Trim

                If returverdi = "00" Then
                    NyAvdeling = avdnr.Value.ToString.Trim
                ElseIf returverdi = "50" Then
                    NyAvdeling = ""
                    MsgBox("Avdelingsnr. er allerede i bruk", MsgBoxStyle.Information, "Feil i avdelingsnr.")
                ElseIf returverdi = "61" Then
                    NyAvdeling = ""
                    MsgBox("Feil i avdelingsnr.", MsgBoxStyle.Information, "Feil i avdelingsnr.")
                ElseIf returverdi = "62" Then
                    NyAvdeling = ""
                    MsgBox("Feil i avdelingstekst", MsgBoxStyle.Information, "Feil i tekst")
                End If

            End Using
        Catch ex As Exception
            Conn.Close()
            MsgBox("Feil ved tilkobling til server. Endringer ble ikke utført.", MsgBoxStyle.Exclamation, "Feil")
            Return ""
        End Try

        Conn.Close()
    End Function

    ''' <summary>
    ''' Reads the same department range in ascending order. The loop leaves the last, highest key in
    ''' the result, and one is added to it. For example, keys 900, 901 and 905 give "906", and no
    ''' rows leave the default "900", giving "901". A highest key of 999 gives "1000", which
    ''' NyAvdeling's range check refuses. Returns "" when the connection or query fails.
    ''' </summary>
    Private Function SuggestNewAvdelingsNr() As String
        SuggestNewAvdelingsNr = "900"
        Try
            Conn.Open()
        Catch ex As Exception
            MsgBox("Feil ved tilkobling til server. Endringer ble ikke utført.", MsgBoxStyle.Exclamation, "Feil")
            Return ""
        End Try

        Try
            Using comm As New iDB2Command
                Dim dr As iDB2DataReader

                comm.Connection = Conn
                comm.CommandText = "select xkodft,xtypft,xkeyft from " + Lib_Tid + ".dtix001 where " + _
                                   "xkodft <> 'U' and xtypft='02' and xkeyft >= 900 and xkeyft <= 999 " + _
                                   "order by xkeyft asc"
                dr = comm.ExecuteReader()

                Do While dr.Read()
                    SuggestNewAvdelingsNr = dr.Item("xkeyft").ToString.Trim
                Loop
                dr.Close()
                dr = Nothing
            End Using
        Catch ex As Exception
            Conn.Close()
            MsgBox("Feil ved tilkobling til server. Endringer ble ikke utført.", MsgBoxStyle.Exclamation, "Feil")
            Return ""
        End Try

        Conn.Close()
        ' Implicit String-to-Integer conversion of the highest key read.
        Dim res As Integer = SuggestNewAvdelingsNr
        res += 1
        SuggestNewAvdelingsNr = res.ToString
        ' Left-pads to three digits, so 7 becomes "007" and 42 becomes "042".
        If SuggestNewAvdelingsNr.Length = 1 Then SuggestNewAvdelingsNr = "00" + SuggestNewAvdelingsNr
        If SuggestNewAvdelingsNr.Length = 2 Then SuggestNewAvdelingsNr = "0" + SuggestNewAvdelingsNr

    End Function

    ''' <summary>
    ''' Validation and the insert both happen in NyArbeidsperiode; the list and the text boxes are
    ''' touched only when it returns True.
    ''' </summary>
    Private Sub BtnLeggTilPeriode_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles BtnLeggTilPeriode.Click
        Dim nyKey As String = ""
        If NyArbeidsperiode(nyKey) Then
            ' Key is the one the insert used, so the new row can be edited or deleted at once.
            Dim p As New Arbeidsperiode
            p.Key = nyKey
            p.Tittel = TbPeriodetittel.Text
            ' The text box values were already checked numeric and in range by NyArbeidsperiode
            ' before being assigned here.
            p.FraTime = tbFraTime.Text
            p.FraMinutt = TbFraMinutt.Text
            p.TilTime = TbTilTime.Text
            p.TilMinutt = TbTilMinutt.Text

            lp.Add(p)

            ' The inputs are cleared only after a successful add, so a rejected entry stays in the
            ' boxes for correction.
            TbPeriodetittel.Text = ""
            tbFraTime.Text = ""
            TbFraMinutt.Text = ""
            TbTilTime.Text = ""
            TbTilMinutt.Text = ""

            DgPerioder.ScrollIntoView(p)
        End If
    End Sub

    ''' <summary>
    ''' Validates the inputs, formats both times as "HH:MM", picks a key and inserts the row. It
    ''' returns True only after the insert runs, and the chosen key goes back through nyKey.
    ''' </summary>
    Private Function NyArbeidsperiode(ByRef nyKey As String) As Boolean
        If TbPeriodetittel.Text.Trim = "" Then
            MsgBox("Tittel mangler", MsgBoxStyle.Exclamation, "Feil")
            Return False
        End If
        If tbFraTime.Text.Trim = "" OrElse Not IsNumeric(tbFraTime.Text) Then
            MsgBox("Fra-time mangler", MsgBoxStyle.Exclamation, "Feil")
            Return False
        End If
        If TbFraMinutt.Text.Trim = "" OrElse Not IsNumeric(TbFraMinutt.Text) Then
            MsgBox("Fra-minutt mangler", MsgBoxStyle.Exclamation, "Feil")
            Return False
        End If
        If TbTilTime.Text.Trim = "" OrElse Not IsNumeric(TbTilTime.Text) Then
            MsgBox("Til-time mangler", MsgBoxStyle.Exclamation, "Feil")
            Return False
        End If
        If TbTilMinutt.Text.Trim = "" OrElse Not IsNumeric(TbTilMinutt.Text) Then
            MsgBox("Til-minutt mangler", MsgBoxStyle.Exclamation, "Feil")
            Return False
        End If

        ' A start hour later than the end hour is refused, and within the same hour a start minute
        ' later than the end minute is refused. Equal times pass: 8:30–8:15 is refused, 8:30–8:30
        ' is accepted, and 9:00–8:59 is refused.
        If CInt(tbFraTime.Text) >= CInt(TbTilTime.Text) Then
            If CInt(tbFraTime.Text) = CInt(TbTilTime.Text) Then
                If CInt(TbFraMinutt.Text) > CInt(TbTilMinutt.Text) Then
                    MsgBox("Fra-minutt kan ikke være større enn Til-minutt.", MsgBoxStyle.Exclamation, "Feil")
                    Return False
                End If
            Else
                MsgBox("Fra-time kan ikke være større enn Til-time.", MsgBoxStyle.Exclamation, "Feil")
                Return False
            End If
        End If

        ' OK - sjekker ferdig
        Dim harEn As Boolean = False
        Dim fraTime As String = tbFraTime.Text
        ' Pads each part to two digits, so the inputs 7 and 5 are stored as "07:05".
        If fraTime.Length = 1 Then fraTime = "0" + fraTime
        Dim fraMinutt As String = TbFraMinutt.Text
        If fraMinutt.Length = 1 Then fraMinutt = "0" + fraMinutt
        Dim tilTime As String = TbTilTime.Text
        If tilTime.Length = 1 Then tilTime = "0" + tilTime
        Dim tilMinutt As String = TbTilMinutt.Text
        If tilMinutt.Length = 1 Then tilMinutt = "0" + tilMinutt

        ' The range check runs after padding and allows hours 0–23 and minutes 0–59, so inputs
        ' such as "24" or "60" are refused here.
        If Not IsNumeric(fraTime) Or Not IsNumeric(fraMinutt) Or Not IsNumeric(tilTime) Or Not IsNumeric(tilMinutt) _
            Or CInt(fraTime) > 23 Or CInt(fraTime) < 0 Or CInt(fraMinutt) > 59 Or CInt(fraMinutt) < 0 _
            Or CInt(tilTime) > 23 Or CInt(tilTime) < 0 Or CInt(tilMinutt) > 59 Or CInt(tilMinutt) < 0 Then
            MsgBox("Angi et gyldig tidspunkt.", MsgBoxStyle.Information, "Feil i tidspunkt")
            Return False
        End If

        Dim fklft As String = fraTime + ":" + fraMinutt
        Dim tklft As String = tilTime + ":" + tilMinutt

        ' The key is fetched before Conn.Open because SuggestNewPeriodeKey opens and closes Conn
        ' itself, so it must run while Conn is closed.
        nyKey = SuggestNewPeriodeKey()
        Try
            Conn.Open()
        Catch ex As Exception
            MsgBox("Feil ved tilkobling til server. Endringer ble ikke utført.", MsgBoxStyle.Exclamation, "Feil")
            Return False
        End Try

        Try
            Using comm As New iDB2Command
                comm.Connection = Conn
                comm.CommandText = _
                    "insert into " + Lib_Tid + ".dtiv001 " + _
                    "(vkeyft,vtxtft,vfklft,vtklft) " + _
                    "values " + _
                    "(@vkeyft,@vtxtft,@vfklft,@vtklft)"
                ' The values are passed as parameters, so the title text is sent as data rather
                ' than spliced into the SQL.
                comm.Parameters.AddWithValue("@vkeyft", nyKey)
                comm.Parameters.AddWithValue("@vtxtft", TbPeriodetittel.Text)
                comm.Parameters.AddWithValue("@vfklft", fklft)
                comm.Parameters.AddWithValue("@vtklft", tklft)
                comm.ExecuteNonQuery()
            End Using
        Catch ex As Exception
            Conn.Close()
            MsgBox("Feil ved tilkobling til server. Endringer ble ikke utført.", MsgBoxStyle.Exclamation, "Feil")
            Return False
        End Try

        Conn.Close()

        Return True
    End Function

    ''' <summary>
    ''' The last row in ascending vkeyft order is taken as the highest key, and one is added to it.
    ''' For example, keys 1, 2 and 7 give "8", and an empty table leaves "0", giving "1". Returns ""
    ''' when the connection or query fails.
    ''' </summary>
    Private Function SuggestNewPeriodeKey() As String
        SuggestNewPeriodeKey = "0"
        Try
            Conn.Open()
        Catch ex As Exception
            MsgBox("Feil ved tilkobling til server. Endringer ble ikke utført.", MsgBoxStyle.Exclamation, "Feil")
            Return ""
        End Try

        Try
            Using comm As New iDB2Command
                Dim dr As iDB2DataReader
                comm.Connection = Conn
                comm.CommandText = "select vkeyft from " + Lib_Tid + ".dtiv001 order by vkeyft asc"
                dr = comm.ExecuteReader()

                Do While dr.Read()
                    SuggestNewPeriodeKey = dr.Item("vkeyft").ToString.Trim
                Loop

                dr.Close()
                dr = Nothing
            End Using
        Catch ex As Exception
            Conn.Close()
            MsgBox("Feil ved tilkobling til server. Endringer ble ikke utført.", MsgBoxStyle.Exclamation, "Feil")
            Return ""
        End Try

        Conn.Close()
        Dim res As Integer = SuggestNewPeriodeKey
        res += 1
        SuggestNewPeriodeKey = res.ToString
    End Function

    ''' <summary>
    ''' Only a Yes answer deletes; No and Cancel do nothing. The grid row is removed only after the
    ''' server reports success, and the suggested number is refreshed because the highest key may
    ''' have gone.
    ''' </summary>
    Private Sub Button1_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Button1.Click
        Dim selected As Avdeling = DgAvdelinger.SelectedItem
        If selected Is Nothing Then Exit Sub
        If MsgBox("Vil du slette avdeling " + selected.AvdelingsNavn + "?", MsgBoxStyle.YesNoCancel) = MsgBoxResult.Yes Then
            If Not SlettAvdeling(selected) Then Exit Sub
            la.Remove(selected)
            TbAvdelingsnr.Text = SuggestNewAvdelingsNr()
        End If
    End Sub

    ''' <summary>
    ''' Calls the same stored procedure as NyAvdeling with the row's number and name, and returns
    ''' True only when the result code comes back "00".
    ''' </summary>
    Private Function SlettAvdeling(avd As Avdeling) As Boolean
        Try
            Conn.Open()
        Catch ex As Exception
            MsgBox("Feil ved tilkobling til server. Endringer ble ikke utført.", MsgBoxStyle.Exclamation, "Feil")
            Return False
        End Try

        Try
            Using comm As New iDB2Command
                comm.Connection = Conn
                comm.CommandText = "call dP_Autos.dtp2681r(?,?,?)"

                Dim avdnr As New iDB2Parameter("avdnr", iDB2DbType.iDB2Char)
                avdnr.Direction = ParameterDirection.InputOutput
                avdnr.Value = avd.AvdelingsNr

                Dim avdnavn As New iDB2Parameter("avdnavn", iDB2DbType.iDB2Char)
                avdnavn.Direction = ParameterDirection.InputOutput
                avdnavn.Value = avd.AvdelingsNavn

                Dim returKode As New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
                returKode.Direction = ParameterDirection.InputOutput
                returKode.Value = "23"

                With comm.Parameters
                    .Add(avdnr)
                    .Add(avdnavn)
                    .Add(returKode)
                End With
                comm.ExecuteNonQuery()
                ' The department is removed only when the result code comes back "00".
                SlettAvdeling = returKode.Value.ToString.Trim = "00"
            End Using
        Catch ex As Exception
            Conn.Close()
            MsgBox("Feil ved tilkobling til server. Endringer ble ikke utført.", MsgBoxStyle.Exclamation, "Feil")
            Return False
        End Try

        Conn.Close()
    End Function

    ''' <summary>
    ''' Deletes the selected period after a Yes answer, removing it from lp only when SlettPeriode
    ''' reports success.
    ''' </summary>
    Private Sub Button2_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Button2.Click
        Dim selected As Arbeidsperiode = DgPerioder.SelectedItem
        If selected Is Nothing Then Exit Sub
        If MsgBox("Vil du slette periode " + selected.Tittel + "?", MsgBoxStyle.YesNoCancel) = MsgBoxResult.Yes Then
            If Not SlettPeriode(selected) Then Exit Sub
            lp.Remove(selected)
        End If
    End Sub

    ''' <summary>
    ''' Returns True whenever the delete statement runs without an exception, whatever the number of
    ''' rows it matched.
    ''' </summary>
    Private Function SlettPeriode(per As Arbeidsperiode) As Boolean
        Try
            Conn.Open()
        Catch ex As Exception
            MsgBox("Feil ved tilkobling til server. Endringer ble ikke utført.", MsgBoxStyle.Exclamation, "Feil")
            Return False
        End Try

        Try
            Using comm As New iDB2Command
                comm.Connection = Conn
                ' Rows are matched by Key, which HentPerioder and BtnLeggTilPeriode_Click set.
                comm.CommandText = "delete from " + Lib_Tid + ".dtiv001 where vkeyft=@vkeyft"
                comm.Parameters.AddWithValue("@vkeyft", per.Key)
                comm.ExecuteNonQuery()
            End Using
        Catch ex As Exception
            Conn.Close()
            MsgBox("Feil ved tilkobling til server. Endringer ble ikke utført.", MsgBoxStyle.Exclamation, "Feil")
            Return False
        End Try

        Conn.Close()
        Return True
    End Function

    ''' <summary>
    ''' Opens the edit dialog modally, centred over this window. When it returns True, the whole
    ''' list is reloaded from the server; la is cleared first because HentAvdelinger only appends.
    ''' </summary>
    Private Sub DgAvdelinger_MouseDoubleClick(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles DgAvdelinger.MouseDoubleClick
        Dim avd As Avdeling
        Try
            ' Assigning SelectedItem converts it to Avdeling; if that conversion throws, the
            ' handler exits without opening the dialog.
            avd = DgAvdelinger.SelectedItem
        Catch ex As Exception
            Exit Sub
        End Try

        Dim rediger As New RedigerAvdeling
        rediger.Owner = Me
        rediger.WindowStartupLocation = Windows.WindowStartupLocation.CenterOwner
        rediger.Avdeling = avd
        If rediger.ShowDialog = True Then
            la.Clear()
            HentAvdelinger()
        End If
    End Sub

    ''' <summary>
    ''' Handles periods the same way as the department double-click: on a True result lp is cleared
    ''' and refilled, since HentPerioder only appends.
    ''' </summary>
    Private Sub DgPerioder_MouseDoubleClick(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles DgPerioder.MouseDoubleClick
        Dim periode As Arbeidsperiode
        Try
            ' Assigning SelectedItem converts it to Arbeidsperiode; if that conversion throws, the
            ' handler exits without opening the dialog.
            periode = DgPerioder.SelectedItem
        Catch ex As Exception
            Exit Sub
        End Try

        Dim rediger As New RedigerPeriode
        rediger.Owner = Me
        rediger.WindowStartupLocation = Windows.WindowStartupLocation.CenterOwner
        rediger.Periode = periode
        If rediger.ShowDialog = True Then
            lp.Clear()
            HentPerioder()
        End If
    End Sub

    Private Sub DgAvdelinger_SelectionChanged(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles DgAvdelinger.SelectionChanged

    End Sub
End Class
