Imports System.ComponentModel
Imports System.Net

''' <summary>
''' Downloads the newest installer and starts it, as the Oppdater button on the Settings page does.
''' A failed download shows a message and closes the window.
''' </summary>
Public Class DownloadUpdate
    Inherits Window

    Private WithEvents Client As New WebClient

    Public Sub New()
        Me.Title = "Oppdatering"
        Me.Width = 340
        Me.Height = 110
        Me.WindowStartupLocation = WindowStartupLocation.CenterScreen
        Me.Content = New Label With {.Content = "Laster ned ny versjon ...", .Margin = New Thickness(12)}
    End Sub

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        IO.Directory.CreateDirectory("C:\LordeVanSharedFiles\Update")
        Client.DownloadFileAsync(New Uri("http://downloads.example/tidreg/Talnelia.msi"), "C:\LordeVanSharedFiles\Update\TalneLia.msi")
    End Sub

    Private Sub Client_DownloadFileCompleted(sender As Object, e As AsyncCompletedEventArgs) Handles Client.DownloadFileCompleted
        Client.Dispose()
        If e.Error IsNot Nothing Then
            MsgBox("Nedlasting av ny versjon feilet. Prøv igjen litt senere.", MsgBoxStyle.Exclamation, "Feil")
            Me.Close()
            Exit Sub
        End If

        MsgBox("Trykk OK for å starte installasjon av ny versjon. Etter installasjonen er ferdig må programmet startes på nytt.")
        Process.Start("C:\LordeVanSharedFiles\Update\TalneLia.msi")
        End
    End Sub
End Class
