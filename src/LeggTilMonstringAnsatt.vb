''' <summary>
''' Held by My.Windows, which calls nothing on it.
''' </summary>
Public Class LeggTilMonstringAnsatt
    Inherits Window
End Class
