' Collects HInfo entries, inheriting data-binding change notification from BindingList unchanged.
Imports System.ComponentModel

Public Class AnsiClaimOccurrences

    Inherits BindingList(Of HInfo)

End Class
