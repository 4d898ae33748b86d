' Prepares and locates the on-disk data environment at startup. CheckRootEnvironmentOnly builds
' the folder tree, verifies install files, unpacks bundled archives with the Xceed zip library,
' and opens the CMDBList database. LocateCMDBList runs a dialog loop until the user accepts a data
' folder or cancels. Both functions read paths from the CMRegistry.Instance singleton, and
' LocateCMDBList writes the chosen folder back through SetRootDataPath, so the folder it stores is
' the one the environment check builds under. UpgradeAlreadyPerformed gives the dialog a flag
' based on the version stored in the upgrade data folder.
Imports System.IO
Imports DevExpress.XtraEditors
Imports System.Data.SqlClient

Imports Xceed.FileSystem
Imports Xceed.Compression
Imports Xceed.Tar
Imports Xceed.Zip
Imports System.IO.Path

Partial Public Module Utilities

    ''' <summary>
    ''' Runs every startup check in order: folders under ApplicationData, folders under
    ''' RootDataPath, install files, default content, then the database list. The first failure
    ''' shows one message and returns False, and True means every step passed. The unpacking steps
    ''' pass their exceptions on to the caller.
    ''' </summary>
    Public Function CheckRootEnvironmentOnly() As Boolean

        ' Each folder gets its own Try so the message can name the exact path that failed;
        ' creation is skipped when the folder already exists.
        Try
            ' The ApplicationData base comes from the current user's profile, so these two folders
            ' are per user, unlike the RootDataPath folders below.
            If Not System.IO.Directory.Exists(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\" & "Client Manager") Then
                ' we have not yet created out directory in Apps Data so do it now, 
                ' the dir does not yet exist, create it 
                System.IO.Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\" & "Client Manager")
            End If
        Catch ex As Exception
            XtraMessageBox.Show("The following directory could not be found." & vbCrLf & Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\" & "Client Manager" & vbCrLf & "CheckRootEnvironmentOnly called by Main.", "Error locating directory", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try

        Try
            ' Settings sits inside the folder created just above; CreateDirectory would also build
            ' that parent if it were missing.
            If Not System.IO.Directory.Exists(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\" & "Client Manager\Settings") Then
                ' we have not yet created out directory in Apps Data so do it now, 
                ' the dir does not yet exist, create it 
                System.IO.Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\" & "Client Manager\Settings")
            End If
        Catch ex As Exception
            XtraMessageBox.Show("The following directory could not be found." & vbCrLf & Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\" & "Client Manager\Settings" & vbCrLf & "CheckRootEnvironmentOnly called by Main.", "Error locating directory", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try

        Try
            ' RootDataPath is joined with no separator here and in every later path, so it must
            ' already end in a backslash; for example a root of D:\Data\ gives
            ' D:\Data\Assets\Documents. CreateDirectory builds Assets as well when needed.
            If Not System.IO.Directory.Exists(CMRegistry.Instance.RootDataPath & "Assets\Documents") Then
                ' we have not yet created our directory so do it now, 
                ' the dir does not yet exist, create it 
                System.IO.Directory.CreateDirectory(CMRegistry.Instance.RootDataPath & "Assets\Documents")
            End If
        Catch ex As Exception
            XtraMessageBox.Show("The following directory could not be found." & vbCrLf & CMRegistry.Instance.RootDataPath & "Assets\Documents" & vbCrLf & "CheckRootEnviromentOnly called by Main.", "Error locating directory", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try

        Try
            ' Reports is created before Reports\Templates, which later receives the default report
            ' layout from defaults.zip.
            If Not System.IO.Directory.Exists(CMRegistry.Instance.RootDataPath & "Reports") Then
                ' we have not yet created our directory so do it now, 
                ' the dir does not yet exist, create it 
                System.IO.Directory.CreateDirectory(CMRegistry.Instance.RootDataPath & "Reports")
            End If
        Catch ex As Exception
            XtraMessageBox.Show("The following directory could not be found." & vbCrLf & CMRegistry.Instance.RootDataPath & "Reports" & vbCrLf & "CheckRootEnviromentOnly called by Main.", "Error locating directory", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try

        Try
            If Not System.IO.Directory.Exists(CMRegistry.Instance.RootDataPath & "Reports\Templates") Then
                ' we have not yet created our directory so do it now, 
                ' the dir does not yet exist, create it 
                System.IO.Directory.CreateDirectory(CMRegistry.Instance.RootDataPath & "Reports\Templates")
            End If
        Catch ex As Exception
            XtraMessageBox.Show("The following directory could not be found." & vbCrLf & CMRegistry.Instance.RootDataPath & "Reports\Templates" & vbCrLf & "CheckRootEnviromentOnly called by Main.", "Error locating directory", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try

        Try
            ' Temp and its subfolders Testing, Export, Backups and AutoDownload are made here;
            ' Temp\Process is handled separately below because creating it also triggers unpacking
            ' Root.zip.
            If Not System.IO.Directory.Exists(CMRegistry.Instance.RootDataPath & "Temp") Then
                ' we have not yet created our directory so do it now, 
                ' the dir does not yet exist, create it 
                System.IO.Directory.CreateDirectory(CMRegistry.Instance.RootDataPath & "Temp")
            End If
        Catch ex As Exception
            XtraMessageBox.Show("The following directory could not be found." & vbCrLf & CMRegistry.Instance.RootDataPath & "Temp" & vbCrLf & "CheckRootEnviromentOnly called by Main.", "Error locating directory", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try

        Try
            If Not System.IO.Directory.Exists(CMRegistry.Instance.RootDataPath & "Temp\Testing") Then
                ' we have not yet created our directory so do it now, 
                ' the dir does not yet exist, create it 
                System.IO.Directory.CreateDirectory(CMRegistry.Instance.RootDataPath & "Temp\Testing")
            End If
        Catch ex As Exception
            XtraMessageBox.Show("The following directory could not be found." & vbCrLf & CMRegistry.Instance.RootDataPath & "Temp\Testing" & vbCrLf & "CheckRootEnviromentOnly called by Main.", "Error locating directory", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try

        Try
            If Not System.IO.Directory.Exists(CMRegistry.Instance.RootDataPath & "Temp\Export") Then
                ' we have not yet created our directory so do it now, 
                ' the dir does not yet exist, create it 
                System.IO.Directory.CreateDirectory(CMRegistry.Instance.RootDataPath & "Temp\Export")
            End If
        Catch ex As Exception
            XtraMessageBox.Show("The following directory could not be found." & vbCrLf & CMRegistry.Instance.RootDataPath & "Temp\Export" & vbCrLf & "CheckRootEnviromentOnly called by Main.", "Error locating directory", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try

        Try
            If Not System.IO.Directory.Exists(CMRegistry.Instance.RootDataPath & "Temp\Backups") Then
                ' we have not yet created our directory so do it now, 
                ' the dir does not yet exist, create it 
                System.IO.Directory.CreateDirectory(CMRegistry.Instance.RootDataPath & "Temp\Backups")
            End If
        Catch ex As Exception
            XtraMessageBox.Show("The following directory could not be found." & vbCrLf & CMRegistry.Instance.RootDataPath & "Temp\Backups" & vbCrLf & "CheckRootEnviromentOnly called by Main.", "Error locating directory", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try

        Try
            If Not System.IO.Directory.Exists(CMRegistry.Instance.RootDataPath & "Temp\AutoDownload") Then
                ' we have not yet created our directory so do it now, 
                ' the dir does not yet exist, create it 
                System.IO.Directory.CreateDirectory(CMRegistry.Instance.RootDataPath & "Temp\AutoDownload")
            End If
        Catch ex As Exception
            XtraMessageBox.Show("The following directory could not be found." & vbCrLf & CMRegistry.Instance.RootDataPath & "Temp\AutoDownload" & vbCrLf & "CheckRootEnviromentOnly called by Main.", "Error locating directory", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try

        ' ProgramFolder, unlike RootDataPath, is joined with an explicit backslash. These three
        ' checks only test that each file is present, not its content, and stop at the first
        ' missing file.
        If Not System.IO.File.Exists(CMRegistry.Instance.ProgramFolder & "\Template.dotx") Then
            XtraMessageBox.Show("Your Calteno Client installation appears to be incomplete." & vbCrLf & "The default report template could not be located in the install path." & vbCrLf & CMRegistry.Instance.ProgramFolder, "Incomplete Installation", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End If

        If Not System.IO.File.Exists(CMRegistry.Instance.ProgramFolder & "\RCMLicense.dll") Then
            XtraMessageBox.Show("Your Calteno Client installation appears to be incomplete." & vbCrLf & "RCMLicense.dll could not be found on your system.", "Incomplete Installation", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End If

        If Not System.IO.File.Exists(CMRegistry.Instance.ProgramFolder & "\CMLibrary.dll") Then
            XtraMessageBox.Show("Your Calteno Client installation appears to be incomplete." & vbCrLf & "CMLibrary.dll could not be found on your system.", "Incomplete Installation", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End If

        ' Temp\Process doubles as a marker: its absence means Root.zip has not been unpacked, so
        ' the archive is extracted only when the folder does not exist yet.
        Dim rootDataDir As New DiskFolder(CMRegistry.Instance.RootDataPath & "Temp\Process")

        If Not rootDataDir.Exists Then

            ' The folder is created before extraction so the archive has a destination; if
            ' extraction throws, the Catch below removes it again so the next start retries the
            ' unpack instead of treating it as done.
            rootDataDir.Create()

            ' The busy form is shown and held for one second before extraction starts; the Finally
            ' block hides it whether the copy succeeds or fails.
            sysBusy.Message1 = "Preparing Client Manager for use....."
            sysBusy.Show()

            System.Threading.Thread.Sleep(1000)

            Try
                ' Root.zip is read from the application's own directory
                ' (My.Application.Info.DirectoryPath), not from ProgramFolder, and its contents
                ' are copied into Temp\Process with both CopyFilesTo flags set to True.
                Dim za As New ZipArchive(New DiskFile(My.Application.Info.DirectoryPath & "\Root.zip"))
                za.CopyFilesTo(rootDataDir, True, True)
            Catch
                rootDataDir.Delete()
                ' Throw with no argument rethrows the original exception with its stack, so the
                ' caller sees the zip failure rather than a False result.
                Throw
            Finally
                sysBusy.Hide()
            End Try

        End If

        ' Each default file is pulled out of defaults.zip only when it is missing, so an existing
        ' copy is never overwritten. Errors in these two blocks are not caught and reach the
        ' caller.
        If Not System.IO.File.Exists(CMRegistry.Instance.RootDataPath & "Assets\Documents\Calteno QC Checklist.rtf") Then
            Dim za As New ZipArchive(New DiskFile(My.Application.Info.DirectoryPath & "\defaults.zip"))
            ' GetFile returns a general file item; the CType cast expects a ZippedFile and throws
            ' if the entry is anything else.
            Dim zf As ZippedFile = CType(za.GetFile("Calteno QC Checklist.rtf"), ZippedFile)
            zf.CopyTo(New DiskFolder(CMRegistry.Instance.RootDataPath & "Assets\Documents"), True)
        End If

        If Not System.IO.File.Exists(CMRegistry.Instance.RootDataPath & "Reports\Templates\Default Report.repx") Then
            Dim za As New ZipArchive(New DiskFile(My.Application.Info.DirectoryPath & "\defaults.zip"))
            Dim zf As ZippedFile = CType(za.GetFile("Default Report.repx"), ZippedFile)
            ' rootDataDir is reused here only as a destination variable, after the Temp\Process
            ' marker check above is finished.
            rootDataDir = New DiskFolder(CMRegistry.Instance.RootDataPath & "Reports\Templates")
            zf.CopyTo(rootDataDir, True)
        End If

        ' When no CMDBList.mdf exists under the root, db.CreateCMDBList builds one; a False result
        ' ends the check without any message from this function.
        If Not System.IO.File.Exists(CMRegistry.Instance.RootDataPath & "CMDBList.mdf") Then
            If Not db.CreateCMDBList(CMRegistry.Instance.RootDataPath) Then
                Return False
            End If
        End If

        ' Three database checks run in order: the connection can be opened, the DBList table can
        ' be read through the same shared db.CMDBListConnection, and that connection is still open
        ' afterwards. Each failure shows its own message and returns False.
        If Not db.CanOpenCMDBListConnection Then
            ' database may be corrupt or not accessible 
            XtraMessageBox.Show("Client Manager is unable to open and access the CMDBList.mdf database located in:" & vbCrLf & _
                CMRegistry.Instance.RootDataPath & vbCrLf & "at this time.", "Cannot Access Database", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End If

        ' A file that opens but whose DBList table cannot be read fails at this step, before the
        ' final state test.
        If Not db.CanReadData("SELECT * FROM DBList", db.CMDBListConnection) Then
            XtraMessageBox.Show("Client Manager was unable to properly read all of the need data from the CMDBList.mdf database." & vbCrLf & _
             "This is most likely because the database was corrupt. You will need to restore CMDBList to proceed." & vbCrLf & _
             "The CMDBList.mdf data file can be found in the following location:" & vbCrLf & _
               CMRegistry.Instance.RootDataPath & vbCrLf & vbCrLf & "Client Manager will now exit.", "Cannot Read Data", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End If

        ' This last test relies on db.CMDBListConnection being left Open by the calls above; True
        ' is returned only when it is.
        If db.CMDBListConnection.State <> ConnectionState.Open Then
            ' for some reason our database conection is not open, this could have also resulted form a problem
            XtraMessageBox.Show("Client Manager is unable to open and access the CMDBList.mdf database located in:" & vbCrLf & _
                  CMRegistry.Instance.RootDataPath & vbCrLf & "at this time.", "Cannot Access Database", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' Ensures a CMDBList.mdf can be found under the root data path and asks the user where to find
    ''' or place it when it is missing. Returns True once a folder is accepted and saved with
    ''' SetRootDataPath, and False on cancel or on a failed restore or upgrade copy; other failed
    ''' choices show the dialog again.
    ''' </summary>
    Public Function LocateCMDBList() As Boolean

        Dim root As String = CMRegistry.Instance.RootDataPath

        ' The file is checked once on entry; if it is present the function returns True and no
        ' dialog is shown. The check is not repeated inside the loop, so only an explicit Return
        ' leaves it.
        If Not System.IO.File.Exists(root & "CMDBList.mdf") Then
            ' The last practice selection is cleared with an empty Guid before the dialog appears.
            CMRegistry.Instance.SetLastPractice(Guid.Empty)
            Do
                Dim result As String = String.Empty
                Dim dr As DialogResult
                ' The flag passed to DBListDialog is True only when the registry reports a version
                ' upgrade and UpgradeAlreadyPerformed returned False. Its Boolean result is held
                ' in an Object, so the Not and And below are resolved late-bound at run time.
                Dim m_CurrentUpgradeAlreadyComplete As Boolean = False
                Dim upgradePerformed As Object = UpgradeAlreadyPerformed()

                If CMRegistry.Instance.VersionUpgrade _
                    And Not upgradePerformed Then
                    m_CurrentUpgradeAlreadyComplete = True
                End If

                ' Using disposes the dialog after it closes and only its Result string is kept.
                ' The branches below compare that string against fixed values, so any other
                ' string, including an empty one, leads straight back to the dialog.
                Using dbForm As New DBListDialog(m_CurrentUpgradeAlreadyComplete)
                    dbForm.ShowDialog()
                    result = dbForm.Result
                End Using

                If result = "Cancel" Then
                    Return False
                ElseIf result = "Restore" Then
                    Try

                        ' Restore takes the upgrade data folder from the registry, resolves it to
                        ' a full path and passes it through UNCNames.GetUNC; the result becomes
                        ' the new root.
                        root = UNCNames.GetUNC(Path.GetFullPath(CMRegistry.Instance.UpgradeRootDataPath)).ToString

                        ' Both casings of the log file name are passed to File.Delete, which does
                        ' not throw when a file is absent; a missing directory or a locked file
                        ' raises an exception handled below.
                        IO.File.Delete(root & "CMDBList_log.ldf")
                        IO.File.Delete(root & "CMDBList_log.LDF")

                        ' The root is saved before the backup runs and reset to an empty string if
                        ' BackupDatabase reports failure, so a failed restore does not leave the
                        ' upgrade folder registered.
                        CMRegistry.Instance.SetRootDataPath(root)

                        ' BackupDatabase receives the new root and the user's ApplicationData
                        ' folder.
                        Dim appDataLoc As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
                        If Not BackupDatabase(root, appDataLoc) Then
                            CMRegistry.Instance.SetRootDataPath("")
                            Return False
                        End If

                        Return True

                    Catch SecEx As System.Security.SecurityException
                        ' Each Catch shows a message and falls out of the If, so the loop shows
                        ' DBListDialog again; the DialogResult in dr is not used afterwards.
                        dr = XtraMessageBox.Show("Client Manager was unable to access the database in:" & vbCrLf & _
                            root & vbCrLf & "because of security restrictions." & vbCrLf & vbCrLf & _
                            "You may choose to select a different location to store Client Manager's data directory or" & vbCrLf & _
                            "you may attempt to correct the permissions problem and Client Manager's program file and" & vbCrLf & _
                            "data directory location will NOT be changed.", "Security Warning", MessageBoxButtons.OK, MessageBoxIcon.Error)

                    Catch ioex As IO.IOException
                        dr = XtraMessageBox.Show("Client Manager was unable to access the database in:" & vbCrLf & _
                            root & vbCrLf & "because of an input/output error." & vbCrLf & vbCrLf & _
                            "Please resolve this problem outside control of Client Manager and try again.", "IO Exception", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Catch ex As Exception
                        dr = XtraMessageBox.Show("Client Manager was unable to find any restore the database file in:" & vbCrLf & _
                            root & vbCrLf & "The database may be corrupt or not present and Client Manager is unable to access it." & vbCrLf & vbCrLf & _
                            "You may choose to select a different location to store Client Manager's data directory or" & vbCrLf & _
                            "you may attempt to correct the permissions problem and Client Manager's program file and" & vbCrLf & _
                            "data directory location will NOT be changed.", "IO Exception", MessageBoxButtons.OK, MessageBoxIcon.Error)

                    End Try


                ElseIf result = "Locate" Then
                    ' Locate lets the user pick the database file itself, but only its folder is
                    ' kept; with the All Files filter, the folder of any existing file can be
                    ' chosen.
                    Using fd As New OpenFileDialog()
                    With fd

                        .CheckFileExists = True
                        .DereferenceLinks = True
                        .FileName = "CMDBList.mdf"
                        .Filter = "Database Files (*.mdf)|*.mdf|All Files (*.*)|*.*"
                        .Multiselect = False
                        .Title = "Please select the Client Manager Database File Located in a Directory."

                        ' root may already hold a path from an earlier pass through the loop, such
                        ' as a failed Restore, so the file dialog opens there when that folder
                        ' exists.
                        If Directory.Exists(root) Then
                            .InitialDirectory = root
                        End If

                    End With
                    ' == 
                    dr = fd.ShowDialog
                    ' Cancelling the file dialog sends control back to DBListDialog rather than
                    ' leaving the function.
                    If dr <> Windows.Forms.DialogResult.Cancel Then

                        Try
                            ' Example: choosing X:\Data\CMDBList.mdf gives X:\Data, which is made
                            ' absolute and passed through UNCNames.GetUNC before it is stored.
                            root = UNCNames.GetUNC(Path.GetFullPath(Path.GetDirectoryName(fd.FileName))).ToString

                            ' When ShowConnectUpgradeWarning reports existing database files, OK
                            ' keeps the folder, while Cancel ends the whole function with False
                            ' instead of returning to the dialog.
                            If ShowConnectUpgradeWarning(root) Then
                                dr = XtraMessageBox.Show("Client Manager has detected existing database files inside the directory chosen:" & vbCrLf & _
                                     root & vbCrLf & vbCrLf & _
                                    "You can use these existing files by selecting OK" & vbCrLf & _
                                    "or you can choose cancel and select a different location.", _
                                    "Select Upgrade Data Folder", MessageBoxButtons.OKCancel, MessageBoxIcon.Warning)
                                If dr = Windows.Forms.DialogResult.Cancel Then
                                    Return False
                                End If
                            End If

                            ' Locate stores the folder without the CheckCMDBListLocation test that
                            ' the Create New and UpgradeCopy path applies.
                            CMRegistry.Instance.SetRootDataPath(root)

                            Return True

                        Catch SecEx As System.Security.SecurityException
                            dr = XtraMessageBox.Show("Client Manager was unable to access the database in:" & vbCrLf & _
                                root & vbCrLf & "because of security restrictions." & vbCrLf & vbCrLf & _
                                "Please resolve this problem outside control of Client Manager and try again." & vbCrLf & vbCrLf & _
                                "Client Manager will now exit.", "Security Warning", MessageBoxButtons.OK, MessageBoxIcon.Error)

                        Catch ioex As IO.IOException
                            dr = XtraMessageBox.Show("Client Manager was unable to access the database in:" & vbCrLf & _
                                root & vbCrLf & "because of an input/output error." & vbCrLf & vbCrLf & _
                                "Please resolve this problem outside control of Client Manager and try again.", "IO Exception", MessageBoxButtons.OK, MessageBoxIcon.Error)

                        Catch ex As Exception
                            dr = XtraMessageBox.Show("Client Manager was unable to find any valid data in the directory:" & vbCrLf & _
                                root & vbCrLf & "The database may be corrupt or not present and Client Manager is unable to access it." & vbCrLf & vbCrLf & _
                                "You may choose to select a different location to store Client Manager's data directory or" & vbCrLf & _
                                "you may attempt to correct the problem and Client Manager's program file and" & vbCrLf & _
                                "data directory location will NOT be changed.", "IO Exception", MessageBoxButtons.OK, MessageBoxIcon.Error)

                        End Try

                    End If
                    End Using
                ElseIf result = "Create New" Or result = "UpgradeCopy" Then
                    ' Create New and UpgradeCopy share one folder picker, which starts at the
                    ' current RootDataPath when that folder exists.
                    Using dirchooser As New FolderBrowserDialog
                    With dirchooser
                        .ShowNewFolderButton = True
                        .Description = "Please select or create a new directory to store the new Client Manager Data files."

                        If Directory.Exists(CMRegistry.Instance.RootDataPath) Then
                            .SelectedPath = CMRegistry.Instance.RootDataPath
                        End If

                    End With
                    ' == 
                    dr = dirchooser.ShowDialog

                    If dr <> Windows.Forms.DialogResult.Cancel Then

                        Try
                            ' Only a SecurityException is caught while the folder is resolved;
                            ' Continue Do returns to DBListDialog, and any other exception here
                            ' leaves the function to its caller.
                            root = UNCNames.GetUNC(Path.GetFullPath(dirchooser.SelectedPath)).ToString
                        Catch SecEx As System.Security.SecurityException
                            dr = XtraMessageBox.Show("Client Manager was unable to access the database in:" & vbCrLf & _
                                root & vbCrLf & "because of security restrictions." & vbCrLf & vbCrLf & _
                                "Client Manager will now exit.", "Security Warning", MessageBoxButtons.OK, MessageBoxIcon.Error)
                            Continue Do

                        End Try

                        ' A folder rejected by CheckCMDBListLocation is not saved, and the loop
                        ' shows DBListDialog again.
                        If CheckCMDBListLocation(root) Then
                            ' For UpgradeCopy the root is saved only after CopyFilesForUpgrade
                            ' succeeds; a failed copy ends the function with False instead of
                            ' looping.
                            If result = "UpgradeCopy" Then
                                If CopyFilesForUpgrade(root) Then
                                    CMRegistry.Instance.SetRootDataPath(root)
                                    Return True
                                Else
                                    Return False
                                End If
                            End If

                            CMRegistry.Instance.SetRootDataPath(root)
                            Return True
                        End If

                    End If
                    End Using
                End If
            Loop
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Reports whether the upgrade data folder already holds a database whose version prefix
    ''' matches PMSVersion; any failure while reading the version counts as False.
    ''' </summary>
    Private Function UpgradeAlreadyPerformed() As Boolean
        Dim returnValue As Boolean = False

        Try
            ' If GetDatabaseVersion throws, or returns Nothing so that ToString throws, the Catch
            ' turns the failure into False.
            Dim pmsdb As String = db.GetDatabaseVersion(CMRegistry.Instance.UpgradeRootDataPath).ToString

            ' Only a four-character version string is examined, which also rules out the empty
            ' string; its first two characters are compared with PMSVersion. Example: 1234 gives
            ' 12, so the result is True only when PMSVersion is 12.
            If Not pmsdb = "" And pmsdb.Length = 4 Then
                ' versionPrefix is typed Object, so the comparison below is late-bound and
                ' resolved at run time.
                Dim versionPrefix As Object = pmsdb.Substring(0, 2)
                If versionPrefix = CMRegistry.Instance.PMSVersion Then
                    'upgrade already exists
                    returnValue = True
                End If
            End If
        Catch ex As Exception
            'this just means that there is not pms upgrade already or installed.
            returnValue = False
        End Try
        'if version substring = current version -> true

        Return returnValue
    End Function

End Module
