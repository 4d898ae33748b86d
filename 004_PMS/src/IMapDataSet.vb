''' <summary>
''' Named set of data tables with an owner string and a TableIndex mapping names to integers. The
''' default property reads or sets an integer row index per table name. Tables are added, renamed
''' and removed by name, and NextRow, MoveNext and MovePrevious each take a table name.
''' </summary>
Public Interface IMapDataSet
    ReadOnly Property Tables As System.Data.DataTableCollection
    ReadOnly Property TableIndex As Dictionary(Of String, Integer)
    Property Owner As String
    Default Property RowIndex(ByVal tableName As String) As Integer
    Sub AddTable(dt As DataTable)
    Sub RenameTable(curName As String, NewName As String)
    Sub RemoveTable(tableName As String)
    Function NextRow(tableName As String) As System.Data.DataRowView
    Function MoveNext(tableName As String) As Boolean
    Function MovePrevious(tableName As String) As Boolean
End Interface
