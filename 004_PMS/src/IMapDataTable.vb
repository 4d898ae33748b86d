''' <summary>
''' Per-table state: SQL text, an ArrayList of parameters, a used flag and a row index.
''' </summary>
Public Interface IMapDataTable
    Property SQL As String
    Property Parms As ArrayList
    Property IsUsed As Boolean
    Property RowIndex As Integer
End Interface
