' Hosts one window whose Content is swapped between five page objects created once as fields, so
' each page keeps its state while hidden. On load it starts an update check on a BackgroundWorker,
' repeats the check every two hours, restores the saved window size and test-opens the database
' connection to choose between the login page and the start page. Page events drive navigation.
' Closing saves the size, releases the connection and ends the process.
Imports System.ComponentModel
Imports System.Windows

Public Class MainWindow


    ''' <summary>
    ''' WithEvents lets the Handles clauses below subscribe to the events these pages raise.
    ''' </summary>
    Private WithEvents LoginPage As New LogIn,
                       StartPage As New StartPage,
                       Monstring As New Clocking,
                       Settings As New Settings,
                       Ansatte As New InnmeldingAnsatte

    Dim UpdateNotificationTimer As New System.Windows.Threading.DispatcherTimer

    Friend WithEvents worker As New BackgroundWorker
    Dim nyversjonfunnet As Boolean = False
    Private runningDownload As Boolean = False

    Private Sub DoUpdate() Handles LoginPage.DoUpdate, StartPage.DoUpdate, Monstring.DoUpdate
        Dim downloadWin As New DownloadUpdate
        downloadWin.ShowDialog()

    End Sub

    Private Sub UpdTimer_Tick(sender As Object, e As EventArgs)
        ' An empty argument is what makes the DoWork handler run the version check.
        worker.RunWorkerAsync("")
    End Sub

    Private Sub Window_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        worker.RunWorkerAsync("")


        ' Each tick reruns the same check. The first run is started directly above, so the notice
        ' can appear without waiting two hours.
        AddHandler UpdateNotificationTimer.Tick, AddressOf UpdTimer_Tick
        UpdateNotificationTimer.Interval = New TimeSpan(2, 0, 0)
        UpdateNotificationTimer.Start()

        'Sett størrelse
        If My.Settings.SisteWindowHeight <> 0 Then
            Me.Height = My.Settings.SisteWindowHeight
        End If

        ' A saved width of 800 or less is ignored, and the window keeps its designed width.
        If My.Settings.SisteWindowWidth > 800 Then
            Me.Width = My.Settings.SisteWindowWidth
        End If


        'Sjekk om vi har en login lagret eller ikke
        Dim openerror As Boolean = True
        Try
            Conn.ConnectionString = ConnStr
            Conn.Open()
            openerror = False
        Catch ex As Exception
            openerror = True
        End Try
        ' Close runs whether or not Open succeeded, because the connection is opened here only to
        ' test the stored settings.
        Conn.Close()

        If openerror Then
            Me.Content = LoginPage
        Else
            ' The stored server, user and password are passed in, but LoggedIn does not read its
            ' parameters.
            LoggedIn(My.Settings.Login_Server, My.Settings.Login_Bruker, My.Settings.Login_Passord)
        End If


    End Sub

    ''' <summary>
    ''' Runs on the worker thread. Both versions are compared part by part, so "2.0" is newer than
    ''' "1.5.6". Any download or parse failure is swallowed and leaves no notice.
    ''' </summary>
    Private Sub SjekkOppdatering(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles worker.DoWork

        If e.Argument.ToString = "" Then
            Dim sWeb As String = ""
            Try
                Dim wClient As New System.Net.WebClient()
                sWeb = wClient.DownloadString("http://updates.example/tidreg/nyesteversjon.txt")

                If sWeb.Trim <> "" Then
                    If New Version(sWeb.Trim) > New Version(My.Settings.InstallertVersjon) Then
                        OppdateringFinnes = True
                    End If

                End If
            Catch ex As Exception

            End Try
            ' Setting Cancel marks the run as cancelled. RunWorkerCompleted is still raised, and
            ' VersjonSjekkFerdig reads only the shared flag.
            e.Cancel = True
        End If

    End Sub

    Private Sub VersjonSjekkFerdig() Handles worker.RunWorkerCompleted
        ' This runs back on the UI thread, so the three pages' notice borders can be changed
        ' directly.
        If OppdateringFinnes Then
            LoginPage.oppdateringsBrdr.Visibility = Visibility.Visible
            Monstring.oppdateringsBrdr.Visibility = Visibility.Visible
            Me.StartPage.oppdateringsBrdr.Visibility = Visibility.Visible
        End If


    End Sub

    Private Sub LoggedIn(server As String, bruker As String, passord As String) Handles LoginPage.LogInOk
        ' GetInfo runs before the title is built from Connection.Firmanavn.
        GetInfo()
        Me.Content = StartPage
        Me.Title = "LordeVan Tidregistrering - " & Connection.Firmanavn
    End Sub


    Private Sub MonstringClicked() Handles StartPage.MonstringClicked
        Me.Content = Monstring
    End Sub

    Private Sub AnsatteClicked() Handles StartPage.AnsatteClicked
        Me.Content = Ansatte
    End Sub

    Private Sub SettingsClicked() Handles StartPage.SettingsClicked
        Me.Content = Settings
    End Sub

    Private Sub TilMenyClicked() Handles Monstring.TilMeny, Ansatte.TilMeny, Settings.TilMeny
        Me.Content = StartPage
    End Sub

    Private Sub LoginChanged() Handles Settings.LoginChanged
        Me.Content = LoginPage
    End Sub

    Private Sub Window_Closing(sender As Object, e As CancelEventArgs) Handles MyBase.Closing

        ' The size is stored only for a normal or maximized window, so minimizing and then closing
        ' keeps the previous values.
        If Me.WindowState <> Windows.WindowState.Minimized Then
            My.Settings.SisteWindowHeight = CInt(Me.Height)
            My.Settings.SisteWindowWidth = CInt(Me.Width)
            My.Settings.Save()
        End If


        If Not Conn.State = ConnectionState.Closed Then
            Conn.Close()
        End If

        Conn.Dispose()
        Conn = Nothing
        End

    End Sub

End Class
