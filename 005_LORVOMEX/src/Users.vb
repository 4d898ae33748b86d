''' <summary>
''' Declares the Users class with no fields, properties or methods.
''' </summary>
Public Class Users

End Class
