' Describes database result shapes for a practice database over SQL Server. The three schema
' methods each run a statement stored in the project resources with a schema-only reader, using
' the practice connection string, and return the column-description table from GetSchemaTable.
' ClaimSchemaTable also appends a fixed list of extra column descriptors through the shared helper
' AddSchemaRow. PracticeConnectionString must be set before any schema method or OLEdbConnection
' is used, because each of them builds its connection from that string at call time.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Data.Sql
Imports System.Data.SqlTypes

Public Class Practice
    Implements PMSData.IPractice

#Region " ** Local Members **"
    ''' <summary>
    ''' Holds only the most recent connection built by the OLEdbConnection getter; nothing else in
    ''' the class reads it.
    ''' </summary>
    Private mOLEdbConnection As OleDbConnection = Nothing
''' <summary>
''' Returned unchanged by ParameterDelimiter; "@" is the prefix SQL Server uses for named
''' parameters.
''' </summary>
Private mParameterDelimiter As String = "@"
''' <summary>
''' Stays Nothing until Schema is first read, which creates it once and reuses it afterwards.
''' </summary>
Private mdbSchema As dbSchema = Nothing
#End Region

''' <summary>
''' Read at call time by ReceiverSchemaTable, ClaimSchemaTable, ChargeSchemaTable and
''' OLEdbConnection, so a change affects only later calls.
''' </summary>
Public Property PracticeConnectionString() As String Implements PMSData.IPractice.PracticeConnectionString
    Get
        Return mPracticeConnectionString
    End Get
    Set(ByVal Value As String)
        mPracticeConnectionString = Value
    End Set
End Property
''' <summary>
''' Only stored and returned; no method in this class reads the shared connection string.
''' </summary>
Public Property SharedConnectionString() As String Implements PMSData.IPractice.SharedConnectionString
    Get
        Return mSharedConnectionString
    End Get
    Set(ByVal Value As String)
        mSharedConnectionString = Value
    End Set
End Property

#Region "    ** Public Methods for the Schema Class  **"
Private mPracticeConnectionString As String = ""
Private mSharedConnectionString As String = ""

''' <summary>
''' The body is empty, so calling it has no effect in this class.
''' </summary>
Public Sub CloseCache() Implements PMSData.IPractice.CloseCache

End Sub

''' <summary>
''' Returns one row per column of the receiver statement, holding fields such as ColumnName,
''' DataType and ColumnSize, without reading any data rows.
''' </summary>
Public Function ReceiverSchemaTable() As System.Data.DataTable Implements PMSData.IPractice.ReceiverSchemaTable
    Dim myCommand As New SqlClient.SqlCommand
    myCommand.Connection = New SqlClient.SqlConnection(mPracticeConnectionString)
    myCommand.CommandType = CommandType.Text
    myCommand.CommandText = My.Resources.SQLReceiver
    Dim myReader As IDataReader = Nothing
    Dim schemaTable As DataTable = Nothing
    ' The open happens before the Try, so a failed open raises its exception straight to the
    ' caller with nothing to close.
    myCommand.Connection.Open()
    Try
        ' SchemaOnly asks the server only for column metadata, so the statement's data is not
        ' returned.
        myReader = myCommand.ExecuteReader(CommandBehavior.SchemaOnly)
        schemaTable = myReader.GetSchemaTable
    Finally
        ' Closing in Finally releases the connection even when ExecuteReader or GetSchemaTable
        ' throws.
        myCommand.Connection.Close()
    End Try
    myReader.Close()
    Return schemaTable
End Function

''' <summary>
''' Builds the same metadata table as the other schema methods from the claim statement, then
''' appends fixed descriptors that no database column supplies.
''' </summary>
Public Function ClaimSchemaTable() As System.Data.DataTable Implements PMSData.IPractice.ClaimSchemaTable
    Dim myCommand As New SqlClient.SqlCommand
    myCommand.Connection = New SqlClient.SqlConnection(mPracticeConnectionString)
    myCommand.CommandType = CommandType.Text
    myCommand.CommandText = My.Resources.SQLClaim

    Dim myReader As IDataReader = Nothing
    Dim schemaTable As DataTable = Nothing
    myCommand.Connection.Open()
    Try
        myReader = myCommand.ExecuteReader(CommandBehavior.SchemaOnly)
        schemaTable = myReader.GetSchemaTable
    Finally
        myCommand.Connection.Close()
    End Try
    ' Only the schema table is used after this point, so the reader and command can be released
    ' before the extra rows are added.
    myReader.Close()
    myCommand.Dispose()

    ' Each call adds one row at the end, so the database columns come first and the BOL entries
    ' follow in this order. For example, this row reads ColumnName "BOLName", DataType String,
    ' ColumnSize 9.
    AddSchemaRow(schemaTable, "BOLName", System.Type.GetType("System.String"), 9)
    AddSchemaRow(schemaTable, "BOLUse", System.Type.GetType("System.Boolean"), 1)
    AddSchemaRow(schemaTable, "BOLMatch", System.Type.GetType("System.Boolean"), 1)
    AddSchemaRow(schemaTable, "BOLDOB", System.Type.GetType("System.String"), 9)
    AddSchemaRow(schemaTable, "BOLSSN", System.Type.GetType("System.String"), 9)
    AddSchemaRow(schemaTable, "BOLSubscriberNum", System.Type.GetType("System.String"), 9)
    AddSchemaRow(schemaTable, "BOLGroupNo", System.Type.GetType("System.String"), 15)
    AddSchemaRow(schemaTable, "BOLGroupName", System.Type.GetType("System.String"), 15)
    AddSchemaRow(schemaTable, "BOLAddr1", System.Type.GetType("System.String"), 15)
    AddSchemaRow(schemaTable, "BOLAddr2", System.Type.GetType("System.String"), 15)
    AddSchemaRow(schemaTable, "BOLCity", System.Type.GetType("System.String"), 15)
    AddSchemaRow(schemaTable, "BOLState", System.Type.GetType("System.String"), 8)
    AddSchemaRow(schemaTable, "BOLZip", System.Type.GetType("System.String"), 5)
    AddSchemaRow(schemaTable, "BOLSex", System.Type.GetType("System.String"), 8)
    AddSchemaRow(schemaTable, "BOLType", System.Type.GetType("System.String"), 8)
    AddSchemaRow(schemaTable, "BOLPolicy", System.Type.GetType("System.String"), 10)
    AddSchemaRow(schemaTable, "BOLCompanyPlanCode", System.Type.GetType("System.String"), 8)
    AddSchemaRow(schemaTable, "BOLEmployerName", System.Type.GetType("System.String"), 8)
    AddSchemaRow(schemaTable, "BOLEffDate", System.Type.GetType("System.DateTime"), 2)
    AddSchemaRow(schemaTable, "BOLPatRelationship", System.Type.GetType("System.String"), 5)
    AddSchemaRow(schemaTable, "BOLPatName", System.Type.GetType("System.String"), 4)
    AddSchemaRow(schemaTable, "BOLPatSex", System.Type.GetType("System.String"), 4)
    AddSchemaRow(schemaTable, "BOLPatDOB", System.Type.GetType("System.String"), 4)
    AddSchemaRow(schemaTable, "BOLPatAddress1", System.Type.GetType("System.String"), 4)
    AddSchemaRow(schemaTable, "BOLPatAddress2", System.Type.GetType("System.String"), 4)
    AddSchemaRow(schemaTable, "BOLPatCity", System.Type.GetType("System.String"), 4)
    AddSchemaRow(schemaTable, "BOLPatState", System.Type.GetType("System.String"), 4)
    AddSchemaRow(schemaTable, "BOLPatZip", System.Type.GetType("System.String"), 4)
    AddSchemaRow(schemaTable, "BOLPatMarital", System.Type.GetType("System.String"), 4)
    AddSchemaRow(schemaTable, "BOLChiefDX", System.Type.GetType("System.String"), 10)
    ' Two of these descriptors use the DateTime type (BOLEffDate and BOLLastSeenDate). The
    ' BOLDateStart and BOLDateEnd entries are typed as String.
    AddSchemaRow(schemaTable, "BOLLastSeenDate", System.Type.GetType("System.DateTime"), 10)
    AddSchemaRow(schemaTable, "BOLNextOfKin", System.Type.GetType("System.String"), 10)
    AddSchemaRow(schemaTable, "BOLNextOfKinPhone", System.Type.GetType("System.String"), 10)
    AddSchemaRow(schemaTable, "BOLCliniqueUsage", System.Type.GetType("System.String"), 10)
    AddSchemaRow(schemaTable, "BOLVendor1", System.Type.GetType("System.String"), 10)
    AddSchemaRow(schemaTable, "BOLVendor2", System.Type.GetType("System.String"), 10)
    AddSchemaRow(schemaTable, "BOLDateStart1", System.Type.GetType("System.String"), 10)
    AddSchemaRow(schemaTable, "BOLDateEnd1", System.Type.GetType("System.String"), 10)
    AddSchemaRow(schemaTable, "BOLDateStart2", System.Type.GetType("System.String"), 10)
    AddSchemaRow(schemaTable, "BOLDateEnd2", System.Type.GetType("System.String"), 10)
    AddSchemaRow(schemaTable, "BOLDateStart3", System.Type.GetType("System.String"), 10)
    AddSchemaRow(schemaTable, "BOLDateEnd3", System.Type.GetType("System.String"), 9)
    AddSchemaRow(schemaTable, "BOLDateStart4", System.Type.GetType("System.String"), 1)
    AddSchemaRow(schemaTable, "BOLDateEnd4", System.Type.GetType("System.String"), 1)
    AddSchemaRow(schemaTable, "BOLDateStart5", System.Type.GetType("System.String"), 1)
    AddSchemaRow(schemaTable, "BOLDateEnd5", System.Type.GetType("System.String"), 9)
    AddSchemaRow(schemaTable, "BOLDateStart6", System.Type.GetType("System.String"), 8)
    AddSchemaRow(schemaTable, "BOLDateEnd6", System.Type.GetType("System.String"), 9)
    AddSchemaRow(schemaTable, "BOLDateStart7", System.Type.GetType("System.String"), 8)
    AddSchemaRow(schemaTable, "BOLDateEnd7", System.Type.GetType("System.String"), 4)
    Return schemaTable
End Function

''' <summary>
''' Fills only ColumnName, DataType and ColumnSize, and every other schema field keeps its default
''' value. The table must already have these three columns, as a GetSchemaTable result does, or the
''' row indexer throws. No check is made for an existing name, so calling it twice with one name
''' adds two rows.
''' </summary>
Private Shared Sub AddSchemaRow(ByVal myTable As DataTable, ByVal colName As String, ByVal colType As System.Type, ByVal colSize As Integer)
    Dim _row As DataRow
    _row = myTable.NewRow
    _row("ColumnName") = colName
    _row("DataType") = colType
    _row("ColumnSize") = colSize
    myTable.Rows.Add(_row)
End Sub

''' <summary>
''' Follows the same open, read-schema, close sequence with the charge statement and returns the
''' table without extra rows.
''' </summary>
Public Function ChargeSchemaTable() As System.Data.DataTable Implements PMSData.IPractice.ChargeSchemaTable
    Dim myCommand As New SqlClient.SqlCommand
    myCommand.Connection = New SqlClient.SqlConnection(mPracticeConnectionString)
    myCommand.CommandType = CommandType.Text
    myCommand.CommandText = My.Resources.SQLCharge
    Dim myReader As IDataReader = Nothing
    Dim schemaTable As DataTable = Nothing
    myCommand.Connection.Open()
    Try
        myReader = myCommand.ExecuteReader(CommandBehavior.SchemaOnly)
        schemaTable = myReader.GetSchemaTable

    Finally
        myCommand.Connection.Close()
    End Try
    myReader.Close()
    myCommand.Dispose()
    Return schemaTable
End Function

#End Region

#Region "    ** Public Properties **"

''' <summary>
''' Each read creates a new, unopened connection and replaces the stored one. Two reads
''' therefore give two different objects, and the caller opens and closes the one it gets. The
''' SqlClient connection string gets the SQL Server OLE DB provider in front.
''' </summary>
Public ReadOnly Property OLEdbConnection() As System.Data.OleDb.OleDbConnection
    Get
        mOLEdbConnection = New OleDbConnection("Provider=SQLOLEDB.1;" & mPracticeConnectionString)
        Return mOLEdbConnection
    End Get
End Property

''' <summary>
''' Returns the same stored "@" on every read, since no setter exists.
''' </summary>
Public ReadOnly Property ParameterDelimiter() As String Implements PMSData.IPractice.ParameterDelimiter
    Get
        Return mParameterDelimiter
    End Get
End Property

''' <summary>
''' The first read creates the dbSchema. Later reads return that same instance.
''' </summary>
Public ReadOnly Property Schema() As PMSData.IdbSchema Implements PMSData.IPractice.Schema
    Get
        If mdbSchema Is Nothing Then mdbSchema = New dbSchema
        Return mdbSchema
    End Get
End Property

#End Region

End Class
