' Produces three time reports from the DB2 tables reached through Connection.Conn and
' Connection.Lib_Tid. The first is a "present now" list of people currently registered in a
' department. The second is a per-employee muster report with stamping rows, normal time and named
' period sums. The third is a semicolon-separated CSV export of the same stamping data.
' Window_Loaded fills the date pickers, the employee combos (each starting with a "Velg" item
' tagged "n") and the department combos before any report runs. The muster report and the CSV
' export first call HentPerioder, then use SummerPerioder and KalkulerSummering to accumulate
' minutes into the shared Periode objects, which must be zeroed between employees or rows. Each
' method opens and closes the shared connection itself, so two of them must never run nested.
Imports System.Windows
Imports System.Windows.Controls
Imports IBM.Data.DB2.iSeries
Imports System.Windows.Documents
Imports System.Windows.Media
Imports Microsoft.Win32

Public Class PrintRapport

    ''' <summary>
    ''' A period definition from DTIV001, extended with running sums for the report being built.
    ''' SummerPerioder adds minutes to SummerMinutter. KalkulerSummering later splits that into
    ''' whole hours in SummerTimer and leftover minutes in SummerMinutter, so the meaning of
    ''' SummerMinutter depends on whether KalkulerSummering has run.
    ''' </summary>
    Private Class Periode
        Inherits Arbeidsperiode
        ''' <summary>
        ''' Whole hours of the period sum, set only by KalkulerSummering; zero while minutes are
        ''' still being accumulated.
        ''' </summary>
        Public SummerTimer As Integer = 0
        ''' <summary>
        ''' Minutes counted inside this period: the raw total while accumulating, or only the
        ''' remainder below 60 after KalkulerSummering.
        ''' </summary>
        Public SummerMinutter As Integer = 0
    End Class

    ''' <summary>
    ''' Rebuilt by HentPerioder before each muster report or export. Its Periode objects carry the
    ''' running sums, so every report path must reset SummerMinutter and SummerTimer once it has
    ''' emitted them.
    ''' </summary>
    Private PeriodeListe As New List(Of Periode)
    ''' <summary>
    ''' Filled once, from Window_Loaded. HentAvdelinger appends without clearing, so a second call
    ''' would add every department again. The same list instance backs all four department combos.
    ''' </summary>
    Private AvdelingerListe As New List(Of Avdeling)

    ''' <summary>
    ''' Loads the departments (type '02', key 900–999, status not 'U') into AvdelingerListe in key
    ''' order. If the connection cannot be opened it shows a message and returns, leaving the list
    ''' and the combos bound to it empty.
    ''' </summary>
    Private Sub HentAvdelinger()
        Try
            Connection.Conn.Open()
        Catch ex As Exception
            MsgBox("Feil ved tilkobling til server. Endringer ble ikke utført.", MsgBoxStyle.Exclamation, "Feil")
            Return
        End Try

        Using myCmd As New iDB2Command

            ' The key range 900–999 matches the defaults the report methods use when no department
            ' is picked. The 'U' status rows are excluded here as in the other queries.
            Dim getList As String = "select * from " & _
                Connection.Lib_Tid & ".DTIX001 " & _
                "where xkodft <> 'U' and xtypft='02' and xkeyft >= 900 and xkeyft <= 999 order by xkeyft asc"
            myCmd.Connection = Connection.Conn
            myCmd.CommandText = getList

            Dim myReader As iDB2DataReader
            myReader = myCmd.ExecuteReader()
            While myReader.Read()
                Dim a As New Avdeling
                a.AvdelingsNr = myReader("XKEYFT").ToString().Trim()
                ' Substring(0, 24) needs the text column to hold at least 24 characters or it
                ' throws; the first 24 are taken as the name and the padding trimmed.
                a.AvdelingsNavn = myReader("XTXTFT").ToString().Substring(0, 24).Trim()
                AvdelingerListe.Add(a)
            End While
            myReader.Close()
            myReader = Nothing
        End Using

        ' The reader was closed inside the Using block, so the shared connection is free to be
        ' closed and reopened by the next caller.
        Connection.Conn.Close()
    End Sub

    ''' <summary>
    ''' Reloads the period definitions from DTIV001 into PeriodeListe. Each period's start and end
    ''' are read as text and converted to a date and time, of which only hour and minute are kept.
    ''' On connection failure it returns with the list unchanged, so the previous periods and their
    ''' sums stay in place.
    ''' </summary>
    Private Sub HentPerioder()
        Try
            Connection.Conn.Open()
        Catch ex As Exception
            MsgBox("Feil ved tilkobling til server. Endringer ble ikke utført.", MsgBoxStyle.Exclamation, "Feil")
            Return
        End Try

        ' Cleared before reading so repeated print, preview or export runs neither duplicate
        ' periods nor inherit sums from a previous run. The new Periode objects start with both
        ' sums at zero.
        PeriodeListe.Clear()

        Using myCmd As New iDB2Command

            Dim query As String = "select * from " & Connection.Lib_Tid & ".DTIV001"
            myCmd.Connection = Connection.Conn
            myCmd.CommandText = query

            Dim myReader As iDB2DataReader
            myReader = myCmd.ExecuteReader()
            While myReader.Read()
                Dim p As New Periode
                p.Key = myReader("vkeyft").ToString().Trim()
                p.Tittel = myReader("vtxtft").ToString().Trim()

                Dim fra As String = myReader("vfklft").ToString().Trim()
                Dim til As String = myReader("vtklft").ToString().Trim()
                ' Implicit String-to-Date conversion under the current culture; text that cannot
                ' be parsed throws here. For example "07:30" gives FraTime 7 and FraMinutt 30, and
                ' an end of "00:00" is treated by SummerPerioder as midnight at the end of the
                ' day.
                Dim fraDT As DateTime = fra
                Dim tilDt As DateTime = til
                p.FraTime = fraDT.Hour
                p.FraMinutt = fraDT.Minute
                p.TilTime = tilDt.Hour
                p.TilMinutt = tilDt.Minute

                PeriodeListe.Add(p)
            End While
            myReader.Close()
            myReader = Nothing
        End Using

        Connection.Conn.Close()
    End Sub

    ''' <summary>
    ''' Builds the "present now" report for rows whose status code is blank, limited to the
    ''' department range chosen in the Tilstede combos. It shows each person's check-in time, the
    ''' time elapsed until now, the job type and the department. Footer counts are totalled by job
    ''' type. With preview it opens a PrintPreviewer, otherwise it sends the document through a
    ''' PrintDialog.
    ''' </summary>
    Private Sub PrintTilstedeRapport(Optional preview As Boolean = False)

        Try
            ' A failed open shows the full exception text and aborts before any document is built.
            Connection.Conn.Open()
        Catch ex As Exception
            MsgBox("Kommunikasjonsfeil oppstod. Prøv igjen litt senere. " & ex.ToString)
            Connection.Conn.Close()
            Return
        End Try

        ' The combos are bound to AvdelingerListe, so SelectedItem is an Avdeling or Nothing when
        ' nothing is chosen.
        Dim avdFra As Avdeling = CbTilstedeAvdFra.SelectedItem
        Dim avdTil As Avdeling = CbTilstedeAvdTil.SelectedItem

        Dim va As String = ""
        Dim vt As String = ""

        ' No selection widens the bound to the full 900–999 range loaded by HentAvdelinger. So
        ' choosing only a "to" department reports everything from 900 up to it.
        If avdFra Is Nothing Then
            va = "900"
        Else
            va = avdFra.AvdelingsNr
        End If

        If avdTil Is Nothing Then
            vt = "999"
        Else
            vt = avdTil.AvdelingsNr
        End If

        Dim doc As New FlowDocument

        ' T1 is the registration row. T2 is the row whose AMANFT points back to T1.AANSFT, and its
        ' number is shown as a_nr. The department text is left-joined by comparing characters
        ' 13–15 of xkeyft with the department number as char(3), so a missing text gives DBNull
        ' rather than dropping the row. A personal number of 0 becomes '0'; any other is formatted
        ' with digits(). The results are ordered by department.
        Dim getSql As String = "select T3.XTXTFT avdtxt, T1.akodft,T1.aansft m_nr,T1.ajtpft jt,T1.aavdft,T1.amanft,T1.amonft,T1.amjtft," & _
            "case when T1.apnrft <> 0 then digits(T1.apnrft) else '0' end apnrft," & _
            "T1.anvnft,T1.adaift inndato, T1.asklft innkl, T2.aansft a_nr " & _
            "from " & Connection.Lib_Tid & ".DTIA001 T1 inner join " & Connection.Lib_Tid & _
            ".DTIA001 T2 ON T2.AMANFT = T1.AANSFT  left join " & Connection.Lib_Tid & ".DTIX001 T3 ON T3.xtypft = '02' and " & _
            "cast(substr(T3.xkeyft,13,3) as char(3)) = cast(T1.aavdft as char(3)) where " & _
            "T1.aavdft >= @avdFra and T1.aavdft <= @avdTil and T1.akodft = '' order by T1.aavdft asc"


        Using myCmd As New iDB2Command

            With myCmd
                .CommandText = getSql
                .Connection = Connection.Conn
                ' The department bounds are bound as VarChar parameters, and DB2 compares them
                ' against aavdft.
                .Parameters.Add("@avdFra", iDB2DbType.iDB2VarChar).Value = va
                .Parameters.Add("@avdTil", iDB2DbType.iDB2VarChar).Value = vt
            End With

            Dim myReader As iDB2DataReader
            myReader = myCmd.ExecuteReader()

            ' Page padding, font and ColumnWidth apply to the whole document. The heading and the
            ' table below inherit them unless overridden.
            doc.PagePadding = New Thickness(24)
            doc.FontFamily = New FontFamily("Arial")
            doc.ColumnWidth = 550
            doc.FontSize = 11

            Dim table As New Table
            Dim tbody As New TableRowGroup

            Dim heading As New Paragraph
            heading.FontFamily = New FontFamily("Arial")
            heading.FontSize = 15
            heading.Inlines.Add("Til stede-rapport - " & Connection.Firmanavn)
            heading.TextAlignment = TextAlignment.Left
            heading.Margin = New Thickness(0, 0, 0, 0)

            doc.Blocks.Add(heading)
            doc.Blocks.Add(table)

            ' The table gets six columns when the personal-number checkbox is set and five
            ' otherwise. The first column is fixed at 200 to fit number and name. The header and
            ' data rows below test the same checkbox so their cell counts match.
            If chkTilstedePnr.IsChecked = True Then
                Dim col1 As New TableColumn With {.Width = New GridLength(200)}
                Dim col2 As New TableColumn
                Dim col3 As New TableColumn
                Dim col4 As New TableColumn
                Dim col5 As New TableColumn
                Dim col6 As New TableColumn
                table.Columns.Add(col1)
                table.Columns.Add(col2)
                table.Columns.Add(col3)
                table.Columns.Add(col4)
                table.Columns.Add(col5)
                table.Columns.Add(col6)
            Else
                Dim col1 As New TableColumn With {.Width = New GridLength(200)}
                Dim col2 As New TableColumn
                Dim col3 As New TableColumn
                Dim col4 As New TableColumn
                Dim col5 As New TableColumn
                table.Columns.Add(col1)
                table.Columns.Add(col2)
                table.Columns.Add(col3)
                table.Columns.Add(col4)
                table.Columns.Add(col5)
            End If

            table.RowGroups.Add(tbody)

            ' Header row. cell01 is created in both cases but only added when personal numbers are
            ' shown; otherwise the following headers would shift one column.
            Dim row0 As New TableRow
            row0.FontWeight = FontWeights.SemiBold
            tbody.Rows.Add(row0)
            Dim cell0 As New TableCell
            Dim cell01 As New TableCell
            Dim cell02 As New TableCell
            Dim cell03 As New TableCell
            Dim cell04 As New TableCell
            Dim cell05 As New TableCell

            cell0.Background = Brushes.Gainsboro
            cell01.Background = Brushes.Gainsboro
            cell02.Background = Brushes.Gainsboro
            cell03.Background = Brushes.Gainsboro
            cell04.Background = Brushes.Gainsboro
            cell05.Background = Brushes.Gainsboro

            cell0.Blocks.Add(New Paragraph(New Run("Ansatt")))
            If chkTilstedePnr.IsChecked = True Then
                cell01.Blocks.Add(New Paragraph(New Run("Personnr.")))
            End If
            cell02.Blocks.Add(New Paragraph(New Run("Inntid")))
            cell03.Blocks.Add(New Paragraph(New Run("Tid løpt")))
            cell04.Blocks.Add(New Paragraph(New Run("Type")))
            cell05.Blocks.Add(New Paragraph(New Run("Avd.")))
            row0.Cells.Add(cell0)
            If chkTilstedePnr.IsChecked = True Then
                row0.Cells.Add(cell01)
            End If
            row0.Cells.Add(cell02)
            row0.Cells.Add(cell03)
            row0.Cells.Add(cell04)
            row0.Cells.Add(cell05)

            ' Per-type counters that feed the footer line. Only the four known type codes are
            ' counted.
            Dim antallMønstret As Integer = 0
            Dim antallHobby As Integer = 0
            Dim antallUteprivat As Integer = 0
            Dim antallUtejobb As Integer = 0

            While myReader.Read
                Dim timer As Double = 0
                Dim minutter As Integer = 0

                Dim r As New TableRow
                tbody.Rows.Add(r)


                Dim dato As DateTime = myReader("inndato")
                Dim klokke As DateTime = myReader("innkl")
                Dim avd As String = myReader("aavdft") & " - "
                If Not IsDBNull(myReader("avdtxt")) Then
                    avd &= myReader("avdtxt")
                End If

                Dim d = New DateTime(dato.Year, dato.Month, dato.Day, klokke.Hour, klokke.Minute, klokke.Second)

                ' DateDiff counts minute boundaries crossed between check-in and now. A person
                ' checked in at 07:59:50 is counted as 1 minute at 08:00:05.
                minutter = DateDiff(DateInterval.Minute, d, DateTime.Now)

                ' Elapsed minutes are turned into hours and remaining minutes for display.
                ' Example: 135 minutes gives timer 2.25, timerHeltall 2 and resminutter 15,
                ' printed as "2 t.  15 m.". Under an hour, such as 45 minutes, only "45 m." is
                ' printed.
                timer = Math.Round(minutter / 60, 2)

                Dim timerHeltall As Integer = Math.Floor(timer)
                Dim minutter2 As Integer = timerHeltall * 60
                Dim resminutter As Integer = minutter - minutter2
                Dim output As String
                If timerHeltall = 0 Then
                    output = minutter & " m."
                Else
                    output = timerHeltall & " t.  " & resminutter & " m."
                End If


                Dim samlet As New DateTime(dato.Year, dato.Month, dato.Day, klokke.Hour, klokke.Minute, klokke.Second)

                ' The "Inntid" column shows check-in date and time in the current culture's short
                ' formats.
                Dim slag As String = dato.ToShortDateString
                Dim kslag As String = klokke.ToShortTimeString

                Dim minutter4 As Integer = DateDiff(DateInterval.Minute, samlet, DateTime.Now)

                ' The first column shows the a_nr from the joined T2 row plus the name. The
                ' personal-number cell follows only when the checkbox is set, matching the header.
                r.Cells.Add(New TableCell(New Paragraph(New Run(myReader("a_nr").ToString().Trim() & " " & _
                                            myReader("anvnft").ToString().Trim()))))
                If chkTilstedePnr.IsChecked = True Then
                    r.Cells.Add(New TableCell(New Paragraph(New Run(myReader("apnrft").ToString().Trim()))))
                End If
                r.Cells.Add(New TableCell(New Paragraph(New Run(slag & " " & kslag))))
                r.Cells.Add(New TableCell(New Paragraph(New Run(output))))


                ' The job type chooses both the label and the counter. A code other than MØ, HO,
                ' MP or MU adds no type cell, so that row ends one cell short and its department
                ' lands under "Type".
                Dim jbtp As String = myReader("jt").ToString().Trim()
                If jbtp = "MØ" Then
                    antallMønstret += 1
                    r.Cells.Add(New TableCell(New Paragraph(New Run("Mønstret"))))
                ElseIf jbtp = "HO" Then
                    antallHobby += 1
                    r.Cells.Add(New TableCell(New Paragraph(New Run("Hobby"))))
                ElseIf jbtp = "MP" Then
                    antallUteprivat += 1
                    r.Cells.Add(New TableCell(New Paragraph(New Run("Ute - privat"))))
                ElseIf jbtp = "MU" Then
                    antallUtejobb += 1
                    r.Cells.Add(New TableCell(New Paragraph(New Run("Ute - jobb"))))
                End If

                r.Cells.Add(New TableCell(New Paragraph(New Run(avd))))
            End While

            myReader.Close()
            myReader = Nothing

            ' The footer line gives present, hobby and out counts. "Antall ute" adds private and
            ' work absences, with the work part in parentheses; for example 3 private and 2 work
            ' print "5(2 jobb)". It is stamped with the print time.
            Dim par As New Paragraph
            par.FontWeight = FontWeights.Bold
            par.Background = Brushes.Gainsboro
            par.FontFamily = New FontFamily("Arial")
            par.FontSize = 12

            par.Inlines.Add("Antall til stede: " & antallMønstret & _
                            "       Antall hobby: " & antallHobby & _
                            "      Antall ute: " & (antallUteprivat + antallUtejobb) & "(" & antallUtejobb & " jobb)" & _
                            "      Utskrevet: " & DateTime.Now.ToShortDateString & _
                            " kl. " & DateTime.Now.ToShortTimeString)

            par.TextAlignment = TextAlignment.Left
            par.Margin = New Thickness(0, 0, 0, 0)

            doc.Blocks.Add(par)
        End Using

        ' Closed only after the reader is done. Printing and preview work on the finished
        ' in-memory document and need no connection.
        Connection.Conn.Close()

        ' Preview hands the document to a PrintPreviewer, shown without waiting for it. Otherwise
        ' a PrintDialog picks the printer, and nothing is printed if it is cancelled.
        If preview Then
            Dim pp As New PrintPreviewer
            pp.Title = "Til stede-rapport"
            pp.AddFlowDoc(doc)
            pp.Width = 800
            pp.Height = 680
            pp.WindowStartupLocation = Windows.WindowStartupLocation.CenterScreen


            pp.Show()

        Else
            Dim Printer As New PrintDialog
            If Printer.ShowDialog = True Then
                ' The FlowDocument is printed through its paginator. ComputePageCount runs the
                ' layout to completion before PrintDocument consumes the pages.
                Dim paginator As DocumentPaginator = CType(doc, IDocumentPaginatorSource).DocumentPaginator
                paginator.ComputePageCount()
                Printer.PrintDocument(paginator, "Til stede-rapport")
            End If
        End If


    End Sub

    ''' <summary>
    ''' Setting DialogResult closes the window when it was opened with ShowDialog.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As RoutedEventArgs) Handles Button1.Click
        Me.DialogResult = True
    End Sub

    ''' <summary>
    ''' HentPerioder must run first so the muster report starts from fresh period definitions with
    ''' zeroed sums.
    ''' </summary>
    Private Sub btnPrint_Click(sender As Object, e As RoutedEventArgs) Handles btnPrint.Click
        HentPerioder()
        PrintMonstringsRapport()
    End Sub

    ''' <summary>
    ''' Same sequence as printing, with the document shown in a previewer instead.
    ''' </summary>
    Private Sub btnPreview_Click(sender As Object, e As RoutedEventArgs) Handles btnPreview.Click
        HentPerioder()
        PrintMonstringsRapport(True)
    End Sub

    ''' <summary>
    ''' Writes the muster data as a semicolon-separated file at savepath, overwriting any existing
    ''' file. RbSummer gives one line per employee with normal time, one column per period and a
    ''' total. Otherwise each stamping row gets its own line. It returns False only when the
    ''' connection cannot be opened; query and file errors propagate as exceptions.
    ''' </summary>
    Private Function EksporterTilCsv(savepath As String) As Boolean
        Dim visVanlig As Boolean = CbVisVanlig.IsChecked
        Dim visUteJobb As Boolean = CbVisUteJobb.IsChecked
        Dim visUtePrivat As Boolean = CbVisUtePrivat.IsChecked
        Dim visHobby As Boolean = CbVisHobby.IsChecked

        ' HentPerioder opens and closes the shared connection itself. It must finish before this
        ' method opens the connection a few lines below.
        HentPerioder()

        Dim avdFra As Avdeling = CbAvdelingFra.SelectedItem
        Dim avdTil As Avdeling = CbAvdelingTil.SelectedItem
        Dim va As String = ""
        Dim vt As String = ""

        If avdFra Is Nothing Then
            va = "900"
        Else
            va = avdFra.AvdelingsNr
        End If

        If avdTil Is Nothing Then
            vt = "999"
        Else
            vt = avdTil.AvdelingsNr
        End If


        Try
            Connection.Conn.Open()
        Catch ex As Exception
            MsgBox("Kommunikasjonsfeil oppstod. Prøv igjen litt senere. " & ex.ToString)
            Connection.Conn.Close()
            Return False
        End Try

        ' Both defaults pass through a short date string, which drops the time of day. With no
        ' dates picked, the range runs from 50 years ago to today, and BETWEEN includes both ends.
        Dim dbFra As Date = Date.Now.AddYears(-50).ToShortDateString
        Dim dbTil As Date = Date.Now.ToShortDateString

        If dpDatoFra.SelectedDate IsNot Nothing Then
            dbFra = dpDatoFra.SelectedDate.Value.ToShortDateString
        End If

        If dpDatoTil.SelectedDate IsNot Nothing Then
            dbTil = dpDatoTil.SelectedDate.Value.ToShortDateString
        End If

        Dim acFra As String = ""
        Dim acTil As String = ""

        ' The selected Label's Tag is either "n" for the "Velg" placeholder or an employee number
        ' set in Window_Loaded.
        If cbFraAns.SelectedItem IsNot Nothing Then
            acFra = CType(cbFraAns.SelectedItem, Label).Tag.ToString
        End If

        ' Only an empty tag falls back to 0, and the upper bound likewise to 999999. The
        ' placeholder keeps "n", which the branches below treat as "not chosen".
        If acFra = "" Then
            acFra = "0"
        End If

        If cbTilAns.SelectedItem IsNot Nothing Then
            acTil = CType(cbTilAns.SelectedItem, Label).Tag.ToString
        End If

        If acTil = "" Then
            acTil = "999999"
        End If

        Using myCmd As New iDB2Command

            myCmd.Connection = Connection.Conn
            ' Reads the stamping rows from DTDS00106 together with name and personal number from
            ' DTIA001. The department name is left-joined the same way as in the present report,
            ' and smntft gives the minutes of each stamping.
            myCmd.CommandText = "select sansft ansnr, anvnft navn, sdaift inndato, sinkft innkl, sdauft utdato, sutkft utkl, savdft avd, " & _
                "sjtpft jobbtype, case when apnrft <> 0 then digits(apnrft) else '0' end pnr, smntft sminutter, xtxtft avdelingnavn  " & _
                "from " & Connection.Lib_Tid & ".DTDS00106 " & _
                "inner join " & Connection.Lib_Tid & ".DTIA001 ans on aansft=sansft " & _
                "left join " & Connection.Lib_Tid & ".DTIX001 avd on cast(substr(xkeyft, 13, 3) as char (3)) = cast(ans.aavdft as char (3)) and xtypft='02' "

            ' The date filter is applied to the check-in date only, so a stamping that ends after
            ' the upper date is still included.
            myCmd.CommandText = myCmd.CommandText & "where sdaift between @datoFra and @datoTil "
            myCmd.Parameters.Add("@datoFra", iDB2DbType.iDB2Date).Value = dbFra
            myCmd.Parameters.Add("@datoTil", iDB2DbType.iDB2Date).Value = dbTil

            ' Four cases: only "from" chosen matches that one employee, and only "to" chosen
            ' matches that one too. Both chosen match the range in either order; picking 500 then
            ' 120 still matches 120–500, which is why each bound is bound twice. Neither chosen
            ' keeps every number from 0 to 999999.
            If acTil = "n" AndAlso acFra <> "n" Then
                myCmd.CommandText = myCmd.CommandText & " and sansft=@ansFra "
                myCmd.Parameters.Add("@ansFra", iDB2DbType.iDB2Integer).Value = CInt(acFra)
            ElseIf acTil <> "n" AndAlso acFra = "n" Then
                myCmd.CommandText = myCmd.CommandText & " and sansft=@ansTil "
                myCmd.Parameters.Add("@ansTil", iDB2DbType.iDB2Integer).Value = CInt(acTil)
            ElseIf acTil <> "n" AndAlso acFra <> "n" Then
                myCmd.CommandText = myCmd.CommandText & "and ((sansft between @ansFra1 and " & _
                    "@ansTil1) or (sansft between @ansTil2 and @ansFra2)) "
                myCmd.Parameters.Add("@ansFra1", iDB2DbType.iDB2Integer).Value = CInt(acFra)
                myCmd.Parameters.Add("@ansTil1", iDB2DbType.iDB2Integer).Value = CInt(acTil)
                myCmd.Parameters.Add("@ansTil2", iDB2DbType.iDB2Integer).Value = CInt(acTil)
                myCmd.Parameters.Add("@ansFra2", iDB2DbType.iDB2Integer).Value = CInt(acFra)
            ElseIf acTil = "n" AndAlso acFra = "n" Then
                myCmd.CommandText = myCmd.CommandText & "and sansft between 0 and 999999 "
            End If

            ' The rows are also restricted to the department range and exclude status 'U'.
            ' Ordering by employee, then date, then time is required, because the summary mode
            ' below detects a new employee by comparing each row with the previous one.
            myCmd.CommandText = myCmd.CommandText & _
                                                    " and savdft >= @avdFra" & _
                                                    " and savdft <= @avdTil" & _
                                                    " and akodft <> 'U'" + _
                                                    " order by sansft asc, sdaift asc, sinkft asc"
            myCmd.Parameters.Add("@avdFra", iDB2DbType.iDB2VarChar).Value = va
            myCmd.Parameters.Add("@avdTil", iDB2DbType.iDB2VarChar).Value = vt

            Dim myReader As iDB2DataReader

            myReader = myCmd.ExecuteReader()


            Dim rapportString As String = ""

            ' The header depends on the mode and on the personal-number box. Every data line built
            ' below follows the same column order, followed by one column per period title and
            ' "Total tid".
            If RbSummer.IsChecked Then
                If chkPersonnr.IsChecked = True Then
                    rapportString = "Ansattnr.;Navn;Personnr.;Avdeling;Normaltid"
                Else
                    rapportString = "Ansattnr.;Navn;Avdeling;Normaltid"
                End If
            Else
                If chkPersonnr.IsChecked = True Then
                    rapportString = "Ansattnr.;Navn;Personnr.;Avdeling;Type;Inndato;Innkl.;Utdato;Utkl.;Normaltid"
                Else
                    rapportString = "Ansattnr.;Navn;Avdeling;Type;Inndato;Innkl.;Utdato;Utkl.;Normaltid"
                End If
            End If

            For Each periode As Periode In PeriodeListe
                rapportString &= ";" & periode.Tittel
            Next

            rapportString &= ";Total tid"

            ' timerTotMønster holds minutes, for the employee in summary mode or for the current
            ' row in detail mode. forrige is the last employee number written. forrigeString is
            ' that employee's pending summary line, rebuilt on every row and flushed when the
            ' number changes.
            Dim timerTotMønster As Integer = 0
            Dim forrige As String = ""
            Dim forrigeString As String = ""

            While myReader.Read

                Dim totaltimer As Decimal = 0
                Dim jbtp As String = myReader("jobbtype").ToString.Trim()

                ' Rows of an unchecked job type are skipped before they touch forrige or any sum,
                ' so they neither count nor trigger an employee change.
                If jbtp = "HO" And visHobby = False Then
                    Continue While
                ElseIf jbtp = "MU" And visUteJobb = False Then
                    Continue While
                ElseIf jbtp = "MP" And visUtePrivat = False Then
                    Continue While
                ElseIf jbtp = "MØ" And visVanlig = False Then
                    Continue While
                End If

                ' In summary mode a change of employee appends the previous employee's finished
                ' line and zeroes the period sums and the minute total. The header makes
                ' rapportString non-empty here, so the newline branch is the one taken.
                If RbSummer.IsChecked Then
                    If forrige <> myReader("ansnr").ToString.Trim And forrige <> "" Then
                        If rapportString = "" Then
                            rapportString = forrigeString
                        Else
                            rapportString &= vbNewLine & forrigeString
                        End If
                        For Each periode As Periode In PeriodeListe
                            periode.SummerMinutter = 0
                            periode.SummerTimer = 0
                        Next
                        timerTotMønster = 0
                    End If
                End If

                Dim tekst As String = ""

                Dim ansnr As String = myReader("ansnr").ToString.Trim()
                forrige = ansnr
                Dim navn As String = myReader("navn").ToString.Trim()
                Dim inndato As String = myReader("inndato").ToString.Trim()
                Dim innkl As String = myReader("innkl").ToString.Trim()
                Dim utkl As String = myReader("utkl").ToString.Trim()
                Dim avd As String = myReader("avd").ToString.Trim()
                Dim utdato As String = myReader("utdato").ToString.Trim()
                Dim pnr As String = myReader("pnr").ToString.Trim()
                Dim minutter As String = myReader("sminutter").ToString.Trim()
                Dim avdnavn As String = myReader("avdelingnavn").ToString.Trim()
                ' Summary mode accumulates the employee's minutes; detail mode takes only this
                ' row's minutes.
                If RbSummer.IsChecked Then
                    timerTotMønster += CInt(minutter)
                Else
                    timerTotMønster = CInt(minutter)
                End If

                ' Text-to-Date conversions under the current culture. dato joins the check-in date
                ' with the check-in clock time to give the start instant for period counting.
                Dim d As DateTime = inndato
                Dim u As DateTime = utdato
                Dim k As DateTime = innkl
                Dim kt As DateTime = utkl
                Dim dato As DateTime = New DateTime(d.Year, d.Month, d.Day, k.Hour, k.Minute, k.Second)

                ' Adds this row's minutes to each period it overlaps. In summary mode the sums
                ' keep growing until the employee changes.
                SummerPerioder(dato, CInt(minutter))

                Dim timehel As Integer = Math.Floor(timerTotMønster / 60)
                Dim timerHeltall2 As Integer = timehel * 60
                Dim resminutter2 As Integer = 0

                If timerHeltall2 < timerTotMønster Then
                    resminutter2 = timerTotMønster - timerHeltall2
                End If

                Dim timerToString As String = timehel & "t. " & resminutter2 & "m."


                Dim timerDesimal As Decimal = timerTotMønster / 60
                If RbSummer.IsChecked Then
                    ' Normal time is the total minus every period's minutes, so a minute inside
                    ' two overlapping periods is subtracted twice. Each value is rounded to two
                    ' decimals in hours, and the total is the sum of the rounded parts. Example:
                    ' 600 minutes with 120 in one period gives 8 normal, 2 for the period, and 10
                    ' in total.
                    Dim steggetot As Integer = timerTotMønster
                    Dim streng As String = ""

                    For Each periode As Periode In PeriodeListe
                        steggetot -= periode.SummerMinutter
                        streng &= ";" & Math.Round(periode.SummerMinutter / 60, 2)
                        totaltimer += Math.Round(periode.SummerMinutter / 60, 2)
                    Next
                    If chkPersonnr.IsChecked = True Then
                        tekst = ansnr & ";" & navn & ";" & pnr & ";" & avdnavn & ";" & Math.Round(steggetot / 60, 2) & streng
                    Else
                        tekst = ansnr & ";" & navn & ";" & avdnavn & ";" & Math.Round(steggetot / 60, 2) & streng
                    End If

                    totaltimer += Math.Round(steggetot / 60, 2)

                    ' Rebuilt on every row of the employee, so the copy flushed on the change
                    ' holds the full accumulated sums.
                    forrigeString = tekst & ";" & totaltimer.ToString
                Else
                    ' Detail mode writes the type label, dates and times of the row. Unknown type
                    ' codes are labelled "Mønstret".
                    Dim ta As String = ""

                    Select Case jbtp.Trim
                        Case "MØ"
                            ta = "Mønstret"
                        Case "MP"
                            ta = "Ute - privat"
                        Case "MU"
                            ta = "Ute - jobb"
                        Case "HO"
                            ta = "Hobby"
                        Case Else
                            ta = "Mønstret"
                    End Select

                    If chkPersonnr.IsChecked = True Then
                        tekst = ansnr & ";" & navn & ";" & pnr & ";" & avdnavn & ";" & ta & ";" & d.ToShortDateString() & ";" & k.ToShortTimeString() & ";" & _
                        u.ToShortDateString() & ";" & kt.ToShortTimeString() & ";" & Math.Round(timerTotMønster / 60, 2)
                    Else
                        tekst = ansnr & ";" & navn & ";" & avdnavn & ";" & ta & ";" & d.ToShortDateString() & ";" & k.ToShortTimeString() & ";" & _
                        u.ToShortDateString() & ";" & kt.ToShortTimeString() & ";" & Math.Round(timerTotMønster / 60, 2)
                    End If

                    ' In detail mode the "Normaltid" value is the whole row in hours and the
                    ' period hours are added on top. A 600-minute row with 120 period minutes
                    ' therefore shows 10, then 2, then a total of 12.
                    For Each periode As Periode In PeriodeListe
                        tekst &= ";" & Math.Round(periode.SummerMinutter / 60, 2)
                        totaltimer += Math.Round(periode.SummerMinutter / 60, 2)
                    Next
                    totaltimer += Math.Round(timerTotMønster / 60, 2)
                    tekst &= ";" & totaltimer.ToString
                End If

                If RbSummer.IsChecked = False Then
                    If rapportString = "" Then
                        rapportString = tekst
                    Else
                        rapportString &= vbNewLine & tekst
                    End If
                End If

                ' Detail mode zeroes the period sums after every row so each line shows only its
                ' own period minutes.
                If RbSummer.IsChecked = False Then
                    For Each periode As Periode In PeriodeListe
                        periode.SummerMinutter = 0
                        periode.SummerTimer = 0
                    Next
                End If

            End While

            ' The last employee's line is still pending after the loop and is appended here. If
            ' every row was filtered out, forrige stays empty and only the header is written.
            If RbSummer.IsChecked = True AndAlso forrige <> "" Then
                rapportString &= vbNewLine & forrigeString
            End If

            ' File.WriteAllText with Encoding.UTF8 writes a byte order mark first, and replaces
            ' any existing file.
            IO.File.WriteAllText(savepath, rapportString, System.Text.Encoding.UTF8)

            myReader.Close()
            myReader = Nothing
        End Using

        Connection.Conn.Close()

        ' True tells Button4_Click the file was written and may be opened.
        Return True
    End Function

    ''' <summary>
    ''' Builds the muster report as a FlowDocument. Each employee gets a table under a heading
    ''' paragraph, with a page break before every table but the first. In detail mode there is one
    ''' row per stamping; in either mode, when the employee changes or the rows end, a block follows
    ''' with a normal-time row, one row per period and a sum row. A table that reaches the row limit
    ''' ends with a continuation note, and the next row starts a new table for the same employee.
    ''' </summary>
    Private Sub PrintMonstringsRapport(Optional preview As Boolean = False)

        ' Stays Nothing until the first employee's table is created. Afterwards every row goes
        ' into the current employee's row group, which is replaced for each new table.
        Dim tbody As TableRowGroup = Nothing
        Dim avdFra As Avdeling = CbAvdelingFra.SelectedItem
        Dim avdTil As Avdeling = CbAvdelingTil.SelectedItem
        Dim va As String = ""
        Dim vt As String = ""

        If avdFra Is Nothing Then
            va = "900"
        Else
            va = avdFra.AvdelingsNr
        End If

        If avdTil Is Nothing Then
            vt = "999"
        Else
            vt = avdTil.AvdelingsNr
        End If


        Try
            Connection.Conn.Open()
        Catch ex As Exception
            MsgBox("Kommunikasjonsfeil oppstod. Prøv igjen litt senere. " & ex.ToString)
            Connection.Conn.Close()
            Return
        End Try


        ' Same date defaults and employee-bound resolution as the CSV export. The dates also
        ' appear in every page heading.
        Dim dbFra As Date = Date.Now.AddYears(-50).ToShortDateString
        Dim dbTil As Date = Date.Now.ToShortDateString

        If dpDatoFra.SelectedDate IsNot Nothing Then
            dbFra = dpDatoFra.SelectedDate.Value.ToShortDateString
        End If

        If dpDatoTil.SelectedDate IsNot Nothing Then
            dbTil = dpDatoTil.SelectedDate.Value.ToShortDateString
        End If

        Dim acFra As String = ""
        Dim acTil As String = ""

        If cbFraAns.SelectedItem IsNot Nothing Then
            acFra = CType(cbFraAns.SelectedItem, Label).Tag.ToString
        End If

        If acFra = "" Then
            acFra = "0"
        End If

        If cbTilAns.SelectedItem IsNot Nothing Then
            acTil = CType(cbTilAns.SelectedItem, Label).Tag.ToString
        End If

        If acTil = "" Then
            acTil = "999999"
        End If

        ' All tables and headings are added to this one document, which is printed or previewed
        ' after the loop.
        Dim doc As New FlowDocument

        doc.PagePadding = New Thickness(10, 24, 10, 10)
        doc.FontFamily = New FontFamily("Arial")
        doc.ColumnWidth = 550
        doc.FontSize = 12

        Using myCmd As New iDB2Command

            myCmd.Connection = Connection.Conn
            ' Same query as the CSV export. The order by employee, date and time lets the loop
            ' detect each new employee by comparing with the previous row.
            myCmd.CommandText = "select sansft ansnr, anvnft navn, sdaift inndato, sinkft innkl, sdauft utdato, sutkft utkl, savdft avd, " & _
                "sjtpft jobbtype, case when apnrft <> 0 then digits(apnrft) else '0' end pnr, smntft sminutter, xtxtft avdelingnavn  " & _
                "from " & Connection.Lib_Tid & ".DTDS00106 " & _
                "inner join " & Connection.Lib_Tid & ".DTIA001 ans on aansft=sansft " & _
                "left join " & Connection.Lib_Tid & ".DTIX001 avd on cast(substr(xkeyft, 13, 3) as char (3)) = cast(ans.aavdft as char (3)) and xtypft='02' "

            myCmd.CommandText = myCmd.CommandText & "where sdaift between @datoFra and @datoTil "
            myCmd.Parameters.Add("@datoFra", iDB2DbType.iDB2Date).Value = dbFra
            myCmd.Parameters.Add("@datoTil", iDB2DbType.iDB2Date).Value = dbTil

            If acTil = "n" AndAlso acFra <> "n" Then
                myCmd.CommandText = myCmd.CommandText & " and sansft=@ansFra "
                myCmd.Parameters.Add("@ansFra", iDB2DbType.iDB2Integer).Value = CInt(acFra)
            ElseIf acTil <> "n" AndAlso acFra = "n" Then
                myCmd.CommandText = myCmd.CommandText & " and sansft=@ansTil "
                myCmd.Parameters.Add("@ansTil", iDB2DbType.iDB2Integer).Value = CInt(acTil)
            ElseIf acTil <> "n" AndAlso acFra <> "n" Then
                myCmd.CommandText = myCmd.CommandText & "and ((sansft between @ansFra1 and " & _
                    "@ansTil1) or (sansft between @ansTil2 and @ansFra2)) "
                myCmd.Parameters.Add("@ansFra1", iDB2DbType.iDB2Integer).Value = CInt(acFra)
                myCmd.Parameters.Add("@ansTil1", iDB2DbType.iDB2Integer).Value = CInt(acTil)
                myCmd.Parameters.Add("@ansTil2", iDB2DbType.iDB2Integer).Value = CInt(acTil)
                myCmd.Parameters.Add("@ansFra2", iDB2DbType.iDB2Integer).Value = CInt(acFra)
            ElseIf acTil = "n" AndAlso acFra = "n" Then
                myCmd.CommandText = myCmd.CommandText & "and sansft between 0 and 999999 "
            End If

            myCmd.CommandText = myCmd.CommandText & _
                                                    " and savdft >= @avdFra" & _
                                                    " and savdft <= @avdTil" & _
                                                    " and akodft <> 'U'" + _
                                                    " order by sansft asc, sdaift asc, sinkft asc"
            myCmd.Parameters.Add("@avdFra", iDB2DbType.iDB2VarChar).Value = va
            myCmd.Parameters.Add("@avdTil", iDB2DbType.iDB2VarChar).Value = vt

            Dim forrige As String = ""
            Dim myReader As iDB2DataReader

            myReader = myCmd.ExecuteReader()

            ' datoer counts detail rows in the current table (see the row-limit check). sidenr is
            ' the page number printed in each heading.
            Dim datoer As Integer = 1

            Dim sidenr As Integer = 1

            Dim totalMinutter As Integer = 0
            ' Minutes accumulated for the current employee. The per-employee summary rows derive
            ' their hours and minutes from it, and it is zeroed after each summary block.
            Dim timerTotMønster As Integer = 0
            Dim totMøster As Integer = 0
            Dim totMønsterTim As Integer = 0
            Dim totHobby As Integer = 0
            Dim totHobbyTim As Integer = 0
            Dim totUteP As Integer = 0
            Dim totUtePTim As Integer = 0

            Dim forrigeNavn As String = ""

            ' Set only on the row that hits the row limit, so the next row opens a new table even
            ' though the employee has not changed.
            Dim smallpage As Boolean = False

            While myReader.Read

                Dim ansnr As String = myReader("ansnr").ToString.Trim()
                Dim navn As String = myReader("navn").ToString.Trim()
                Dim inndato As String = myReader("inndato").ToString.Trim()
                Dim innkl As String = myReader("innkl").ToString.Trim()
                Dim utd As String = myReader("utkl").ToString.Trim()
                Dim avd As String = myReader("avd").ToString.Trim()

                Dim jbtp As String = myReader("jobbtype").ToString.Trim
                Dim utdato As String = myReader("utdato").ToString.Trim()
                Dim pnr As String = myReader("pnr").ToString.Trim()
                Dim minutter As String = myReader("sminutter").ToString.Trim()
                Dim avdnavn As String = myReader("avdelingnavn").ToString.Trim()

                ' Unchecked job types are skipped before any sum or the employee tracking changes.
                If CbVisVanlig.IsChecked = False And jbtp = "MØ" Then
                    Continue While
                End If

                If CbVisHobby.IsChecked = False And jbtp = "HO" Then
                    Continue While
                End If

                If CbVisUteJobb.IsChecked = False And jbtp = "MU" Then
                    Continue While
                End If

                If CbVisUtePrivat.IsChecked = False And jbtp = "MP" Then
                    Continue While
                End If

                ' A new table is needed when the employee changes or after a continuation. The
                ' summary of the previous employee is written only on a real change, so a
                ' continuation table gets a heading but no sums.
                If forrige <> ansnr Or smallpage = True Then
                    'Summeringsknæsj
                    If Not forrige = "" AndAlso forrige <> ansnr Then

                        ' A blank spacer row separates the stamping rows from the summary rows.
                        Dim tr3 As New TableRow
                        tbody.Rows.Add(tr3)
                        Dim tc3 As New TableCell(New Paragraph(New Run(" ")))
                        tc3.ColumnSpan = 3
                        Dim tc4 As New TableCell(New Paragraph(New Run(" ")))
                        Dim tc5 As New TableCell(New Paragraph(New Run(" ")))
                        Dim tc6 As New TableCell(New Paragraph(New Run(" ")))

                        tr3.Cells.Add(tc3)
                        tr3.Cells.Add(tc4)
                        tr3.Cells.Add(tc5)
                        tr3.Cells.Add(tc6)
                        Dim tc7 As New TableCell(New Paragraph(New Run(" ")))

                        tr3.Cells.Add(tc7)

                        datoer = 1

                        Dim t As Integer = Math.Floor(timerTotMønster / 60)
                        Dim tMin As Integer = t * 60
                        Dim m2 As Integer = 0
                        If tMin < timerTotMønster Then
                            m2 = timerTotMønster - tMin
                        End If

                        Dim totalDesimal As Decimal = Math.Round(timerTotMønster / 60, 2)

                        ' After this call each period holds whole hours plus leftover minutes; 135
                        ' accumulated minutes become SummerTimer 2 and SummerMinutter 15. The loop
                        ' below recombines them as hours × 60 + minutes.
                        KalkulerSummering()

                        Dim tmp2 As Integer = timerTotMønster
                        Dim rest As Integer = 0
                        Dim rrr As Integer = 0
                        For Each periode As Periode In PeriodeListe
                            ' Normal time is the employee's total minus the minutes of every
                            ' period. Example: 600 total with 135 in one period leaves 465.
                            tmp2 -= ((periode.SummerTimer * 60) + periode.SummerMinutter)
                        Next

                        ' Normal minutes are split into hours and leftover minutes; 465 gives phel
                        ' 7 and resp 45.
                        Dim phel As Integer = Math.Floor(tmp2 / 60)
                        Dim phel2 As Integer = phel * 60
                        Dim resp As Integer = 0
                        If phel2 < tmp2 Then
                            resp = tmp2 - phel2
                        End If

                        ' Bold "Normaltid" row: a label spanning three columns, then hours,
                        ' minutes and decimal hours. The bottom border separates it from the
                        ' period rows.
                        Dim trNormal As New TableRow
                        trNormal.FontWeight = FontWeights.Bold
                        tbody.Rows.Add(trNormal)

                        Dim tc As New TableCell(New Paragraph(New Run("Normaltid")))

                        tc.Background = Brushes.White
                        tc.ColumnSpan = 3
                        tc.BorderThickness = New Thickness(0, 0, 0, 1)
                        tc.BorderBrush = Brushes.DimGray
                        trNormal.Cells.Add(tc)

                        Dim tc2 As New TableCell(New Paragraph(New Run(phel)))

                        tc2.Background = Brushes.White
                        tc2.BorderThickness = New Thickness(0, 0, 0, 1)
                        tc2.BorderBrush = Brushes.DimGray

                        Dim tcMin As New TableCell(New Paragraph(New Run(resp)))
                        tcMin.Background = Brushes.White
                        tcMin.BorderThickness = New Thickness(0, 0, 0, 1)
                        tcMin.BorderBrush = Brushes.DimGray

                        Dim nt As Decimal = Math.Round(tmp2 / 60, 2)

                        Dim tc8 As New TableCell(New Paragraph(New Run(nt)))
                        tc8.Background = Brushes.White
                        tc8.BorderThickness = New Thickness(0, 0, 0, 1)
                        tc8.BorderBrush = Brushes.DimGray

                        trNormal.Cells.Add(tc2)
                        trNormal.Cells.Add(tcMin)
                        trNormal.Cells.Add(tc8)

                        ' samlet starts at the rounded normal hours, and each period's rounded
                        ' hours are added to it for the sum row.
                        Dim samlet As Decimal = nt
                        Dim samlet2 As Integer = tmp2

                        ' One bold row per period with title, hours, minutes and decimal hours.
                        ' The period is then zeroed so the next employee starts from nothing; this
                        ' must come after the values are written.
                        For Each periode As Periode In PeriodeListe
                            Dim tr20 As New TableRow
                            tr20.FontWeight = FontWeights.Bold
                            tbody.Rows.Add(tr20)

                            Dim tc100 As New TableCell(New Paragraph(New Run(periode.Tittel)))

                            tc100.Background = Brushes.White
                            tc100.ColumnSpan = 3
                            tc100.BorderThickness = New Thickness(0, 0, 0, 1)
                            tc100.BorderBrush = Brushes.DimGray

                            tr20.Cells.Add(tc100)

                            Dim sT As New TableCell(New Paragraph(New Run(periode.SummerTimer)))

                            sT.Background = Brushes.White
                            sT.BorderThickness = New Thickness(0, 0, 0, 1)
                            sT.BorderBrush = Brushes.DimGray

                            Dim sto As New TableCell(New Paragraph(New Run(periode.SummerMinutter)))

                            sto.Background = Brushes.White
                            sto.BorderThickness = New Thickness(0, 0, 0, 1)
                            sto.BorderBrush = Brushes.DimGray

                            Dim tp As Integer = (periode.SummerTimer * 60) + periode.SummerMinutter
                            Dim dp As Decimal = Math.Round(tp / 60, 2)

                            Dim suD As New TableCell(New Paragraph(New Run(dp)))

                            suD.Background = Brushes.White
                            suD.BorderThickness = New Thickness(0, 0, 0, 1)
                            suD.BorderBrush = Brushes.DimGray

                            tr20.Cells.Add(sT)
                            tr20.Cells.Add(sto)
                            tr20.Cells.Add(suD)

                            periode.SummerMinutter = 0
                            periode.SummerTimer = 0

                            samlet += dp
                            samlet2 += periode.SummerMinutter

                        Next

                        ' The sum row's hours and minutes come from the exact minute total, while
                        ' its decimal value is samlet, the sum of rounded parts. The two can
                        ' differ slightly: 100 normal minutes round to 1.67 and 20 period minutes
                        ' to 0.33, giving 2.00 against 2 t. 0 m.
                        Dim hrsDone As Integer = Math.Floor(timerTotMønster / 60)
                        Dim hrsDoneNeg As Integer = hrsDone * 60
                        Dim restMins As Integer = 0
                        If hrsDoneNeg < timerTotMønster Then
                            restMins = timerTotMønster - hrsDoneNeg
                        End If

                        Dim tr4 As New TableRow
                        tr4.FontWeight = FontWeights.Bold
                        tbody.Rows.Add(tr4)

                        Dim t4 As New TableCell(New Paragraph(New Run("Sum")))
                        t4.Background = Brushes.White
                        t4.ColumnSpan = 3
                        t4.BorderThickness = New Thickness(0, 0, 0, 1)
                        t4.BorderBrush = Brushes.DimGray
                        tr4.Cells.Add(t4)

                        Dim t5 As New TableCell(New Paragraph(New Run(hrsDone)))
                        t5.Background = Brushes.White
                        t5.BorderThickness = New Thickness(0, 0, 0, 1)
                        t5.BorderBrush = Brushes.DimGray

                        Dim t6 As New TableCell(New Paragraph(New Run(restMins)))
                        t6.Background = Brushes.White
                        t6.BorderThickness = New Thickness(0, 0, 0, 1)
                        t6.BorderBrush = Brushes.DimGray

                        Dim t7 As New TableCell(New Paragraph(New Run(samlet.ToString)))
                        t7.Background = Brushes.White
                        t7.BorderThickness = New Thickness(0, 0, 0, 1)
                        t7.BorderBrush = Brushes.DimGray

                        tr4.Cells.Add(t5)
                        tr4.Cells.Add(t6)
                        tr4.Cells.Add(t7)

                        Dim mHlo As Integer = Math.Floor(totMønsterTim / 60)
                        Dim mHlo2 As Integer = mHlo * 60
                        Dim mmT As Integer = 0
                        If mHlo2 < totMønsterTim Then
                            mmT = totMønsterTim - mHlo2
                        End If

                        Dim desMøns As Decimal = Math.Round(totMønsterTim / 60, 2)

                        Dim tr5 As New TableRow
                        tr5.FontWeight = FontWeights.Bold
                        tbody.Rows.Add(tr5)

                        Dim t8 As New TableCell(New Paragraph(New Run("Total hobby")))
                        t8.Background = Brushes.Gainsboro
                        t8.ColumnSpan = 3

                        Dim t9 As New TableCell(New Paragraph(New Run(mHlo)))
                        t9.Background = Brushes.Gainsboro
                        Dim t10 As New TableCell(New Paragraph(New Run(mmT)))
                        t10.Background = Brushes.Gainsboro
                        Dim t11 As New TableCell(New Paragraph(New Run(desMøns.ToString)))
                        t11.Background = Brushes.Gainsboro

                        Dim t115 As New TableCell(New Paragraph(New Run("Hobby")))
                        t115.Background = Brushes.Gainsboro

                        Dim uPlo As Integer = Math.Floor(totHobbyTim / 60)
                        Dim uPlo2 As Integer = uPlo * 60
                        Dim umT As Integer = 0
                        If uPlo2 < totHobbyTim Then
                            umT = totHobbyTim - uPlo2
                        End If

                        Dim dUp As Decimal = Math.Round(totHobbyTim / 60, 2)

                        Dim tr6 As New TableRow
                        tr6.FontWeight = FontWeights.Bold
                        tbody.Rows.Add(tr6)

                        Dim t12 As New TableCell(New Paragraph(New Run("Total ute privat")))
                        t12.Background = Brushes.Gainsboro
                        t12.ColumnSpan = 3
                        Dim t13 As New TableCell(New Paragraph(New Run(uPlo)))
                        t13.Background = Brushes.Gainsboro
                        Dim t14 As New TableCell(New Paragraph(New Run(umT)))
                        t14.Background = Brushes.Gainsboro
                        Dim t15 As New TableCell(New Paragraph(New Run(dUp.ToString)))
                        t15.Background = Brushes.Gainsboro

                        Dim t15e As New TableCell(New Paragraph(New Run("Ute privat")))
                        t15e.Background = Brushes.Gainsboro

                        Dim kPlo As Integer = Math.Floor(totUtePTim / 60)
                        Dim kPlo2 As Integer = kPlo * 60
                        Dim kmT As Integer = 0
                        If kPlo2 < totUtePTim Then
                            kmT = totUtePTim - kPlo2
                        End If

                        Dim dkP As Decimal = Math.Round(totUtePTim / 60, 2)

                        Dim tr7 As New TableRow
                        tr7.FontWeight = FontWeights.Bold
                        tbody.Rows.Add(tr7)

                        Dim t16 As New TableCell(New Paragraph(New Run("Total ute jobb")))
                        t16.Background = Brushes.Gainsboro
                        t16.ColumnSpan = 3
                        Dim t17 As New TableCell(New Paragraph(New Run(kPlo)))
                        t17.Background = Brushes.Gainsboro
                        Dim t18 As New TableCell(New Paragraph(New Run(kmT)))
                        t18.Background = Brushes.Gainsboro
                        Dim t19 As New TableCell(New Paragraph(New Run(dkP.ToString)))
                        t19.Background = Brushes.Gainsboro

                        Dim t19e As New TableCell(New Paragraph(New Run("Ute jobb")))
                        t19e.Background = Brushes.Gainsboro

                        ' The employee totals are cleared so the next employee's rows start from
                        ' zero.
                        timerTotMønster = 0
                        totalMinutter = 0
                        totHobbyTim = 0
                        totUtePTim = 0
                        totMønsterTim = 0
                        totMøster = 0
                    End If

                    ' A fresh table for the new employee or the continuation, placed after its
                    ' heading paragraph.
                    Dim table As New Table
                    table.Margin = New Thickness(10, 20, 10, 10)
                    table.BreakPageBefore = False
                    Dim pg As New Paragraph

                    ' Every table after the first gets a page break before its heading, so each
                    ' employee, and each continuation, starts a new printed page. sidenr counts
                    ' these breaks rather than physical pages.
                    If Not forrige = "" Then
                        pg.BreakPageBefore = True
                        sidenr += 1
                    End If

                    'Overskrift
                    pg.Inlines.Add(Connection.Firmanavn.Trim & " - Mønstringsrapport - " & dbFra.ToShortDateString & " til " & dbTil.ToShortDateString & _
                                          "                                       Utskrevet " & DateTime.Now & " Side " & sidenr)
                    pg.TextAlignment = TextAlignment.Left
                    pg.Margin = New Thickness(10, 0, 0, 0)
                    doc.Blocks.Add(pg)

                    doc.Blocks.Add(table)

                    'Kolonner
                    Dim c1 As New TableColumn
                    ' Six columns are declared. The detail header below adds a seventh cell for
                    ' the type, and summary rows span the first three columns.
                    Dim c2 As New TableColumn
                    Dim c3 As New TableColumn
                    Dim c4 As New TableColumn
                    Dim c5 As New TableColumn
                    Dim c6 As New TableColumn

                    table.Columns.Add(c1)
                    table.Columns.Add(c2)
                    table.Columns.Add(c3)
                    table.Columns.Add(c4)
                    table.Columns.Add(c5)
                    table.Columns.Add(c6)

                    ' From here on tbody points to this table's row group. The summary block
                    ' written at the next employee change therefore lands in the previous table
                    ' only because it runs before this reassignment.
                    tbody = New TableRowGroup()
                    table.RowGroups.Add(tbody)

                    Dim tr As New TableRow
                    tr.FontWeight = FontWeights.SemiBold
                    tbody.Rows.Add(tr)
                    ' The employee line spans four columns. Its last two columns hold the personal
                    ' number only when the checkbox is set, and are otherwise empty.
                    Dim t1 As New TableCell(New Paragraph(New Run(ansnr & " " & navn & " Avd: " & avdnavn)))
                    t1.ColumnSpan = 4
                    tr.Cells.Add(t1)
                    Dim rm As Run
                    If chkPersonnr.IsChecked = True Then
                        rm = New Run("Pnr.  " & pnr)
                    Else
                        rm = New Run("")
                    End If
                    Dim t2 As New TableCell(New Paragraph(rm))
                    t2.ColumnSpan = 2

                    tr.Cells.Add(t2)

                    ' Detail mode gets a column header per stamping field. Summary mode gets a
                    ' single "Summering" header over three columns followed by hours, minutes and
                    ' decimal hours.
                    If RbDetalje.IsChecked Then
                        Dim tr0 As New TableRow
                        tr0.FontWeight = FontWeights.SemiBold
                        tbody.Rows.Add(tr0)

                        Dim cell0 As New TableCell
                        Dim cell01 As New TableCell
                        Dim cell02 As New TableCell
                        Dim cell03 As New TableCell
                        Dim cell04 As New TableCell
                        Dim cell05 As New TableCell
                        Dim cell06 As New TableCell

                        cell0.Background = Brushes.Gainsboro
                        cell01.Background = Brushes.Gainsboro
                        cell02.Background = Brushes.Gainsboro
                        cell03.Background = Brushes.Gainsboro
                        cell04.Background = Brushes.Gainsboro
                        cell05.Background = Brushes.Gainsboro

                        cell0.Background = Brushes.Gainsboro
                        cell06.Background = Brushes.Gainsboro

                        cell0.Blocks.Add(New Paragraph(New Run("Mønstret dato")))
                        cell01.Blocks.Add(New Paragraph(New Run("Fra")))
                        cell02.Blocks.Add(New Paragraph(New Run("Til")))
                        cell03.Blocks.Add(New Paragraph(New Run("Timer")))
                        cell04.Blocks.Add(New Paragraph(New Run("Minutter")))
                        cell05.Blocks.Add(New Paragraph(New Run("Time des.")))
                        cell06.Blocks.Add(New Paragraph(New Run("Type")))
                        tr0.Cells.Add(cell0)
                        tr0.Cells.Add(cell01)
                        tr0.Cells.Add(cell02)
                        tr0.Cells.Add(cell03)
                        tr0.Cells.Add(cell04)
                        tr0.Cells.Add(cell05)
                        tr0.Cells.Add(cell06)
                    Else
                        Dim tr0 As New TableRow
                        tr0.FontWeight = FontWeights.SemiBold
                        tbody.Rows.Add(tr0)

                        Dim cell0 As New TableCell
                        Dim cell01 As New TableCell
                        Dim cell02 As New TableCell
                        Dim cell03 As New TableCell

                        cell0.Background = Brushes.Gainsboro
                        cell0.ColumnSpan = 3
                        cell01.Background = Brushes.Gainsboro
                        cell02.Background = Brushes.Gainsboro
                        cell03.Background = Brushes.Gainsboro
                        cell03.ColumnSpan = 1

                        cell0.Background = Brushes.Gainsboro

                        cell0.Blocks.Add(New Paragraph(New Run("Summering")))
                        cell01.Blocks.Add(New Paragraph(New Run("Timer")))
                        cell02.Blocks.Add(New Paragraph(New Run("Minutter")))
                        cell03.Blocks.Add(New Paragraph(New Run("Time des.")))
                        tr0.Cells.Add(cell0)
                        tr0.Cells.Add(cell01)
                        tr0.Cells.Add(cell02)
                        tr0.Cells.Add(cell03)
                    End If

                End If

                Dim totalMinutt2 As Integer = 0
                Dim restmin As Integer = 0


                ' Text-to-Date conversions under the current culture. dato is the check-in instant
                ' that SummerPerioder counts from.
                Dim d As DateTime = inndato
                Dim u As DateTime = utdato
                Dim k As DateTime = innkl
                Dim kt As DateTime = utd
                Dim dato As DateTime = New DateTime(d.Year, d.Month, d.Day, k.Hour, k.Minute, k.Second)
                Dim dto As DateTime = New DateTime(u.Year, u.Month, u.Day, kt.Hour, kt.Minute, kt.Second)

                ' Adds this row's minutes to each period it overlaps. The sums grow across the
                ' employee's rows until the summary block zeroes them.
                SummerPerioder(dato, CInt(minutter))

                Dim stempletMinutter As Integer = CInt(minutter)

                ' The row's minutes are added to the employee total and split for display; 135
                ' minutes give timerHeltall 2 and resminutter 15.
                timerTotMønster += stempletMinutter
                Dim timerHeltall As Integer = Math.Floor(stempletMinutter / 60)
                Dim minutter2 As Integer = timerHeltall * 60
                Dim resminutter As Integer = 0
                If minutter2 < stempletMinutter Then
                    resminutter = stempletMinutter - minutter2
                End If

                Dim timerDesimal As Decimal = Math.Round(CInt(minutter) / 60, 2)


                If RbDetalje.IsChecked Then
                    Dim r1 As New TableRow
                    tbody.Rows.Add(r1)

                    r1.Cells.Add(New TableCell(New Paragraph(New Run(dato.ToShortDateString))))
                    r1.Cells.Add(New TableCell(New Paragraph(New Run(k))))
                    r1.Cells.Add(New TableCell(New Paragraph(New Run(kt))))
                    ' Zero hours or zero minutes are printed as a blank cell rather than "0".
                    If timerHeltall = 0 Then
                        r1.Cells.Add(New TableCell(New Paragraph(New Run(" "))))
                    Else
                        r1.Cells.Add(New TableCell(New Paragraph(New Run(timerHeltall.ToString))))
                    End If
                    If resminutter = 0 Then
                        r1.Cells.Add(New TableCell(New Paragraph(New Run(" "))))
                    Else
                        r1.Cells.Add(New TableCell(New Paragraph(New Run(resminutter.ToString))))
                    End If

                    r1.Cells.Add(New TableCell(New Paragraph(New Run(timerDesimal))))

                    ' Type label for the row. An unknown code adds no cell, leaving the last
                    ' column empty.
                    Dim jbt As String = myReader("jobbtype").ToString.Trim
                    Select Case jbt
                        Case "MØ"
                            r1.Cells.Add(New TableCell(New Paragraph(New Run("Mønstret"))))
                        Case "HO"
                            r1.Cells.Add(New TableCell(New Paragraph(New Run("Hobby"))))
                        Case "MP"
                            r1.Cells.Add(New TableCell(New Paragraph(New Run("Ute - privat"))))
                        Case "MU"
                            r1.Cells.Add(New TableCell(New Paragraph(New Run("Ute - jobb"))))
                    End Select

                End If

                ' Updated after the row is written, so the next iteration can compare and detect
                ' an employee change.
                forrige = ansnr
                forrigeNavn = navn
                ' datoer counts the printed rows in the current table, starting at 1. The 64th row
                ' brings it to 65, which closes the table with a "(fortsetter neste side)" line. The
                ' next row then opens a new table for the same employee.
                If RbDetalje.IsChecked Then datoer += 1

                If datoer = 65 Then
                    smallpage = True
                    datoer = 1
                    Dim trLast As New TableRow
                    tbody.Rows.Add(trLast)

                    Dim tcL As New TableCell(New Paragraph(New Run("(fortsetter neste side)")))
                    tcL.ColumnSpan = 3
                    trLast.Cells.Add(tcL)

                Else
                    ' Cleared on every other row, so only the single row right after the limit
                    ' forces a new table.
                    smallpage = False

                End If

            End While

            ' The last employee's summary cannot be triggered by a change, so it is written here
            ' once any row has been processed. forrige being non-empty also guarantees that tbody
            ' exists.
            If forrige <> "" Then

                Dim tr As New TableRow
                tbody.Rows.Add(tr)

                Dim t1 As New TableCell(New Paragraph(New Run(" ")))
                t1.ColumnSpan = 3
                Dim t2 As New TableCell(New Paragraph(New Run(" ")))
                Dim t3 As New TableCell(New Paragraph(New Run(" ")))
                Dim t4 As New TableCell(New Paragraph(New Run(" ")))
                Dim t5 As New TableCell(New Paragraph(New Run(" ")))

                tr.Cells.Add(t1)
                tr.Cells.Add(t2)
                tr.Cells.Add(t3)
                tr.Cells.Add(t4)
                tr.Cells.Add(t5)

                Dim hrs As Integer = Math.Floor(timerTotMønster / 60)
                Dim hrsneg As Integer = hrs * 60
                Dim mdf As Integer = 0
                If hrsneg < timerTotMønster Then
                    mdf = timerTotMønster - hrsneg
                End If

                Dim desm As Decimal = Math.Round(timerTotMønster / 60, 2)

                Dim tr8 As New TableRow
                tr8.FontWeight = FontWeights.Bold
                tbody.Rows.Add(tr8)
                Dim tc11 As New TableCell(New Paragraph(New Run("Total mønstret")))
                tc11.ColumnSpan = 3
                tc11.Background = Brushes.Gainsboro
                Dim tc111 As New TableCell(New Paragraph(New Run(hrs)))
                tc111.Background = Brushes.Gainsboro
                Dim tc112 As New TableCell(New Paragraph(New Run(mdf)))
                tc112.Background = Brushes.Gainsboro
                Dim tc113 As New TableCell(New Paragraph(New Run(desm.ToString)))
                tc113.Background = Brushes.Gainsboro
                Dim tc114 As New TableCell(New Paragraph(New Run("Mønstret")))
                tc114.Background = Brushes.Gainsboro

                ' Same conversion as in the loop: the accumulated period minutes become hours plus
                ' leftover minutes.
                KalkulerSummering()

                ' Normal minutes are the total minus every period's hours × 60 + minutes, exactly
                ' as in the in-loop summary.
                Dim tmp As Integer = timerTotMønster
                Dim restTimr2 As Integer = 0
                Dim restMin2 As Integer = 0

                For Each periode As Periode In PeriodeListe
                    tmp -= ((periode.SummerTimer * 60) + periode.SummerMinutter)
                Next

                Dim phel As Integer = Math.Floor(tmp / 60)
                Dim phel2 As Integer = phel * 60
                Dim resp As Integer = 0
                If phel2 < tmp Then
                    resp = tmp - phel2
                End If

                'Dette summerer over hele dagen
                Dim tr2 As New TableRow
                tr2.FontWeight = FontWeights.Bold
                tbody.Rows.Add(tr2)

                ' This Normaltid row carries an extra blank fifth cell compared with the in-loop
                ' version.
                Dim tr2c1 As New TableCell(New Paragraph(New Run("Normaltid")))
                tr2c1.Background = Brushes.White
                tr2c1.ColumnSpan = 3
                tr2c1.BorderThickness = New Thickness(0, 0, 0, 1)
                tr2c1.BorderBrush = Brushes.DimGray
                tr2.Cells.Add(tr2c1)

                Dim tr2c2 As New TableCell(New Paragraph(New Run(phel)))
                tr2c2.Background = Brushes.White
                tr2c2.BorderThickness = New Thickness(0, 0, 0, 1)
                tr2c2.BorderBrush = Brushes.DimGray
                Dim tr2c3 As New TableCell(New Paragraph(New Run(resp)))
                tr2c3.Background = Brushes.White
                tr2c3.BorderThickness = New Thickness(0, 0, 0, 1)
                tr2c3.BorderBrush = Brushes.DimGray

                Dim totp As Integer = (restTimr2 * 60) + restMin2

                Dim nt As Decimal = Math.Round(tmp / 60, 2)

                Dim tr2c4 As New TableCell(New Paragraph(New Run(nt)))
                tr2c4.Background = Brushes.White
                tr2c4.BorderThickness = New Thickness(0, 0, 0, 1)
                tr2c4.BorderBrush = Brushes.DimGray

                tr2.Cells.Add(tr2c2)
                tr2.Cells.Add(tr2c3)
                tr2.Cells.Add(tr2c4)

                Dim tr2c5 As New TableCell(New Paragraph(New Run(" ")))
                tr2.Cells.Add(tr2c5)

                ' samlet starts at the rounded normal hours and gains each period's rounded hours
                ' for the final sum row.
                Dim samlet As Decimal = nt
                Dim samlet2 As Integer = tmp

                Dim horsk As TimeSpan
                ' One row per period, after which the period is zeroed. That leaves PeriodeListe
                ' clean even though the next run reloads it through HentPerioder.
                For Each periode As Periode In PeriodeListe
                    Dim tr20 As New TableRow
                    tr20.FontWeight = FontWeights.Bold
                    tbody.Rows.Add(tr20)

                    Dim tr2c100 As New TableCell(New Paragraph(New Run(periode.Tittel)))
                    tr2c100.Background = Brushes.White
                    tr2c100.ColumnSpan = 3
                    tr2c100.BorderThickness = New Thickness(0, 0, 0, 1)
                    tr2c100.BorderBrush = Brushes.DimGray
                    tr20.Cells.Add(tr2c100)

                    Dim tr2c200 As New TableCell(New Paragraph(New Run(periode.SummerTimer)))
                    tr2c200.BorderThickness = New Thickness(0, 0, 0, 1)
                    tr2c200.Background = Brushes.White
                    tr2c200.BorderBrush = Brushes.DimGray
                    Dim tr2c300 As New TableCell(New Paragraph(New Run(periode.SummerMinutter)))
                    tr2c300.BorderThickness = New Thickness(0, 0, 0, 1)
                    tr2c300.Background = Brushes.White
                    tr2c300.BorderBrush = Brushes.DimGray

                    Dim tp As Integer = (periode.SummerTimer * 60) + periode.SummerMinutter

                    Dim dp As Decimal = Math.Round(tp / 60, 2)

                    Dim tr2c400 As New TableCell(New Paragraph(New Run(dp.ToString)))
                    tr2c400.BorderThickness = New Thickness(0, 0, 0, 1)
                    tr2c400.Background = Brushes.White
                    tr2c400.BorderBrush = Brushes.DimGray

                    tr20.Cells.Add(tr2c200)
                    tr20.Cells.Add(tr2c300)
                    tr20.Cells.Add(tr2c400)

                    periode.SummerMinutter = 0
                    periode.SummerTimer = 0

                    samlet += dp
                    samlet2 += periode.SummerMinutter

                Next

                horsk = TimeSpan.FromHours(samlet)

                ' Hours and minutes in the sum row come from the exact minute total; the decimal
                ' value is the sum of the rounded parts in samlet.
                Dim hrsDone As Integer = Math.Floor(timerTotMønster / 60)
                Dim hrsDoneNeg As Integer = hrsDone * 60
                Dim restMins As Integer = 0

                If hrsDoneNeg < timerTotMønster Then
                    restMins = timerTotMønster - hrsDoneNeg
                End If

                'Lag summeringslinje
                Dim trLast As New TableRow
                trLast.FontWeight = FontWeights.Bold
                tbody.Rows.Add(trLast)

                Dim tcL As New TableCell(New Paragraph(New Run("Sum")))
                tcL.Background = Brushes.White
                tcL.ColumnSpan = 3
                tcL.BorderThickness = New Thickness(0, 0, 0, 1)
                tcL.BorderBrush = Brushes.DimGray
                trLast.Cells.Add(tcL)

                Dim tcL2 As New TableCell(New Paragraph(New Run(hrsDone)))
                tcL2.Background = Brushes.White
                tcL2.BorderThickness = New Thickness(0, 0, 0, 1)
                tcL2.BorderBrush = Brushes.DimGray
                Dim tcL3 As New TableCell(New Paragraph(New Run(restMins)))
                tcL3.Background = Brushes.White
                tcL3.BorderThickness = New Thickness(0, 0, 0, 1)
                tcL3.BorderBrush = Brushes.DimGray
                Dim tcL4 As New TableCell(New Paragraph(New Run(samlet.ToString)))
                tcL4.Background = Brushes.White
                tcL4.BorderThickness = New Thickness(0, 0, 0, 1)
                tcL4.BorderBrush = Brushes.DimGray

                trLast.Cells.Add(tcL2)
                trLast.Cells.Add(tcL3)
                trLast.Cells.Add(tcL4)

                Dim hobbyHrs As Integer = Math.Floor(totMønsterTim / 60)
                Dim hobbyHrs2 As Integer = hobbyHrs * 60
                Dim resminHobby As Integer = 0

                If hobbyHrs2 < totMønsterTim Then
                    resminHobby = totMønsterTim - hobbyHrs2
                End If

                Dim deciHob As Decimal = Math.Round(totMønsterTim / 60, 2)

                Dim tr9 As New TableRow
                tr9.FontWeight = FontWeights.Bold
                tbody.Rows.Add(tr9)
                Dim tc12 As New TableCell(New Paragraph(New Run("Total hobby")))
                tc12.ColumnSpan = 3
                tc12.Background = Brushes.Gainsboro
                Dim tc121 As New TableCell(New Paragraph(New Run(hobbyHrs)))
                tc121.Background = Brushes.Gainsboro
                Dim tc122 As New TableCell(New Paragraph(New Run(resminHobby)))
                tc122.Background = Brushes.Gainsboro
                Dim tc123 As New TableCell(New Paragraph(New Run(deciHob)))
                tc123.Background = Brushes.Gainsboro
                Dim tc124 As New TableCell(New Paragraph(New Run("Hobby")))
                tc124.Background = Brushes.Gainsboro

                Dim utepHrs As Integer = Math.Floor(totHobbyTim / 60)
                Dim utepHrs2 As Integer = utepHrs * 60
                Dim resminUtep As Integer = 0

                If utepHrs2 < totHobbyTim Then
                    resminUtep = totHobbyTim - utepHrs2
                End If

                Dim deciUtep As Decimal = Math.Round(totHobbyTim / 60, 2)

                Dim tr10 As New TableRow
                tr10.FontWeight = FontWeights.Bold
                tbody.Rows.Add(tr10)
                Dim tc13 As New TableCell(New Paragraph(New Run("Total ute privat")))
                tc13.Background = Brushes.Gainsboro
                tc13.ColumnSpan = 3
                Dim tc131 As New TableCell(New Paragraph(New Run(utepHrs)))
                tc131.Background = Brushes.Gainsboro
                Dim tc132 As New TableCell(New Paragraph(New Run(resminUtep)))
                tc132.Background = Brushes.Gainsboro
                Dim tc133 As New TableCell(New Paragraph(New Run(deciUtep)))
                tc133.Background = Brushes.Gainsboro
                Dim tc134 As New TableCell(New Paragraph(New Run("Ute privat")))
                tc134.Background = Brushes.Gainsboro

                Dim utejHrs As Integer = Math.Floor(totUtePTim / 60)
                Dim utejHrs2 As Integer = utejHrs * 60
                Dim resminUtejobb As Integer = 0

                If utejHrs2 < totUtePTim Then
                    resminUtejobb = totUtePTim - utejHrs2
                End If

                Dim deciUteJobb As Decimal = Math.Round(totUtePTim / 60, 2)

                Dim tr11 As New TableRow
                tr11.FontWeight = FontWeights.Bold
                tbody.Rows.Add(tr11)
                Dim tc14 As New TableCell(New Paragraph(New Run("Total ute jobb")))
                tc14.Background = Brushes.Gainsboro
                tc14.ColumnSpan = 3
                Dim tc141 As New TableCell(New Paragraph(New Run(utejHrs)))
                tc141.Background = Brushes.Gainsboro
                Dim tc142 As New TableCell(New Paragraph(New Run(resminUtejobb)))
                tc142.Background = Brushes.Gainsboro
                Dim tc143 As New TableCell(New Paragraph(New Run(deciUteJobb)))
                tc143.Background = Brushes.Gainsboro
                Dim tc144 As New TableCell(New Paragraph(New Run("Ute jobb")))
                tc144.Background = Brushes.Gainsboro

                timerTotMønster = 0
                totalMinutter = 0
                totHobbyTim = 0
                totUtePTim = 0
                totMønsterTim = 0
                totMøster = 0
                totMønsterTim = 0
                totMøster = 0


            End If


            ' The reader is closed before the connection. The document is complete and needs no
            ' database access to print.
            myReader.Close()
            myReader = Nothing
        End Using

        Connection.Conn.Close()
        ' Preview opens a PrintPreviewer, shown without waiting for it. Otherwise the document is
        ' paginated and printed under the title "Mønstringsrapport" if the PrintDialog is
        ' confirmed.
        If preview Then
            Dim pp As New PrintPreviewer
            pp.Title = "Mønstringsrapport"
            pp.AddFlowDoc(doc)
            pp.Width = 800
            pp.Height = 680
            pp.WindowStartupLocation = Windows.WindowStartupLocation.CenterScreen
            pp.Show()
        Else

            Dim Printer As New PrintDialog

            If Printer.ShowDialog() = True Then
                Dim paginator As DocumentPaginator = CType(doc, IDocumentPaginatorSource).DocumentPaginator
                paginator.ComputePageCount()

                Printer.PrintDocument(paginator, "Mønstringsrapport")
            End If

        End If

    End Sub

    ''' <summary>
    ''' For each period, counts how many of the stamped minutes, starting at start, fall inside that
    ''' period's daily clock window. The count is added to SummerMinutter. The work is one check per
    ''' minute per period, so a 600-minute stamping with three periods makes 1800 checks. A window
    ''' whose end is before its start, such as 22:00–06:00, has fra_dt after til_dt and so matches
    ''' no minute.
    ''' </summary>
    Private Sub SummerPerioder(start As DateTime, stemplet_minutter As Integer)

        For Each periode As Periode In PeriodeListe
            Dim minutter As Integer = 0
            Dim til As DateTime = start.AddMinutes(stemplet_minutter)
            Dim mønsterTid As DateTime = start
            For i As Integer = 1 To stemplet_minutter
                ' The window is rebuilt from the date of the minute being tested, so a stamping
                ' that crosses midnight is checked against the next day's window. Example: start
                ' 23:30 for 60 minutes with a 00:00–06:00 period counts the 30 minutes after
                ' midnight.
                Dim fra_dt As DateTime = New DateTime(mønsterTid.Year, mønsterTid.Month, mønsterTid.Day, periode.FraTime, periode.FraMinutt, 0)
                Dim til_dt As DateTime = New DateTime(mønsterTid.Year, mønsterTid.Month, mønsterTid.Day, periode.TilTime, periode.TilMinutt, 0)
                ' An end of 00:00 means midnight at the end of that day. An 18:00–00:00 period
                ' therefore covers 18:00–23:59 instead of being empty.
                If til_dt.Hour = 0 And til_dt.Minute = 0 Then
                    til_dt = til_dt.AddDays(1)
                End If
                ' The minute on the period start counts and the one on its end does not. Example:
                ' start 07:00, 60 minutes, period 07:00–08:00 checks 07:00…07:59 and counts 60.
                If mønsterTid >= fra_dt AndAlso mønsterTid < til_dt Then
                    minutter += 1
                End If
                ' Each minute is derived from start rather than incremented, so no drift can build
                ' up over long stampings.
                mønsterTid = start.AddMinutes(i)
            Next
            ' Adds rather than assigns, so sums build up across calls until the caller zeroes
            ' them.
            periode.SummerMinutter += minutter
        Next

    End Sub

    ''' <summary>
    ''' Turns each period's accumulated minutes into whole hours and leftover minutes in place.
    ''' Example: 135 becomes SummerTimer 2 and SummerMinutter 15, and 120 becomes 2 and 0. Calling
    ''' it again before the sums are zeroed sets SummerTimer to 0, because only the leftover minutes
    ''' remain.
    ''' </summary>
    Private Sub KalkulerSummering()
        For Each periode As Periode In PeriodeListe
            Dim minutter As Integer = periode.SummerMinutter
            Dim timer As Integer = Math.Floor(minutter / 60)
            Dim t As Integer = timer * 60
            Dim r As Integer = 0
            If t < minutter Then
                r = minutter - t
            End If

            periode.SummerTimer = timer
            periode.SummerMinutter = r
        Next

    End Sub

    ''' <summary>
    ''' Builds a FixedDocument of ten 600 × 1050 pages, each holding only a "Side n" label, and
    ''' shows it in a docviewer window. The department bounds computed at the start are not used
    ''' afterwards. The preview flag is tested only after the viewer has been shown, so both values
    ''' show it.
    ''' </summary>
    Private Sub PrintMonstringsFd(Optional preview As Boolean = False)
        Dim avdFra As Avdeling = CbAvdelingFra.SelectedItem
        Dim avdTil As Avdeling = CbAvdelingTil.SelectedItem
        Dim va As String = ""
        Dim vt As String = ""

        If avdFra Is Nothing Then
            va = "900"
        End If

        If avdTil Is Nothing Then
            vt = "999"
        End If

        Dim fdoc As New Documents.FixedDocument


        ' Each FixedPage must be wrapped in a PageContent before it can be added to
        ' FixedDocument.Pages.
        For i As Integer = 1 To 10
            Dim fpage As New FixedPage

            fpage.Width = 600
            fpage.Height = 1050

            Dim pagecontent As New PageContent

            Dim l1 As New Label
            l1.Content = "Side " & i.ToString

            fpage.Children.Add(l1)

            pagecontent.Child = fpage

            fdoc.Pages.Add(pagecontent)
        Next

        Dim pp As New docviewer
        pp.DocumentViewer1.Document = fdoc
        pp.Show()

        If preview = True Then
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Runs on load. It sets the date range to the first of the current month through today, loads
    ''' the people registered in departments 900–999 with status other than 'U' into both employee
    ''' combos, and then loads and binds the departments. If the connection fails it sets
    ''' DialogResult to False, which closes the dialog, and the combos stay unfilled.
    ''' </summary>
    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        dpDatoFra.SelectedDate = New DateTime(DateTime.Now.Year, DateTime.Now.Month, 1)
        dpDatoTil.SelectedDate = DateTime.Now

        Try
            Connection.Conn.Open()
        Catch ex As Exception
            MsgBox("Kommunikasjonsfeil oppstod. Prøv igjen litt senere. " & ex.ToString)
            Me.DialogResult = False
            Connection.Conn.Close()
            Return
        End Try

        Dim monstringsLista As New List(Of MonstringsPerson)

        Using myCmd As New iDB2Command

            myCmd.Connection = Connection.Conn
            ' Same self-join as the present report: T1 is the registration row and T2 the row
            ' whose AMANFT points to it. m_nr is T1's number and becomes the employee value stored
            ' in each combo item.
            Dim getMønstring As String = "select T1.akodft,T1.aansft m_nr,T1.aavdft,T1.amanft,T1.amonft,T1.amjtft,T1.apnrft,T1.anvnft,T1.adaift inndato, T1.asklft innkl, T2.aansft a_nr from " & Connection.Lib_Tid & ".DTIA001 T1 " & _
                "inner join " & Connection.Lib_Tid & ".DTIA001 T2 ON T2.AMANFT = T1.AANSFT where T1.aavdft between 900 and 999 and T1.akodft <> 'U' order by m_nr asc"
            myCmd.CommandText = getMønstring
            Dim myReader As iDB2DataReader
            myReader = myCmd.ExecuteReader()

            While myReader.Read()
                Dim mp As New MonstringsPerson
                ' Values are assigned straight from the reader with implicit conversions, so a
                ' DBNull in any of these columns throws.
                mp.Avdeling = myReader("aavdft")
                mp.Navn = myReader("anvnft")
                mp.Nummer = myReader("a_nr")
                mp.Fodselsnummer = myReader("apnrft")
                mp.Status = myReader("akodft")
                mp.InnDato = CType(myReader("inndato"), DateTime).ToShortDateString
                mp.InnKl = CType(myReader("innkl"), DateTime).ToShortTimeString
                mp.MonstreAnsattnr = myReader("m_nr")
                mp.MonstreOrdrenr = myReader("amonft")
                mp.MonstreJobbtype = myReader("amjtft")
                monstringsLista.Add(mp)
            End While
            myReader.Close()
            myReader = Nothing
        End Using

        Connection.Conn.Close()

        Dim tomlabel As New Label
        tomlabel.Content = "Velg"
        ' The "n" tag is what both report methods recognise as "no employee chosen". Selecting the
        ' placeholder first makes that the default.
        tomlabel.Tag = "n"
        cbFraAns.Items.Add(tomlabel)
        cbFraAns.SelectedItem = tomlabel

        Dim tomlabel2 As New Label
        tomlabel2.Content = "Velg"
        tomlabel2.Tag = "n"
        cbTilAns.Items.Add(tomlabel2)
        cbTilAns.SelectedItem = tomlabel2

        For Each person As MonstringsPerson In monstringsLista
            Dim l1 As New Label
            ' The "_" prefix is needed because a WPF element Name must start with a letter or
            ' underscore, and the number starts with a digit.
            l1.Name = "_" & person.Nummer
            l1.Content = "[" & person.MonstreAnsattnr & "] " & person.Navn
            ' The Tag carries the employee number that the reports bind as the from/to employee
            ' parameters.
            l1.Tag = person.MonstreAnsattnr
            cbFraAns.Items.Add(l1)

            ' A second Label is built for the other combo because one WPF element cannot sit in
            ' two item lists at once.
            Dim l2 As New Label
            l2.Name = "_" & person.Nummer
            l2.Content = "[" & person.MonstreAnsattnr & "] " & person.Navn
            l2.Tag = person.MonstreAnsattnr
            cbTilAns.Items.Add(l2)

        Next
        ' Called after the connection has been closed, since HentAvdelinger opens and closes it
        ' itself.
        HentAvdelinger()

        ' All four department combos share AvdelingerListe and show each Avdeling's DisplayMember
        ' property. Their SelectedItem is therefore an Avdeling or Nothing.
        CbAvdelingFra.DisplayMemberPath = "DisplayMember"
        CbAvdelingFra.ItemsSource = AvdelingerListe

        CbAvdelingTil.DisplayMemberPath = "DisplayMember"
        CbAvdelingTil.ItemsSource = AvdelingerListe

        CbTilstedeAvdFra.DisplayMemberPath = "DisplayMember"
        CbTilstedeAvdFra.ItemsSource = AvdelingerListe

        CbTilstedeAvdTil.DisplayMemberPath = "DisplayMember"
        CbTilstedeAvdTil.ItemsSource = AvdelingerListe

    End Sub

    ''' <summary>
    ''' Opens the FixedDocument viewer. This handler carries no Handles clause, unlike the others in
    ''' the class.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As RoutedEventArgs)
        PrintMonstringsFd()
    End Sub

    ''' <summary>
    ''' Prints the present report directly, through the PrintDialog.
    ''' </summary>
    Private Sub Button2_Click_1(sender As Object, e As RoutedEventArgs) Handles Button2.Click
        PrintTilstedeRapport()
    End Sub

    ''' <summary>
    ''' Shows the present report in the previewer instead of printing it.
    ''' </summary>
    Private Sub Button3_Click(sender As Object, e As RoutedEventArgs) Handles Button3.Click
        PrintTilstedeRapport(True)
    End Sub

    ''' <summary>
    ''' Asks for a .csv target, runs the export, and on success hands the saved path to
    ''' Process.Start so the file is opened.
    ''' </summary>
    Private Sub Button4_Click(sender As Object, e As RoutedEventArgs) Handles Button4.Click

        Dim dlg = New Microsoft.Win32.SaveFileDialog
        dlg.DefaultExt = "csv"
        dlg.Filter = "CSV-filer|*.csv"

        ' ShowDialog returns a nullable Boolean. Only an explicit True, from the user confirming a
        ' file name, continues to the export.
        Dim result? As Boolean = dlg.ShowDialog()

        If result = True Then
            If EksporterTilCsv(dlg.FileName) Then
                System.Diagnostics.Process.Start(dlg.FileName)
            End If
        End If

    End Sub


End Class
