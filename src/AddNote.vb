''' <summary>
''' Held by My.Windows, which calls nothing on it.
''' </summary>
Public Class AddNote
    Inherits Window
End Class
