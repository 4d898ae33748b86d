Imports Advantage.Data.Provider

''' <summary>
''' What UpgradeSchema needs and the tree lacks (written for it): the structure of the database a
''' connection opens, read from the database itself (the OLE DB read of a Jet copy in
''' Practicedb/DBListdb.SchemaDataSet cannot run where there is no OLE DB), and the column
''' definition its CREATE and ALTER statements take.
''' </summary>
Partial Public Class Database

    ''' <summary>
    ''' The tables Tables (key TABLE_NAME), Columns (key TABLE_NAME, COLUMN_NAME; with TYPE_NAME and
    ''' COLUMN_SIZE), Indices (key TABLE_NAME, INDEX_NAME, COLUMN_NAME) and Procedures (key
    ''' PROCEDURE_NAME) of the database on conn.
    ''' </summary>
    Private Shared Function CurrentSchema(ByVal conn As AdsConnection) As DataSet
        Dim ds As New DataSet("Schema")
        Dim tables As DataTable = conn.GetSchema("TABLES")
        tables.PrimaryKey = New DataColumn() {tables.Columns("TABLE_NAME")}
        Dim columns As DataTable = conn.GetSchema("COLUMNS")
        columns.PrimaryKey = New DataColumn() {columns.Columns("TABLE_NAME"), columns.Columns("COLUMN_NAME")}
        Dim indices As DataTable = conn.GetSchema("INDEXES")
        indices.TableName = "Indices"
        indices.PrimaryKey = New DataColumn() {indices.Columns("TABLE_NAME"), indices.Columns("INDEX_NAME"), indices.Columns("COLUMN_NAME")}
        ds.Tables.Add(tables)
        ds.Tables.Add(columns)
        ds.Tables.Add(indices)
        Dim procedures As DataTable = conn.GetSchema("PROCEDURES")
        procedures.PrimaryKey = New DataColumn() {procedures.Columns("PROCEDURE_NAME")}
        ds.Tables.Add(procedures)
        Return ds
    End Function

    ''' <summary>
    ''' Creates the stored procedures of the new schema's Procedures table (PROCEDURE_NAME, SQL: its
    ''' CREATE PROCEDURE statement) that the database does not hold.
    ''' </summary>
    Private Shared Sub CreateProcedures(ByVal cm As IDbCommand, ByVal curSchema As DataSet, ByVal newSchema As DataSet)
        If Not newSchema.Tables.Contains("Procedures") Then Return
        For Each procedure As DataRow In newSchema.Tables("Procedures").Rows
            If curSchema.Tables("Procedures").Rows.Contains(procedure("PROCEDURE_NAME")) Then Continue For
            cm.CommandText = procedure("SQL").ToString
            cm.ExecuteNonQuery()
        Next
    End Sub

    ''' <summary>
    ''' "name type" or "name type(size)" for a row of a schema's Columns table (COLUMN_NAME,
    ''' TYPE_NAME, COLUMN_SIZE, and a default where the row has a COLUMN_DEF), as CREATE TABLE, ADD
    ''' COLUMN and ALTER COLUMN take it.
    ''' </summary>
    Private Shared Function ColumnDefinition(ByVal column As DataRow) As String
        Dim size As String = ""
        If column.Table.Columns.Contains("COLUMN_SIZE") Then size = column("COLUMN_SIZE").ToString.Trim
        Dim def As String = ""
        If column.Table.Columns.Contains("COLUMN_DEF") Then def = column("COLUMN_DEF").ToString.Trim
        Return column("COLUMN_NAME").ToString & " " & column("TYPE_NAME").ToString & If(size = "" OrElse size = "0", "", "(" & size & ")") &
            If(def = "", "", " DEFAULT " & def)
    End Function

End Class
