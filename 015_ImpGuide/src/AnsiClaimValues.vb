' A BindingList of HInfo that notifies bound controls when items change.
Imports System.ComponentModel

Public Class AnsiClaimValues

    Inherits BindingList(Of HInfo)

End Class
