' Maintains the practice databases: it exports stored report text from the PMS database into
' working files and drops the source tables. It brings the live schema up to a target schema by
' comparing two schema DataSets and issuing CREATE/ALTER/INDEX statements. It also runs SQL
' upgrade scripts embedded in the assembly between LockDB and UnlockDB. The schema passes share
' newSchema's "Columns" table: CreateTables strips the rows of every table it builds. So if it
' runs before UpdateColumns, UpdateColumns sees only columns of tables that already existed. The
' Find and Contains lookups need primary keys on the schema tables, or ADO.NET throws.
Imports Csla.Data
Imports Xceed.Zip
Imports System.Reflection
Imports System.Data.OleDb
Imports System.Text

Imports System.Data.Odbc
Imports System.Data.SqlClient
Imports System.Collections.Generic
Imports System.ComponentModel
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraEditors
Imports System.IO
Imports Csla
Imports Xceed.FileSystem
Imports DevExpress.Utils

Partial Public Class Database

  ''' <summary>
  ''' Runs two passes, one per source table, and drops each table only after its rows are read. A
  ''' second run therefore fails at the first SELECT; the outer Catch only logs this. Any failure is
  ''' written to the log and never rethrown, and files already written stay on disk.
  ''' </summary>
  Private Sub UnarchivePMSReports()

    sysBusy.Message2 = "Creating temporary working files.."
    sysBusy.Message3 = ""
    If Not Directory.Exists(practice.ActiveArchiveFolder & "_Active") Then
      Try
        Directory.CreateDirectory(practice.ActiveArchiveFolder + "\_Active")
      Catch ex As Exception
        XtraMessageBox.Show("Unable to create temporary/active working files. ", "Archive")
        WriteLog(ex.ToString)
        Exit Sub
      End Try
    End If

    ' load tables into their respective storage files
    Try
      Using cm As IDbCommand = PMSConnection.CreateCommand
        ' A timeout of 0 removes the ADO.NET command time limit, since the memo export can run
        ' long.
        cm.CommandTimeout = 0
        cm.CommandType = CommandType.Text
        ' The inner join on client skips documents with no matching client row. The memo is cast
        ' to long varchar so GetString can read it as text.
        cm.CommandText = "SELECT para.document_number, para.document_name, para.last_modified, " & _
            "pd.report_name, pd.prepared_date, cast(pd.report_output as long varchar) as report_output " & _
            "FROM (paradoc para INNER JOIN paradox_docadmin_report_data_basic pd ON para.pdid = pd.pdid) " & _
            "inner join client c on para.client_id = c.client_id"

        'prepare documents:
        '   prepared by Practice, these will be in ADS and Reports VFP while 
        '   others will be copied to the Downloads storage and the 
        '   _ActiveDownloads folder thus appears in the Reports tree but not in 
        '   ADS or Reports VFP
        Using dr As New Csla.Data.SafeDataReader(cm.ExecuteReader)

          While dr.Read

            sysBusy.Message3 = CType(dr.GetInt32("document_number"), String)
            'mark report with prepared date and export the memo field
            If dr.GetString("last_modified").ToLower = "system" Then
              Dim rpt As CMLibrary.ReportDescriptor
              rpt = New ReportDescriptor
              ' Each file is named after the document number, e.g. document 1234 becomes
              ' "1234.cmr". FileMode.Create overwrites any file left from an earlier run.
              rpt.FileName = CType(dr.GetInt32("document_number"), String) & ".cmr"
              rpt.FileDate = dr.GetDateTime("prepared_date")
              rpt.PrepDate = DateTime.Now
              rpt.FileType = "cmr"
              rpt.Description = dr.GetString("report_name")
              rpt.OriginalName = CType(dr.GetInt32("document_number"), String) & ".cmr"
              rpt.Posted = False
              Dim fs As FileStream = New FileStream(practice.ActiveArchiveFolder + "\_Active\" + rpt.FileName, FileMode.Create, FileAccess.Write)
              Dim sw As BinaryWriter = New BinaryWriter(fs)

              ' BinaryWriter writes a char array with no length prefix. The file is the descriptor
              ' text followed directly by the report text.
              sw.Write(rpt.ToString.ToCharArray)
              sw.Write(dr.GetString("report_output").ToCharArray)

              sw.Close()
              fs.Close()

            Else
              ' directly write the memo field to the downloads storage folder and 
              '   track it in the _ActiveDownloads folder
              Dim fs2 As FileStream = New FileStream(practice.ActiveDownloadFolder & "\_Active\" & CType(dr.GetInt32("document_number"), String), FileMode.Create, FileAccess.Write)
              Dim sw2 As BinaryWriter = New BinaryWriter(fs2)

              sw2.Write(dr.GetString("report_output").ToCharArray)

              sw2.Close()
              fs2.Close()

            End If

          End While
          dr.Close()
        End Using

        ' Dropped only after the reader above is disposed, so the table is no longer being read.
        cm.CommandText = "DROP TABLE paradox_docadmin_report_data_basic;"
        cm.ExecuteNonQuery()

        ' Every extended (inspection) report is archived with a descriptor, whatever its
        ' last_modified value.
        cm.CommandText = "SELECT insp.document_number, insp.document_name, insp.last_modified, " & _
            "pd.report_name, pd.report_format, cast(pd.report_output as long varchar) as report_output, pd.prepared_date " & _
            "FROM (paradoc_inspection insp INNER JOIN paradox_docadmin_report_data_extended pd ON insp.inspection_number = pd.inspection_number) " & _
            "inner join client c on insp.client_id = c.client_id;"
        Using dr As New Csla.Data.SafeDataReader(cm.ExecuteReader)

          While dr.Read

            sysBusy.Message3 = CType(dr.GetInt32("document_number"), String)
            Dim rpt As CMLibrary.ReportDescriptor
            rpt = New ReportDescriptor
            rpt.FileName = CType(dr.GetInt32("document_number"), String) & ".cmr"
            rpt.FileDate = dr.GetDateTime("prepared_date")
            rpt.PrepDate = DateTime.Now
            rpt.FileType = "cmr"
            rpt.Description = dr.GetString("report_name")
            rpt.OriginalName = CType(dr.GetInt32("document_number"), String) & ".cmr"
            rpt.Posted = False
            Dim fs As FileStream = New FileStream(practice.ActiveArchiveFolder & "\_Active\" & rpt.FileName, FileMode.Create, FileAccess.Write)
            Dim sw As BinaryWriter = New BinaryWriter(fs)

            sw.Write(rpt.ToString.ToCharArray)
            sw.Write(dr.GetString("report_output").ToCharArray)

            sw.Close()
            fs.Close()

          End While
          dr.Close()
        End Using

        cm.CommandText = "DROP TABLE paradox_docadmin_report_data_extended;"
        cm.ExecuteNonQuery()
      End Using
    Catch ex As Exception
      WriteLog(ex.ToString)
    End Try

  End Sub
#Region " Lock & Unlock "
  ''' <summary>
  ''' The two statements run in order on the caller's command. Callers pair this with UnlockDB in a
  ''' Finally block, so a failed upgrade script still runs the UnlockDB statement.
  ''' </summary>
  Private Sub LockDB(ByVal cm As IDbCommand)

    ' remove all passwords
    cm.CommandType = CommandType.Text
    cm.CommandText = "SET PASSWORD FOR ROOT TO '';"
    cm.ExecuteNonQuery()

    ' set new passwords
    cm.CommandText = "SET PASSWORD FOR ROOT TO '<DB_PASSWORD>' WITH DBADMIN;"
    cm.ExecuteNonQuery()

  End Sub
  Private Sub UnlockDB(ByVal cm As IDbCommand)

    ' remove passwords
    cm.CommandText = "SET PASSWORD FOR ROOT TO '';"
    cm.ExecuteNonQuery()

  End Sub
#End Region

#Region " DB Structure maintenance "
  ''' <summary>
  ''' The copy dtWorking lets rows be removed while newSchema's own "Tables" rows are enumerated.
  ''' After the first loop it holds only tables missing from the current schema. curSchema's
  ''' "Tables" table must be keyed on TABLE_NAME for Rows.Contains to work.
  ''' </summary>
  Private Sub CreateTables(ByVal cm As IDbCommand, ByVal curSchema As DataSet, ByVal newSchema As DataSet)

    sysBusy.Message2 = "Adjusting database objects..."
    Application.DoEvents()

    Dim drNew As DataRow, drCol As DataRow, sqlString As New Text.StringBuilder

    ' create/drop queries are very time consuming.  Thus comparing the 
    ' current schema and the new one and only updating where needed prevents
    ' undue delay in the program update process...

    ' get the table list from the new DB schema
    Dim dtWorking As DataTable, pk(0) As DataColumn
    dtWorking = newSchema.Tables("Tables").Copy

    pk(0) = dtWorking.Columns("TABLE_NAME")
    dtWorking.PrimaryKey = pk

    ' adjust the tables that already exist first
    For Each drNew In newSchema.Tables("Tables").Rows
      If curSchema.Tables("Tables").Rows.Contains(drNew("TABLE_NAME")) Then
        sqlString.Length = 0
        ' The four ALTER statements go out as one command text. Existing tables get only these
        ' standard columns here, and UpdateColumns handles their other column changes.
        sqlString.Append("ALTER TABLE " & drNew("TABLE_NAME").ToString & " ADD COLUMN RECORD_ID AUTOINC; ")
        sqlString.Append("ALTER TABLE " & drNew("TABLE_NAME").ToString & " ADD COLUMN DATE_HIDDEN CHAR(8); ")
        sqlString.Append("ALTER TABLE " & drNew("TABLE_NAME").ToString & " ADD COLUMN REC_VERSION INTEGER; ")
        sqlString.Append("ALTER TABLE " & drNew("TABLE_NAME").ToString & " ADD COLUMN DATEADDED CHAR(20); ")

        cm.CommandText = sqlString.ToString
        cm.ExecuteNonQuery()

        dtWorking.Rows.Remove(dtWorking.Rows.Find(drNew("TABLE_NAME").ToString))

      End If
    Next
    Application.DoEvents()

    ' create remaining new tables
    Dim dvNewColumns As DataView, drv As DataRowView
    For Each drNew In dtWorking.Rows
      ' create the new table
      sqlString.Length = 0
      sqlString.Append("CREATE TABLE " & drNew("TABLE_NAME").ToString & " ( ")

      ' read through columns for table and create DB SQL command
      dvNewColumns = New DataView(newSchema.Tables("Columns"), _
                                  "TABLE_NAME = '" & drNew("TABLE_NAME").ToString & "'", _
                                  "", DataViewRowState.CurrentRows)

      ' Each definition is followed by ", ", and the last separator is cut below. For columns a
      ' and b the text becomes "CREATE TABLE T ( a-def, b-def );".
      For Each drv In dvNewColumns
        drCol = drv.Row

        sqlString.Append(ColumnDefinition(drCol) & ", ")

      Next
      sqlString.Remove(sqlString.Length - 2, 2)
      sqlString.Append(" );")

      cm.CommandType = CommandType.Text
      cm.CommandText = sqlString.ToString
      sysBusy.Message3 = "Creating " & drNew("TABLE_NAME").ToString
      cm.ExecuteNonQuery()

      ' add the standard audit columns
      sqlString.Length = 0
      sqlString.Append("ALTER TABLE ")
      sqlString.Append(drNew("TABLE_NAME").ToString & " ADD COLUMN DATE_MODIFIED CHAR(20); ")
      sqlString.Append("ALTER TABLE ")
      sqlString.Append(drNew("TABLE_NAME").ToString & " ADD COLUMN MODIFIED_BY CHAR(4);")

      cm.CommandText = sqlString.ToString
      cm.ExecuteNonQuery()
      Application.DoEvents()

      ' add the standard tracking columns
      sqlString.Length = 0
      sqlString.Append("ALTER TABLE " & drNew("TABLE_NAME").ToString & " ADD COLUMN DATEADDED CHAR(20); ")
      sqlString.Append("ALTER TABLE " & drNew("TABLE_NAME").ToString & " ADD COLUMN READONLY CHAR(1); ")
      sqlString.Append("ALTER TABLE " & drNew("TABLE_NAME").ToString & " ADD COLUMN ADDEDBY CHAR(50); ")
      sqlString.Append("ALTER TABLE " & drNew("TABLE_NAME").ToString & " ADD COLUMN REQUIRED CHAR(1); ")

      cm.CommandText = sqlString.ToString
      cm.ExecuteNonQuery()

      ' The loop runs backwards because removing a row from the underlying table also drops it
      ' from dvNewColumns. A forward loop would skip rows. Removing these rows keeps UpdateColumns
      ' from trying to add columns the CREATE TABLE already made.
      For i As Integer = dvNewColumns.Count - 1 To 0 Step -1
        drv = dvNewColumns(i)
        drCol = drv.Row

        newSchema.Tables("Columns").Rows.Remove(drCol)

      Next

    Next
    Application.DoEvents()

  End Sub
  ''' <summary>
  ''' Each target column is looked up in the current schema by (TABLE_NAME, COLUMN_NAME), which
  ''' needs a two-column primary key on curSchema's "Columns" table. A type change is tested first,
  ''' then a size change, and otherwise the column is left alone. A missing column is added. Both
  ''' change cases send the same ALTER COLUMN statement with the full new definition.
  ''' </summary>
  Private Sub UpdateColumns(ByVal cm As IDbCommand, ByVal curSchema As DataSet, ByVal newSchema As DataSet)

    sysBusy.Message2 = "Adjusting table columns..."
    sysBusy.Message3 = ""
    Application.DoEvents()

    Dim drCur As DataRow, drNew As DataRow
    Dim newColumnKey(1) As String
    Dim sqlString As New Text.StringBuilder

    newColumnKey(0) = ""
    newColumnKey(1) = ""
    For Each drNew In newSchema.Tables("Columns").Rows

      newColumnKey(0) = drNew("TABLE_NAME").ToString
      newColumnKey(1) = drNew("COLUMN_NAME").ToString

      drCur = curSchema.Tables("Columns").Rows.Find(newColumnKey)
      If Not (drCur Is Nothing) Then
        ' what type of change is it?  name or type
        If drCur("TYPE_NAME").ToString <> drNew("TYPE_NAME").ToString Then
          ' it's a type change.. 
          sqlString.Length = 0
          sqlString.Append("ALTER TABLE " & newColumnKey(0) & " ALTER COLUMN " & newColumnKey(1) & " ")
          sqlString.Append(ColumnDefinition(drNew))
          cm.CommandText = sqlString.ToString
          sysBusy.Message3 = "Adjusting column " & newColumnKey(1)
          cm.ExecuteNonQuery()
        ElseIf drCur("COLUMN_SIZE").ToString <> drNew("COLUMN_SIZE").ToString Then
          ' it's a length change
          sqlString.Length = 0
          sqlString.Append("ALTER TABLE " & newColumnKey(0) & " ALTER COLUMN " & newColumnKey(1) & " ")
          sqlString.Append(ColumnDefinition(drNew))
          cm.CommandText = sqlString.ToString
          sysBusy.Message3 = "Adjusting column " & newColumnKey(1)
          cm.ExecuteNonQuery()
          Application.DoEvents()
        End If

      Else
        sqlString.Length = 0
        sqlString.Append("ALTER TABLE " & newColumnKey(0) & " ADD COLUMN ")
        sqlString.Append(ColumnDefinition(drNew))
        cm.CommandText = sqlString.ToString
        sysBusy.Message3 = "Adding column " & newColumnKey(1)
        cm.ExecuteNonQuery()
        Application.DoEvents()

      End If

    Next
    Application.DoEvents()
  End Sub
  ''' <summary>
  ''' The "Indices" rows must be grouped per index, with the DROP-typed row first and that index's
  ''' column rows after it. A DROP row flushes the pending CREATE INDEX and drops the old index if
  ''' the current schema has it. It then opens a new CREATE INDEX, and each row's column is
  ''' appended. For rows (T, IX, DROP, a) and (T, IX, other, b) the result is "CREATE INDEX IX ON T
  ''' ( a,  b);".
  ''' </summary>
  Private Sub ReIndexDB(ByVal cm As IDbCommand, ByVal curSchema As DataSet, ByVal newSchema As DataSet)

    sysBusy.Message3 = ""
    sysBusy.Message2 = "Adjusting indices..."
    Application.DoEvents()

    Dim sqlString As New Text.StringBuilder
    Dim drCur As DataRow, drNew As DataRow

    If newSchema.Tables.Contains("Indices") Then
      sqlString.Length = 0
      Dim indexKey(2) As String

      indexKey(0) = ""
      indexKey(1) = ""
      indexKey(2) = ""
      For Each drNew In newSchema.Tables("Indices").Rows

        indexKey(0) = drNew("TABLE_NAME").ToString
        indexKey(1) = drNew("INDEX_NAME").ToString
        ' The third key part is fixed, so curSchema's "Indices" table needs a three-column primary
        ' key for Find to match.
        indexKey(2) = CType(1, String)

        ' do we need to drop the index before we apply a new index?
        If drNew("TYPE").ToString = "DROP" Then
          If sqlString.Length > 0 Then
            sqlString.Remove(sqlString.Length - 2, 2)
            sqlString.Append(");")
            cm.CommandText = sqlString.ToString
            cm.ExecuteNonQuery()
            sqlString.Length = 0
          End If

          drCur = curSchema.Tables("Indices").Rows.Find(indexKey)
          If Not (drCur Is Nothing) Then
            cm.CommandText = "DROP INDEX " & indexKey(0) & "." & indexKey(1) & ";"
            cm.ExecuteNonQuery()
            Application.DoEvents()

          End If

          sqlString.Append("CREATE INDEX " & indexKey(1) & " ON " & indexKey(0) & " (")
        End If

        ' creating code for adding an index
        sqlString.Append(" " & drNew("COLUMN_NAME").ToString & ", ")

      Next
      ' Flushes the last index's statement, which no later DROP row closes.
      If sqlString.Length > 0 Then
        sqlString.Remove(sqlString.Length - 2, 2)
        sqlString.Append(");")
        cm.CommandText = sqlString.ToString
        cm.ExecuteNonQuery()
        sqlString.Length = 0
      End If
    End If
    Application.DoEvents()
  End Sub
#End Region


#Region " General DB functions "
  ''' <summary>
  ''' Returns False without running any SQL when the extracted Data\Apps\CMDBList.cmr is absent. A
  ''' script failure is wrapped and rethrown rather than returned as False.
  ''' </summary>
  Private Function UpgradeDBListData(ByVal conn As IDbConnection) As Boolean

    Dim sql_upgrade As String = ""
    Dim sql_script_folder_path As String = ""
    Dim RootFolder_cmr_files As String = ""

    'get sql 
    sql_script_folder_path = CMRegistry.Instance.RootDataPath

    Using stream As Stream = Assembly.GetExecutingAssembly.GetManifestResourceStream("CMLibrary.dblist_Upgrade.sql")
      ' A resource of length 0 or 1 leaves sql_upgrade empty, and the script step below is then
      ' skipped. The placeholder {VERSION_FOLDER} is replaced with the root data path before
      ' execution.
      If stream.Length > 1 Then
        Dim b As Byte() = New Byte(CInt(stream.Length) - 1) {}
        stream.Read(b, 0, CInt(stream.Length))
        Dim aenc As New System.Text.ASCIIEncoding
        sql_upgrade = aenc.GetString(b).Trim.Replace("{VERSION_FOLDER}", sql_script_folder_path)
      End If
      stream.Close()
    End Using

    sysBusy.Message2 = " Upgrading Database List file(s) structure "
    Threading.Thread.Sleep(1000)

    'copy .cmr zip 
    Dim rootFolder As DiskFolder
    rootFolder = New DiskFolder(sql_script_folder_path & "\Data")

    If Not rootFolder.Exists Then
      rootFolder.Create()
    End If

    ' Extracts the archive shipped in the application's Data folder into the root data path, with
    ' both Boolean options of CopyFilesTo set to true. The check below expects it to contain an
    ' Apps folder holding CMDBList.cmr.
    Dim dbAppList As New ZipArchive(New DiskFile(My.Application.Info.DirectoryPath & "\Data\CMDBList.cmr"))
    dbAppList.CopyFilesTo(rootFolder, True, True)

    'check cmr folder exists and cmr file
    rootFolder = New DiskFolder(sql_script_folder_path & "\Data\Apps")

    If Not rootFolder.Exists OrElse Not System.IO.File.Exists(sql_script_folder_path & "\Data\Apps\CMDBList.cmr") Then
      sysBusy.Hide()
      XtraMessageBox.Show("Cannot upgrade your DBList because the '\Data\Apps\CMDBList.cmr' is missing from the " & sql_script_folder_path & " directory. Call your sales person for assistance.")
      Return False
    End If

    If Not String.IsNullOrEmpty(sql_upgrade) Then
      Using cm As IDbCommand = conn.CreateCommand
        cm.CommandTimeout = 0
        Try
          sysBusy.Message2 = "Upgrading Database List file(s) structure"
          Application.DoEvents()
          LockDB(cm)
          Threading.Thread.Sleep(200)

          cm.CommandTimeout = 0
          cm.CommandText = sql_upgrade
          cm.ExecuteNonQuery()

          ' Polls until the connection leaves the Executing state, pumping UI messages so the busy
          ' window stays responsive.
          While cm.Connection.State = ConnectionState.Executing
            Application.DoEvents()
          End While

        Catch ex As Exception
          Throw New Exception("Unable to apply the Database List file upgrade. " & ex.Message, ex)
        Finally
          UnlockDB(cm)
        End Try
      End Using
    End If

    CMDBListConnection.Close()
    ' rootFolder now points at Data\Apps, so only that extracted folder is deleted and Data itself
    ' stays.
    rootFolder.Delete()

    Return True

  End Function

  ''' <summary>
  ''' The resource name is built from db_type and the registry's UpgradeFromVersion as
  ''' "CMLibrary.{db_type}_upgrade_{version}.sql". An empty string comes back when VersionUpgrade is
  ''' off, when no such resource exists (stream is Nothing), or when the resource is 1 byte or
  ''' shorter.
  ''' </summary>
  Private Function GetUpgradeSQL(ByVal db_type As String) As String

    Dim sqlVersionUpgrade As String = ""

    Dim sqlFileName As String = String.Format("CMLibrary.{0}_upgrade_{1}.sql", db_type, CMRegistry.Instance.UpgradeFromVersion)
    'Get path to the sql file (E.g. Version or DBList folder)
    Dim sql_script_folder_path As String = CMRegistry.Instance.RootDataPath

    If CMRegistry.Instance.VersionUpgrade Then

      Using stream As Stream = Assembly.GetExecutingAssembly.GetManifestResourceStream(sqlFileName)
        If Not stream Is Nothing Then
          If stream.Length > 1 Then
            Dim b As Byte() = New Byte(CInt(stream.Length) - 1) {}
            stream.Read(b, 0, CInt(stream.Length))
            Dim aenc As New System.Text.ASCIIEncoding
            sqlVersionUpgrade = aenc.GetString(b).Trim.Replace("{VERSION_FOLDER}", sql_script_folder_path)
          End If
          stream.Close()
        End If
      End Using
    End If

    Return sqlVersionUpgrade

  End Function

  ''' <summary>
  ''' Returns False without touching the database when GetUpgradeSQL yields nothing. Once a script
  ''' exists, the function either returns True after executing it or throws a wrapped exception,
  ''' with UnlockDB still run in Finally.
  ''' </summary>
  Private Function CheckPreviousVersionUpgrade(ByVal conn As IDbConnection, ByVal DB_or_DBList As String) As Boolean

    Dim sqlVersionUpgrade As Object = GetUpgradeSQL(DB_or_DBList)
    Dim isChecked As Boolean = False

    If String.IsNullOrEmpty(sqlVersionUpgrade) Then Return False

    Using cm As IDbCommand = conn.CreateCommand
      cm.CommandTimeout = 0
      Try
        sysBusy.Message3 = ""
        sysBusy.Message2 = ""
        Application.DoEvents()
        LockDB(cm)
        Threading.Thread.Sleep(200)

        If Not String.IsNullOrEmpty(sqlVersionUpgrade) Then
          cm.CommandTimeout = 0
          cm.CommandText = sqlVersionUpgrade
          cm.ExecuteNonQuery()
        End If

        isChecked = True

        While cm.Connection.State = ConnectionState.Executing
          Application.DoEvents()
        End While

      Catch ex As Exception
        Throw New Exception("Unable to apply the version-upgrade fields/tables VFP file upgrade. ", ex)
      Finally
        UnlockDB(cm)
      End Try
    End Using
    Return isChecked

  End Function

#End Region

End Class
