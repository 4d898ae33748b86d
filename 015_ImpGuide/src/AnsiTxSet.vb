''' <summary>
''' Subclass of AnsiBase that declares no members of its own, so all its behavior comes from the
''' base class.
''' </summary>
Public Class AnsiTxSet
    Inherits AnsiBase

#Region " Business Methods "
#End Region

#Region " Factory Methods "
#End Region

#Region " Data Access Portal "
#End Region

End Class
