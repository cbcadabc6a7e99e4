' Stand-in for IBM's iSeries provider: parameters. See iDB2Connection.vb.
Imports System.Data

Public Enum iDB2DbType
    iDB2Char
    iDB2VarChar
    iDB2Integer
    iDB2Date
End Enum

''' <summary>
''' The type is not kept: every value goes to the server as untyped text.
''' </summary>
Public Class iDB2Parameter
    Public ReadOnly ParameterName As String
    Public Property Direction As ParameterDirection = ParameterDirection.Input
    Public Property Value As Object

    Public Sub New(name As String, type As iDB2DbType)
        ParameterName = name
    End Sub
End Class

Public Class iDB2ParameterCollection
    Inherits System.Collections.ObjectModel.Collection(Of iDB2Parameter)

    Public Overloads Function Add(name As String, type As iDB2DbType) As iDB2Parameter
        Dim p As New iDB2Parameter(name, type)
        Add(p)
        Return p
    End Function

    Public Function AddWithValue(name As String, value As Object) As iDB2Parameter
        Dim p As iDB2Parameter = Add(name, iDB2DbType.iDB2VarChar)
        p.Value = value
        Return p
    End Function
End Class
