''' <summary>
''' Held by My.Windows, which calls nothing on it.
''' </summary>
Public Class VelgAarsakStempling
    Inherits Window
End Class
