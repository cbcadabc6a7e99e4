''' <summary>
''' Held by My.Windows, which calls nothing on it.
''' </summary>
Public Class VersjonInfo
    Inherits Window
End Class
