' WPF dialog window that runs a stored procedure on IBM i through Connection.Conn to stamp out,
' and closes with DialogResult True only when the result is "00". KollektivStempling opens the
' connection, fills five in/out parameters, executes the call and reads the result code back from
' kode. btnUt_Click turns that code into a message or closes the dialog, and Button1 closes it
' with False.
Imports System.Windows
Imports IBM.Data.DB2.iSeries

''' <summary>
''' Interaction logic for Kollektiv.xaml
''' </summary>
Partial Public Class Kollektiv
    Inherits Window

    Private Sub Button1_Click(sender As Object, e As RoutedEventArgs)
        Me.DialogResult = True
    End Sub


    Private Sub btnUt_Click(sender As Object, e As RoutedEventArgs) Handles btnUt.Click

        Dim svar As String

        svar = KollektivStempling("ut")

        ' Codes "e" and "99" are produced by KollektivStempling itself. Any other code except "00"
        ' leaves the dialog open with no message.
        If svar = "e" Then
            MsgBox("Kommunikasjonsfeil oppstod. Prøv igjen litt senere.")
        End If
        If svar = "99" Then
            MsgBox("Feil i stemplingsprosedyre oppstod. Prøv igjen litt senere.")
        End If

        If svar = "00" Then
            Me.DialogResult = True
        End If

    End Sub

    ''' <summary>
    ''' Returns "e" when the connection will not open, "99" when the call fails, otherwise the
    ''' result code the procedure writes into kode.
    ''' </summary>
    Private Function KollektivStempling(ByVal innEllerUt As String) As String

        ' If Open fails, the function returns "e" before any command is built, so the Close call
        ' at the end is not reached.
        Try
            Connection.Conn.Open()

        Catch ex As Exception
            KollektivStempling = "e"
            Exit Function
        End Try


        Dim retur As String
        retur = ""

        Using kollektivCmd = New iDB2Command()
            kollektivCmd.CommandText = "call dP_Autos.dtp285cl(?,?,?,?,?)"
            kollektivCmd.Connection = Connection.Conn

            Dim fraMek = New iDB2Parameter("framek", iDB2DbType.iDB2Char)
            fraMek.Direction = ParameterDirection.InputOutput
            fraMek.Value = ""

            Dim tilMek = New iDB2Parameter("tilmek", iDB2DbType.iDB2Char)
            tilMek.Direction = ParameterDirection.InputOutput
            tilMek.Value = ""


            Dim fraAvd = New iDB2Parameter("fraavd", iDB2DbType.iDB2Integer)
            fraAvd.Direction = ParameterDirection.InputOutput
            fraAvd.Value = "900"


            Dim tilAvd = New iDB2Parameter("tilavd", iDB2DbType.iDB2Integer)
            tilAvd.Direction = ParameterDirection.InputOutput
            tilAvd.Value = "999"

            Dim kode = New iDB2Parameter("kode", iDB2DbType.iDB2Char)
            kode.Direction = ParameterDirection.InputOutput

            ' Any value other than "inn", including the "ut" that btnUt_Click passes, sends code
            ' 26. Only "inn" sends 25.
            If innEllerUt = "inn" Then
                kode.Value = "25"
            Else
                kode.Value = "26"
            End If

            With kollektivCmd.Parameters
                .Add(fraMek)
                .Add(tilMek)
                .Add(fraAvd)
                .Add(tilAvd)
                .Add(kode)
            End With


            Try
                kollektivCmd.ExecuteNonQuery()
                ' The procedure overwrites the in/out kode parameter, so its returned value,
                ' trimmed of padding, becomes the function's result.
                retur = kode.Value.ToString.Trim
            Catch ex As Exception
                retur = "99"
            End Try

        End Using

        ' This Close also runs after a failed call, because that exception is caught inside the
        ' Using block.
        Connection.Conn.Close()

        Return retur

    End Function

    Private Sub Button1_Click_1(sender As Object, e As RoutedEventArgs) Handles Button1.Click
        Me.DialogResult = False
    End Sub
End Class
