Imports System.Windows.Controls
''' <summary>
''' Code-behind for Person.xaml, which declares its named labels and buttons.
''' </summary>
Public Class Person

    Public Sub AddPerson(ByVal mp As MonstringsPerson)

    End Sub
End Class
