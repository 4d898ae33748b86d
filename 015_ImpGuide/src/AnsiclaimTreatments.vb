' Holds HInfo items with BindingList change events and no added logic.
Imports System.ComponentModel

Public Class AnsiclaimTreatments

    Inherits BindingList(Of HInfo)

End Class
