' Holds a grid of strings addressed by column and row names and stores each cell in Values under
' the key column & "," & row. Rows and Columns list the allowed names, and the default Value
' property reads and writes cells against them. The Dataset property builds a one-table DataSet
' from the current lists and caches it, so later edits are not seen until NewDataset clears the
' cache.
Imports System.Collections.Generic

<Serializable()> _
Public Class TextMatrix
  ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
  Private mRows As New List(Of String)()
  Public Property Rows() As List(Of String)
    Get
      Return mRows
    End Get
    Set(ByVal value As List(Of String))
      mRows = value
    End Set
  End Property
  ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
  Private mColumns As New List(Of String)()
  Public Property Columns() As List(Of String)
    Get
      Return mColumns
    End Get
    Set(ByVal value As List(Of String))
      mColumns = value
    End Set
  End Property
  ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
  Private mValues As New Dictionary(Of String, String)()
  Public Property Values() As Dictionary(Of String, String)
    Get
      Return mValues
    End Get
    Set(ByVal value As Dictionary(Of String, String))
      mValues = value
    End Set
  End Property
  Default Public Property Value(ByVal ColID As String, ByVal RowID As String) As String
    Get
      ' Cells never set read back as an empty string, so a blank cell and an absent one look the
      ' same.
      If mValues.ContainsKey(ColID & "," & RowID) Then
        Return mValues(ColID & "," & RowID)
      Else
        Return ""
      End If
    End Get
    Set(ByVal value As String)
      ' Existing keys are overwritten. A new key is added only when both names are listed, and any
      ' other write is dropped without error.
      If mValues.ContainsKey(ColID & "," & RowID) Then
        mValues(ColID & "," & RowID) = value
      ElseIf mColumns.Contains(ColID) AndAlso mRows.Contains(RowID) Then
        mValues.Add(ColID & "," & RowID, value)
      End If
    End Set
  End Property
  Private mDataset As DataSet
  Public Property Dataset() As DataSet
    Get
      If mDataset Is Nothing Then
        ' Built once and cached. AcceptChanges marks every row Unchanged, so the fresh DataSet
        ' reports no pending changes.
        mDataset = New DataSet("DataMatrix")
        mDataset.Tables.Add(FillDataTable)
        mDataset.AcceptChanges()
      End If
      Return mDataset
    End Get
    Set(ByVal value As DataSet)
      mDataset = value
    End Set
  End Property
  Public Sub NewDataset()
    mDataset = Nothing
  End Sub
  Private Function FillDataTable() As DataTable
    Dim result As DataTable = CreateDataTable()

    For Each Row As String In Rows
      'fill table
      result.Rows.Add(FillDataRow(result.NewRow(), Row))
    Next
    Return result
  End Function
  Private Function CreateDataTable() As DataTable
    Dim result As New DataTable
    result.TableName = "Matrix"
    For Each Column As String In Columns
      ' Every column is typed String and named after its Columns entry, and a repeated name makes
      ' this Add throw.
      result.Columns.Add(Column, System.Type.GetType("System.String"))
    Next
    Return result
  End Function
  Private Function FillDataRow(ByVal oDataRow As DataRow, ByVal oRow As String) As DataRow
    For Each Column As String In Columns
      oDataRow(Column) = Value(Column, oRow)
    Next
    Return oDataRow
  End Function
End Class
