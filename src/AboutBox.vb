''' <summary>
''' Declares the class with an empty body; it adds no members of its own.
''' </summary>
Public Class AboutBox

End Class
