' Keeps HInfo items in a BindingList, so bound views see list changes.
Imports System.ComponentModel

Public Class AnsiClaimDiags

    Inherits BindingList(Of HInfo)

End Class
