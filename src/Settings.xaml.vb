Imports System.IO
Imports System.Net

Class Settings

    ''' <summary>
    ''' Raised by both btnTilMeny and Button2 clicks; this page does no navigation itself, and
    ''' whoever subscribes decides what happens.
    ''' </summary>
    Public Event TilMeny()
    Public Event LoginChanged()

    Private Sub btnTilMeny_Click(sender As Object, e As RoutedEventArgs) Handles btnTilMeny.Click
        RaiseEvent TilMeny()
    End Sub

    ''' <summary>
    ''' Saves the trimmed server and user name, and clears the stored password before raising
    ''' LoginChanged.
    ''' </summary>
    Private Sub btnEndreLogin_Click(sender As Object, e As RoutedEventArgs) Handles btnEndreLogin.Click
        My.Settings.Login_Server = tbServer.Text.Trim
        My.Settings.Login_Bruker = tbBruker.Text.Trim
        My.Settings.Login_Passord = ""

        RaiseEvent LoginChanged()
    End Sub

    ''' <summary>
    ''' Shared handler for both text boxes: the change button is enabled only when both trimmed
    ''' values are non-empty, so a server of "  " keeps it disabled.
    ''' </summary>
    Private Sub tbServer_TextChanged(sender As Object, e As TextChangedEventArgs) Handles tbServer.TextChanged, tbBruker.TextChanged
        If tbBruker.Text.Trim <> "" AndAlso tbServer.Text.Trim <> "" Then
            btnEndreLogin.IsEnabled = True
        Else
            btnEndreLogin.IsEnabled = False
        End If
    End Sub

    Private Sub Button1_Click(sender As Object, e As RoutedEventArgs) Handles Button1.Click
        Dim Client As New WebClient
        Dim Filsti As String

        Filsti = "C:\LordeVanSharedFiles\Update\"
        ' Created first because DownloadFile does not create missing directories.
        If Not IO.Directory.Exists("C:\LordeVanSharedFiles\Update") Then
            IO.Directory.CreateDirectory("C:\LordeVanSharedFiles\Update")
        End If

        ' On any download failure the client is disposed, a message is shown and nothing is
        ' installed.
        Try
            Client.DownloadFile("http://downloads.example/tidreg/Talnelia.msi", "C:\LordeVanSharedFiles\Update\TalneLia.msi")
        Catch ex As Exception
            Client.Dispose()
            MsgBox("Nedlasting av ny versjon feilet. Prøv igjen litt senere.", MsgBoxStyle.Exclamation, "Feil")
            Exit Sub
        End Try

        MsgBox("Trykk OK for å starte installasjon av ny versjon. Etter installasjonen er ferdig må programmet startes på nytt.")
        Client.Dispose()
        Client = Nothing

        ' The installer is opened through the shell, then End stops the whole application
        ' immediately.
        Process.Start("C:\LordeVanSharedFiles\Update\TalneLia.msi")
        End


    End Sub

    Private Sub Button1_Click_1(sender As Object, e As RoutedEventArgs)

    End Sub

    Private Sub Button2_Click(sender As Object, e As RoutedEventArgs) Handles Button2.Click
        RaiseEvent TilMeny()
    End Sub
End Class
