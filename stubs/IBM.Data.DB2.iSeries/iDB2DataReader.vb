' Stand-in for IBM's iSeries provider: the data reader. See iDB2Connection.vb.
Imports Npgsql

Public Class iDB2DataReader
    Private ReadOnly _inner As NpgsqlDataReader

    Friend Sub New(inner As NpgsqlDataReader)
        _inner = inner
    End Sub

    Public Function Read() As Boolean
        Return _inner.Read()
    End Function

    ''' <summary>
    ''' DBNull for a null; a TIME value comes back as a DateTime on the first day, as the forms
    ''' convert it to Date.
    ''' </summary>
    Default Public ReadOnly Property Item(name As String) As Object
        Get
            Return iDB2Command.FraServer(_inner.GetValue(_inner.GetOrdinal(name)))
        End Get
    End Property

    Public Sub Close()
        _inner.Close()
    End Sub
End Class
