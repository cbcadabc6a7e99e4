''' <summary>
''' Held by My.Windows, which calls nothing on it.
''' </summary>
Public Class VelgTidregAns
    Inherits Window
End Class
