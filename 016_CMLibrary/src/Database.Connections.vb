' Opens and caches the connections to the CM DBList, CM practice and MCD databases, and builds,
' saves and loads the PMS schema that describes the practice data. Each connection getter checks a
' shared connection field and rebuilds it only when it is not open. The rebuild retries through
' WaitBeforeReconnect, which counts attempts and throws once the limit is reached. On the schema
' side, GeneratePMSSchema walks bands, then tables, then columns from mPMSPractice.Schema into
' mSchema and writes it to a binary file and an XML file. PMSSchema instead loads a binary copy of
' the schema from an embedded resource the first time it is read. mSchema and mAliasList are
' shared by both paths, so whichever one runs last decides what later readers see.
Imports System.Reflection
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.IO
Imports System.Xml.Serialization

Imports CMLibrary.CollectionBase
Imports CMLibrary.SchemaBase
Imports CMLibrary.Declares
Imports System.Data.OleDb
Imports DevExpress.XtraEditors

Partial Public Class Database

#Region " Database "

#Region " Private "
    ''' <summary>
    ''' Counts connection checks, not pauses. A connector gives up after 10 failed checks, which
    ''' includes 9 pauses of 200 ms, about 1.8 seconds in total.
    ''' </summary>
    Private Const ConnectAttemptLimit As Integer = 10

    ''' <summary>
    ''' The counter is passed ByRef so the caller's loop variable moves forward on every call. Trace
    ''' from 0: checks that fail raise it to 1 through 9 and sleep each time, and the 10th failure
    ''' reaches the limit and throws before sleeping.
    ''' </summary>
    Private Sub WaitBeforeReconnect(ByRef attempts As Integer)
        attempts += 1
        If attempts >= ConnectAttemptLimit Then
            Throw New InvalidOperationException("The database connection could not be opened.")
        End If
        System.Threading.Thread.Sleep(200)
    End Sub

#End Region

#Region " Properties"
    ' Setup a property for each Public variable in the .PROG Project
    Public Property PostingMgr() As PMS.IPosting
        Get
            Return mPostingMgr
        End Get
        Set(ByVal Value As PMS.IPosting)
            mPostingMgr = Value
        End Set
    End Property
    Public Property LoginMgr() As ILoginManager
        Get
            Return mLoginMgr
        End Get
        Set(ByVal Value As ILoginManager)
            mLoginMgr = Value
        End Set
    End Property
    Public Property PracticeChooser() As PMS.IPracticeChooser
        Get
            Return mPracticeChooser
        End Get
        Set(ByVal Value As PMS.IPracticeChooser)
            mPracticeChooser = Value
        End Set
    End Property
#End Region

#End Region

#Region " Connections "

#Region " CM DBList "

    Private Function CMDBListAdminConnection() As Advantage.Data.Provider.AdsConnection
        ' Returns Nothing when no root data path is registered, so callers of this overload must
        ' handle a Nothing connection.
        If Not String.IsNullOrEmpty(CMRegistry.Instance.RootDataPath) Then
            Return CMDBListAdminConnection(CMRegistry.Instance.RootDataPath)
        End If

        Return Nothing
    End Function

    Private Function CMDBListAdminConnection(ByVal dataPath As String) As Advantage.Data.Provider.AdsConnection
        ' Closes any connection that is not already closed, so the admin settings below always
        ' produce a new connection and never reuse a shared one opened with other credentials.
        If mCMDBListConnection.State <> ConnectionState.Closed Then mCMDBListConnection.Close()

        Dim attempts As Integer = 0
' Every pass through this label sets all connection settings again and reads dbConnection again.
' attempts is declared before the label so the count survives the GoTo.
WaitForEnabled:
        mCMDBList.DataPath = dataPath
        mCMDBList.UserName = ECo8dAxFuP8Y8VDWW5.f.Ygi2Fh0hm(62078)
        ' The password comes from apwS here, while CMDBListConnection uses a looked-up value. Both
        ' store their result in mCMDBListConnection, so whichever one opened the connection last
        ' is the one the property hands back while it stays open.
        mCMDBList.Password = apwS()
        mCMDBList.ServerName = ""
        mCMDBList.NetConnectionBase = mCMDBListConnectionBaseNET
        mCMDBListConnection = mCMDBList.dbConnection

        ' Jumps back after a short pause until the connection reports Open, and throws once the
        ' attempt limit is reached.
        If mCMDBListConnection.State <> ConnectionState.Open Then
            WaitBeforeReconnect(attempts)
            GoTo WaitForEnabled
        End If

        Return mCMDBListConnection
    End Function

    ''' <summary>
    ''' conn - retrurns an open connection to cmDBList
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property CMDBListConnection() As Advantage.Data.Provider.AdsConnection
        Get
            ' The shared connection is rebuilt only when it is not Open. An open connection is
            ' returned as it is, whatever credentials opened it.
            If mCMDBListConnection.State <> ConnectionState.Open Then
                Dim attempts As Integer = 0
                Do
                    mCMDBList.DataPath = CMRegistry.Instance.RootDataPath
                    mCMDBList.UserName = ECo8dAxFuP8Y8VDWW5.f.Ygi2Fh0hm(62094)
                    mCMDBList.Password = ECo8dAxFuP8Y8VDWW5.f.Ygi2Fh0hm(62106)
                    mCMDBList.ServerName = ""
                    mCMDBList.NetConnectionBase = mCMDBListConnectionBaseNET
                    mCMDBListConnection = mCMDBList.dbConnection
                    ' A failed check pauses and counts toward the limit, and the loop condition
                    ' then sends control back to reconfigure and retry.
                    If mCMDBListConnection.State <> ConnectionState.Open Then WaitBeforeReconnect(attempts)
                Loop While mCMDBListConnection.State <> ConnectionState.Open
            End If

            Return mCMDBListConnection
        End Get
    End Property

    Public ReadOnly Property cmDBListSchema() As DataSet
        Get
            ' Reads mCMDBList.dbConnection directly instead of going through CMDBListConnection.
            ' It gets no retry loop, and mCMDBListConnection is left unchanged.
            Return CurrentSchema(mCMDBList.dbConnection)
        End Get
    End Property

#End Region

#Region " CM Practice "
    Private Function CMAdminConnection() As Advantage.Data.Provider.AdsConnection
        ' Follows the same close-and-retry pattern as the DBList admin connector, but uses the
        ' practice's CM data path and mCMConnectionBaseNET.
        If mCMConnection.State <> ConnectionState.Closed Then mCMConnection.Close()

        Dim attempts As Integer = 0
WaitForEnabled:
        mCMPractice.DataPath = practice.CMDataPath
        mCMPractice.UserName = ECo8dAxFuP8Y8VDWW5.f.Ygi2Fh0hm(62126)
        mCMPractice.Password = apwS()
        mCMPractice.ServerName = ""
        mCMPractice.NetConnectionBase = mCMConnectionBaseNET
        ' If dbConnection throws, the exception is wrapped with a message that includes
        ' practice.CMDataPath and leaves at once with no retry. Only a connection that is created
        ' but not Open goes through the retry path.
        Try
            mCMConnection = mCMPractice.dbConnection
        Catch ex As System.Exception
            Throw New System.Exception(ECo8dAxFuP8Y8VDWW5.f.Ygi2Fh0hm(62142) & _
                    practice.CMDataPath & ECo8dAxFuP8Y8VDWW5.f.Ygi2Fh0hm(62260), ex)
        End Try

        If mCMConnection.State <> ConnectionState.Open Then
            WaitBeforeReconnect(attempts)
            GoTo WaitForEnabled
        End If

        Return mCMConnection
    End Function

    ''' <summary>
    ''' conn - retrurns an open connection to the CM practice database
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property CMConnection() As Advantage.Data.Provider.AdsConnection
        Get
            ' Reconnects only when the shared practice connection is not Open. Each pass sets up
            ' the practice data path and fixed credentials again before reading dbConnection.
            If mCMConnection.State <> ConnectionState.Open Then
                Dim attempts As Integer = 0
                Do
                    practice.Options = Nothing  'Force the system to requery for the practice options on reconnect
                    mCMPractice.DataPath = practice.CMDataPath
                    mCMPractice.UserName = ECo8dAxFuP8Y8VDWW5.f.Ygi2Fh0hm(62266)
                    mCMPractice.Password = ECo8dAxFuP8Y8VDWW5.f.Ygi2Fh0hm(62278)
                    mCMPractice.ServerName = ""
                    mCMPractice.NetConnectionBase = mCMConnectionBaseNET
                    Try
                        ' As in CMAdminConnection, an exception here is wrapped with the data path
                        ' and stops the loop straight away, so only a non-open state is retried.
                        mCMConnection = mCMPractice.dbConnection
                    Catch ex As System.Exception
                        Throw New System.Exception(ECo8dAxFuP8Y8VDWW5.f.Ygi2Fh0hm(62298) & _
                                practice.CMDataPath & ECo8dAxFuP8Y8VDWW5.f.Ygi2Fh0hm(62416), ex)
                    End Try
                    If mCMConnection.State <> ConnectionState.Open Then WaitBeforeReconnect(attempts)
                Loop While mCMConnection.State <> ConnectionState.Open
            End If

            Return mCMConnection
        End Get
    End Property

    Public ReadOnly Property cmSchema() As DataSet
        Get
            ' Like cmDBListSchema, this reads mCMPractice.dbConnection directly, with no retry and
            ' no update of mCMConnection.
            Return CurrentSchema(mCMPractice.dbConnection)
        End Get
    End Property

#End Region

#Region " MCD "
    ''' <summary>
    ''' conn - retrurns an open connection to the MCD database
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property MCDConnection() As IDbConnection
        Get
            ' Unlike the CM connectors, this loop never sets DataPath, so mMCD has to carry its
            ' data path from elsewhere before the first read. The cast on dbConnection fails if
            ' mMCD returns a connection of another type.
            If mMCDConnection.State <> ConnectionState.Open Then
                Dim attempts As Integer = 0
                Do
                    mMCD.UserName = ECo8dAxFuP8Y8VDWW5.f.Ygi2Fh0hm(62422)
                    mMCD.Password = ECo8dAxFuP8Y8VDWW5.f.Ygi2Fh0hm(62434)
                    mMCD.ServerName = ""
                    mMCD.NetConnectionBase = mMCDConnectionBaseNET
                    mMCDConnection = CType(mMCD.dbConnection, Advantage.Data.Provider.AdsConnection)
                    If mMCDConnection.State <> ConnectionState.Open Then WaitBeforeReconnect(attempts)
                Loop While mMCDConnection.State <> ConnectionState.Open
            End If

            Return mMCDConnection
        End Get
    End Property

#End Region

#Region " PMS "

    ''' <summary>
    ''' returns a 'don't close if already open' connecton to the PMS dbLists access database
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property PMSDBListConnection() As IDbConnection
        Get
            ' Writes the connection string on every read so it follows the interpreter's current
            ' PracticeConnectionString. The getter never opens the connection, so opening and
            ' closing it is up to the caller.
            mPMSDBListConnection.ConnectionString = myPMS.CommandInterpreter.PracticeConnectionString
            Return mPMSDBListConnection
        End Get
    End Property

    Public Sub ResetPMSConnection()
    End Sub

    Public ReadOnly Property PMSConnection() As IDbConnection
        Get
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property PMSOLEConnection() As OleDbConnection
        Get
            Return Nothing
        End Get
    End Property

    Public Property PMSDataRunner() As IDataRunner
        Get
            Return mPMSDataRunner
        End Get
        Set(ByVal value As IDataRunner)
            mPMSDataRunner = value
        End Set
    End Property

    Public Property AnsiRunner() As IAnsiRunner
        Get
            Return mAnsiRunner
        End Get
        Set(ByVal value As CMLibrary.IAnsiRunner)
            mAnsiRunner = value
        End Set
    End Property

    Public Property InternalVariables() As Dictionary(Of String, String)
        Get
            Return mInternalVars
        End Get
        Set(ByVal value As Dictionary(Of String, String))
            mInternalVars = value
        End Set
    End Property

    Public ReadOnly Property PMSParameterDelimiter() As String
        Get
            ' Passed straight through to the practice object, so it throws if mPMSPractice has not
            ' been set.
            Return mPMSPractice.ParameterDelimiter
        End Get
    End Property

    Public ReadOnly Property AliasList() As dbAliasList
        Get
            Return mAliasList
        End Get
    End Property

    Public ReadOnly Property MinorVersionCMDBList() As Integer
        Get
            Return mCMDBListMinorVersion
        End Get
    End Property

    Public ReadOnly Property MinorVersionCM() As Integer
        Get
            Return mCMMinorVersion
        End Get
    End Property

#End Region

#End Region

#Region " Choicemaker Instance "

#Region " Methods "

    ''' <summary>
    ''' Steps run in a fixed order: lock, a 200 ms pause, create tables, update columns, reindex,
    ''' create the missing stored procedures, then the optional extra SQL. Tables are created before
    ''' columns are updated. Failures are rethrown wrapped, so this never returns False.
    ''' </summary>
    Private Function UpgradeSchema(ByVal conn As IDbConnection, _
                                    ByVal curSchema As DataSet, _
                                    ByVal newSchema As DataSet, _
                                    ByVal sql As String) As Boolean
        Using cmd As IDbCommand = conn.CreateCommand
            ' A CommandTimeout of 0 tells ADO.NET commands to wait with no time limit, which long
            ' schema changes on large tables need.
            cmd.CommandTimeout = 0
            Try
                sysBusy.Message3 = ""
                sysBusy.Message2 = ""

                ' Lets the UI repaint the busy messages cleared just above before the blocking
                ' lock and schema steps begin.
                Application.DoEvents()
                LockDB(cmd)
                System.Threading.Thread.Sleep(200)
                CreateTables(cmd, curSchema, newSchema)
                UpdateColumns(cmd, curSchema, newSchema)
                ReIndexDB(cmd, curSchema, newSchema)
                CreateProcedures(cmd, curSchema, newSchema)

                If Not String.IsNullOrEmpty(sql) Then
                    ' The timeout is set to 0 again before the extra SQL in case any of the steps
                    ' above changed it on the shared command.
                    cmd.CommandTimeout = 0
                    cmd.CommandText = sql
                    cmd.ExecuteNonQuery()
                End If
                ' Pumps window messages for as long as the connection reports Executing, which
                ' keeps the UI responsive until the command has finished.
                While cmd.Connection.State = ConnectionState.Executing
                    System.Windows.Forms.Application.DoEvents()
                End While
            Catch ex As System.Exception
                ' Any failure in the steps above is wrapped with a fixed message and the original
                ' exception kept as the inner exception. The Finally block still releases the lock
                ' with UnlockDB.
                Throw New System.Exception(ECo8dAxFuP8Y8VDWW5.f.Ygi2Fh0hm(62010), ex)
            Finally
                UnlockDB(cmd)
            End Try
        End Using

        Return True
    End Function

#End Region

#End Region

#Region " PMS Schema "

    Public Sub GeneratePMSSchema()
        ' If no current schema object, then create a new one
        mAliasList = dbAliasList.Load
        mSchema = New Schema

        ' Turns off change notifications while many items are added in bulk. They are turned back
        ' on after the loop, and this also happens when the loop fails, because the Try catches
        ' the error.
        mSchema.RaiseListChangedEvents = False

        Dim pmsVersion As String = mylicense.PMSVersion
        ' Reduces the license and registry version strings to one of two shared version names, so
        ' several versions use the same schema file. When no listed value matches, the license's
        ' own PMSVersion is used unchanged.
        If mylicense.PMSVersion = ECo8dAxFuP8Y8VDWW5.f.Ygi2Fh0hm(62454) OrElse _
           CMRegistry.Instance.PMSVersion = ECo8dAxFuP8Y8VDWW5.f.Ygi2Fh0hm(62462) OrElse _
           CMRegistry.Instance.PMSVersion = ECo8dAxFuP8Y8VDWW5.f.Ygi2Fh0hm(62470) OrElse _
           CMRegistry.Instance.PMSVersion = ECo8dAxFuP8Y8VDWW5.f.Ygi2Fh0hm(62478) OrElse _
           CMRegistry.Instance.PMSVersion = ECo8dAxFuP8Y8VDWW5.f.Ygi2Fh0hm(62486) Then
            pmsVersion = ECo8dAxFuP8Y8VDWW5.f.Ygi2Fh0hm(62494)
        ElseIf mylicense.PMSVersion = ECo8dAxFuP8Y8VDWW5.f.Ygi2Fh0hm(62502) OrElse _
           CMRegistry.Instance.PMSVersion = ECo8dAxFuP8Y8VDWW5.f.Ygi2Fh0hm(62514) OrElse _
           CMRegistry.Instance.PMSVersion = ECo8dAxFuP8Y8VDWW5.f.Ygi2Fh0hm(62526) OrElse _
           CMRegistry.Instance.PMSVersion = ECo8dAxFuP8Y8VDWW5.f.Ygi2Fh0hm(62538) OrElse _
           CMRegistry.Instance.PMSVersion = ECo8dAxFuP8Y8VDWW5.f.Ygi2Fh0hm(62550) Then
            pmsVersion = ECo8dAxFuP8Y8VDWW5.f.Ygi2Fh0hm(62562)
        End If
        ' The same PMS name and version pair is also part of both output file names below.
        ' PMSSchema builds its embedded resource name in the same shape.
        mSchema.SchemaName = mylicense.PMSName & ECo8dAxFuP8Y8VDWW5.f.Ygi2Fh0hm(62574) & pmsVersion
        mSchema.ID = New Guid(ECo8dAxFuP8Y8VDWW5.f.Ygi2Fh0hm(62580))

        Try
            ' Band positions go up by 10 per band, so the first three bands get 10, 20 and 30. The
            ' gaps leave room to put new bands in between later. AddTables adds each band's tables
            ' right after the band itself.
            Dim bands As Dictionary(Of String, String) = mPMSPractice.Schema.GetBands()
            Dim bndIdx As Integer = 0
            For Each band As KeyValuePair(Of String, String) In bands
                bndIdx += 10
                Dim bandItem As New SchemaItem
                bandItem.MakeBand(mSchema.ID, band.Key, bndIdx, True, band.Value)
                mSchema.Add(bandItem)
                AddTables(bandItem)
            Next band

        Catch ex As System.Exception
            ' An error is shown and generation carries on. Whatever bands and tables were added
            ' before the failure are still serialized to both files.
            XtraMessageBox.Show(ex.ToString)
        End Try

        mSchema.RaiseListChangedEvents = True

        Using fileStream As Stream = File.Create(ECo8dAxFuP8Y8VDWW5.f.Ygi2Fh0hm(62656) _
            & mylicense.PMSName _
            & ECo8dAxFuP8Y8VDWW5.f.Ygi2Fh0hm(62690) _
            & pmsVersion _
            & ECo8dAxFuP8Y8VDWW5.f.Ygi2Fh0hm(62696))
            ' The binary copy is the format PMSSchema reads back through BinaryFormatter, so
            ' Schema and everything it contains must stay serializable.
            Dim formatter As New BinaryFormatter
            formatter.Serialize(fileStream, mSchema)
        End Using

        ' Writes an XML copy of the same schema next to the binary one. XmlSerializer needs Schema
        ' to have a public parameterless constructor.
        Dim xmlSerializer As New XmlSerializer(GetType(Schema))
        Dim wFile As TextWriter = File.CreateText(ECo8dAxFuP8Y8VDWW5.f.Ygi2Fh0hm(62708) _
            & mylicense.PMSName _
            & ECo8dAxFuP8Y8VDWW5.f.Ygi2Fh0hm(62744) _
            & pmsVersion _
            & ECo8dAxFuP8Y8VDWW5.f.Ygi2Fh0hm(62750))
        ' Serialize this instance of the Schema class to the writer.
        xmlSerializer.Serialize(wFile, mSchema)
        wFile.Close()

        XtraMessageBox.Show(ECo8dAxFuP8Y8VDWW5.f.Ygi2Fh0hm(62762))
    End Sub

    Public ReadOnly Property ClaimSchemaTable() As DataTable
        Get
            Return mPMSPractice.ClaimSchemaTable()
        End Get
    End Property

    Public ReadOnly Property ChargeSchemaTable() As DataTable
        Get
            ' Gives the practice object the current connection string before asking it for the
            ' charge table, since that table is read through that connection.
            mPMSPractice.PracticeConnectionString = mPracticeConnectionString
            Return mPMSPractice.ChargeSchemaTable
        End Get
    End Property

    Public ReadOnly Property PMSSchema() As Schema
        Get
            ' Loads the schema only once. After that the cached mSchema is returned until
            ' GeneratePMSSchema replaces it.
            If mSchema Is Nothing Then
                Dim resourceName As String = mylicense.PMSVersion
                ' Maps the version strings to a resource name with the same two-way check used in
                ' GeneratePMSSchema, but against its own set of lookup values.
                If mylicense.PMSVersion = ECo8dAxFuP8Y8VDWW5.f.Ygi2Fh0hm(62812) OrElse _
                   CMRegistry.Instance.PMSVersion = ECo8dAxFuP8Y8VDWW5.f.Ygi2Fh0hm(62820) OrElse _
                   CMRegistry.Instance.PMSVersion = ECo8dAxFuP8Y8VDWW5.f.Ygi2Fh0hm(62828) OrElse _
                   CMRegistry.Instance.PMSVersion = ECo8dAxFuP8Y8VDWW5.f.Ygi2Fh0hm(62836) OrElse _
                   CMRegistry.Instance.PMSVersion = ECo8dAxFuP8Y8VDWW5.f.Ygi2Fh0hm(62844) Then
                    resourceName = ECo8dAxFuP8Y8VDWW5.f.Ygi2Fh0hm(62852)
                ElseIf mylicense.PMSVersion = ECo8dAxFuP8Y8VDWW5.f.Ygi2Fh0hm(62860) OrElse _
                   CMRegistry.Instance.PMSVersion = ECo8dAxFuP8Y8VDWW5.f.Ygi2Fh0hm(62872) OrElse _
                   CMRegistry.Instance.PMSVersion = ECo8dAxFuP8Y8VDWW5.f.Ygi2Fh0hm(62884) OrElse _
                   CMRegistry.Instance.PMSVersion = ECo8dAxFuP8Y8VDWW5.f.Ygi2Fh0hm(62896) OrElse _
                   CMRegistry.Instance.PMSVersion = ECo8dAxFuP8Y8VDWW5.f.Ygi2Fh0hm(62908) Then
                    resourceName = ECo8dAxFuP8Y8VDWW5.f.Ygi2Fh0hm(62920)
                End If

                Dim MyAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly

                ' The resource name is built from a prefix, the PMS name, a separator, the chosen
                ' version and a suffix. If no resource has that name, GetManifestResourceStream
                ' returns Nothing and Deserialize fails.
                Using resourceStream As Stream = MyAssembly.GetManifestResourceStream _
                                            (ECo8dAxFuP8Y8VDWW5.f.Ygi2Fh0hm(62932) _
                                                & mylicense.PMSName _
                                                & ECo8dAxFuP8Y8VDWW5.f.Ygi2Fh0hm(62970) _
                                                & resourceName _
                                                & ECo8dAxFuP8Y8VDWW5.f.Ygi2Fh0hm(62976))
                    Dim formatter As New BinaryFormatter
                    mSchema = CType(formatter.Deserialize(resourceStream), Schema)
                End Using

                mAliasList = dbAliasList.Load

                mSchema.RaiseListChangedEvents = False

                ' Tables stored in the resource without any fields get their columns from the live
                ' practice database through AddDataColumns. Tables that already have fields keep
                ' them as stored.
                For Each table As SchemaItem In mSchema.Tables
                    If mSchema.Fields(table.ID).Count = 0 Then
                        AddDataColumns(mSchema, table)
                    End If
                Next table

                mSchema.RaiseListChangedEvents = True

            End If

            Return mSchema
        End Get
    End Property

    Public ReadOnly Property CustomTableNames() As List(Of String)
        Get
            ' Returns an empty list when there is no practice or schema, so callers can loop over
            ' the result without checking for Nothing.
            If mPMSPractice Is Nothing OrElse mPMSPractice.Schema Is Nothing Then
                Return New List(Of String)
            Else
                mPMSPractice.PracticeConnectionString = mPracticeConnectionString
                Return mPMSPractice.Schema.CustomTableNames
            End If
        End Get
    End Property

#Region " Tables "

    Private Sub AddTables(ByVal bandItem As SchemaItem)
        Try
            mPMSPractice.PracticeConnectionString = mPracticeConnectionString
            ' Each table entry's array is read at indexes 0 through 3, so every array needs at
            ' least four elements. A shorter array throws, the error is shown in a message box,
            ' and the rest of this band's tables are skipped.
            Dim tables As Dictionary(Of String, String()) = mPMSPractice.Schema.GetTables(bandItem.Band)

            ' Table positions start again at 10 for every band and go up by 10: 10, 20, 30 and so
            ' on.
            Dim tblIdx As Integer = 0
            For Each table As KeyValuePair(Of String, String()) In tables
                tblIdx += 10
                Dim tableItem As New SchemaItem
                tableItem.MakeTable(Guid.NewGuid, bandItem.ID, bandItem.Band, tblIdx, True, table.Key, table.Value(0))
                tableItem.DataType = table.Value(1)
                tableItem.Description = table.Value(2)
                tableItem.ItemAlias = mAliasList.GetAlias(table.Key, "")
                tableItem.Relation = table.Value(3)
                mSchema.Add(tableItem)

                ' Picks where the columns come from. An object data type goes to AddObjectColumns,
                ' one SQL prefix goes to AddDataColumns, and another goes to
                ' AddStoredProcedureColumns. Any other table is added with no fields.
                If tableItem.DataType = ECo8dAxFuP8Y8VDWW5.f.Ygi2Fh0hm(62988) Then
                    AddObjectColumns(mSchema, tableItem)
                ElseIf tableItem.SQLString.StartsWith(ECo8dAxFuP8Y8VDWW5.f.Ygi2Fh0hm(63004), StringComparison.InvariantCultureIgnoreCase) Then
                    ' Custom tables are already in the schema with no columns. PMSSchema fills in
                    ' tables with no fields when it loads a schema.
                    If mPMSPractice.Schema.CustomTableNames.Contains(tableItem.Name) Then Continue For
                    AddDataColumns(mSchema, tableItem)
                ElseIf tableItem.SQLString.StartsWith(ECo8dAxFuP8Y8VDWW5.f.Ygi2Fh0hm(63020), StringComparison.InvariantCultureIgnoreCase) Then
                    AddStoredProcedureColumns(mSchema, tableItem)
                End If
            Next table

        Catch ex As System.Exception
            XtraMessageBox.Show(ex.ToString)
        End Try
    End Sub

    Public Function ReceiverSchemaTable() As DataTable
        mPMSPractice.PracticeConnectionString = mPracticeConnectionString
        Dim receiverTable As DataTable = mPMSPractice.ReceiverSchemaTable()
        ' Adds the CM receiver columns to the practice's receiver table, so object tables built
        ' from it also get CM fields.
        AddCMReceiverSchema(receiverTable)
        Return receiverTable
    End Function

    Public Sub AddObjectColumns(ByVal schema As Schema, ByVal tableItem As SchemaItem)
        mPMSPractice.PracticeConnectionString = mPracticeConnectionString
        ' The table name picks which schema table supplies the fields. The first two names share
        ' the claim table, and a name with no match adds no fields.
        Select Case tableItem.Name
            Case ECo8dAxFuP8Y8VDWW5.f.Ygi2Fh0hm(63032), ECo8dAxFuP8Y8VDWW5.f.Ygi2Fh0hm(63050)
                Dim claimTable As DataTable = mPMSPractice.ClaimSchemaTable()
                AddObjectFields(claimTable, schema, tableItem)
            Case ECo8dAxFuP8Y8VDWW5.f.Ygi2Fh0hm(63064)
                AddObjectFields(ReceiverSchemaTable(), schema, tableItem)
            Case ECo8dAxFuP8Y8VDWW5.f.Ygi2Fh0hm(63084)
                AddObjectFields(mCMDBList.TransactionSetSchemaTable(), schema, tableItem)
            Case ECo8dAxFuP8Y8VDWW5.f.Ygi2Fh0hm(63116)
                AddObjectFields(GetMiscellaneousDataTable(), schema, tableItem)
            Case ECo8dAxFuP8Y8VDWW5.f.Ygi2Fh0hm(63146)
                AddObjectFields(GetRepeatAppointmentDataTable(), schema, tableItem)
            Case ECo8dAxFuP8Y8VDWW5.f.Ygi2Fh0hm(63186)
                AddObjectFields(GetAppointmentReasonDataTable(), schema, tableItem)
            Case ECo8dAxFuP8Y8VDWW5.f.Ygi2Fh0hm(63226)
                Dim eobItem As New EOB
                ' The EOB table builds claim-level fields when the table belongs to the band named
                ' here, and otherwise builds the other kind of EOB fields.
                If tableItem.Band = ECo8dAxFuP8Y8VDWW5.f.Ygi2Fh0hm(63236) Then
                    eobItem.ClaimEOB = True
                Else
                    eobItem.ClaimEOB = False
                End If
                AddObjectFields(EOB.SchemaTable(eobItem), schema, tableItem)
        End Select
    End Sub

    Public Sub AddDataColumns(ByVal schema As Schema, ByVal tableItem As SchemaItem)
        mPMSPractice.PracticeConnectionString = mPracticeConnectionString
        ' The practice object gets mPracticeConnectionString, while GetColumns is given
        ' mPracticeConnectionStringRaw, so both fields must be set before columns are read.
        Dim columns As DataTable = mPMSPractice.Schema.GetColumns(tableItem.Name, tableItem.SQLString, mPracticeConnectionStringRaw)
        AddFields(columns, schema, tableItem)
    End Sub
#End Region

#End Region

End Class
