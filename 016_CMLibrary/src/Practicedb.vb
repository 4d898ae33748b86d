' Loads the schema of a Jet database file chosen from DT.INI into a shared DataSet. It uses
' DBListdb's INI reader, so the DISTRAN system key is read the same way. SchemaDataSet picks the
' file name and builds the OLE DB string through AddParameters. It then fills the DataSet from the
' three schema functions, each of which queries the connection only on its first call and
' afterwards returns its cached table.
Imports System.Data
Imports System.Data.OleDb
Imports DevExpress.XtraEditors
Imports CMLibrary.Database

Partial Public Class Database
    Partial Private Class Practicedb

        ''' <summary>
        ''' KeyValue gets the value of KeyName in section SectionName, read as the database list reads
        ''' it; without one it is left unchanged.
        ''' </summary>
        Public Sub ReadINIFile(ByVal INIPath As String, ByVal SectionName As String, _
                               ByVal KeyName As String, ByRef KeyValue As String)

            DBListdb.ReadINIFile(INIPath, SectionName, KeyName, KeyValue)
        End Sub


        Public Overloads ReadOnly Property SchemaDataSet() As DataSet
            Get
                If mDataSet Is Nothing Then
                    mDataSet = New DataSet("COAS.MDB")
                End If


                Dim [mybase] As String
                Dim conn As OleDbConnection
                Dim pms As String = ""
                Dim pointer As Integer
                Dim ProgramPath As String = CMRegistry.Instance.ProgramFolder
                pointer = ProgramPath.IndexOf("+")
                ' Requires a "+" in the program path; with none, Substring(0, -1) throws
                ' ArgumentOutOfRangeException. "DT.INI" is appended directly, so the folder part
                ' must end with a separator.
                Dim ProgramFolder As String = ProgramPath.Substring(0, pointer)

                If System.IO.File.Exists(ProgramFolder + "DT.INI") Then
                    ReadINIFile(ProgramFolder + "DT.INI", "DISTRAN", "system", pms)
                End If

                ' The shared reader upper-cases the value, so any casing of "rcm" or "psu"
                ' matches; no INI file or key leaves pms empty and selects PRACTICE1.mdb.
                If pms = "RCM" Then
                    [mybase] = "Practice1.MDB"
                ElseIf pms = "PSU" Then
                    [mybase] = "PRACTICE117.mdb"
                Else
                    [mybase] = "PRACTICE1.mdb"
                End If


                conn = New OleDbConnection(AddParameters("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & _
                                                CMRegistry.COASFolder & "\" & [mybase] & ";"))
                conn.Open()

                ' The cached tables are added again on each read, and a DataTable that already
                ' belongs to a DataSet cannot be added a second time, so the collection is cleared
                ' first.
                mDataSet.Tables.Clear()
                mDataSet.Tables.Add(SchemaTables(conn))
                mDataSet.Tables.Add(SchemaColumns(conn))
                mDataSet.Tables.Add(SchemaIndexes(conn))
                conn.Close()
                conn.Dispose()
                Return mDataSet
            End Get
        End Property

#Region "Database Schema Properties "
        ''' <summary>
        ''' Cached after the first call, so later calls ignore conn; TABLE_NAME becomes the primary
        ''' key for lookups with Rows.Find.
        ''' </summary>
        Public Function SchemaTables(ByVal conn As OleDbConnection) As DataTable
            If mTables Is Nothing Then
                mTables = conn.GetSchema("TABLES")

                Dim dcKey() As DataColumn = {mTables.Columns("TABLE_NAME")}
                mTables.PrimaryKey = dcKey
            End If
            Return mTables
        End Function

        ''' <summary>
        ''' Keyed by table and column name together, so Rows.Find needs both values; the table cache
        ''' is neither read nor filled here.
        ''' </summary>
        Public Function SchemaColumns(ByVal conn As OleDbConnection) As DataTable
            If mColumns Is Nothing Then
                mColumns = conn.GetSchema("COLUMNS")

                Dim dcKey() As DataColumn = {mColumns.Columns("TABLE_NAME"), _
                                             mColumns.Columns("COLUMN_NAME")}
                mColumns.PrimaryKey = dcKey
            End If
            Return mColumns
        End Function

        ''' <summary>
        ''' An index over several columns has one row per column, so the key needs all three names
        ''' to stay unique.
        ''' </summary>
        Public Function SchemaIndexes(ByVal conn As OleDbConnection) As DataTable
            If mIndexes Is Nothing Then
                mIndexes = conn.GetSchema("INDEXES")

                Dim dcKey() As DataColumn = {mIndexes.Columns("TABLE_NAME"), _
                                             mIndexes.Columns("INDEX_NAME"), _
                                             mIndexes.Columns("COLUMN_NAME")}
                mIndexes.PrimaryKey = dcKey
            End If
            Return mIndexes
        End Function
#End Region

    End Class

End Class
