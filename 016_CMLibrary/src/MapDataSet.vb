' Extends the ADO.NET DataSet with a row cursor for each table: each MapDataTable keeps its own
' RowIndex, and the set reaches it by table name to read it, set it, peek at the next row or step
' forward and back. A missing table name is treated as no table, giving -1, Nothing or False. A
' separate name-to-integer TableIndex map is seeded with -1 by AddTable and kept in step by
' RenameTable and RemoveTable. Tables fetched by name must be MapDataTable instances for the
' conversions here to succeed.
Imports PMS
Imports System.Collections.Generic

Public Class MapDataSet
  Inherits DataSet
  Implements IMapDataSet

  Public Sub New(ByVal name As String)
    MyBase.New(name)
  End Sub
  '///////////////////////////////////////////////////////////////////
  Public Property RowIndex(ByVal tableName As String) As Integer Implements IMapDataSet.RowIndex
    Get
      ' A missing name yields Nothing from the collection, so the getter reports -1, the same
      ' value as a cursor before the first row.
      Dim dt As MapDataTable = Tables(tableName)
      If dt IsNot Nothing Then
        Return dt.RowIndex
      End If
      Return -1
    End Get
    Set(ByVal value As Integer)
      ' Setting the cursor on a missing table is ignored, and range checking is left to
      ' MapDataTable.RowIndex.
      Dim dt As MapDataTable = Tables(tableName)
      If dt IsNot Nothing Then
        dt.RowIndex = value
      End If
    End Set
  End Property
  Private mTableIndex As New Dictionary(Of String, Integer)
  Public ReadOnly Property TableIndex() As Dictionary(Of String, Integer) Implements IMapDataSet.TableIndex
    Get
      Return mTableIndex
    End Get
  End Property
  Private mOwner As String = ""
  Public Property Owner() As String Implements IMapDataSet.Owner
    Get
      Return mOwner
    End Get
    Set(ByVal value As String)
      mOwner = value
    End Set
  End Property
  Public Shadows Sub AddTable(ByVal dt As DataTable) Implements IMapDataSet.AddTable
    ' The index entry is added first, so a duplicate name makes Dictionary.Add throw before the
    ' table joins the set.
    mTableIndex.Add(dt.TableName, -1)
    MyBase.Tables.Add(dt)

  End Sub

  '///////////////////////////////////////////////////////////////////
  Public Shadows ReadOnly Property Tables() As DataTableCollection Implements IMapDataSet.Tables
    Get
      Return MyBase.Tables
    End Get
  End Property
  '//////////////////////////////////////////////////////
  Public Sub RenameTable(ByVal curName As String, ByVal NewName As String) Implements IMapDataSet.RenameTable
    If curName <> NewName Then
      If Tables.Contains(curName) Then
        Tables(curName).TableName = NewName
      End If
      If mTableIndex.ContainsKey(curName) Then
        ' Add comes before Remove so the old entry's value can still be read and carried over to
        ' the new key.
        mTableIndex.Add(NewName, mTableIndex(curName))
        mTableIndex.Remove(curName)
      End If
    End If
  End Sub
  '//////////////////////////////////////////////////////

  Public Overloads Sub RemoveTable(ByVal tableName As String) Implements IMapDataSet.RemoveTable
    If mTableIndex.ContainsKey(tableName) Then
      mTableIndex.Remove(tableName)
    End If

    MyBase.Tables.Remove(tableName)

  End Sub
  Public Function NextRow(ByVal tableName As String) As DataRowView Implements IMapDataSet.NextRow
    Dim dt As MapDataTable = Tables(tableName)

    If dt Is Nothing Then
      Return Nothing
    End If
    ' Peeks without moving the cursor: with RowIndex at -1 this returns view row 0, and at the
    ' last view row it returns Nothing.
    Dim curIndex As Integer = dt.RowIndex + 1
    If curIndex < dt.DefaultView.Count Then
      Return dt.DefaultView(curIndex)
    End If
    Return Nothing
  End Function
  Public Function MoveNext(ByVal tableName As String) As Boolean Implements IMapDataSet.MoveNext
    Dim dt As MapDataTable = Tables(tableName)

    If dt Is Nothing Then
      Return False
    End If
    ' Positions count against DefaultView, so the view's sort and filter decide which row each
    ' index reaches.
    Dim curIndex As Integer = dt.RowIndex + 1
    If curIndex < dt.DefaultView.Count Then
      dt.RowIndex = curIndex
      Return True
    End If
    Return False
  End Function
  Public Function MovePrevious(ByVal tableName As String) As Boolean Implements IMapDataSet.MovePrevious
    Dim dt As MapDataTable = Tables(tableName)

    If dt Is Nothing Then
      Return False
    End If
    Dim curIndex As Integer = dt.RowIndex - 1
    ' The cursor stops at 0: from row 0 this returns False and leaves the index unchanged, so it
    ' never steps back to -1.
    If curIndex >= 0 Then
      dt.RowIndex = curIndex
      Return True
    End If
    Return False
  End Function
  '//////////////////////////////////////////////////////
End Class
Public Class MapDataTable
  Inherits DataTable
  Implements IMapDataTable

  Private mSql As String = ""
  Public Property SQL() As String Implements IMapDataTable.SQL
    Get
      Return mSql
    End Get
    Set(ByVal value As String)
      mSql = value
    End Set
  End Property
  Private mParms As ArrayList
  Public Property Parms() As ArrayList Implements IMapDataTable.Parms
    Get
      Return mParms
    End Get
    Set(ByVal value As ArrayList)
      mParms = value
    End Set
  End Property
  Private mIsUsed As Boolean = False
  Public Property IsUsed() As Boolean Implements IMapDataTable.IsUsed
    Get
      Return mIsUsed
    End Get
    Set(ByVal value As Boolean)
      mIsUsed = value
    End Set
  End Property
  Private mRowIndex As Integer = -1
  Public Property RowIndex() As Integer Implements IMapDataTable.RowIndex
    Get
      Return mRowIndex
    End Get
    Set(ByVal value As Integer)
      ' Values outside -1 to Rows.Count - 1 reset the cursor to -1 instead of throwing: with 3
      ' rows, 2 is kept and 5 becomes -1.
      If value < Rows.Count AndAlso value >= -1 Then
        mRowIndex = value
      Else
        mRowIndex = -1
      End If
    End Set
  End Property
  Public Sub New()

  End Sub
  Public Sub New(ByVal tableName As String)
    Me.TableName = tableName
  End Sub
End Class
