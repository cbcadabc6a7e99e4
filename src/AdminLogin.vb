''' <summary>
''' Held by My.Windows, which calls nothing on it.
''' </summary>
Public Class AdminLogin
    Inherits Window
End Class
