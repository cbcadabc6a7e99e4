''' <summary>
''' Declares the class with no members of its own, adding nothing.
''' </summary>
Public Class docviewer

End Class
