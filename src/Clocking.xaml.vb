Imports IBM.Data.DB2.iSeries

''' <summary>
''' The muster page: one Person control for each muster person, read again each time the page is
''' shown and after every change.
''' </summary>
Partial Public Class Clocking
    Inherits Page

    ''' <summary>
    ''' Raised by the menu button with no arguments; the page does no navigation itself and leaves
    ''' the response to whoever handles the event.
    ''' </summary>
    Public Event TilMeny()
    ''' <summary>
    ''' Raised by the download button, likewise with no arguments.
    ''' </summary>
    Public Event DoUpdate()

    Private Sub Page_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' The list is read afresh on every Loaded, so returning to the page shows the current
        ' state.
        HentPersoner()
    End Sub

    ''' <summary>
    ''' The persons query of PrintRapport.Window_Loaded, with the current job type as the status.
    ''' </summary>
    Private Sub HentPersoner()
        ' Clearing before the connection opens means a failed open leaves an empty list rather
        ' than stale or doubled rows.
        spPersoner.Children.Clear()
        Try
            Connection.Conn.Open()
        Catch ex As Exception
            MsgBox("Kommunikasjonsfeil oppstod. Prøv igjen litt senere.")
            Return
        End Try

        Using myCmd As New iDB2Command
            myCmd.Connection = Connection.Conn
            ' Rows in departments 900 to 999 inclusive whose code is not 'U' are joined to each
            ' row whose amanft equals their number; a row with no match drops out, one with two
            ' matches appears twice, and a_nr is the matched row's number.
            myCmd.CommandText = "select T1.akodft,T1.aansft m_nr,T1.aavdft,T1.amanft,T1.amonft,T1.amjtft,T1.apnrft,T1.anvnft,T1.adaift inndato, T1.asklft innkl, T2.aansft a_nr, T1.ajtpft jt from " & Connection.Lib_Tid & ".DTIA001 T1 " & _
                "inner join " & Connection.Lib_Tid & ".DTIA001 T2 ON T2.AMANFT = T1.AANSFT where T1.aavdft between 900 and 999 and T1.akodft <> 'U' order by m_nr asc"
            Dim myReader As iDB2DataReader = myCmd.ExecuteReader()
            While myReader.Read()
                ' Dates and times become short display strings here, so they follow the machine's
                ' culture.
                Dim mp As New MonstringsPerson With {
                    .Avdeling = myReader("aavdft"), .Navn = myReader("anvnft"), .Nummer = myReader("a_nr"),
                    .Fodselsnummer = myReader("apnrft"), .Status = myReader("jt"),
                    .InnDato = CType(myReader("inndato"), DateTime).ToShortDateString,
                    .InnKl = CType(myReader("innkl"), DateTime).ToShortTimeString,
                    .MonstreAnsattnr = myReader("m_nr"), .MonstreOrdrenr = myReader("amonft"),
                    .MonstreJobbtype = myReader("amjtft")}
                mp.MpGuiElement = New Person
                mp.MpGuiElement.AddPerson(mp)
                AddHandler mp.MpGuiElement.Stempling, AddressOf Stempling
                ' The lambda captures this iteration's mp, so a double click opens the editor for
                ' the person shown in that control.
                AddHandler mp.MpGuiElement.MouseDoubleClick, Sub() RedigerPerson(mp)
                spPersoner.Children.Add(mp.MpGuiElement)
            End While
            myReader.Close()
        End Using
        ' The shared connection must be closed here, because Stempling and the next reload each
        ' open it again.
        Connection.Conn.Close()
    End Sub

    ''' <summary>
    ''' Clocks one person in or out through the program Kollektiv calls, with the number and
    ''' department ranges both narrowed to that person's own.
    ''' </summary>
    Private Sub Stempling(mp As MonstringsPerson, innEllerUt As String)
        Try
            Connection.Conn.Open()
        Catch ex As Exception
            MsgBox("Kommunikasjonsfeil oppstod. Prøv igjen litt senere.")
            Return
        End Try

        Dim svar As String
        Using myCmd As New iDB2Command
            myCmd.CommandText = "call dP_Autos.dtp285cl(?,?,?,?,?)"
            myCmd.Connection = Connection.Conn
            Dim navn() As String = {"framek", "tilmek", "fraavd", "tilavd", "kode"}
            ' Both range ends get the same number and department, so only this person is clocked;
            ' any innEllerUt other than "inn" sends 26.
            Dim verdier() As String = {mp.MonstreAnsattnr, mp.MonstreAnsattnr, mp.Avdeling, mp.Avdeling, If(innEllerUt = "inn", "25", "26")}
            Dim kode As iDB2Parameter = Nothing
            For i As Integer = 0 To 4
                kode = New iDB2Parameter(navn(i), iDB2DbType.iDB2Integer)
                ' All five are InputOutput, so the returned row is copied back into each of them
                ' in order.
                kode.Direction = ParameterDirection.InputOutput
                kode.Value = verdier(i)
                myCmd.Parameters.Add(kode)
            Next
            Try
                myCmd.ExecuteNonQuery()
                ' The last parameter, kode, comes back holding the result code.
                svar = kode.Value.ToString.Trim
            Catch ex As Exception
                ' A thrown call and a procedure that itself returns 99 look the same below and
                ' show one message.
                svar = "99"
            End Try
        End Using
        ' Closed before HentPersoner, which opens the same shared connection.
        Connection.Conn.Close()

        If svar = "99" Then
            MsgBox("Feil i stemplingsprosedyre oppstod. Prøv igjen litt senere.")
        End If
        ' Reloads after a failed stamp too, so the list is reread from the database either way.
        HentPersoner()
    End Sub

    Private Sub RedigerPerson(mp As MonstringsPerson)
        Dim rediger As New RedigerPerson
        rediger.Owner = Window.GetWindow(Me)
        rediger.MonstringsPerson = mp
        ' Only a True result reloads; a cancelled or closed dialog leaves the list as it is.
        If rediger.ShowDialog = True Then
            HentPersoner()
        End If
    End Sub

    Private Sub btnKollektiv_Click(sender As Object, e As RoutedEventArgs) Handles btnKollektiv.Click
        Dim kollektiv As New Kollektiv
        kollektiv.Owner = Window.GetWindow(Me)
        If kollektiv.ShowDialog = True Then
            HentPersoner()
        End If
    End Sub

    Private Sub btnTilMeny_Click(sender As Object, e As RoutedEventArgs) Handles btnTilMeny.Click
        RaiseEvent TilMeny()
    End Sub

    Private Sub btnLastnedOppdatering_Click(sender As Object, e As RoutedEventArgs) Handles btnLastnedOppdatering.Click
        RaiseEvent DoUpdate()
    End Sub
End Class
