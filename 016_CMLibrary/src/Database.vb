' Manages the application's data connections. There are Advantage connections to a database list,
' a practice database and an MCD database, plus a PMS back end that the constructor picks from the
' registry's PMS name. The constructor also reads an INI flag to choose the connection-string
' suffix the Advantage connections use later. The CanOpen methods get connections from the
' database wrappers; the Close methods release them, and CloseAll calls CloseCurrentPractice
' first. Interchange and group numbers live in tables reached through CMDBListConnection and are
' advanced by an update keyed on a LogTime stamp, retried up to 26 times.
Imports System
Imports System.Collections
Imports System.ComponentModel
Imports System.Data
Imports System.Text.RegularExpressions
Imports System.Windows.Forms
Imports System.Data.OleDb
Imports Csla.Data
Imports QWhale.Syntax
Imports ActiveDatabaseSoftware.ActiveQueryBuilder
Imports System.Collections.Generic
Imports System.IO
Imports DevExpress.XtraEditors
Imports Advantage.Data.Provider
Imports PMS
Imports PMSData
Imports MS17Data
Imports SoltaLio

Partial Public Class Database
    ''' <summary>
    ''' Replaced by the wrapper's connection in CanOpenCMDBListConnection; until then the Close
    ''' methods test the state of this initial instance.
    ''' </summary>
    Private mCMDBListConnection As New AdsConnection
    ''' <summary>
    ''' Set by the constructor to either the TCP suffix or the default suffix carrying {0} and {1}
    ''' placeholders for user and password.
    ''' </summary>
    Private mCMDBListConnectionBaseNET As String = ""

    Private mCMConnection As New AdsConnection
    Private mCMConnectionBaseNET As String = ""

    Private mMCDConnection As New AdsConnection
    Private mMCDConnectionBaseNET As String = ""

    Private mPMSDBListConnection As IDbConnection = Nothing
    Private mPMSOLEConnection As IDbConnection = Nothing
    Private mPMSNETConnection As IDbConnection = Nothing
    Private mPMSDataRunner As IDataRunner = Nothing
    Private mAnsiRunner As IAnsiRunner = Nothing
    ''' <summary>
    ''' Holds one of two PMS back-end implementations, chosen in the constructor;
    ''' PracticePracticeConnString and PracticeSharedConnString read and write through it.
    ''' </summary>
    Private mPMSPractice As IPractice
    Private mPMSDBList As IDBList


    Private mCMPractice As New Practicedb
    Private mCMDBList As New DBListdb
    Private mMCD As New MCDdb
    Private mSchema As Schema = Nothing
    Private mAliasList As dbAliasList
    Private qb As ActiveDatabaseSoftware.ActiveQueryBuilder.QueryBuilder
    Private mLoginMgr As ILoginManager
    Private mPostingMgr As IPosting
    Private mPracticeChooser As IPracticeChooser

    Private mCMDBListMinorVersion As Integer
    Private mCMMinorVersion As Integer

    ''' <summary>
    ''' Filled by SetPMSDBListLocation when empty, so a value set before that call is kept.
    ''' </summary>
    Private mPracticeConnectionString As String = ""
    Private mPracticeConnectionStringRaw As String = ""
    Private mSharedConnectionStringRaw As String = ""
    Private mSharedConnectionString As String = ""

    Private mInternalVars As System.Collections.Generic.Dictionary(Of String, String)

    Public Property PracticeConnectionStringRaw() As String
        Get
            Return mPracticeConnectionStringRaw
        End Get
        Set(ByVal Value As String)
            mPracticeConnectionStringRaw = Value
        End Set
    End Property

    Public Property SharedConnectionStringRaw() As String
        Get
            Return mSharedConnectionStringRaw
        End Get
        Set(ByVal Value As String)
            mSharedConnectionStringRaw = Value
        End Set
    End Property

    Public Property PracticeConnectionString() As String
        Get
            Return mPracticeConnectionString
        End Get
        Set(ByVal Value As String)
            mPracticeConnectionString = Value
        End Set
    End Property

    Public Property SharedConnectionString() As String
        Get
            Return mSharedConnectionString
        End Get
        Set(ByVal Value As String)
            mSharedConnectionString = Value
        End Set
    End Property
    ''' <summary>
    ''' The result depends only on whether any line contains FORCE TCP, in any letter case. If one
    ''' does, KeyValue becomes TRUE and reading stops; otherwise it is FALSE after the last line.
    ''' SectionName and KeyName are not consulted, and an empty file leaves KeyValue as the caller
    ''' passed it.
    ''' </summary>
    Public Sub ReadINIFile(ByVal INIPath As String, ByVal SectionName As String, ByVal KeyName As String, ByRef KeyValue As String)
        Dim inifile As New StreamReader(INIPath)
        While inifile.EndOfStream = False
            KeyValue = inifile.ReadLine()
            If KeyValue.ToUpper.Contains("FORCE TCP") Then
                KeyValue = "TRUE"
                Exit While
            Else
                KeyValue = "FALSE"
            End If
        End While
        inifile.Close()
    End Sub
    Public Sub New()
        Dim usenetlibstr As String
        Dim usenetlib As String = ""
        Dim defaultNet As String
        ' The TCP suffix names only the remote server type; the default suffix also carries User
        ' ID and Password placeholders to be filled in later.
        Dim tcpNet As String = ";ServerType=ADS_REMOTE_SERVER;"
        defaultNet = ";ServerType=ADS_REMOTE_SERVER;User ID={0};Password={1};"
        Dim i As Integer
        Dim Home As String = CMRegistry.Instance.ProgramFolder

        'get the root
        i = Home.IndexOf("\Domestic") 'where domestic is context sensitive
        ' The root is the part of ProgramFolder before \Domestic, or all of it when it has none.
        ' Example: C:\App\Domestic\Bin gives root C:\App.
        Dim root As String = If(i < 0, Home, Home.Substring(0, i))

        'read the INI file to determine the protocol
        If File.Exists(root & "\RCM.INI") Then
            ' Without RCM.INI, usenetlib stays empty, which selects the last branch below and the
            ' default suffix with credential placeholders.
            ReadINIFile(root & "\RCM.INI", "PMSDBLIST", "USENETLIB", usenetlib)
        End If

        If usenetlib = "FALSE" Then
            usenetlibstr = "PROVIDER_FILTER={0};MAP_GT_TO_SQL_DATE_TIME=TRUE;"
        ElseIf usenetlib = "TRUE" Then
            usenetlibstr = ";ServerType=ADS_REMOTE_SERVER;"
        Else
            usenetlibstr = ";ServerType=ADS_REMOTE_SERVER;User ID={0};Password={1};"
        End If
        ' All three Advantage connections get the same suffix from the same test, so TCP mode
        ' applies to the list, practice and MCD databases alike.
        Try
            'set NET connection to cmdblist
            If usenetlib = "TRUE" Then ' use TCP
                mCMDBListConnectionBaseNET = tcpNet
            Else
                mCMDBListConnectionBaseNET = defaultNet
            End If
        Catch e As System.NullReferenceException
            mCMDBListConnectionBaseNET = ";" & "PROVIDER_FILTER=" & usenetlibstr & ";"
        End Try
        Try
            'set NET Connection to CM
            If usenetlib = "TRUE" Then
                mCMConnectionBaseNET = tcpNet
            Else
                mCMConnectionBaseNET = defaultNet
            End If
        Catch e As System.NullReferenceException
            mCMConnectionBaseNET = ";" & "PROVIDER_FILTER=" & usenetlibstr & ";"
        End Try
        Try
            'set NET connection to MCD 
            If usenetlib = "TRUE" Then
                mMCDConnectionBaseNET = tcpNet
            Else
                mMCDConnectionBaseNET = defaultNet
            End If
        Catch e As System.NullReferenceException
            mMCDConnectionBaseNET = ";" & "PROVIDER_FILTER=" & usenetlibstr & ";"
        End Try

        ' Initialize PMS data access libraries for given PMS system
        If String.Compare(CMRegistry.Instance.PMSName, ProgramInfo.PMS_MEDISOFT, True) = 0 Then
            mPMSPractice = New MS17Data.Practice
            mPMSDBList = New MS17Data.DBList
        Else
            mPMSPractice = New SoltaLio.Practice
            mPMSDBList = New SoltaLio.DBList
        End If
    End Sub

    ''' <summary>
    ''' Passes straight through to the PMS back end. It is separate from the
    ''' PracticeConnectionString field that SetPMSDBListLocation fills.
    ''' </summary>
    Public Property PracticePracticeConnString() As String
        Get
            Return mPMSPractice.PracticeConnectionString
        End Get
        Set(ByVal Value As String)
            mPMSPractice.PracticeConnectionString = Value
        End Set
    End Property

    Public Property PracticeSharedConnString() As String
        Get
            Return mPMSPractice.SharedConnectionString
        End Get
        Set(ByVal Value As String)
            mPMSPractice.SharedConnectionString = Value
        End Set
    End Property

    ''' <summary>
    ''' Closes only practice-level connections; the database-list and MCD connections stay open
    ''' until CloseAll. The cached schema is dropped along with the practice.
    ''' </summary>
    Public Sub CloseCurrentPractice()
        ' Close connections to practice data
        If mPMSOLEConnection IsNot Nothing AndAlso mPMSOLEConnection.State = ConnectionState.Open Then
            mPMSOLEConnection.Close()
        End If

        If mPMSNETConnection IsNot Nothing AndAlso mPMSNETConnection.State = ConnectionState.Open Then
            mPMSNETConnection.Close()
        End If

        mSchema = Nothing
        If mCMConnection.State = ConnectionState.Open Then
            mCMConnection.Close()
        End If

        ' Flushing the Advantage pool after the closes means the next practice opens new
        ' connections rather than reusing pooled ones.
        AdsConnection.FlushConnectionPool()

    End Sub

    Public Sub CloseMCD()
        ' Close connections to MCD Database
        If Not mMCDConnection.State = ConnectionState.Open Then Exit Sub
        mMCDConnection.Close()
    End Sub

    Public Sub CloseCM()
        ' Close connections to CM Database
        If Not mCMConnection.State = ConnectionState.Open Then Exit Sub
        mCMConnection.Close()
    End Sub

    ''' <summary>
    ''' CloseCurrentPractice runs first, so the practice connections close and the pool is flushed
    ''' before the list and MCD connections are closed.
    ''' </summary>
    Public Sub CloseAll()
        ' Close connections to all
        CloseCurrentPractice()
        If mPMSDBListConnection IsNot Nothing AndAlso mPMSDBListConnection.State = ConnectionState.Open Then
            mPMSDBListConnection.Close()
        End If
        mSchema = Nothing
        If mCMDBListConnection.State = ConnectionState.Open Then
            mCMDBListConnection.Close()
        End If

        If mMCDConnection.State = ConnectionState.Open Then
            mMCDConnection.Close()
        End If


    End Sub

    ''' <summary>
    ''' Cached tables are released only on wrappers whose connection is open; the connections
    ''' themselves stay open.
    ''' </summary>
    Public Sub CloseCMCache()
        If Me.mCMPractice.dbConnection.State = ConnectionState.Open Then
            mCMPractice.dbConnection.CloseCachedTables()
        End If
        If Me.mCMDBList.dbConnection.State = ConnectionState.Open Then
            mCMDBList.dbConnection.CloseCachedTables()
        End If
    End Sub

    Public Sub ClosePMSCache()
        mPMSPractice.CloseCache()
    End Sub

    ''' <summary>
    ''' Reads the whole of EDITDATE.TXT under RootDataPath. A missing or unreadable file, or text
    ''' that IsDate rejects, gives Date.MinValue, so callers test for MinValue rather than catch an
    ''' error.
    ''' </summary>
    Public ReadOnly Property EditDBDate() As Date
        Get
            Dim myStr As String
            Try
                Dim myReader As StreamReader = File.OpenText(CMRegistry.Instance.RootDataPath & "\EDITDATE.TXT")
                myStr = myReader.ReadToEnd
                myReader.Close()
            Catch e As Exception
                Return Date.MinValue
            End Try
            If Not IsDate(myStr) Then
                Return Date.MinValue
            End If
            Return Convert.ToDateTime(myStr)
        End Get
    End Property

    ''' <summary>
    ''' Same rules as EditDBDate, applied to EDITUPDATEDATE.TXT.
    ''' </summary>
    Public ReadOnly Property EditDBUpdateDate() As Date
        Get
            Dim myStr As String
            Try
                Dim myReader As StreamReader = File.OpenText(CMRegistry.Instance.RootDataPath & "\EDITUPDATEDATE.TXT")
                myStr = myReader.ReadToEnd
                myReader.Close()
            Catch e As Exception
                Return Date.MinValue
            End Try
            If Not IsDate(myStr) Then
                Return Date.MinValue
            End If
            Return Convert.ToDateTime(myStr)
        End Get
    End Property

    ''' <summary>
    ''' Runs the ALTER TABLE statements in order on the database-list connection. The first failure
    ''' shows its message, skips the rest and returns False, while statements already run stay
    ''' applied because no transaction wraps them. True means every statement ran.
    ''' </summary>
    Public Function UpgradeCMFor5010() As Boolean
        Dim FailNumVal As New Boolean
        ' Although we should only be applying these to quiet users, we will assume something
        ' has locked the table
        FailNumVal = True
        With CMDBListConnection.CreateCommand
            Try
                .CommandType = CommandType.Text
                .CommandText = "ALTER TABLE Claim_Error_Fix ADD COLUMN " _
                              & "[EncounterFacilityAddress1] Char(55)," _
                              & "[EncounterFacilityAddress2] Char(55)," _
                              & "[EncounterFacilityProviderNtNumber] Char(30)," _
                              & "[EncounterProviderTypeCode] Char(2)," _
                              & "[FacilityEINType] Char(1)"
                .ExecuteNonQuery()

                .CommandText = "ALTER TABLE FileInfo ADD COLUMN " _
                              & "[EncounterFacilityAddress1] Char(55)," _
                              & "[EncounterFacilityAddress2] Char(55)"

                .ExecuteNonQuery()

                .CommandText = "ALTER TABLE MCD ADD COLUMN " _
                              & "[EncounterFacilityProviderNtNumberQF] Char(30)," _
                              & "[EncounterFacilityAddress1QF] Char(55)," _
                              & "[EncounterFacilityAddress2QF] Char(55)," _
                              & "[EncounterProviderTypeCodeQF] Char(2)"

                .ExecuteNonQuery()

                .CommandText = "ALTER TABLE PatientInternal ADD COLUMN " _
                              & "[ChargeAmount] Numeric(8,2)," _
                              & "[OtherPayments] Numeric(8,2)," _
                              & "[PatientBalance] Numeric(8,2)," _
                              & "[ChargeAmountBaseNET] Int," _
                              & "[OtherPaymentsBaseNET] Int," _
                              & "[PatientBalanceBaseNET] Int"

                .ExecuteNonQuery()

                .CommandText = "ALTER TABLE CMBatch ADD COLUMN " _
                              & "[ChargeAmount] Numeric(8,2)," _
                              & "[OtherPayments] Numeric(8,2)"

                .ExecuteNonQuery()

                .CommandText = "ALTER TABLE CMSpecCodes ADD COLUMN [Newborn] Bit DEFAULT 0"
                .ExecuteNonQuery()

                .CommandText = "ALTER TABLE CMCodes ADD COLUMN [Age] Char(20) DEFAULT ''"
                .ExecuteNonQuery()

                .CommandText = "ALTER TABLE CMFeeData ADD COLUMN [Newborn] Bit DEFAULT 0"
                .ExecuteNonQuery()

                .CommandText = "ALTER TABLE CMBReportCat ADD COLUMN [SortNumber] INT DEFAULT 0"
                .ExecuteNonQuery()

                ' These empty slots are skipped by the guard, so a statement can be added here
                ' without changing the flow.
                .CommandText = ""
                If .CommandText <> "" Then .ExecuteNonQuery()

                .CommandText = ""
                If .CommandText <> "" Then .ExecuteNonQuery()

                .CommandText = ""
                If .CommandText <> "" Then .ExecuteNonQuery()

            Catch e As System.Exception
                FailNumVal = False
                XtraMessageBox.Show(e.Message.ToString)
            End Try
        End With

        Return FailNumVal
    End Function
    ''' <summary>
    ''' Uses LogTime as a version stamp. It reads the stamp and LastID, then writes LastID+1 with a
    ''' new stamp only where the stamp is unchanged. Example: LastID 41 and stamp T give 42 when the
    ''' update matches T; if another caller moved the stamp first, nothing matches and the loop
    ''' retries with fresh values.
    ''' </summary>
    Public Function GetNextInterchange() As Integer
        ' Returns the next globally unique interchange number and increments the sequence
        Dim SomeCmd As AdsCommand = CMDBListConnection.CreateCommand
        SomeCmd.CommandType = CommandType.Text
        Dim NextInterchange As Integer = -1
        Dim Counter As Integer = 0
        Dim StartTime As Date
        Dim RetVal As Object
        While True
            Counter = Counter + 1
            SomeCmd.CommandText = "SELECT LogTime FROM CM_Interchange_Nums"
            RetVal = SomeCmd.ExecuteScalar

            ' A null stamp resets the table to a single row stamped with the current time and
            ' reads it back, so the compare-and-set below has a value to match.
            If IsDBNull(RetVal) Then SomeCmd.CommandText = "DELETE FROM CM_Interchange_Nums" : SomeCmd.Parameters.Clear() : SomeCmd.ExecuteNonQuery() : SomeCmd.Parameters.Add("LogTime", Now) : SomeCmd.CommandText = "INSERT INTO CM_Interchange_Nums(LogTime) VALUES (?)" : SomeCmd.ExecuteNonQuery() : SomeCmd.Parameters.Clear() : SomeCmd.CommandText = "SELECT LogTime FROM CM_Interchange_Nums" : RetVal = SomeCmd.ExecuteScalar()

            StartTime = CType(RetVal, Date)
            SomeCmd.CommandText = "SELECT LastID FROM CM_Interchange_Nums"
            RetVal = SomeCmd.ExecuteScalar

            ' A null LastID counts as 0, so the first number handed out is 1.
            If IsDBNull(RetVal) Then RetVal = 0
            NextInterchange = CType(RetVal, Integer)
            NextInterchange = NextInterchange + 1
            ' The placeholders are positional, so parameters must be added in the order LastID,
            ' new LogTime, old stamp.
            SomeCmd.CommandText = "UPDATE CM_Interchange_Nums SET LastID=?, LogTime=? WHERE LogTime=?"
            SomeCmd.Parameters.Add("LastID", NextInterchange)
            SomeCmd.Parameters.Add("LogTime", Now)
            SomeCmd.Parameters.Add("StartTime", StartTime)
            ' Exactly one changed row means this caller won; any other count retries after
            ' clearing parameters and letting the UI process messages.
            If SomeCmd.ExecuteNonQuery = 1 Then Exit While
            SomeCmd.Parameters.Clear()
            Application.DoEvents()
            ' The check follows each failed attempt, so the 26th failure returns -1 to the caller.
            If Counter > 25 Then Return -1
        End While
        Return NextInterchange
    End Function

    ''' <summary>
    ''' Reads LastID+1 without reserving it; another caller can take that number before
    ''' GetNextInterchange runs. A null LastID gives 1.
    ''' </summary>
    Public Function PeekNextInterchange() As Integer
        ' Returns the next globally unique interchange number
        Dim SomeCmd As AdsCommand = CMDBListConnection.CreateCommand
        SomeCmd.CommandType = CommandType.Text
        Dim NextInterchange As Integer = -1
        Dim RetVal As Object
        SomeCmd.CommandText = "SELECT LastID FROM CM_Interchange_Nums"
        RetVal = SomeCmd.ExecuteScalar
        If IsDBNull(RetVal) Then RetVal = 0
        NextInterchange = CType(RetVal, Integer) + 1
        Return NextInterchange
    End Function

    ''' <summary>
    ''' Updates every row without a WHERE clause and succeeds only when exactly one row changes; an
    ''' empty table or extra rows leads to 26 failed tries and False. Storing 100 makes the next
    ''' GetNextInterchange return 101.
    ''' </summary>
    Public Function SetNextInterchange(ByVal nextInterchange As Integer) As Boolean
        Dim SomeCmd As AdsCommand = CMDBListConnection.CreateCommand
        SomeCmd.CommandType = CommandType.Text
        Dim Counter As Integer = 0
        While True
            Counter = Counter + 1
            SomeCmd.CommandText = "UPDATE CM_Interchange_Nums SET LastID=?, LogTime=?"
            SomeCmd.Parameters.Add("LastID", nextInterchange)
            SomeCmd.Parameters.Add("LogTime", Now)
            If SomeCmd.ExecuteNonQuery = 1 Then Exit While
            SomeCmd.Parameters.Clear()
            Application.DoEvents()
            If Counter > 25 Then Return False
        End While
        Return True
    End Function

    ''' <summary>
    ''' Same compare-and-set protocol as GetNextInterchange, applied to the group table.
    ''' </summary>
    Public Function GetNextGroup() As Integer
        ' Returns the next globally unique Group number and increments the sequence
        Dim SomeCmd As AdsCommand = CMDBListConnection.CreateCommand
        SomeCmd.CommandType = CommandType.Text
        Dim NextGroup As Integer = -1
        Dim Counter As Integer = 0
        Dim StartTime As Date
        Dim RetVal As Object
        While True
            Counter = Counter + 1
            SomeCmd.CommandText = "SELECT LogTime FROM CM_Group_Nums"
            RetVal = SomeCmd.ExecuteScalar

            ' The LogTime parameter added before the DELETE is cleared again; the inserted row
            ' takes its stamp from the database's own Now() in the SQL.
            If IsDBNull(RetVal) Then SomeCmd.CommandText = "DELETE FROM CM_Group_Nums" : SomeCmd.Parameters.Clear() : SomeCmd.Parameters.Add("LogTime", Now) : SomeCmd.ExecuteNonQuery() : SomeCmd.Parameters.Clear() : SomeCmd.CommandText = "INSERT INTO CM_Group_Nums(LogTime) VALUES(Now())" : SomeCmd.ExecuteNonQuery() : SomeCmd.CommandText = "SELECT LogTime FROM CM_Group_Nums" : RetVal = SomeCmd.ExecuteScalar()
            StartTime = CType(RetVal, Date)
            SomeCmd.CommandText = "SELECT LastID FROM CM_Group_Nums"
            RetVal = SomeCmd.ExecuteScalar

            If IsDBNull(RetVal) Then RetVal = 0
            NextGroup = CType(RetVal, Integer)
            NextGroup = NextGroup + 1
            SomeCmd.CommandText = "UPDATE CM_Group_Nums SET LastID=?, LogTime=? WHERE LogTime=?"
            SomeCmd.Parameters.Add("LastID", NextGroup)
            SomeCmd.Parameters.Add("LogTime", Now)
            SomeCmd.Parameters.Add("StartTime", StartTime)
            If SomeCmd.ExecuteNonQuery = 1 Then Exit While
            SomeCmd.Parameters.Clear()
            Application.DoEvents()
            If Counter > 25 Then Return -1
        End While
        Return NextGroup
    End Function

    ''' <summary>
    ''' Like PeekNextInterchange: LastID+1, or 1 when null, with nothing reserved.
    ''' </summary>
    Public Function PeekNextGroup() As Integer
        ' Returns the next globally unique Group number
        Dim SomeCmd As AdsCommand = CMDBListConnection.CreateCommand
        SomeCmd.CommandType = CommandType.Text
        Dim NextGroup As Integer = -1
        Dim RetVal As Object
        SomeCmd.CommandText = "SELECT LastID FROM CM_Group_Nums"
        RetVal = SomeCmd.ExecuteScalar
        If IsDBNull(RetVal) Then RetVal = 0
        NextGroup = CType(RetVal, Integer) + 1
        Return NextGroup
    End Function

    ''' <summary>
    ''' Same single-row rule and retry limit as SetNextInterchange.
    ''' </summary>
    Public Function SetNextGroup(ByVal nextGroup As Integer) As Boolean
        Dim SomeCmd As AdsCommand = CMDBListConnection.CreateCommand
        SomeCmd.CommandType = CommandType.Text
        Dim Counter As Integer = 0
        While True
            Counter = Counter + 1
            SomeCmd.CommandText = "UPDATE CM_Group_Nums SET LastID=?, LogTime=?"
            SomeCmd.Parameters.Add("LastID", nextGroup)
            SomeCmd.Parameters.Add("LogTime", Now)
            If SomeCmd.ExecuteNonQuery = 1 Then Exit While
            SomeCmd.Parameters.Clear()
            Application.DoEvents()
            If Counter > 25 Then Return False
        End While
        Return True
    End Function

    ''' <summary>
    ''' Returns True on every path, including when no PMS back end is loaded.
    ''' </summary>
    Public Function SetPMSDBListLocation() As Boolean
        If myPMS Is Nothing Then Return True ' no PMS back end loaded: there is no PMS database list to locate
        'Set Default Practice and Shared Connection Strings
        If mPracticeConnectionString = "" Then
            mPracticeConnectionString = myPMS.CommandInterpreter.PracticeConnectionString
        End If
        ' Without one on the command line, the practice database is the catalog of the practice's PMS
        ' ID on its PMS server (PM_ServerName, PM_Password of the list), as the back end reads them.
        If mPracticeConnectionString = "" AndAlso practice IsNot Nothing AndAlso practice.PMSServerName <> "" Then
            Dim cs As New SqlClient.SqlConnectionStringBuilder With {.DataSource = practice.PMSServerName, .InitialCatalog = practice.PMSID,
                .UserID = "SA", .Password = practice.PMSPassword}
            mPracticeConnectionString = cs.ConnectionString
        End If
        mSharedConnectionString = myPMS.CommandInterpreter.SharedConnectionString
        ' Nor a shared connection: it is that server's, where the practice databases are listed.
        If mSharedConnectionString = "" AndAlso practice IsNot Nothing AndAlso practice.PMSServerName <> "" Then
            mSharedConnectionString = (New SqlClient.SqlConnectionStringBuilder With {.DataSource = practice.PMSServerName, .UserID = "SA",
                .Password = practice.PMSPassword}).ConnectionString
        End If
        Return True
    End Function

    ''' <summary>
    ''' Succeeds when fetching the wrapper's connection raises no exception; any exception is logged
    ''' and gives False.
    ''' </summary>
    Public Function CanOpenCMDBListConnection() As Boolean
        Try
            mCMDBListConnection = mCMDBList.dbConnection
        Catch e As System.Exception
            Utilities.WriteLog(e.ToString)
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' The practice wrapper must be configured, including the data path from practice and the
    ''' suffix the constructor chose, before its connection is fetched. Any exception, for example
    ''' with practice unset, is logged and gives False.
    ''' </summary>
    Public Function CanOpenCMConnection() As Boolean
        Try
            mCMPractice.DataPath = practice.CMDataPath
            mCMPractice.UserName = "GODMODE"
            mCMPractice.Password = "X"
            mCMPractice.ServerName = ""
            mCMPractice.NetConnectionBase = mCMConnectionBaseNET
            mCMConnection = mCMPractice.dbConnection
        Catch e As System.Exception
            Utilities.WriteLog(e.ToString)
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' True only when the query returns at least one row. No rows, or any exception while executing
    ''' or reading, gives False, and exceptions are logged.
    ''' </summary>
    Public Function CanReadData(ByVal SQLString As String, ByVal dbConnection As IDbConnection) As Boolean
        Using MyCmd As IDbCommand = dbConnection.CreateCommand
            With MyCmd
                .CommandType = CommandType.Text
                .CommandText = SQLString
                Dim MyReader As SafeDataReader
                Try
                    MyReader = New SafeDataReader(.ExecuteReader)
                    Using MyReader
                        While MyReader.Read
                            MyReader.Close()
                            Return True
                        End While
                    End Using
                Catch e As System.Exception
                    Utilities.WriteLog(e.ToString)
                    Return False
                End Try
            End With
        End Using
        Return False
    End Function

    ''' <summary>
    ''' Cached tables are closed before the connection, and the pool is then flushed. Unlike
    ''' CloseCMCache, this does not check the connection state first.
    ''' </summary>
    Public Sub ResetCMDBListConnectionForRestore()
        Me.mCMDBList.dbConnection.CloseCachedTables()
        Me.mCMDBListConnection.Close()
        AdsConnection.FlushConnectionPool()
    End Sub
End Class
