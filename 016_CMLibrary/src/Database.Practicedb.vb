' Builds and holds the connection to the practice database, and turns the column metadata of
' queries into schema field items. The nested Practicedb class keeps a user name, a password, a
' data path and a base connection string. NetConnectionString merges these, with a provider chosen
' from Settings.ini, into the string that dbConnection uses to open an AdsConnection when one is
' needed. The Database methods run a query with CommandBehavior.SchemaOnly, through the Advantage
' provider or SqlClient depending on CMRegistry's PMSName, and hand the resulting schema table to
' a helper that adds one SchemaItem per column to the Schema. Other methods return small fixed
' lookup tables or merge CMReceiver columns into a given schema table.
Imports System.IO
Imports System.Text.RegularExpressions
Imports Advantage.Data.Provider
Imports System.Data.Common


Partial Public Class Database

#Region " Practicedb "
    Partial Private Class Practicedb
        'used to replace userid on the connection string

        Private mNETConnectionBase As String = ""
        ''' <summary>
        ''' Holds the last string built by the NetConnectionString getter, which rebuilds it from
        ''' scratch on every read, so earlier contents never carry over.
        ''' </summary>
        Private mNETConnectionString As String = ""

        Private mUserName As String = ""
        Private mPassword As String = ""
        Private mServername As String = ""
        Private mDataPath As String = ""
        ''' <summary>
        ''' Starts as an unopened connection, so its state is not Open and the first read of
        ''' dbConnection creates and opens a real one.
        ''' </summary>
        Private mNETdbConnection As New AdsConnection

        ''' <summary>
        ''' Cached schema data. SchemaRefresh sets the three DataTables back to Nothing; mDataSet is
        ''' not touched there.
        ''' </summary>
        Private mDataSet As DataSet = Nothing
        Private mTables As DataTable = Nothing
        Private mColumns As DataTable = Nothing
        Private mIndexes As DataTable = Nothing

        ''' <summary>
        ''' Puts UserName, Password and DataPath into connString, one key at a time and always in
        ''' that order. An existing key is overwritten and a missing key is appended. The text is
        ''' never parsed any further.
        ''' </summary>
        Private Function AddParameters(ByVal connString As String) As String

            Dim pattern As String = ""
            Dim usr As String = ""

            'set up the userid parameter
            usr = "User Id=" & mUserName & ";"

            ' This detection pattern accepts a value without a closing semicolon. The replace
            ' pattern below needs that semicolon, which NetConnectionString ensures by ending the
            ' string with ";" before it calls here.
            Dim re As New Regex("User Id=([^;]*)(\s*;){0,1}", RegexOptions.IgnoreCase)
            Dim m As Match = re.Match(connString)

            If m.Success Then
                'found the parameter
                pattern = "(User Id=)([^;]*;)"
                ' Doubling "$" keeps Regex.Replace from reading a dollar sign in the user name as
                ' a group reference. Every occurrence of the key is replaced, for example "User
                ' Id=old;" becomes "User Id=u;".
                connString = Regex.Replace(connString, pattern, usr.Replace("$", "$$"), RegexOptions.IgnoreCase)
            Else
                'no user defined 
                connString = connString & usr
            End If

            'set up the password parameter
            usr = "Password=" & mPassword & ";"

            ' Same detect-then-replace-or-append step as for User Id, now for the password.
            re = New Regex("Password=([^;]*)(\s*;){0,1}", RegexOptions.IgnoreCase)
            m = re.Match(connString)

            If m.Success Then
                'found the parameter
                pattern = "(Password=)([^;]*;)"
                ' The password is escaped the same way, so a value such as "a$1" is written
                ' literally instead of being read as a substitution.
                connString = Regex.Replace(connString, pattern, usr.Replace("$", "$$"), RegexOptions.IgnoreCase)
            Else
                'no user defined 
                connString = connString & usr
            End If

            'setup the data path
            usr = "Data Source=" & mDataPath & ";"

            ' DataPath has trailing backslashes removed by its setter, so the value written here
            ' never ends in "\".
            re = New Regex("Data Source=([^;]*)(\s*;){0,1}", RegexOptions.IgnoreCase)
            m = re.Match(connString)

            If m.Success Then
                'found the parameter
                pattern = "(Data Source=)([^;]*;)"
                connString = Regex.Replace(connString, pattern, usr.Replace("$", "$$"), RegexOptions.IgnoreCase)
            Else
                'no user defined 
                connString = connString & usr
            End If

            ' Worked example: with an empty base, UserName "u", Password "p" and DataPath
            ' "C:\Data", the caller gets "Provider=Advantage.OLEDB;Advantage Server
            ' Type=Local;User Id=u;Password=p;Data Source=C:\Data;".
            Return connString

        End Function 'addparameters

        Property NetConnectionBase() As String
            Get
                Return mNETConnectionBase
            End Get

            Set(ByVal Value As String)
                If Value <> mNETConnectionBase Then
                    ' The stored value is trimmed, but the comparison above uses the untrimmed
                    ' input. Setting "abc " after "abc" therefore assigns again, and the result is
                    ' still "abc".
                    mNETConnectionBase = Trim(Value)
                End If
            End Set
        End Property 'NetConnectionBase

        Public ReadOnly Property NetConnectionString() As String
            Get
                Dim value As String = ""
                Dim dataProvider As String = ""
                ' The program folder comes from CMRegistry on every read, so a change there
                ' affects the next connection string built.
                Dim programFolder As String = CMRegistry.Instance.ProgramFolder
                ' Settings.ini is read from the folder before "\TalnoTiaV" in ProgramFolder, or from
                ' ProgramFolder itself when it has no "\TalnoTiaV".
                Dim ndx As Integer = programFolder.IndexOf("\TalnoTiaV")

                Dim folder As String = If(ndx < 0, programFolder, programFolder.Substring(0, ndx))

                If File.Exists(folder & "\Settings.ini") Then
                    ' ReadINIFile fills value only when the file exists. Otherwise value stays ""
                    ' and the OLEDB default below applies.
                    ReadINIFile(folder & "\Settings.ini", "Database", "PracticeProvider", value)
                End If

                ' Only the exact strings "ADO" and "ADO.Net" are told apart. Any other value,
                ' including an empty one, gives the same provider as "ADO".
                If value = "ADO" Then
                    dataProvider = "Advantage.OLEDB"
                ElseIf value = "ADO.Net" Then
                    dataProvider = "Advantage.Data.Provider"
                Else
                    dataProvider = "Advantage.OLEDB"    'use as default
                End If

                ' The provider chosen above is only used in this branch. A non-empty base string
                ' keeps whatever provider text it already holds.
                If String.IsNullOrEmpty(mNETConnectionBase) Then
                    'create a default connection string
                    mNETConnectionString = "Provider=" & dataProvider & ";Advantage Server Type=Local;"

                Else
                    'arbitrarily filling mNETConnectionString
                    mNETConnectionString = mNETConnectionBase

                    ' Guarantees a trailing semicolon, which AddParameters needs both for its
                    ' replace patterns and for appending new keys cleanly.
                    If Right(mNETConnectionString, 1) <> ";" Then
                        'add a semicolon to the end
                        mNETConnectionString = mNETConnectionString & ";"
                    End If
                End If

                ' Credentials and data path are always applied last, so they override any User Id,
                ' Password or Data Source already present in the base string.
                mNETConnectionString = AddParameters(mNETConnectionString)

                Return mNETConnectionString

            End Get

        End Property 'NetConnectionString

        Public Property UserName() As String
            Get
                Return mUserName
            End Get
            Set(ByVal Value As String)
                ' In Visual Basic, Nothing compares equal to "", so assigning Nothing while the
                ' field is "" leaves it as "". The same holds for the Password, ServerName and
                ' DataPath setters.
                If Value <> mUserName Then
                    mUserName = Value
                End If
            End Set

        End Property 'UserName

        Public Property Password() As String
            Get
                Return mPassword
            End Get
            Set(ByVal Value As String)
                If Value <> mPassword Then
                    mPassword = Value
                End If
            End Set

        End Property 'Password

        Public Property ServerName() As String
            Get
                Return mServername
            End Get
            Set(ByVal Value As String)
                If Value <> mServername Then
                    mServername = Value
                End If
            End Set

        End Property 'ServerName

        Public Property DataPath() As String
            Get
                Return mDataPath
            End Get
            Set(ByVal Value As String)
                If Value <> mDataPath Then
                    ' Trailing backslashes are stripped, for example "C:\Data\\" becomes
                    ' "C:\Data".
                    mDataPath = Value.TrimEnd(New Char() {"\"c})
                End If
            End Set

        End Property 'DataPath

        Public ReadOnly Property dbConnection() As AdsConnection

            Get
                ' Any state other than Open, including Closed or Broken, leads to a new connection
                ' built from a freshly computed NetConnectionString. Credential changes therefore
                ' take effect on the next read after the connection has closed.
                If mNETdbConnection.State <> ConnectionState.Open Then
                    mNETdbConnection = New AdsConnection(NetConnectionString)
                    mNETdbConnection.Open()
                End If

                Return mNETdbConnection
            End Get

        End Property 'dbConnection

        Public Sub SchemaRefresh()
            ' Clears the cached tables, columns and indexes so that later schema reads cannot
            ' return stale tables.
            mTables = Nothing
            mColumns = Nothing
            mIndexes = Nothing
        End Sub

    End Class
#End Region 'Practicedb


#Region " AddStoredProcedureColumns "
    ''' <summary>
    ''' Finds the result columns of tableitem.SQLString without fetching any rows and adds them to
    ''' schema as fields of that table. When PMSName is "EPIMS" (compared in upper case) the
    ''' Advantage provider is used, and SqlClient otherwise. Both branches use
    ''' Declares.db.PracticeConnectionString.
    ''' </summary>
    Public Sub AddStoredProcedureColumns(ByVal schema As Schema, ByVal tableitem As SchemaItem)

        Dim myConnection As AdsConnection
        Dim mySelectCommand As AdsCommand
        Dim mySchemaTable As DataTable
        Dim myReader As IDataReader

        If CMRegistry.Instance.PMSName.ToUpper = "EPIMS" Then
            mySelectCommand = New AdsCommand
            myConnection = New AdsConnection(Declares.db.PracticeConnectionString)
            mySelectCommand.Connection = myConnection
            mySelectCommand.CommandType = CommandType.Text
            'sql command can not contain a @ or +  characters
            'replacing any parameter with a dummy value
            mySelectCommand.CommandText = DummyParms(tableitem.SQLString)
            Try
                mySelectCommand.Connection.Open()
                ' SchemaOnly returns only column metadata, so the placeholder values put in by
                ' DummyParms are never evaluated against data.
                myReader = mySelectCommand.ExecuteReader(CommandBehavior.SchemaOnly)
                mySchemaTable = myReader.GetSchemaTable
                myReader.Close()
                mySelectCommand.Connection.Close()
                mySelectCommand.Dispose()
            Finally
                ' The Finally block disposes the command and connection even when Open or
                ' ExecuteReader throws. The exception then propagates, and AddFieldsAndSequence is
                ' not reached.
                mySelectCommand.Dispose()
                myConnection.Dispose()
            End Try
            AddFieldsAndSequence(mySchemaTable, schema, tableitem)

        Else
            Dim mySelectCommandS As New SqlClient.SqlCommand
            Dim myConnectionS As New SqlClient.SqlConnection(Declares.db.PracticeConnectionString)
            mySelectCommandS.Connection = myConnectionS
            mySelectCommandS.CommandType = CommandType.Text
            'sql command can not contain a @ or +  characters
            'replacing any parameter with a dummy value
            mySelectCommandS.CommandText = DummyParms(tableitem.SQLString)
            Dim mySchemaTableS As DataTable
            Try
                mySelectCommandS.Connection.Open()
                ' Same metadata-only read as the Advantage branch, through SqlClient.
                Dim myReaderS As IDataReader = mySelectCommandS.ExecuteReader(CommandBehavior.SchemaOnly)
                mySchemaTableS = myReaderS.GetSchemaTable
                myReaderS.Close()
                mySelectCommandS.Connection.Close()
                mySelectCommandS.Dispose()
            Finally
                mySelectCommandS.Dispose()
                myConnectionS.Dispose()
            End Try
            AddFieldsAndSequence(mySchemaTableS, schema, tableitem)


        End If

    End Sub

    Private Function DummyParms(ByVal sqlString As String) As String
        ' "@" and the name characters that follow it become '1', so "WHERE id=@id AND x=@x"
        ' becomes "WHERE id='1' AND x='1'". The query only has to parse, because it is run with
        ' SchemaOnly.
        Dim pattern As String = "[@][\w@#$]*"
        ' Every "@" begins a match, and the word characters, "@", "#" and "$" after it are
        ' consumed too, so "@@ROWCOUNT" becomes a single '1'.
        Return Regex.Replace(sqlString, pattern, "'1'")
    End Function

    ''' <summary>
    ''' Turns each row of a GetSchemaTable result into a field SchemaItem owned by tableItem,
    ''' numbering the fields in steps of 10. Three columns get sequences 10, 20 and 30, which leaves
    ''' gaps so that items can be placed between them.
    ''' </summary>
    Private Sub AddFieldsAndSequence(ByVal fieldsTable As DataTable, ByVal schema As Schema, ByVal tableItem As SchemaItem)
        Dim item As SchemaItem
        Dim sequence As Integer = 0
        For Each Row As DataRow In fieldsTable.Rows
            sequence += 10
            item = New SchemaItem
            item.MakeField(System.Guid.NewGuid, tableItem.ID, tableItem.Band, sequence, True, Row("ColumnName").ToString, Row("DataTypeName").ToString)
            item.Description = ""
            ' The alias comes from mAliasList, looked up by table name and field name, so the name
            ' passed to MakeField must already be set on item.
            item.ItemAlias = mAliasList.GetAlias(tableItem.Name, item.Name)
            item.Size = CInt(Row("ColumnSize"))
            item.SQLString = ""
            schema.Add(item)
        Next
    End Sub

    ''' <summary>
    ''' Like AddFieldsAndSequence, but it keeps the column's own ordinal as the sequence and reads a
    ''' "SQLString" column from fieldsTable. BaseColumnName and SQLString must not be DBNull,
    ''' because CStr of DBNull throws.
    ''' </summary>
    Private Sub AddFields(ByVal fieldsTable As DataTable, ByVal schema As Schema, ByVal tableItem As SchemaItem)
        Dim item As SchemaItem
        For Each Row As DataRow In fieldsTable.Rows
            item = New SchemaItem
            item.MakeField(System.Guid.NewGuid, tableItem.ID, tableItem.Band, CInt(Row("ColumnOrdinal")), True, Row("ColumnName").ToString, Row("DataTypeName").ToString)
            item.Description = ""
            If String.IsNullOrEmpty(CStr(Row("BaseColumnName"))) Then
                item.ItemAlias = mAliasList.GetAlias(tableItem.Name, item.Name)
            Else
                ' A non-empty base column name becomes the alias with its underscores removed, for
                ' example "PT__LAST_NAME" becomes "PTLASTNAME".
                item.ItemAlias = CStr(Row("BaseColumnName")).Replace("__", "").Replace("_", "")
            End If
            item.Size = CInt(Row("ColumnSize"))
            item.SQLString = CStr(Row("SQLString"))
            schema.Add(item)
        Next
    End Sub

    ''' <summary>
    ''' Returns a fixed in-memory table of PMSName, ApptReason and Value rows. Nothing here reads a
    ''' database.
    ''' </summary>
    Public Function GetMiscellaneousDataTable() As DataTable

        Dim values As DataTable = New DataTable
        values.Columns.Add("PMSName", Type.GetType("System.String"))
        values.Columns.Add("ApptReason", Type.GetType("System.String"))
        values.Columns.Add("Value", Type.GetType("System.String"))
        Dim row As DataRow
        row = values.NewRow()
        row("PMSName") = "PRACTICED"
        row("ApptReason") = "POUND"
        row("Value") = "#"
        values.Rows.Add(row)
        row = values.NewRow()
        row("PMSName") = "PRACTICED"
        row("ApptReason") = "STAR"
        row("Value") = "*"
        values.Rows.Add(row)
        row = values.NewRow()
        row("PMSName") = "PRACTICED"
        row("ApptReason") = "COLON"
        row("Value") = ":"
        values.Rows.Add(row)
        row = values.NewRow()
        row("PMSName") = "COMPASS"
        row("ApptReason") = "EMAIL"
        row("Value") = "RESTORE PT EMAIL ADDRESS"
        values.Rows.Add(row)
        row = values.NewRow()
        row("PMSName") = "COMPASS"
        row("ApptReason") = "RESTORE_HP_PHONE"
        row("Value") = "RESTORE PT HOME PHONE"
        values.Rows.Add(row)
        Return values

    End Function

    ''' <summary>
    ''' Returns one fixed row keyed by PMSName "Default", in the same three-column layout as the
    ''' other lookup tables.
    ''' </summary>
    Public Function GetRepeatAppointmentDataTable() As DataTable

        Dim values As DataTable = New DataTable
        values.Columns.Add("PMSName", Type.GetType("System.String"))
        values.Columns.Add("ApptReason", Type.GetType("System.String"))
        values.Columns.Add("Value", Type.GetType("System.String"))
        Dim row As DataRow
        row = values.NewRow()
        row("PMSName") = "Default"
        row("ApptReason") = "RPT_APPT_STRING"
        row("Value") = ".repeat"
        values.Rows.Add(row)
        Return values

    End Function

    ''' <summary>
    ''' Fixed appointment reason rows for the "Compass" PMSName. Each ApptReason maps to its Value
    ''' text.
    ''' </summary>
    Public Function GetAppointmentReasonDataTable() As DataTable

        Dim values As DataTable = New DataTable
        values.Columns.Add("PMSName", Type.GetType("System.String"))
        values.Columns.Add("ApptReason", Type.GetType("System.String"))
        values.Columns.Add("Value", Type.GetType("System.String"))
        Dim row As DataRow
        row = values.NewRow()
        row("PMSName") = "Compass"
        row("ApptReason") = "BREATH"
        row("Value") = "BREATH TEST"
        values.Rows.Add(row)
        row = values.NewRow()
        row("PMSName") = "Compass"
        row("ApptReason") = "CLEAN LASER"
        row("Value") = "CLEAN/SCALE LASER"
        values.Rows.Add(row)
        row = values.NewRow()
        row("PMSName") = "Compass"
        row("ApptReason") = "CLEAN QUAD"
        row("Value") = "CLEAN/SCALE QUAD"
        values.Rows.Add(row)
        row = values.NewRow()
        row("PMSName") = "Compass"
        row("ApptReason") = "CLEAN RP"
        row("Value") = "CLEAN/SRPDDS D2353"
        values.Rows.Add(row)
        row = values.NewRow()
        row("PMSName") = "Compass"
        row("ApptReason") = "COMP OPTOM"
        row("Value") = "COMP OPTOMETRIST EXAM"
        values.Rows.Add(row)
        row = values.NewRow()
        row("PMSName") = "Compass"
        row("ApptReason") = "ENDO MOLAR"
        row("Value") = "ENDO MOLAR D3320"
        values.Rows.Add(row)
        row = values.NewRow()
        row("PMSName") = "Compass"
        row("ApptReason") = "EXAM"
        row("Value") = "EXAM"
        values.Rows.Add(row)
        row = values.NewRow()
        row("PMSName") = "Compass"
        row("ApptReason") = "EXAM FULLMO"
        row("Value") = "EXAM/XRAY FULLMOUTH"
        values.Rows.Add(row)
        Return values

    End Function

    ''' <summary>
    ''' Builds field items from a table whose rows have FieldName, FieldDescription and Length
    ''' columns, not from a GetSchemaTable result. Sequences run 10, 20, 30 and so on, as in
    ''' AddFieldsAndSequence.
    ''' </summary>
    Public Sub AddObjectFields(ByVal fieldsTable As DataTable, ByVal schema As Schema, ByVal tableItem As SchemaItem)
        Dim i As Integer = 0
        Dim sequence As Integer = 0
        For Each Row As DataRow In fieldsTable.Rows
            sequence += 10
            ' Gives the zero-based row position, for example sequence 30 gives 2.
            i = CInt((sequence / 10) - 1)
            Dim item As SchemaItem = New SchemaItem
            If String.IsNullOrEmpty(Row("BaseColumnName").ToString) Then
            End If
            item.MakeField(System.Guid.NewGuid, tableItem.ID, tableItem.Band, sequence, True, Row("FieldName").ToString, Row("FieldDescription").ToString)
            item.Description = ""

            ' Without an alias list, the alias is the field name with its underscores removed, for
            ' example "PT_LAST__NAME" becomes "PTLASTNAME".
            If Not mAliasList Is Nothing Then
                item.ItemAlias = mAliasList.GetAlias(tableItem.Name, item.Name)
            Else
                item.ItemAlias = item.Name.Replace("__", "").Replace("_", "")
            End If
            item.Size = CInt(Row("Length"))
            item.SQLString = ""
            schema.Add(item)
        Next
    End Sub

    ''' <summary>
    ''' Adds to schemaTable the columns of CMReceiver that it does not already hold, matching each
    ''' column's BaseColumnName against schemaTable's ColumnName. It uses Declares.db.CMConnection,
    ''' which must already be open.
    ''' </summary>
    Private Sub AddCMReceiverSchema(ByVal schemaTable As DataTable)
        Dim fieldsTable As DataTable
        Dim row As DataRow
        Dim dbCommand As IDbCommand
        Dim dbReader As IDataReader

        dbCommand = Declares.db.CMConnection.CreateCommand
        dbCommand.CommandType = CommandType.Text
        dbCommand.CommandText = "SELECT * FROM CMReceiver WHERE BandNumber > 0 ORDER BY BandNumber, Position"
        ' Only the column layout of CMReceiver is read. Its WHERE and ORDER BY clauses do not
        ' affect the metadata returned.
        dbReader = dbCommand.ExecuteReader(CommandBehavior.SchemaOnly)
        fieldsTable = dbReader.GetSchemaTable
        dbReader.Close()
        dbCommand.Dispose()

        ' Called before the loop, so the row it adds to fieldsTable goes through the same merge as
        ' CMReceiver's own columns.
        Utilities.AddSchemaRow(fieldsTable, "CMColumnName", Type.GetType("System.String"), 5)
        For Each fieldRow As DataRow In fieldsTable.Rows
            ' The filter is applied again on each pass and DefaultView sees rows added earlier in
            ' the loop, so a base column name that appears twice is added only once.
            schemaTable.DefaultView.RowFilter = "ColumnName = '" & fieldRow("BaseColumnName").ToString & "'"
            If schemaTable.DefaultView.Count = 0 Then
                row = schemaTable.NewRow
                For i As Integer = 0 To schemaTable.Columns.Count - 1
                    ' Only columns present in both tables are copied. The other columns of the new
                    ' row keep their defaults.
                    If fieldsTable.Columns.Contains(schemaTable.Columns(i).ColumnName) Then
                        row(i) = fieldRow(schemaTable.Columns(i).ColumnName)
                    End If
                Next
                schemaTable.Rows.Add(row)
            End If
        Next
        ' Clearing the filter matters because DefaultView is shared, and a leftover filter would
        ' hide rows from later users of schemaTable.
        schemaTable.DefaultView.RowFilter = ""
        fieldsTable.Dispose()
    End Sub

#End Region 'AddStoredProcedureColumns

End Class
