Imports System.Windows

''' <summary>
''' Interaction logic for Instillinger.xaml
''' </summary>
Partial Public Class Instillinger


    ''' <summary>
    ''' Raised by Button2; the host decides what cancelling does.
    ''' </summary>
    Public Event Cancel()

    Private Sub Button2_Click(sender As Object, e As RoutedEventArgs) Handles Button2.Click

        RaiseEvent Cancel()

    End Sub
End Class
