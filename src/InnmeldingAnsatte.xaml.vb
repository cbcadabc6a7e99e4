' WPF page that raises TilMeny when Button1 is clicked, leaving the response to any subscriber.
Imports System.Windows
Imports System.Windows.Controls

''' <summary>
''' Interaction logic for InnmeldingAnsatte.xaml
''' </summary>
Partial Public Class InnmeldingAnsatte
    Inherits Page

    Public Event TilMeny()

    Private Sub Button1_Click(sender As Object, e As RoutedEventArgs) Handles Button1.Click
        RaiseEvent TilMeny()
    End Sub
End Class
