' Stand-in for IBM's iSeries provider (IBM.Data.DB2.iSeries), which no registry serves. It hands
' on to Npgsql and the PostgreSQL stand-in server in stubs/. Only the members the program calls.
Imports System.Data
Imports System.Data.Common
Imports Npgsql

''' <summary>
''' DataSource is the server's host, UserID and Password the login; the other keys are ignored.
''' </summary>
Public Class iDB2Connection
    Implements IDisposable

    Private _connectionString As String = ""
    Friend ReadOnly Inner As New NpgsqlConnection

    Public Property ConnectionString As String
        Get
            Return _connectionString
        End Get
        Set(value As String)
            _connectionString = value
            Dim keys As New DbConnectionStringBuilder With {.ConnectionString = value}
            Dim pg As New NpgsqlConnectionStringBuilder
            If keys.ContainsKey("DataSource") Then pg.Host = CStr(keys("DataSource"))
            If keys.ContainsKey("UserID") Then pg.Username = CStr(keys("UserID"))
            If keys.ContainsKey("Password") Then pg.Password = CStr(keys("Password"))
            Inner.ConnectionString = pg.ConnectionString
        End Set
    End Property

    Public ReadOnly Property State As ConnectionState
        Get
            Return Inner.State
        End Get
    End Property

    Public Sub Open()
        Inner.Open()
    End Sub

    Public Sub Close()
        Inner.Close()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Inner.Dispose()
    End Sub
End Class
