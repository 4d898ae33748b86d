' Stores HInfo items; all behavior, including ListChanged events, comes from BindingList.
Imports System.ComponentModel

Public Class AnsiClaimProcedures

    Inherits BindingList(Of HInfo)


End Class
