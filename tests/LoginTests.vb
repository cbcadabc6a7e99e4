Imports IBM.Data.DB2.iSeries
Imports Xunit

''' <summary>
''' The start's login path: MainWindow opens the saved login through ConnStr, and on success
''' GetInfo reads the company name. The login is the one stubs/start-server.sh makes.
''' </summary>
Public Class LoginTests

    Private Shared ReadOnly Property RiktigPassord As String
        Get
            ' An environment variable overrides the default login password.
            Return If(Environment.GetEnvironmentVariable("TALNELIA_PASSWORD"), "tidreg")
        End Get
    End Property

    ''' <summary>
    ''' ConnStr reads these settings, so they must be written before ConnStr is taken.
    ''' </summary>
    Private Shared Sub LagreLogin(passord As String)
        My.Settings.Login_Server = "localhost"
        My.Settings.Login_Bruker = If(Environment.GetEnvironmentVariable("TALNELIA_USER"), "tidreg")
        My.Settings.Login_Passord = passord
    End Sub

    <Fact>
    Public Sub SavedLoginOpensAndGetInfoReadsTheCompanyName()
        LagreLogin(RiktigPassord)
        ' A random suffix makes the name new on each run, so a value left by an earlier run cannot
        ' pass the check.
        Dim navn As String = "Firma " & Guid.NewGuid().ToString("N").Substring(0, 8)
        Conn.ConnectionString = ConnStr
        Conn.Open()
        Using cmd As New iDB2Command
            cmd.Connection = Conn
            ' The quoted '01' passes through unchanged while the ? binds navn; exactly one such
            ' row must exist for the count to be 1.
            cmd.CommandText = "update " & Lib_Tid & ".DTIX001 set xtxtft = ? where xtypft = '01'"
            cmd.Parameters.AddWithValue("xtxtft", navn)
            Assert.Equal(1, cmd.ExecuteNonQuery())
        End Using
        ' Closed before GetInfo, which opens the same shared connection itself.
        Conn.Close()

        GetInfo()

        Assert.Equal(navn, Firmanavn)
        Assert.Equal(ConnectionState.Closed, Conn.State)
    End Sub

    <Fact>
    Public Sub WrongSavedPasswordFailsToOpenAndGetInfoKeepsTheName()
        LagreLogin(RiktigPassord & "-feil")
        Conn.ConnectionString = ConnStr
        ' A sentinel value that GetInfo must leave untouched.
        Firmanavn = "uendret"

        Assert.ThrowsAny(Of Exception)(Sub() Conn.Open())
        Conn.Close()
        ' GetInfo's own Open fails too, so it exits before touching Firmanavn.
        GetInfo()

        Assert.Equal("uendret", Firmanavn)
    End Sub
End Class
