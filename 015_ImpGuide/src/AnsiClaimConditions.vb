' A BindingList of HInfo items that raises ListChanged on every add, remove or reset.
Imports System.ComponentModel

Public Class AnsiClaimConditions

    Inherits BindingList(Of HInfo)

End Class
