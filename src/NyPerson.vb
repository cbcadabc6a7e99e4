''' <summary>
''' Held by My.Windows, which calls nothing on it.
''' </summary>
Public Class NyPerson
    Inherits Window
End Class
