' A typed BindingList of HInfo entries, adding no members beyond the base list.
Imports System.ComponentModel

Public Class AnsiClaimOccurrenceSpans

    Inherits BindingList(Of HInfo)

End Class
