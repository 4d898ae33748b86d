' Builds connection strings for a Jet database file and uses them in two ways: an Advantage
' connection that is reopened on demand, and an OLE DB connection that loads table, column and
' index schema. Both paths read the DISTRAN system key from DT.INI in the program folder to pick
' the file name. Both then pass the string through AddParameters, which sets the user, password
' and data folder from the fields. The schema tables stay cached in fields until SchemaRefresh
' clears them, and SchemaDataSet puts the cached tables into one shared DataSet on every read.
Imports Advantage.Data.Provider
Imports System.Text.RegularExpressions
Imports System.Data
Imports System.Data.OleDb
Imports DevExpress.XtraEditors
Imports CMLibrary.Database

Partial Public Class Database
    Private Class DBListdb
        Private mOleConnectionBase As String = ""
        Private mOleConnectionString As String = ""
        Private mNetConnectionBase As String = ""
        Private mNetConnectionString As String = ""
        Private mUserName As String = ""
        Private mPassword As String = ""
        Private mServername As String = ""
        Private mDataPath As String = ""
        ''' <summary>
        ''' Starts as an unopened connection; dbConnection disposes and replaces it each time it
        ''' finds it not open.
        ''' </summary>
        Private mNETdbConnection As New AdsConnection()
        Private mOLEdbConnection As OleDbConnection = Nothing

        ''' <summary>
        ''' Created once and reused; SchemaDataSet clears and refills its tables on each read.
        ''' </summary>
        Private mDataSet As DataSet = Nothing
        ''' <summary>
        ''' Filled on first use and kept until SchemaRefresh sets it back to Nothing; while filled,
        ''' the connection passed to the schema properties is not queried.
        ''' </summary>
        Private mTables As DataTable = Nothing
        Private mColumns As DataTable = Nothing
        Private mIndexes As DataTable = Nothing

        ''' <summary>
        ''' Rewrites connString so it carries the current user, password and data folder, replacing
        ''' each existing clause or appending a new one. Appending assumes the input already ends
        ''' with ";", which NetConnectionString ensures. Defaults are written back into mUserName
        ''' and mDataPath, so they persist for later calls. For example, with no user set,
        ''' "Provider=X;" becomes "Provider=X;User ID=Admin;Password=;Data Source=&lt;folder&gt;\;".
        ''' </summary>
        Private Function AddParameters(ByVal connString As String) As String
            Dim temp As Match
            Dim search As String = ""
            Dim replace As String = ""
            Dim searchRegex As Regex

            If String.IsNullOrEmpty(mUserName) Then mUserName = "Admin"
            replace = "User ID=" & mUserName & ";"
            ' The pattern needs exactly one whitespace character between "User" and "ID"; a clause
            ' written "UserID=" is not matched, so a User ID clause is appended after it.
            searchRegex = New Regex("(User(\s{1})ID=.*?;)", RegexOptions.IgnoreCase)
            temp = searchRegex.Match(connString)

            If temp.Success = True Then
                search = "(User(\s{1})ID=.*?;)"
                ' Regex.Replace rewrites every matching clause; "$" is doubled because the
                ' replacement string reads "$" as a group reference, so a literal "$" in the name
                ' survives.
                connString = Regex.Replace(connString, search, replace.Replace("$", "$$"), RegexOptions.IgnoreCase)
            Else
                connString += replace
            End If

            ' An unset password becomes the empty string, giving the clause "Password=;".
            If String.IsNullOrEmpty(mPassword) Then mPassword = ""
            replace = "Password=" & mPassword & ";"
            searchRegex = New Regex("(Password=.*?;)", RegexOptions.IgnoreCase)
            temp = searchRegex.Match(connString)

            If temp.Success = True Then
                search = "(Password=.*?;)"
                ' The same doubling keeps a password that contains "$" intact.
                connString = Regex.Replace(connString, search, replace.Replace("$", "$$"), RegexOptions.IgnoreCase)
            Else
                connString += replace
            End If

            ' The registry folder is used only when no DataPath was set; its trailing backslash is
            ' trimmed so the one added below is not doubled.
            If String.IsNullOrEmpty(mDataPath) Then
                mDataPath = CMRegistry.Instance.RootDataPath
                mDataPath = mDataPath.TrimEnd("\")
            End If
            ' The match runs from "Data Source=" through the first ";" and is replaced as a whole.
            ' The file named there is dropped, and the source becomes the data folder with one
            ' trailing backslash. For example, the folder D:\Data gives "Data Source=D:\Data\;".
            replace = "Data Source=" & mDataPath & "\;"

            searchRegex = New Regex("(Data source=.*?;)", RegexOptions.IgnoreCase)
            temp = searchRegex.Match(connString)

            If temp.Success = True Then
                search = "(Data source=.*?;)"
                connString = Regex.Replace(connString, search, replace.Replace("$", "$$"), RegexOptions.IgnoreCase)
            Else
                connString += replace
            End If

            Return connString
        End Function


        ''' <summary>
        ''' Returns the column metadata of the account table through the Advantage connection
        ''' without fetching rows: WHERE false selects nothing, and SchemaOnly asks the reader for
        ''' metadata alone. Reading dbConnection opens a connection first if needed, and the reader
        ''' is closed before the table is returned.
        ''' </summary>
        Protected Friend Function TransactionSetSchemaTable() As DataTable

            Dim cmd As IDbCommand = Me.dbConnection.CreateCommand()
            cmd.CommandType = CommandType.Text

            ' You can set the CommandBehavior=SchemaOnly
            cmd.CommandText = "Select * From account WHERE false"
            Dim dr As IDataReader = cmd.ExecuteReader(CommandBehavior.SchemaOnly)
            Dim dt As DataTable = dr.GetSchemaTable
            dr.Close()

            Return dt
        End Function

        Public Property NetConnectionBase() As String
            Get
                Return mNetConnectionBase
            End Get
            Set(ByVal value As String)
                ' The comparison uses the untrimmed value, and the stored value is always trimmed.
                If Not value = mNetConnectionBase Then
                    mNetConnectionBase = Trim(value)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Rebuilt on every read, so DT.INI is read again each time and the result is also kept in
        ''' mNetConnectionString.
        ''' </summary>
        Public ReadOnly Property NetConnectionString() As String
            Get
                Dim WkArea As String
                Dim bookpmis As String = ""
                Dim pointer As Integer
                Dim ProgramPath As String = CMRegistry.Instance.ProgramFolder
                ' Everything from the first "+" on is dropped, and with no "+" the whole path is
                ' kept. "DT.INI" is joined without a separator, so "C:\Prog\+x" gives
                ' "C:\Prog\DT.INI" and the folder part must end with one.
                pointer = ProgramPath.IndexOf("+")
                Dim ProgramFolder As String = If(pointer < 0, ProgramPath, ProgramPath.Substring(0, pointer))

                If System.IO.File.Exists(ProgramFolder + "DT.INI") Then
                    ReadINIFile(ProgramFolder + "DT.INI", "DISTRAN", "system", bookpmis)
                End If

                ' ReadINIFile upper-cases the value, so "rcm" also selects Practice1.MDB; a
                ' missing file or key leaves bookpmis empty and selects PRACTICE1.mdb.
                If bookpmis = "RCM" Then
                    WkArea = "Practice1.MDB"
                ElseIf bookpmis = "PSU" Then
                    WkArea = "PRACTICE117.mdb"
                Else
                    WkArea = "PRACTICE1.mdb"

                End If


                ' WkArea affects the result only when no base is set; a set base is used as it
                ' stands.
                If String.IsNullOrEmpty(mNetConnectionBase) Then
                    mNetConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & CMRegistry.COASFolder + "\" + WkArea & ";"
                Else
                    mNetConnectionString = mNetConnectionBase
                    ' The trailing ";" keeps the clauses appended by AddParameters separate: "A=1"
                    ' becomes "A=1;User ID=Admin;...".
                    If Not Microsoft.VisualBasic.Right(mNetConnectionString, 1) = ";" Then
                        mNetConnectionString += ";"
                    End If
                End If

                mNetConnectionString = AddParameters(mNetConnectionString)
                Return mNetConnectionString
            End Get
        End Property

        Public Property UserName() As String
            Get
                Return mUserName
            End Get
            Set(ByVal value As String)
                If Not value = mUserName Then
                    mUserName = value
                End If
            End Set
        End Property

        Public Property Password() As String
            Get
                Return mPassword
            End Get
            Set(ByVal value As String)
                If Not value = mPassword Then
                    mPassword = value
                End If
            End Set
        End Property

        Public Property ServerName() As String
            Get
                Return mServername
            End Get
            Set(ByVal value As String)
                If Not value = mServername Then
                    mServername = value
                End If
            End Set
        End Property

        Public Property DataPath() As String
            Get
                Return mDataPath
            End Get
            Set(ByVal value As String)
                If Not value = mDataPath Then
                    ' Trailing backslashes are trimmed, and AddParameters adds exactly one back,
                    ' so "D:\Data\" is stored as "D:\Data".
                    mDataPath = value.TrimEnd("\")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Returns the shared connection and opens a new one whenever the current one is in any
        ''' state but Open; each reopen recomputes NetConnectionString. On failure the full
        ''' exception text is shown in a message box and the exception is rethrown. The field then
        ''' holds the new unopened connection, so the next read tries again.
        ''' </summary>
        Public ReadOnly Property dbConnection() As AdsConnection
            Get
                If Not mNETdbConnection.State = ConnectionState.Open Then
                    mNETdbConnection.Dispose()
                    mNETdbConnection = New AdsConnection(NetConnectionString)
                    Try
                        mNETdbConnection.Open()
                    Catch ex As Exception
                        XtraMessageBox.Show(ex.ToString)
                        Throw
                    End Try
                End If
                Return mNETdbConnection
            End Get
        End Property

        ''' <summary>
        ''' Only the schema caches are dropped, and the next Schema call queries its connection
        ''' again; mDataSet keeps the old tables until SchemaDataSet clears and refills it.
        ''' </summary>
        Public Sub SchemaRefresh()
            mTables = Nothing
            mColumns = Nothing
            mIndexes = Nothing
        End Sub

        ''' <summary>
        ''' Stops at the first matching key; if none matches, KeyValue keeps its incoming value. The
        ''' current section is the last line that started with "[", and it is compared with brackets
        ''' included and case ignored.
        ''' </summary>
        Public Shared Sub ReadINIFile(ByVal INIPath As String, ByVal SectionName As String, _
                               ByVal KeyName As String, ByRef KeyValue As String)
            Using objReader As New System.IO.StreamReader(INIPath)
            Dim section As String = ""
            While Not objReader.EndOfStream
                ' The value of KeyName in section SectionName, upper-cased: "system=rcm" under
                ' [DISTRAN] gives "RCM".
                Dim line As String = objReader.ReadLine().Trim
                ' A header such as "[DISTRAN]" has no "=", so it splits into one part and the
                ' length check skips it.
                If line.StartsWith("[") Then section = line
                ' The value is only the text between the first and second "=", so "system = psu =
                ' x" yields "PSU".
                Dim pair() As String = line.Split("="c)
                If pair.Length > 1 AndAlso String.Compare(section, "[" & SectionName & "]", True) = 0 AndAlso String.Compare(pair(0).Trim, KeyName, True) = 0 Then
                    KeyValue = pair(1).Trim.ToUpper
                    Exit While
                End If
            End While
            End Using

        End Sub

        ''' <summary>
        ''' Each read reopens the Jet file and rebuilds the DataSet's table list. The three tables
        ''' come from the caches, so their contents change only after SchemaRefresh.
        ''' </summary>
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
                ' Requires a "+" in the program path: with none, IndexOf returns -1 and Substring
                ' throws ArgumentOutOfRangeException.
                Dim ProgramFolder As String = ProgramPath.Substring(0, pointer)

                If System.IO.File.Exists(ProgramFolder + "DT.INI") Then
                    ReadINIFile(ProgramFolder + "DT.INI", "DISTRAN", "system", pms)
                End If

                If pms = "RCM" Then
                    [mybase] = "Practice1.MDB"
                ElseIf pms = "PSU" Then
                    [mybase] = "PRACTICE117.mdb"
                Else
                    [mybase] = "PRACTICE1.mdb"

                End If


                conn = New OleDbConnection(AddParameters("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & _
                                                CMRegistry.COASFolder & "\" & [mybase] & ";"))
                Try
                    conn.Open()

                    ' Clearing first is required because a DataTable can belong to only one
                    ' DataSet, and the same cached tables are added again on every read.
                    mDataSet.Tables.Clear()
                    mDataSet.Tables.Add(SchemaTables(conn))
                    mDataSet.Tables.Add(SchemaColumns(conn))
                    mDataSet.Tables.Add(SchemaIndexes(conn))
                Finally
                    conn.Close()
                    conn.Dispose()
                End Try
                Return mDataSet
            End Get
        End Property

        ''' <summary>
        ''' As the default property it can be read as obj(conn). TABLE_NAME is made the primary key
        ''' so rows can be found by name with Rows.Find; setting that key throws if two rows share a
        ''' name.
        ''' </summary>
        Default Public ReadOnly Property SchemaTables(ByVal conn As OleDbConnection) As DataTable
            Get
                If mTables Is Nothing Then
                    mTables = conn.GetSchema("TABLES")

                    Dim dcKey() As DataColumn = {mTables.Columns("TABLE_NAME")}
                    mTables.PrimaryKey = dcKey
                End If
                Return mTables
            End Get
        End Property

        ReadOnly Property SchemaColumns(ByVal conn As OleDbConnection) As DataTable
            Get
                ' The table cache is filled first, so both caches come from the same connection.
                If mTables Is Nothing Then mTables = SchemaTables(conn)

                If mColumns Is Nothing Then
                    mColumns = conn.GetSchema("COLUMNS")

                    Dim dcKey() As DataColumn = {mColumns.Columns("TABLE_NAME"),
                                                 mColumns.Columns("COLUMN_NAME")}
                    mColumns.PrimaryKey = dcKey
                End If
                Return mColumns
            End Get
        End Property

        ''' <summary>
        ''' The key spans table, index and column because an index over several columns has one row
        ''' per column.
        ''' </summary>
        ReadOnly Property SchemaIndexes(ByVal conn As OleDbConnection) As DataTable
            Get
                If mIndexes Is Nothing Then
                    mIndexes = conn.GetSchema("INDEXES")

                    Dim dcKey() As DataColumn = {mIndexes.Columns("TABLE_NAME"),
                                                 mIndexes.Columns("INDEX_NAME"),
                                                 mIndexes.Columns("COLUMN_NAME")}
                    mIndexes.PrimaryKey = dcKey
                End If

                Return mIndexes
            End Get
        End Property

    End Class
End Class
