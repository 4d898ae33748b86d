''' <summary>
''' Declares the SSMgr class with no fields, properties or methods.
''' </summary>
Public Class SSMgr

End Class
