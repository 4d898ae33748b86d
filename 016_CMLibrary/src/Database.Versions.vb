' Checks, creates and upgrades the practice and CLIENTVIEW databases as part of the shared
' Database class, all driven by the version stamped in tbl_version compared with the file version
' of CMLibrary.dll in the program folder. CMVersionDiff and CMDBListVersionDiff report that
' difference through CheckVersion. UpgradeDB and UpgradeDBList act on it by reading an embedded
' schema XML and data script, running UpgradeSchema and then stamping the current DLL version.
' CreateCMDBList and CreateCM4 unpack zipped database templates from the program's Data folder
' first. NoOtherUsers guards these operations by listing other Advantage connections and letting
' the user retry until they are gone.
Imports System.Text
Imports CMLibrary.FileSecurity
Imports DevExpress.XtraEditors
Imports System.IO
Imports System.Threading
Imports System.Data.OleDb
Imports System.ComponentModel
Imports System.Reflection
Imports System.Data.SqlClient
Imports MS17Data
Imports CMLibrary.Crypto
Imports Advantage.Data.Provider
Imports Xceed.Zip
Imports Xceed.FileSystem
Imports Xceed.Ftp
Imports Xceed.Zip.Setup
Imports Csla.Data
Imports CMLibrary.CoCalc
Imports CMLibrary.Enums
Imports DevExpress.Utils
Imports System.Runtime.InteropServices

Partial Public Class Database

#Region " Declarations "
#End Region

#Region "Functions"


    ''' <summary>
    ''' Returns True when the caller may go on. In a terminal server session it only asks a Yes/No
    ''' question and never inspects the server connections. Otherwise it repeats the connection
    ''' check until no matching logins are found (True) or the user presses Cancel (False).
    ''' </summary>
    Public Function NoOtherUsers(ByVal conn As IDbConnection) As Boolean
        Dim objCmd As AdsCommand = conn.CreateCommand
        Dim ThisPC As String
        Dim ThisUser As String
        Dim UsersList As List(Of String)
        Dim strSQL As String
        Dim strMessage1 As String
        Dim UserPCs As List(Of String)

        Dim strPC As String = ""
        UserPCs = New List(Of String)
        UsersList = New List(Of String)

        If SystemInformation.TerminalServerSession Then
            Dim messageToDisplay As String
            Dim result As DialogResult

            messageToDisplay = "The database being backed up has a concurrency where you (" & hi_name & ") are logged in "
            messageToDisplay += "this active session."
            messageToDisplay += vbCrLf & vbCrLf
            messageToDisplay += "Do you want to continue?"
            messageToDisplay += vbCrLf & vbCrLf

            '       PW-190070
            messageToDisplay += "Please note that if the logged in user or the person performing this backup or "
            messageToDisplay += "Plan Change files being read into the Plan Change Review module is on a different PC ("
            messageToDisplay += System.Environment.MachineName
            messageToDisplay += "), then the concurrency will be lost and the larger plans assigned to the logged in user "
            messageToDisplay += "could be corrupted."

            result = XtraMessageBox.Show(messageToDisplay, "Warning!", MessageBoxButtons.YesNo)

            If result <> Windows.Forms.DialogResult.Yes Then
                Return False
            Else
                Return True
            End If


        End If

        ' ExecuteScalar returns the first non-system user name. That decides whether this client
        ' is identified below by Windows user name or by machine name.
        With objCmd
            .CommandText = "select user_name from system.connections where user_name <> 'system'"
            ThisUser = CStr(.ExecuteScalar)
        End With

        If ThisUser = "ADS_PROPRIETARY_SECURITY_SYSTEM" Then
            ThisPC = System.Environment.UserName
        Else
            ThisPC = System.Environment.MachineName
        End If

        ' Retry loop. UserPCs is not cleared between passes, so every computer seen on any pass is
        ' queried again on each later pass.
        Do

            With objCmd
                .CommandText = "select computer from system.connections where user_name <>  '" & _
                 "system'"
                Using dr As New SafeDataReader(.ExecuteReader)
                    While dr.Read
                        strPC = dr.GetString("computer")
                        ' The comparison ignores case, so "PC1" and "pc1" count as this machine
                        ' and are skipped.
                        If String.Compare(ThisPC, strPC, True) <> 0 Then
                            If Not UserPCs.Contains(strPC) Then
                                UserPCs.Add(strPC)
                            End If
                        End If
                    End While
                End Using
            End With

            UsersList = New List(Of String)
            For Each strPC In UserPCs
                ' Single quotes in the computer name are doubled so the name stays one SQL string
                ' literal, e.g. O'Neil becomes O''Neil.
                objCmd.CommandText = String.Format("select * from system.connections where " & _
                "computer = '{0}'", strPC.Replace("'", "''"))
                Using dr1 As New SafeDataReader(objCmd.ExecuteReader)
                    While dr1.Read
                        strSQL = dr1.GetString("user_name")
                        ' Only connections whose user name ends with either suffix (ignoring case)
                        ' are reported. Any other user name on that PC is not listed and does not
                        ' block the caller.
                        If (strSQL.EndsWith("ADS_PROPRIETARY_SECURITY_SYSTEM", StringComparison.InvariantCultureIgnoreCase) OrElse _
                        strSQL.EndsWith("system", StringComparison.InvariantCultureIgnoreCase)) Then
                            UsersList.Add("PC #" & strPC & "(" & strSQL & ")")
                        End If

                    End While
                End Using
            Next


            If UsersList.Count = 0 Then
                Return True
            Else
                strMessage1 = "The Following Computers and/or users are logged into CoolCheck: "
                For Each strPC In UsersList
                    strMessage1 = strMessage1 & strPC & vbCrLf
                Next
                strMessage1 = strMessage1.TrimEnd(","c)
                strMessage1 = strMessage1 & vbCrLf & vbCrLf & "Close all CoolCheck logins on all PCs before continuing"
                ' Retry falls through to the Loop and rescans the connections; Cancel is the only
                ' way out with False while users remain.
                Dim r As DialogResult = XtraMessageBox.Show(strMessage1, "Multiple Logins", MessageBoxButtons.RetryCancel, MessageBoxIcon.Stop, MessageBoxDefaultButton.Button1)
                If r = Windows.Forms.DialogResult.Cancel Then
                    Return False
                End If
            End If
        Loop

    End Function


    ''' <summary>
    ''' Reads the whole embedded resource into a byte array and decrypts it with Rijndael. The key
    ''' is the SHA-512 hash of a fixed passphrase. Returns the decrypted text.
    ''' </summary>
    Private Function DecryptResource() As String
        Dim strResult As String
        Using txtStream As Stream = Assembly.GetExecutingAssembly.GetManifestResourceStream("CMLibrary.ENCRYPTED_RESOURCE_NAME")
            Dim data() As Byte
            Dim symCrypto As Crypto.Symmetric
            Dim hashKey As Crypto.Hash
            Dim prov As Crypto.Symmetric.Provider = Crypto.Symmetric.Provider.Rijndael
            symCrypto = New Crypto.Symmetric(prov, True)
            hashKey = New Crypto.Hash(Crypto.Hash.Provider.SHA512)
            hashKey.Calculate(New Crypto.Data("CRYPTO_PASSWORD_PLACEHOLDER"))
            symCrypto.Key = hashKey.Value
            ' The array is sized Length-1 because VB array bounds are inclusive, which gives
            ' exactly Length bytes.
            data = New Byte(CInt(txtStream.Length - 1)) {}
            txtStream.Read(data, 0, CInt(txtStream.Length))
            strResult = symCrypto.Decrypt(New Crypto.Data(data)).Text
        End Using
        Return strResult
    End Function


#Region "Create"




    ''' <summary>
    ''' Builds a new CLIENTVIEW data area under dataPath by extracting bundled zip templates and
    ''' importing a default rule set. Returns False only when the base extraction did not produce
    ''' system.ax_.
    ''' </summary>
    Public Function CreateCMDBList(ByVal dataPath As String) As Boolean
        sysBusy.Message3 = ""
        sysBusy.Message2 = ""
        sysBusy.Message1 = "Creating new CLIENTVIEW database"
        sysBusy.Show()
        ' Pauses for a second with the busy form showing before the extraction starts.
        Thread.Sleep(1000)


        Dim dirDest As New DiskFolder(dataPath)

        If Not dirDest.Exists Then
            dirDest.Create()
        End If

        Dim zipArchive As New ZipArchive(New DiskFile(My.Application.Info.DirectoryPath & _
                                    "\Data\clientview.zip"))
        ' Extracts clientview.zip into the data folder. The two True flags are passed to Xceed's
        ' CopyFilesTo, whose overwrite semantics govern any existing files.
        zipArchive.CopyFilesTo(dirDest, True, True)


        'Check to ensure files and folders exist
        dirDest = New DiskFolder(dataPath)
        ' system.ax_ is the marker file for a successful extraction; CreateCM4 relies on the same
        ' file to decide whether extraction is needed.
        If Not dirDest.Exists OrElse Not File.Exists(dataPath & "\system.ax_") Then
            sysBusy.Hide()
            XtraMessageBox.Show("Unable to create the new CLIENTVIEW database at " & dataPath & _
                                ". Please check that the folder exists and that you have write access to it.")
            Return False
        End If

        sysBusy.Message1 = "Copying new dbfs to CLIENTVIEW folder"
        Application.DoEvents()

        dirDest = New DiskFolder(dataPath & "\CLIENTVIEW")
        If Not dirDest.Exists Then
            dirDest.Create()
        End If

        zipArchive = New ZipArchive(New DiskFile(My.Application.Info.DirectoryPath & _
                                    "\Data\CoolCheck.zip"))
        zipArchive.CopyFilesTo(dirDest, True, True)

        ' zipArchive still refers to CoolCheck.zip here, so the cm folder receives the same files
        ' as the CLIENTVIEW folder.
        dirDest = New DiskFolder(dataPath & "\cm")
        If Not dirDest.Exists Then
            dirDest.Create()
        End If

        ' Extraction into cm is skipped when clients.dbf already exists, so existing client data
        ' there is left alone.
        If Not File.Exists(dataPath & "\cm\clients.dbf") Then
            zipArchive.CopyFilesTo(dirDest, True, True)
        End If

        Dim verPrefix As String


        Dim strNew As String
        sysBusy.Message1 = "Copying Rule Sets"

        verPrefix = CMRegistry.Instance.PMSVersion

        ' PMS versions vbv3d to vbv3g share the vbv3h rule set file; the next Select maps vbv2 to
        ' vbv2d onto vbv2e. Any other version uses its own value.
        Select Case CMRegistry.Instance.PMSVersion
            Case enumPMSVersions.vbv3d, enumPMSVersions.vbv3e, enumPMSVersions.vbv3f, enumPMSVersions.vbv3g
                verPrefix = enumPMSVersions.vbv3h

        End Select


        Select Case CMRegistry.Instance.PMSVersion
            Case enumPMSVersions.vbv2, enumPMSVersions.vbv2a, enumPMSVersions.vbv2c, enumPMSVersions.vbv2d
                verPrefix = enumPMSVersions.vbv2e
        End Select



        ' The file name is the PMS name plus the version prefix with a .ruleset extension, looked
        ' up in the program's Data folder. A missing file is silently skipped.
        strNew = My.Application.Info.DirectoryPath & "\Data\" & CMRegistry.Instance.PMSName & verPrefix & ".ruleset"
        If IO.File.Exists(strNew) Then
            Dim rs As RuleSet
            rs = RuleSet.ImportFromFile(strNew)
            If Not rs Is Nothing Then
                Dim rulesets As RuleSets
                rulesets = RuleSets.NewRuleSets
                ' A fresh Guid and MarkMeNew make Save insert the imported rule set as a new
                ' record rather than update an existing one.
                rs.ID = Guid.NewGuid()
                rs.MarkMeNew()

                Dim strDesc As String = rs.Description
                rulesets.Add(rs)
                rulesets.Save()
            End If
        End If

        sysBusy.Hide()

        Return True
    End Function


    ''' <summary>
    ''' Extracts clientview.zip only when system.ax_ is absent, so an existing data area is never
    ''' overwritten. It then runs the practice upgrade and returns its result.
    ''' </summary>
    Public Function CreateCM4(ByVal dataPath As String) As Boolean
        sysBusy.Message3 = ""
        sysBusy.Message2 = ""
        sysBusy.Message1 = "Creating new CLIENTVIEW database"
        sysBusy.Show()

        Application.DoEvents()

        Dim dirDest As New DiskFolder(dataPath)

        If Not dirDest.Exists Then
            dirDest.Create()
        End If

        If Not File.Exists(dataPath & "\system.ax_") Then
            Dim zipArchive As New ZipArchive(New DiskFile(My.Application.Info.DirectoryPath & _
                                        "\Data\clientview.zip"))
            zipArchive.CopyFilesTo(dirDest, True, True)
        End If

        '       Does not try to change the data area if the system.ax_ file exists
        sysBusy.Hide()

        ' This function returns whatever UpgradeDB returns. The environment is not checked from
        ' here: CheckPracticeEnvironment calls this function and carries on after it.
        ' Utilities.CheckPracticeEnvironment()

        If UpgradeDB() Then
            Return True
        Else
            Return False
        End If
    End Function

#End Region

#Region "Version Checking"



    ''' <summary>
    ''' A positive result means the installed CMLibrary.dll is newer than the database, negative
    ''' means older, zero means equal.
    ''' </summary>
    Public Function CMVersionDiff() As Integer
        Dim objCmd As AdsCommand = CMConnection.CreateCommand
        Return Me.CheckVersion(objCmd)
    End Function


    ''' <summary>
    ''' Same comparison as CMVersionDiff, run against the CLIENTVIEW connection instead of the
    ''' practice connection.
    ''' </summary>
    Public Function CMDBListVersionDiff() As Integer
        Dim objCmd As AdsCommand = CMDBListConnection.CreateCommand
        Return Me.CheckVersion(objCmd)
    End Function

    ''' <summary>
    ''' True for major versions 4 through 19 inclusive; e.g. 4 and 19 give True, 3 and 20 give
    ''' False.
    ''' </summary>
    Public Function IsCM4Practice(ByVal dbMajor As Integer) As Boolean
        If dbMajor > 3 And dbMajor < 20 Then
            Return True
        Else
            Return False
        End If
    End Function


    ''' <summary>
    ''' Returns the CLIENTVIEW column of the first tbl_version row at dataPath. Returns 0 for an
    ''' empty path, a missing table or any read error.
    ''' </summary>
    Public Function GetDatabaseVersion(ByVal dataPath As String) As Integer
        Dim conn As AdsConnection
        Dim ver As Integer

        If dataPath = "" Then
            Return 0
        End If
        conn = Me.CMDBListAdminConnection(dataPath)

        Using cmd As IDbCommand = conn.CreateCommand()
            ' A timeout of 0 lets the query wait without limit.
            cmd.CommandTimeout = 0
            With cmd
                .CommandType = CommandType.Text
                .CommandText = "select * from tbl_version"
                Try
                    Using dr As New SafeDataReader(.ExecuteReader)
                        dr.Read()
                        Dim ctmp As Integer = dr.GetInt32("CLIENTVIEW")
                        ver = ctmp
                    End Using
                Catch ex As Exception
                    ver = 0
                Finally
                    ' The connection is closed and the Advantage pool flushed in every case, so no
                    ' pooled handle keeps the data path open afterwards.
                    conn.Close()
                    AdsConnection.FlushConnectionPool()
                End Try
            End With
        End Using
        Return ver
    End Function


    ''' <summary>
    ''' Compares the four-part version of CMLibrary.dll with the first tbl_version row. It returns
    ''' the difference of the first part that differs, checked in major, minor, build, private
    ''' order. An empty table or an OleDbException yields 1, which callers read as an upgrade being
    ''' needed.
    ''' </summary>
    Private Function CheckVersion(ByVal cm As AdsCommand) As Integer

        With cm
            .CommandType = CommandType.Text
            .CommandText = "select * from tbl_version"
            Try
                Using dr As New SafeDataReader(.ExecuteReader)
                    While dr.Read
                        '		This should be the version number of the installed
                        '               software and not the database
                        '       CMRegistery contains the version of the created dlls
                        Dim strFileVer As String
                        ' The DLL is looked up in the program folder recorded in CMRegistry, not
                        ' taken from the running assembly.
                        strFileVer = System.IO.Path.Combine(CMRegistry.Instance.ProgramFolder, "CMLibrary.dll")

                        '       Use this function to collect the version info
                        Dim uiFileVersion As FileVersionInfo = FileVersionInfo.GetVersionInfo(strFileVer)

                        Dim iMajor As Integer = uiFileVersion.FileMajorPart
                        Dim imFile As Integer = uiFileVersion.FileMinorPart
                        Dim ibFile As Integer = uiFileVersion.FileBuildPart
                        Dim iPrivFile As Integer = uiFileVersion.FilePrivatePart

                        Dim iMaj As Integer = dr.GetInt32("tbl_version_major")
                        Dim imDB As Integer = dr.GetInt32("tbl_version_minor")
                        Dim ibDB As Integer = dr.GetInt32("tbl_version_build")
                        Dim iPrivDB As Integer = dr.GetInt32("tbl_version_private")

                        ' CM vs CM4 Upgrade
                        If CBool(CMRegistry.Instance.IsCM4Upgrade) Or IsCM4Practice(iMaj) Then
                            iMaj = 0 ' clientview version
                            imDB = 1408
                            ibDB = 1
                            iPrivDB = 1
                        End If
                        ' Stores the minor version actually used for the comparison, which
                        ' includes the CM4 override above.
                        mCMDBListMinorVersion = imDB
                        dr.Close()
                        If iMajor = iMaj Then
                            If imFile = imDB Then
                                If ibFile = ibDB Then
                                    If iPrivFile = iPrivDB Then
                                        Return 0
                                    Else
                                        Return iPrivFile - iPrivDB
                                    End If
                                Else
                                    Return ibFile - ibDB
                                End If
                            Else
                                Return imFile - imDB
                            End If
                        Else
                            Return iMajor - iMaj
                        End If

                    End While

                    Return 1
                End Using

            Catch oledbx As OleDbException
                Return 1
            End Try
        End With

    End Function

#End Region

#Region "Upgrades"

    ''' <summary>
    ''' Forces version upgraded in the db, without checking folder versions
    ''' </summary>
    ''' <param name="conn"></param>
    ''' <param name="majorPart"></param>
    ''' <param name="minorPart"></param>
    ''' <param name="buildPart"></param>
    ''' <param name="revisionPart"></param>
    ''' <remarks></remarks>
    Private Sub StampVersion(ByVal conn As AdsConnection, ByVal majorPart As Integer, ByVal minorPart As Integer, ByVal buildPart As Integer, ByVal revisionPart As Integer)
        ' Always inserts a new row with ulin = 1. The UPDATE has no WHERE clause, so every row in
        ' tbl_version receives the given version.
        Dim cmd As AdsCommand = conn.CreateCommand()
        'First insert the tbl_version row into the database
        cmd.CommandText = "insert into tbl_version (ulin) values (1)"
        cmd.ExecuteNonQuery()
        cmd.CommandText = "update tbl_version set tbl_version_major = @tbl_version_major, tbl_version_minor" & _
                          " = @tbl_version_minor, tbl_version_build = @tbl_version_build, tbl_version_private" & _
                          " = @tbl_version_private"
        cmd.Parameters.Add("@tbl_version_major", majorPart)
        cmd.Parameters.Add("@tbl_version_minor", minorPart)
        cmd.Parameters.Add("@tbl_version_build", buildPart)
        cmd.Parameters.Add("@tbl_version_private", revisionPart)
        cmd.ExecuteNonQuery()
        cmd.Dispose()

    End Sub

    ''' <summary>
    ''' Forces version upgraded in the db, without checking folder versions
    ''' </summary>
    ''' <param name="conn"></param>
    ''' <remarks></remarks>
    Private Sub StampVersion(ByVal conn As AdsConnection)
        ' Stamps the database with the version of CMLibrary.dll from the program folder, the same
        ' file CheckVersion compares against. After a successful stamp, CheckVersion returns 0 for
        ' that database.
        Dim strFileVer As String
        strFileVer = System.IO.Path.Combine(CMRegistry.Instance.ProgramFolder, "CMLibrary.dll")

        '       Use this function to collect the version info
        Dim uiFileVersion As FileVersionInfo = FileVersionInfo.GetVersionInfo(strFileVer)
        StampVersion(conn, uiFileVersion.FileMajorPart, uiFileVersion.FileMinorPart, uiFileVersion.FileBuildPart, uiFileVersion.FilePrivatePart)
    End Sub


    ''' <summary>
    ''' Upgrades the CLIENTVIEW database. Previous-version checks run first, then the schema, then
    ''' the data, and the version is stamped last. Returns False when the schema or data step fails,
    ''' after closing the CLIENTVIEW connection.
    ''' </summary>
    Public Function UpgradeDBList() As Boolean
        Dim conn As AdsConnection
        Try
            sysBusy.Hide()
            sysBusy.Message1 = "Performing a Database Upgrade on the Clientview data"

            sysBusy.Show()

            Dim ds As New DataSet
            Using txtStream As Stream = Assembly.GetExecutingAssembly.GetManifestResourceStream("CMLibrary.DBList_Schema.xml")
                ds.ReadXml(txtStream)
                txtStream.Close()
            End Using

            Dim strScript As String = ""
            Using txtStream As Stream = Assembly.GetExecutingAssembly.GetManifestResourceStream("CMLibrary.DBList_Data.sql")
                ' A script resource of one byte or less is treated as empty, so UpgradeSchema
                ' receives an empty string.
                If txtStream.Length > 1 Then
                    Dim data(txtStream.Length - 1) As Byte
                    txtStream.Read(data, 0, txtStream.Length)
                    Dim asciiEncoder As New ASCIIEncoding()
                    ' The script is decoded as ASCII, so any byte above 127 is replaced rather
                    ' than kept.
                    strScript = asciiEncoder.GetString(data).Trim
                End If
                txtStream.Close()
            End Using

            '           Different from the upgrade process in the practice database
            '           this function uses the clientview administration connection.
            conn = CMDBListAdminConnection()
            CheckPreviousVersionUpgrade(conn, "UpgradeDBList calling CheckPrevious")

            If UpgradeSchema(conn, cmDBListSchema, ds, strScript) Then
                '           some of the updating processing utilizes analysis
                '           of the data which is in the database.  Causing a 
                '           need to access the database between schema and data 
                '           update.
                Try
                    ' Data upgrading runs after the schema step because it analyses data in the
                    ' already-updated tables.
                    If UpgradeDBListData(conn) Then
                        ' The CLIENTVIEW connection is closed before stamping; StampVersion then
                        ' runs its commands through that same connection object.
                        If CMDBListConnection.State = ConnectionState.Open Then
                            CMDBListConnection.Close()
                        End If

                        '                       if succcessful, this stamp will be quick
                        StampVersion(CMDBListConnection)
                        Return True
                    End If
                Catch ex As Exception
                    ' An exception from the data upgrade or the stamp is shown to the user and
                    ' reported as False rather than rethrown.
                    CMDBListConnection.Close()
                    XtraMessageBox.Show("Upgrade Error, Details: " & ex.Message, "Upgrade Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return False
                End Try

            End If


            '           make sure the connection is closed
            CMDBListConnection.Close()
            Return False
        Finally
            sysBusy.Hide()
            ' conn is Nothing if an exception occurs before the admin connection is obtained,
            ' hence the check before Dispose.
            If conn IsNot Nothing Then
                conn.Dispose()
            End If
        End Try

    End Function

    ''' <summary>
    ''' Upgrades the current practice database from embedded resources. On success it closes the
    ''' practice, stamps the current DLL version and restores the PMS reports. On failure it only
    ''' closes the practice; sysBusy is hidden either way.
    ''' </summary>
    Public Function UpgradeDB() As Boolean
        Try
            sysBusy.Hide()
            sysBusy.Message1 = "Preparing for Database Upgrade for " & practice.Name

            sysBusy.Show()

            Dim ds As New DataSet

            Using txtStream As Stream = Assembly.GetExecutingAssembly.GetManifestResourceStream("CMLibrary.Practice_Schema.xml")
                ds.ReadXml(txtStream)
                txtStream.Close()
            End Using

            Dim strScript As String = ""
            Using txtStream As Stream = Assembly.GetExecutingAssembly.GetManifestResourceStream("CMLibrary.Practice_Data.sql")
                If txtStream.Length > 1 Then
                    Dim data(txtStream.Length - 1) As Byte
                    txtStream.Read(data, 0, txtStream.Length)
                    Dim asciiEncoder As New ASCIIEncoding()
                    strScript = asciiEncoder.GetString(data).Trim
                End If
                txtStream.Close()
            End Using

            '   At the level of the database the change conditions are first
            '           evaluated, the first time we use the following objects
            '           it will cause a comparison process that will update the
            '           practices list of DBFs.
            CheckPreviousVersionUpgrade(CMAdminConnection(), "UpgradeDB calling CheckPrevious")

            ' The practice schema is refreshed before UpgradeSchema so the comparison works on the
            ' state left after CheckPreviousVersionUpgrade.
            mCMPractice.SchemaRefresh()
            If UpgradeSchema(CMAdminConnection(), cmSchema, ds, strScript) Then
                '                       must close the db to stamp it with the current version of the dlls in
                '                       the programming directory. the schema has already been touched
                '                       so all of the changes SHOULD be propagating to the file system
                CloseCurrentPractice()
                ' Stamping happens only after the practice is closed, so the schema changes reach
                ' the files before the new version is written.
                StampVersion(CMConnection)
                UnarchivePMSReports()
                Return True
            Else
                CloseCurrentPractice()
                Return False
            End If
        Finally
            sysBusy.Hide()
        End Try
    End Function


#End Region


#End Region

End Class
