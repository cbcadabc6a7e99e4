''' <summary>
''' Declares the application class with no members of its own, so it adds no behaviour.
''' </summary>
Class Application

End Class
