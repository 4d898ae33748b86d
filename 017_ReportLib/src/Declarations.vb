' Declares lists of claims and claim services that raise change notifications for data binding.
Imports System
Imports ImpGuide.ImportFileClass

Public Class AnsiClaims
    Inherits System.ComponentModel.BindingList(Of AnsiClaim)
End Class

Public Class AnsiClaimServices
    Inherits System.ComponentModel.BindingList(Of AnsiClaimService)
End Class
