''' <summary>
''' Declares the Application class, which adds no members or behaviour of its own.
''' </summary>
Class Application
End Class
