Imports System.Windows.Controls
''' <summary>
''' Code-behind for Person.xaml, which declares its named labels and buttons.
''' </summary>
Public Class Person

    Private _mp As MonstringsPerson

    ''' <summary>
    ''' Raised by the Inn and Ut buttons with this control's person, "inn" or "ut".
    ''' </summary>
    Public Event Stempling(ByVal mp As MonstringsPerson, ByVal innEllerUt As String)

    Public Sub AddPerson(ByVal mp As MonstringsPerson)
        _mp = mp
        NavnLbl.Content = mp.Navn.Trim
        StatusLbl.Content = mp.Status.Trim
    End Sub

    Private Sub btnInn_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles btnInn.Click
        RaiseEvent Stempling(_mp, "inn")
    End Sub

    Private Sub btnUt_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles btnUt.Click
        RaiseEvent Stempling(_mp, "ut")
    End Sub
End Class
