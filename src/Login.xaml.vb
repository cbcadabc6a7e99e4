Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Animation

Partial Public Class LogIn
   Inherits Page
   Public Event LogInOk(ByVal server As String, ByVal bruker As String, ByVal passord As String)
   Private Sub Button2_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Button2.Click
      Application.Current.Shutdown()
   End Sub


   Public Event DoUpdate()

   Private Sub btnLastnedOppdatering_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnLastnedOppdatering.Click
      RaiseEvent DoUpdate()
   End Sub

   Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Button1.Click
      Dim ok As Boolean = False

      Try
         ' The connection string is rebuilt from the three fields on every attempt, and any
         ' exception from assigning it or opening the connection counts as a failed login.
         Connection.Conn.ConnectionString = "DataSource=" & tbServer.Text & ";UserID=" & tbBruker.Text & ";Password=" & tbPassord.Password & ";DataCompression=True;CheckConnectionOnOpen=false;EnablePreFetch=false;"
         Connection.Conn.Open()
         ok = True
      Catch ex As Exception
         ok = False
      End Try
      ' Close runs on both paths, so the shared connection is always left closed after the test,
      ' and LogInOk handlers get the credentials rather than an open connection.
      Connection.Conn.Close()

      If ok Then
         ' The event carries the untrimmed field values, while the saved settings below are
         ' trimmed.
         RaiseEvent LogInOk(tbServer.Text, tbBruker.Text, tbPassord.Password)

         My.Settings.Login_Server = tbServer.Text.Trim
         My.Settings.Login_Bruker = tbBruker.Text.Trim
         ' IsChecked is a nullable Boolean, so Nothing is treated as unchecked and the stored
         ' password is cleared.
         If chkAutoLogin.IsChecked Then
            My.Settings.Login_Passord = tbPassord.Password
         Else
            My.Settings.Login_Passord = ""
         End If
         ' Page_Loaded reads these saved values back on the next start.
         My.Settings.Save()
      Else
         'Da-daaa!
         Dim da As New DoubleAnimation
         Dim easy As New ElasticEase
         easy.EasingMode = EasingMode.EaseOut
         ' On failure, Label8 slides Canvas.Left from 0.1 to 100 over half a second with an
         ' elastic overshoot, which only moves it if its parent is a Canvas.
         da.From = 0.1
         da.To = 100
         da.EasingFunction = easy
         da.Duration = TimeSpan.FromSeconds(0.5)
         Label8.Visibility = Windows.Visibility.Visible
         Label8.BeginAnimation(Canvas.LeftProperty, da)
      End If
   End Sub


   Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)

   End Sub

   Private Sub Page_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
      tbServer.Text = My.Settings.Login_Server
      tbBruker.Text = My.Settings.Login_Bruker
      tbPassord.Password = My.Settings.Login_Passord
      ' The password box gets focus so that Enter can submit at once.
      tbPassord.Focus()
   End Sub

   Private Sub tbPassord_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles tbPassord.KeyUp
      If e.Key = Input.Key.Enter Then
         ' Pressing Enter runs the same login handler as clicking Button1.
         Button1_Click(Button1, New RoutedEventArgs)
      End If
   End Sub

   Private Sub tbPassord_PasswordChanged(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles tbPassord.PasswordChanged

   End Sub
End Class
