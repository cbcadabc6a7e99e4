''' <summary>
''' The menu shown after login. MainWindow answers the events by switching its content.
''' </summary>
Partial Public Class StartPage
    Inherits Page

    ''' <summary>
    ''' These four carry no data; the page only reports the click and leaves navigation to the
    ''' handler.
    ''' </summary>
    Public Event MonstringClicked()
    Public Event AnsatteClicked()
    Public Event SettingsClicked()
    Public Event DoUpdate()

    Private Sub btnMonstring_Click(sender As Object, e As RoutedEventArgs) Handles btnMonstring.Click
        RaiseEvent MonstringClicked()
    End Sub

    Private Sub btnAnsatte_Click(sender As Object, e As RoutedEventArgs) Handles btnAnsatte.Click
        RaiseEvent AnsatteClicked()
    End Sub

    Private Sub btnRapporter_Click(sender As Object, e As RoutedEventArgs) Handles btnRapporter.Click
        ' Reports and Mer open as modal dialogs owned by the hosting window, and their result is
        ' ignored.
        Dim rapport As New PrintRapport
        rapport.Owner = Window.GetWindow(Me)
        rapport.ShowDialog()
    End Sub

    Private Sub btnMer_Click(sender As Object, e As RoutedEventArgs) Handles btnMer.Click
        Dim mer As New Mer
        mer.Owner = Window.GetWindow(Me)
        mer.ShowDialog()
    End Sub

    ''' <summary>
    ''' Settings, like the first two buttons, goes through an event rather than opening anything
    ''' here.
    ''' </summary>
    Private Sub btnInnstillinger_Click(sender As Object, e As RoutedEventArgs) Handles btnInnstillinger.Click
        RaiseEvent SettingsClicked()
    End Sub

    Private Sub btnLastnedOppdatering_Click(sender As Object, e As RoutedEventArgs) Handles btnLastnedOppdatering.Click
        RaiseEvent DoUpdate()
    End Sub
End Class
