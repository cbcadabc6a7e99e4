' Stand-in for IBM's iSeries provider: commands. See iDB2Connection.vb.
Imports System.Data
Imports System.Globalization
Imports System.Text
Imports Npgsql
Imports NpgsqlTypes

''' <summary>
''' The SQL passes through as written. A ? marker binds the parameters by position and an @name
''' marker by name. Values go as untyped text, so the server gives each the type of the column or
''' argument it meets. A CALL's INOUT values come back as one row and are written back into the
''' InputOutput parameters in order.
''' </summary>
Public Class iDB2Command
    Implements IDisposable

    Public Property CommandText As String = ""
    Public Property Connection As iDB2Connection
    Public ReadOnly Property Parameters As New iDB2ParameterCollection
    Private _inner As NpgsqlCommand

    Public Function ExecuteNonQuery() As Integer
        If Not CommandText.TrimStart().StartsWith("call ", StringComparison.OrdinalIgnoreCase) Then
            Return Lag().ExecuteNonQuery()
        End If
        Using reader = Lag().ExecuteReader()
            If reader.Read() Then
                Dim i As Integer = 0
                For Each p In Parameters
                    If p.Direction = ParameterDirection.InputOutput OrElse p.Direction = ParameterDirection.Output Then
                        p.Value = FraServer(reader.GetValue(i))
                        i += 1
                    End If
                Next
            End If
        End Using
        Return -1
    End Function

    Public Function ExecuteReader() As iDB2DataReader
        Return New iDB2DataReader(Lag().ExecuteReader())
    End Function

    ''' <summary>
    ''' Turns the markers outside quoted text into $1, $2 ... and binds the values to them.
    ''' </summary>
    Private Function Lag() As NpgsqlCommand
        Dim sql As New StringBuilder
        Dim bundet As New List(Of iDB2Parameter)
        Dim i As Integer = 0
        Do While i < CommandText.Length
            Dim c As Char = CommandText(i)
            Dim slutt As Integer = i + 1
            If c = "'"c Then
                slutt = CommandText.IndexOf("'"c, i + 1) + 1
                If slutt = 0 Then slutt = CommandText.Length
                sql.Append(CommandText, i, slutt - i)
            ElseIf c = "?"c Then
                bundet.Add(Parameters(bundet.Count))
                sql.Append("$"c).Append(bundet.Count)
            ElseIf c = "@"c Then
                Do While slutt < CommandText.Length AndAlso (Char.IsLetterOrDigit(CommandText(slutt)) OrElse CommandText(slutt) = "_"c)
                    slutt += 1
                Loop
                Dim navn As String = CommandText.Substring(i + 1, slutt - i - 1)
                bundet.Add(Parameters.First(Function(p) p.ParameterName.TrimStart("@"c).Equals(navn, StringComparison.OrdinalIgnoreCase)))
                sql.Append("$"c).Append(bundet.Count)
            Else
                sql.Append(c)
            End If
            i = slutt
        Loop

        _inner?.Dispose()
        _inner = New NpgsqlCommand(sql.ToString(), Connection.Inner)
        For Each p In bundet
            _inner.Parameters.Add(New NpgsqlParameter With {.NpgsqlDbType = NpgsqlDbType.Unknown, .Value = TilServer(p.Value)})
        Next
        Return _inner
    End Function

    Private Shared Function TilServer(value As Object) As Object
        If value Is Nothing OrElse TypeOf value Is DBNull Then Return DBNull.Value
        If TypeOf value Is Date Then Return CDate(value).ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
        Return Convert.ToString(value, CultureInfo.InvariantCulture)
    End Function

    Friend Shared Function FraServer(value As Object) As Object
        If TypeOf value Is TimeSpan Then Return Date.MinValue.Add(CType(value, TimeSpan))
        Return value
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        _inner?.Dispose()
    End Sub
End Class
