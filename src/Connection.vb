Imports IBM.Data.DB2.iSeries

''' <summary>
''' The one shared connection that every form opens and closes, and what is read after login.
''' </summary>
Public Module Connection

    Public Conn As New iDB2Connection

    ''' <summary>
    ''' The library that holds the time tables. The programs are in dP_Autos.
    ''' </summary>
    Public Const Lib_Tid As String = "dF_Autos"

    Public Firmanavn As String = ""

    ''' <summary>
    ''' Set by the background version check in MainWindow.
    ''' </summary>
    Public OppdateringFinnes As Boolean = False

    ''' <summary>
    ''' The saved login, in the same form as the login page builds it.
    ''' </summary>
    Public ReadOnly Property ConnStr As String
        Get
            Return "DataSource=" & My.Settings.Login_Server & ";UserID=" & My.Settings.Login_Bruker & ";Password=" & My.Settings.Login_Passord & ";DataCompression=True;CheckConnectionOnOpen=false;EnablePreFetch=false;"
        End Get
    End Property

    ''' <summary>
    ''' Reads the company name, the code row of type '01'. On a connection failure it stays as it was.
    ''' </summary>
    Public Sub GetInfo()
        Try
            Conn.Open()
        Catch ex As Exception
            Exit Sub
        End Try

        Using cmd As New iDB2Command
            cmd.Connection = Conn
            cmd.CommandText = "select xtxtft from " & Lib_Tid & ".DTIX001 where xtypft = ?"
            cmd.Parameters.AddWithValue("xtypft", "01")
            Dim dr As iDB2DataReader = cmd.ExecuteReader()
            If dr.Read() Then
                Firmanavn = dr("xtxtft").ToString().Trim()
            End If
            dr.Close()
        End Using
        Conn.Close()
    End Sub
End Module
