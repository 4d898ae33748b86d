' Typed list of AnsiClaim that raises change notifications for data binding.
Imports System.ComponentModel

Public Class AnsiClaims : Inherits BindingList(Of AnsiClaim)

End Class
