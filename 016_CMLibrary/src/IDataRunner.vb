''' <summary>
''' Contract for filling a MapDataSet under a Schema: table setup, pre-process, header and claim
''' steps, then band-keyed cursor moves.
''' </summary>
Public Interface IDataRunner

    Property dataset() As MapDataSet
    Property schema() As Schema

    Sub AddTables()

    Sub RunPreProcess()

    Sub RunHeader()

    Sub PrepareClaims()

    Sub MoveFirst(ByVal band As String)

    Sub RunBand(ByVal band As String)

    Function MoveNext(ByVal band As String) As Boolean

    Sub FetchTable(ByVal table As MapDataTable)

End Interface
