''' <summary>
''' Contract for building an exchange object from a MapDataSet, optionally quietly, and for looking
''' up parameter values by name.
''' </summary>
Public Interface IAnsiRunner
    Function BuildXchg(ByVal ds As MapDataSet, ByVal quiet As Boolean) As Object
    Function GetParmValue(ByVal parmName As String) As Object
End Interface
