Imports QWhale.Syntax
Imports QWhale.Editor
Imports System.Data.SqlClient
Imports System.io
Imports System.Windows.Forms
Imports Microsoft.Win32.SafeHandles
Imports System.Runtime.InteropServices
Imports System.Runtime.ConstrainedExecution
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Data.OleDb
Imports DevExpress.XtraEditors
Imports System.Management
Imports DevExpress.XtraEditors.Repository
Imports PMSData
Imports System.Collections.Generic
Imports Advantage.Data.Provider
Imports DevExpress.XtraTreeList.Columns
Imports Xceed.Zip
Imports Xceed.FileSystem

Partial Public Module Utilities

    ''' <summary> Checks that the "root" path that stores the CM extended database information
    ''' currently exists.  If not, the program attempts to create the environment. </summary>
    ''' <returns>Returns true if the "root" path exists or is able to be created.</returns>
    Public Function CheckRootEnvironment() As Boolean

        Dim RootExisted As Boolean = System.IO.Directory.Exists(CMRegistry.Instance.RootDataPath)

        'If it doesn't exist, try creating it.
        Try
            ' Each folder is checked and created in its own Try, so the first failure shows which
            ' path failed and returns False. Folders later in the list are then not attempted.
            If Not System.IO.Directory.Exists(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & _
                    "\TELDEVIA") Then
                ' The TELDEVIA parent is created before its CM subfolder below. CreateDirectory
                ' would also create any missing parents, so this order keeps each error message
                ' tied to one path.
                System.IO.Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & _
                    "\TELDEVIA")
            End If
        Catch ex As Exception
            XtraMessageBox.Show("Error creating folder " & Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & _
                    "\TELDEVIA" & "  If the problem persists, please contact support.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            'An error has occured.  Return a false.
            Return False
        End Try

        Try
            If Not System.IO.Directory.Exists(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & _
                    "\TELDEVIA\CM") Then
                System.IO.Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & _
                    "\TELDEVIA\CM")
            End If
        Catch ex As Exception
            XtraMessageBox.Show("Error creating folder " & Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & _
                    "\TELDEVIA\CM" & "  If the problem persists, please contact support.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            'An error has occured.  Return a false.
            Return False
        End Try

        Try
            ' The remaining folders all hang off RootDataPath, not off the AppData path above. If
            ' RootDataPath points elsewhere, the TELDEVIA folders are still created but these land
            ' under the other root.
            If Not System.IO.Directory.Exists(CMRegistry.Instance.RootDataPath & _
                "\Properties_Attributes") Then

                System.IO.Directory.CreateDirectory(CMRegistry.Instance.RootDataPath & _
                    "\Properties_Attributes")

            End If
        Catch ex As Exception
            XtraMessageBox.Show("Error creating folder " & CMRegistry.Instance.RootDataPath & _
                    "\Properties_Attributes" & "  If the problem persists, please contact support.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            'An error has occured.  Return a false.
            Return False
        End Try

        Try
            If Not System.IO.Directory.Exists(CMRegistry.Instance.RootDataPath & _
                "\Properties_Types") Then

                System.IO.Directory.CreateDirectory(CMRegistry.Instance.RootDataPath & _
                    "\Properties_Types")

            End If
        Catch ex As Exception
            XtraMessageBox.Show("Error creating folder " & CMRegistry.Instance.RootDataPath & _
                    "\Properties_Types" & "  If the problem persists, please contact support.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            'An error has occured.  Return a false.
            Return False
        End Try

        Try
            If Not System.IO.Directory.Exists(CMRegistry.Instance.RootDataPath & _
                "\Properties_Categories") Then

                System.IO.Directory.CreateDirectory(CMRegistry.Instance.RootDataPath & _
                    "\Properties_Categories")

            End If
        Catch ex As Exception
            XtraMessageBox.Show("Error creating folder " & CMRegistry.Instance.RootDataPath & _
                    "\Properties_Categories" & "  If the problem persists, please contact support.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            'An error has occured.  Return a false.
            Return False
        End Try

        Try
            If Not System.IO.Directory.Exists(CMRegistry.Instance.RootDataPath & _
                "\Plugins") Then

                System.IO.Directory.CreateDirectory(CMRegistry.Instance.RootDataPath & _
                    "\Plugins")

            End If
        Catch ex As Exception
            XtraMessageBox.Show("Error creating folder " & CMRegistry.Instance.RootDataPath & _
                    "\Plugins" & "  If the problem persists, please contact support.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            'An error has occured.  Return a false.
            Return False
        End Try

        Try
            If Not System.IO.Directory.Exists(CMRegistry.Instance.RootDataPath & _
                "\Plugin_Files") Then

                System.IO.Directory.CreateDirectory(CMRegistry.Instance.RootDataPath & _
                    "\Plugin_Files")

            End If
        Catch ex As Exception
            XtraMessageBox.Show("Error creating folder " & CMRegistry.Instance.RootDataPath & _
                    "\Plugin_Files" & "  If the problem persists, please contact support.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            'An error has occured.  Return a false.
            Return False
        End Try

        Try
            If Not System.IO.Directory.Exists(CMRegistry.Instance.RootDataPath & _
                "\Templates") Then

                System.IO.Directory.CreateDirectory(CMRegistry.Instance.RootDataPath & _
                    "\Templates")

            End If
        Catch ex As Exception
            XtraMessageBox.Show("Error creating folder " & CMRegistry.Instance.RootDataPath & _
                    "\Templates" & "  If the problem persists, please contact support.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            'An error has occured.  Return a false.
            Return False
        End Try

        Try
            If Not System.IO.Directory.Exists(CMRegistry.Instance.RootDataPath & _
                "\Folder_7") Then

                System.IO.Directory.CreateDirectory(CMRegistry.Instance.RootDataPath & _
                    "\Folder_7")

            End If
        Catch ex As Exception
            XtraMessageBox.Show("Error creating folder " & CMRegistry.Instance.RootDataPath & _
                    "\Folder_7" & "  If the problem persists, please contact support.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            'An error has occured.  Return a false.
            Return False
        End Try

        Try
            If Not System.IO.Directory.Exists(CMRegistry.Instance.RootDataPath & _
                "\Folder_8") Then

                System.IO.Directory.CreateDirectory(CMRegistry.Instance.RootDataPath & _
                    "\Folder_8")

            End If
        Catch ex As Exception
            XtraMessageBox.Show("Error creating folder " & CMRegistry.Instance.RootDataPath & _
                    "\Folder_8" & "  If the problem persists, please contact support.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            'An error has occured.  Return a false.
            Return False
        End Try

        Try
            If Not System.IO.Directory.Exists(CMRegistry.Instance.RootDataPath & _
                "\Folder_9") Then

                System.IO.Directory.CreateDirectory(CMRegistry.Instance.RootDataPath & _
                    "\Folder_9")

            End If
        Catch ex As Exception
            XtraMessageBox.Show("Error creating folder " & CMRegistry.Instance.RootDataPath & _
                    "\Folder_9" & "  If the problem persists, please contact support.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            'An error has occured.  Return a false.
            Return False
        End Try

        'If the DLL (unzip.dll) that is required for importing plugins does not exist in the program folder, error.
        If Not System.IO.File.Exists(CMRegistry.Instance.ProgramFolder & "\unzip.dll") Then
            ' Only this message names the folder. The next two checks return False with a generic
            ' message.
            XtraMessageBox.Show("There is a problem with your program installation.  File unzip.dll is missing from " & _
                CMRegistry.Instance.ProgramFolder, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End If

        'If the DLL (System.Data.OracleClient.dll) that is required for connecting to Oracle Databases does not exist in the program folder, error.
        If Not System.IO.File.Exists(CMRegistry.Instance.ProgramFolder & "\System.Data.OracleClient.dll") Then
            XtraMessageBox.Show("There is a problem with your program installation.  File System.Data.OracleClient.dll is missing.  " & _
                "If the problem persists, please contact unity support.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End If

        'If the DLL (PMSData.dll) that is required for loading PMS Properties does not exist in the program folder, error.
        If Not System.IO.File.Exists(CMRegistry.Instance.ProgramFolder & "\PMSData.dll") Then
            XtraMessageBox.Show("There is a problem with your program installation.  File PMSData.dll is missing.  " & _
                "If the problem persists, please contact unity support.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End If

        'Unzip DBListTemplate.zip from the application folder if the data folder doesn't exist.
        Dim RootDirectory As DiskFolder = New DiskFolder(CMRegistry.Instance.RootDataPath & "\")
        ' The whole template archive is extracted only when the root data folder itself is
        ' missing. The checks below restore single files when the folder exists but a file is
        ' gone.
        If Not RootExisted Then
            If Not RootDirectory.Exists Then RootDirectory.Create()
            Declares.sysBusy.Message1 = "Setting up your environment.  Please wait."
            Declares.sysBusy.Show()
            ' This blocks the calling thread for one second with the busy form shown, before the
            ' extraction starts.
            Threading.Thread.Sleep(1000)
            Dim TemplateZip As ZipArchive = New ZipArchive(New DiskFile(My.Application.Info.DirectoryPath & "\DBListTemplate.zip"))
            ' The archive is copied recursively into the root folder, replacing files of the same
            ' name.
            TemplateZip.CopyFilesTo(RootDirectory, True, True)
            Declares.sysBusy.Hide()
        End If

        'If the template files don't exist in the root folder, extract them from DBListTemplate.zip in the application folder.
        If Not System.IO.File.Exists(CMRegistry.Instance.RootDataPath & "\DBListStaging.mdf") Then
            Dim TemplateZip As ZipArchive = New ZipArchive(New DiskFile(My.Application.Info.DirectoryPath & "\DBListTemplate.zip"))
            Dim StagingFile As Xceed.Zip.ZippedFile = TemplateZip.GetFile("DBListStaging.mdf")
            StagingFile.CopyTo(RootDirectory, True)
        End If
        If Not System.IO.File.Exists(CMRegistry.Instance.RootDataPath & "\DBListStaging_log.ldf") Then
            Dim TemplateZip As ZipArchive = New ZipArchive(New DiskFile(My.Application.Info.DirectoryPath & "\DBListTemplate.zip"))
            Dim StagingFile As Xceed.Zip.ZippedFile = TemplateZip.GetFile("DBListStaging_log.ldf")
            RootDirectory = New DiskFolder(CMRegistry.Instance.RootDataPath & "\")
            StagingFile.CopyTo(RootDirectory, True)
        End If
        ' This runs only after both staging files have been ensured above. A False result ends
        ' startup without any message from this method.
        If Not System.IO.File.Exists(CMRegistry.Instance.RootDataPath & "\DBListStaged.mdf") Then
            If Not Declares.db.CreateCMDBList(CMRegistry.Instance.RootDataPath) Then
                Return False
            End If
        End If

        'Check to ensure we can open a connection to the DBList database.
        If Not Declares.db.CanOpenCMDBListConnection Then
            XtraMessageBox.Show("The program is unable to connect to database DBList at " & CMRegistry.Instance.RootDataPath _
                & ".  Ensure you can open the database file with Microsoft Access or Visual Studio. If you can, please contact unity support.", _
                "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End If

        'Check to ensure that the program has read access to the data.
        If Not Declares.db.CanReadData("SELECT * FROM DBList", Declares.db.CMDBListConnection) Then
            XtraMessageBox.Show("You do not have sufficient access rights to read the contents of database DBList at " & CMRegistry.Instance.RootDataPath _
                & ".  Please use Windows Explorer to ensure you have sufficient access rights or contact unity support for additional assistance.", _
                "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End If

        'Check to ensure that the version of the DBListStaged matches what is expected by the application.
        If Not CheckDBListVersion() Then
            'Check whether an upgrade of the program was detected.
            If CMRegistry.Instance.VersionUpgrade Then
                'Restore the database for the new version.
                Dim RootDataPath_temp As String = CMRegistry.Instance.RootDataPath
                Dim BackSlash As String = "\"
                ' The original path is kept in RootDataPath_temp before it is cleared, because the
                ' restore is given that saved value rather than the registry's.
                CMRegistry.Instance.SetRootDataPath("")
                Dim AppDataPath As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
                ' This takes the UNC form of the drive root only. For example,
                ' "C:\Users\x\TELDEVIA\CM" gives the root "C:\", which is passed to GetUNC.
                Dim UNCRoot As Object = UNCNames.GetUNC(Path.GetPathRoot(RootDataPath_temp)).ToString
                ' The DBList connection is reset and a collection is forced before the restore
                ' touches the database files. The failure message below allows for the files still
                ' being open elsewhere.
                Declares.db.ResetCMDBListConnectionForRestore()
                System.GC.Collect()
                If Not RestoreDatabase(AppDataPath, UNCRoot, RootDataPath_temp) Then
                    Dim TheMessage As String = ""
                    TheMessage = "There was an error upgrading your project database (may be open or accessible by another application).  "
                    TheMessage = TheMessage & vbNewLine
                    TheMessage = TheMessage & "Please ensure the database is closed and unity is able to access the check manager folder.  If the problem continues, please contact unity support."
                    XtraMessageBox.Show(TheMessage, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return False
                Else
                    Dim TheMessage As String = ""
                    TheMessage = "The database was successfully upgraded."
                    TheMessage = TheMessage & vbNewLine
                    TheMessage = TheMessage & ("The application needs to close to complete the upgrade process.  Please exit and restart the application.")
                    XtraMessageBox.Show(TheMessage, "Upgrade Successful", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    ' A successful restore still returns False, so startup stops here and the
                    ' program only continues after a restart.
                    Return False
                End If
            Else
                'DBListStaged' version number doesn't match, and upgrade was not detected.
                XtraMessageBox.Show("The check manager program file " & CMRegistry.Instance.RootDataPath & _
                    " is not the proper version for use with this version of the check manager program.  Restoring an older version of the program " & _
                    "and replacing current data with any backup you may have is recommended.  If you have any questions, please contact unity support.", _
                    "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                ' With a version mismatch and no detected upgrade, nothing is restored and the
                ' data is left as it is.
                Return False
            End If
        End If

        'Check to ensure that the connection to the DBList database is open.
        If Declares.db.CMDBListConnection.State <> ConnectionState.Open Then
            XtraMessageBox.Show("The connection to database DBList at " & CMRegistry.Instance.RootDataPath _
                & " could not be opened.  If the problem persists, please contact unity support.", _
                "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' Only this failure path clears the version-upgrade flag. The mismatch and restore
            ' paths above leave it set.
            CMRegistry.Instance.ResetVersionUpgradeFlag()
            Return False
        End If

        ' This returns True only when every folder exists, the three DLLs and three database files
        ' are present, the database opens and reads, its version matches, and the connection is
        ' open.
        Return True

    End Function

End Module
