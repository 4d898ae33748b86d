' Checks and prepares a Client Management data location before use, working through shared module
' state: `db` for connections and schema versions, `practice` for the data path,
' `CMRegistry.Instance` for upgrade settings, plus `sysBusy` and `mylicense`.
' `CheckPracticeEnvironment` is the main sequence: it locates the data, creates the database and
' its folder tree if missing, proves the connection works, upgrades the schema through
' `CheckDBVersion`, then sets the PMS database list. `dbExistsInFolder` classifies a folder by
' which known database file it holds, and the two `Check...Location` functions turn that result
' into accept or reject decisions with dialogs. The remaining helpers compare program and database
' versions and copy old data during a version upgrade.
Imports System.IO

Imports CLibrary
Imports PMSData
Imports SoltaLio

Imports ActiveDatabaseSoftware.ActiveQueryBuilder

Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraReports.UI

Partial Public Module Utilities
	''' <summary>
	''' Returns a Boolean boxed as Object: True only when the database's two-digit major version is
	''' lower than the program's PMS version.
	''' </summary>
	Private Function ShowConnectUpgradeWarning(ByVal sDataPath As String) As Object
		' Check to see if we should show the warning that says to close every application,
		' such as QW, that is connected to this database
		Dim bShowConnectWarning As Boolean = False
		Try
			' "0000" and any string not exactly four characters long are treated as having no
			' usable version, so no warning is shown.
			Dim strVersion As String = db.GetDatabaseVersion(sDataPath).ToString
			If strVersion <> "0000" And strVersion.Length = 4 Then
				' The first two characters are the major version. For example, "0712" gives 7, so
				' a program version of 8 gives 8 > 7 and the warning is shown.
				Dim objVersion As Object = strVersion.Substring(0, 2)
				Dim intProgramVersion As Integer
				Dim objDatabaseVersion As Object = Convert.ToInt32(objVersion)
				intProgramVersion = Convert.ToInt32(CMRegistry.Instance.PMSVersion)
				' If the program's version is greater than the database's version, then
				' show the warning
				If intProgramVersion > objDatabaseVersion Then
					bShowConnectWarning = True
				End If
			End If
		Catch ex As Exception
			' Any failure, such as non-numeric version text, means no warning is shown rather than
			' an error.
			bShowConnectWarning = False
		End Try
		Return bShowConnectWarning
	End Function
	''' <summary>
	''' Returns True when no version upgrade is pending, when the copy from `UpgradeRootDataPath`
	''' succeeds, or when no old path is set and the user still agrees to fresh data. It returns
	''' False on any copy error or a No answer.
	''' </summary>
	Private Function CopyFilesForUpgrade(ByVal dataPathTo As String) As Boolean
		Dim bReturn As Boolean = True

		' If we are doing a version upgrade, copy the data files from the old location
		' to this new one
		If CMRegistry.Instance.VersionUpgrade Then
			Dim nRet As DialogResult
			If CMRegistry.Instance.UpgradeRootDataPath <> "" Then
				Dim sourcePath As String = ""
				' Copy the files from the old location to the new
				Try
					' The old root is turned into a full path and then a UNC name before copying.
					' A failure here is handled by the outer Catch blocks, which report
					' `sourcePath`.
					sourcePath = UNCNames.GetUNC(Path.GetFullPath(CMRegistry.Instance.UpgradeRootDataPath)).ToString
					Try
						Dim FromFolder As New Xceed.FileSystem.DiskFolder(sourcePath)
						Dim ToFolder As New Xceed.FileSystem.DiskFolder(dataPathTo)
						sysBusy.Message1 = "Copying data files from: "
						sysBusy.Message2 = sourcePath
						sysBusy.Show()
						' Everything under the old folder is copied into the new data path. The
						' busy display stays up only for the length of this call.
						FromFolder.CopyFilesTo(ToFolder, True, True)
						sysBusy.Hide()
						' These two files are removed from the destination after the copy, so they
						' do not carry over from the old location.
						System.IO.File.Delete(dataPathTo & "\PPMData.bak")
						System.IO.File.Delete(dataPathTo & "\CALOG.avl")
						bReturn = True
					Catch exAccess As Exception
						sysBusy.Hide()
						XtraMessageBox.Show("You do not have access to the files on this machine: " & exAccess.Message, "No Access")
						bReturn = False
					End Try
				Catch exSecurity As System.Security.SecurityException
					' All three dialogs below offer only OK, so `nRet` has no effect. Every error
					' path returns False regardless of the question in the text.
					nRet = XtraMessageBox.Show("You do not have access to the files on this machine: " & sourcePath & _
						" Make sure you are logged in as an administrator or have access to this folder." & _
						"Do you want to continue?", "No Access", MessageBoxButtons.OK, MessageBoxIcon.Error)
					bReturn = False
				Catch exio As IOException
					nRet = XtraMessageBox.Show("An error occurred while accessing files at: " & sourcePath & _
						" Make sure your data path is set correctly." & _
						"Do you want to continue?", "No Access", MessageBoxButtons.OK, MessageBoxIcon.Error)
					bReturn = False
				Catch ex As Exception
					nRet = XtraMessageBox.Show("An unknown error occured while trying to copy files for data migration" & _
						" at the file path: " & sourcePath & _
						" Make sure your data path is set correctly." & _
						"Do you want to continue?", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
					bReturn = False
				End Try
				Return bReturn
			End If
			' Default to the user chosing yes because of the unclear wording of the
			' previous dialog, asking if they wanted to continue for this or that reason
			' Now we are simply branching the user to other page if he decides not to
			' upgrade the data        
			nRet = XtraMessageBox.Show("Do you want to install fresh data for your practice?", "Continue Anyway?", MessageBoxButtons.YesNo, MessageBoxIcon.Error)
			' Only an explicit No stops the upgrade. Closing the dialog some other way leaves
			' `bReturn` True.
			If nRet = DialogResult.No Then
				bReturn = False
			End If
		End If
		Return bReturn
	End Function
	''' <summary>
	''' Compares the database list schema with the program through `db.CMDBListVersionDiff`. Zero
	''' passes; positive offers an upgrade; negative blocks entry. When `UpgradeDBList` fails,
	''' execution reaches End Function and returns the Boolean default, False.
	''' </summary>
	Private Function CheckDBListVersion() As Boolean
		Dim versionDiff As Integer = db.CMDBListVersionDiff
		If versionDiff = 0 Then
			Return True
		ElseIf versionDiff > 0 Then
			Dim retVal As DialogResult = XtraMessageBox.Show("This version of CM contains schema changes and requires a database upgrade. " & _
				"Would you like to upgrade this database to be compatible with this version of CM?", _
				"Upgrade the Database", MessageBoxButtons.OKCancel, MessageBoxIcon.Warning)
			' If user clicks Cancel, set the flag back to its original state (off), 
			' and disallow entry
			If retVal = DialogResult.Cancel Then
				' Unlike `CheckDBVersion`, declining here also clears the registry's
				' version-upgrade flag.
				CMRegistry.Instance.ResetVersionUpgradeFlag()
				Return False
			ElseIf db.NoOtherUsers(db.CMDBListConnection) Then
				If db.UpgradeDBList Then
					Return True
				End If
			Else
				Return False
			End If
		ElseIf versionDiff < 0 Then
			XtraMessageBox.Show("This version of CM is out of date for the connected database.  Please contact your administrator" & _
			" for a version upgrade on the ClientManagementDBList.mndb database.  You will not be able to proceed" & _
						 " past this point until this condition is resolved.", _
						 "CM Library Out of Date", MessageBoxButtons.OK, MessageBoxIcon.Warning)
			Return False
		End If
	End Function
	''' <summary>
	''' Same decision as `CheckDBListVersion`, but for the main CM database through
	''' `db.CMVersionDiff` and `UpgradeDB`. Cancel does not touch the registry flag, and a failed
	''' `UpgradeDB` returns False through the Boolean default.
	''' </summary>
	Private Function CheckDBVersion() As Boolean
		Dim versionDiff As Integer = db.CMVersionDiff
		If versionDiff = 0 Then
			Return True
		ElseIf versionDiff > 0 Then
			Dim retVal As DialogResult = XtraMessageBox.Show("This version of Client Management contains schema changes and requires a database upgrade. " & _
				"Would you like to upgrade this database to be compatible with this version of Client Management?", _
				"Upgrade the Database", MessageBoxButtons.OKCancel, MessageBoxIcon.Warning)
			If retVal = DialogResult.Cancel Then
				Return False
			ElseIf db.NoOtherUsers(db.CMConnection) Then
				If db.UpgradeDB Then
					Return True
				End If
			Else
				Return False
			End If
		ElseIf versionDiff < 0 Then
			XtraMessageBox.Show("This version of Client Management is out of date for the connected database.  Please contact your administrator" & _
			" for a version upgrade.  You will not be able to proceed past this point until this condition is resolved.")
			Return False
		End If
	End Function
	''' <summary>
	''' Returns the name of the recognised database file found in the folder. It returns an empty
	''' string for an existing folder holding none of them, and "No location" for a missing folder.
	''' </summary>
	Public Function dbExistsInFolder(ByVal dataPath As String) As String
		Dim dbType As String = ""
		' Trailing backslashes are removed so the appended "\file" names form single-separator
		' paths. For example, "C:\Data\" becomes "C:\Data", which becomes "C:\Data\CMData.adt".
		dataPath = dataPath.TrimEnd("\"c)
		If Directory.Exists(dataPath) = True Then
			' Each later check overwrites the earlier result. When several files are present, the
			' last match in this sequence wins, so SoltaLio.adt takes precedence over everything
			' else.
			If File.Exists(dataPath & "\CMData.adt") Then
				dbType = "CMData.adt"
			End If
			If File.Exists(dataPath & "\CMDBList.mndb") Then
				dbType = "CMDBList.mndb"
			End If
			If File.Exists(dataPath & "\PPMDBList.mndb") Then
				dbType = "PPMDBList.mndb"
			End If
			' Either of these two files is reported as "PMSData.adt", so callers see one type for
			' both.
			If File.Exists(dataPath & "\PMSData.adt") OrElse File.Exists(dataPath & "\PMSDataBase.mndb") Then
				dbType = "PMSData.adt"
			End If
			If File.Exists(dataPath & "\PMS.avl") Then
				dbType = "PMS.avl"
			End If
			If File.Exists(dataPath & "\SoltaLio.adt") Then
				dbType = "SoltaLio.adt"
			End If
		Else
			dbType = "No location"
		End If
		Return dbType
	End Function
	''' <summary>
	''' Decides whether a folder can host CM4 data. Missing or empty folders pass. Folders holding
	''' another product's database are refused. An existing CMData.adt is refused if the practice
	''' list already uses the path; otherwise the user may press OK to continue anyway.
	''' </summary>
	Public Function CheckCM4Location(ByVal dataPath As String) As Boolean
		Dim msg As String = ""
		Dim dbtype As String = dbExistsInFolder(dataPath)
		Dim res As DialogResult
		Select Case dbtype
			' Empty case: a missing folder needs no message and falls through to Return True.
			Case "No location"
			Case "CMDBList.mndb"
				msg = "Client Management Database List"
			Case "PPMDBList.mndb"
				msg = "Practice Performance Management Database List"
			Case "PMSData.adt"
				msg = "Practice Management System"
			Case "PMS.avl"
				msg = "Practice Management System "
			Case "SoltaLio.adt"
				msg = "Lifetime Assets"
			Case "CMData.adt"
				Dim myList As CMPracticeList = CMPracticeList.GetList("")
				' `ContainsPath` returning -1 means the path is not in the practice list. Any
				' other index means the location already belongs to that list and is rejected.
				If myList.ContainsPath(dataPath) > -1 Then
					res = MessageBox.Show("You cannot use a Performance Management location as a Client Management location.", "Client Management Location", MessageBoxButtons.OK, MessageBoxIcon.Error)
					Return False
				End If
		End Select
		' An empty `dbtype` means the folder exists with no known database, so it is accepted
		' without a prompt.
		If dbtype <> "" AndAlso dbtype <> "No location" Then
			If dbtype <> "CMData.adt" Then
				res = MessageBox.Show("This location is already being used for " & msg & ". Setup.CM will use the existing data in this location.", "Client Management Location", MessageBoxButtons.OK, MessageBoxIcon.Error)
				Return False
			Else
				res = MessageBox.Show("This location has already been updated to Client Management 4." & vbCrLf & _
					"Please close this location, or choose a new location.", "Client Management Location", MessageBoxButtons.OKCancel, MessageBoxIcon.Error)
				If res = Windows.Forms.DialogResult.Cancel Then
					Return False
				End If
			End If
		End If
		Return True
	End Function
	''' <summary>
	''' Mirrors `CheckCM4Location`, but here CMDBList.mndb is the location's own type. Finding it
	''' prompts OK or Cancel instead of refusing, and there is no practice-list lookup.
	''' </summary>
	Public Function CheckCMDBListLocation(ByVal dataPath As String) As Boolean
		Dim msg As String = ""
		Dim dbtype As String = dbExistsInFolder(dataPath)
		Dim res As DialogResult
		Select Case dbtype
			Case "No location"
			Case "CMData.adt"
				msg = "Client Management"
			Case "PPMDBList.mndb"
				msg = "Client Management 4.3 Database List"
			Case "CMDBList.mndb"
				msg = "Client Management Database List"
			Case "PMSData.adt"
				msg = "Practice Management System"
			Case "PMS.avl"
				msg = "Practice Management System "
			Case "SoltaLio.adt"
				msg = "Lifetime Assets"
		End Select

		If dbtype <> "" AndAlso dbtype <> "No location" Then
			If dbtype <> "CMDBList.mndb" Then
					res = MessageBox.Show("This location is already being used for " & msg & ". Setup.CM will use the existing data in this location.", "Client Management Location", MessageBoxButtons.OK, MessageBoxIcon.Error)
					Return False
			Else
				res = MessageBox.Show("This location has already been updated to Client Management 4." & vbCrLf & _
					"Please close this location, or choose a new location.", "Client Management Location", MessageBoxButtons.OKCancel, MessageBoxIcon.Error)
				If res = Windows.Forms.DialogResult.Cancel Then
					Return False
				End If
			End If
		End If
		Return True
	End Function
	''' <summary>
	''' Each step must succeed before the next one runs, and any failure shows a message and returns
	''' False. Exceptions from the database checks are rewrapped as `ApplicationException`, so
	''' callers see one exception type.
	''' </summary>
	Public Function CheckPracticeEnvironment() As Boolean
		If LocateCM() = False Then
			Return False
		End If

		' A fresh location gets its CM4 database created before any folders or connections are
		' checked.
		If System.IO.File.Exists(practice.CMDataPath & "\CMData.adt") = False Then
			If db.CreateCM4(practice.CMDataPath) = False Then
				Return False
			End If
		End If

		Try
			' The "data" folder is created before its Photos, Shortcuts and Logs subfolders below.
			' Each creation has its own handler, so the message names the exact folder that
			' failed.
			If Directory.Exists(practice.CMDataPath & "\data") = False Then
				Directory.CreateDirectory(practice.CMDataPath & "\data")
			End If
		Catch e As Exception
			XtraMessageBox.Show("Could not create a data folder, Setup.CM does not have permissions to the path: " & practice.CMDataPath & "\data", _
				"Permissions", MessageBoxButtons.OK, MessageBoxIcon.Error)
			Return False
		End Try

		Try
			If Directory.Exists(practice.CMDataPath & "\Backup Files") = False Then
				Directory.CreateDirectory(practice.CMDataPath & "\Backup Files")
			End If
		Catch e As Exception
			XtraMessageBox.Show("Could not create a backup files folder, Setup.CM does not have permissions to the path: " & practice.CMDataPath & "\Backup Files", _
				"Permissions", MessageBoxButtons.OK, MessageBoxIcon.Error)
			Return False
		End Try

		Try
			If Directory.Exists(practice.CMDataPath & "\data\Photos") = False Then
				Directory.CreateDirectory(practice.CMDataPath & "\data\Photos")
			End If
		Catch e As Exception
			XtraMessageBox.Show("Could not create a photos folder, Setup.CM does not have permissions to the path: " & practice.CMDataPath & "\data\Photos", _
				"Permissions", MessageBoxButtons.OK, MessageBoxIcon.Error)
			Return False
		End Try

		Try
			If Directory.Exists(practice.CMDataPath & "\data\Shortcuts") = False Then
				Directory.CreateDirectory(practice.CMDataPath & "\data\Shortcuts")
			End If
		Catch e As Exception
			XtraMessageBox.Show("Could not create a shortcuts folder, Setup.CM does not have permissions to the path: " & practice.CMDataPath & "\data\Shortcuts", _
				"Permissions", MessageBoxButtons.OK, MessageBoxIcon.Error)
			Return False
		End Try

		Try
			If Directory.Exists(practice.CMDataPath & "\data\Logs") = False Then
				Directory.CreateDirectory(practice.CMDataPath & "\data\Logs")
			End If
		Catch e As Exception
			XtraMessageBox.Show("Could not create a logs folder, Setup.CM does not have permissions to the path: " & practice.CMDataPath & "\data\Logs", _
				"Permissions", MessageBoxButtons.OK, MessageBoxIcon.Error)
			Return False
		End Try

		Try
			If Directory.Exists(practice.CMDataPath & "\Import") = False Then
				Directory.CreateDirectory(practice.CMDataPath & "\Import")
			End If
		Catch e As Exception
			XtraMessageBox.Show("Could not create an import folder, Setup.CM does not have permissions to the path: " & practice.CMDataPath & "\Templates", _
				"Permissions", MessageBoxButtons.OK, MessageBoxIcon.Error)
			Return False
		End Try

		Try
			' The connection is opened and a read from CMUsers is tested before the version check.
			' This way `CheckDBVersion` works against a database that is known to be reachable and
			' readable.
			If db.CanOpenCMConnection = False Then
				XtraMessageBox.Show("Error connecting to the database manager at: " & practice.CMDataPath & ". Please verify the path and permissions.", _
					"CM Database Connection", MessageBoxButtons.OK, MessageBoxIcon.Error)
				Return False
			End If
		Catch ex As Exception
			Throw New ApplicationException("Error occurred trying to connect to CM database.", ex)
		End Try

		Try
			If db.CanReadData("SELECT * FROM CMUsers", db.CMConnection) = False Then
				XtraMessageBox.Show("Error connecting to the CM Database Manager at: " & practice.CMDataPath & ". Please verify the path and permissions.", _
					"CM Database", MessageBoxButtons.OK, MessageBoxIcon.Error)
				Return False
			End If
		Catch ex As Exception
			Throw New ApplicationException("Error occurred trying to connect to CM database.", ex)
		End Try

		Try
			' This step may prompt the user and upgrade the schema. Declining or a failed upgrade
			' ends setup here.
			If CheckDBVersion() = False Then
				XtraMessageBox.Show("The CM database at " & practice.CMDataPath & " was unable to be upgraded.", _
					"Database Version", MessageBoxButtons.OK, MessageBoxIcon.Error)
				Return False
			End If
		Catch ex As Exception
			Throw New ApplicationException("Error occurred trying to connect to CM database.", ex)
		End Try

		Try
			' This confirms that `CMConnection` is still open after the checks and any upgrade
			' above.
			If db.CMConnection.State <> ConnectionState.Open Then
				XtraMessageBox.Show("Could not establish a connection to the database at location: " & CMRegistry.Instance.RootDataPath & ".", _
					"Database Connection", MessageBoxButtons.OK, MessageBoxIcon.Error)
				Return False
			End If
		Catch ex As Exception
			Throw New ApplicationException("Error occurred trying to connect to CM database.", ex)
		End Try

		Try
			' The PMS database list location is set last, only once the CM database is fully
			' usable. The product name shown to the user comes from the license.
			If db.SetPMSDBListLocation = False Then
				XtraMessageBox.Show("Could not connect to the " & "" & _
					mylicense.PMSName & " database list.  " & vbCrLf & _
					"Please verify Setup.CM has the correct permissions to find the " & mylicense.PMSName & _
					" database list.", "Error Connecting to Database List", MessageBoxButtons.OK, MessageBoxIcon.Error)
				Return False
			End If
		Catch ex As Exception
			Throw New ApplicationException("Error occurred trying to connect to CM database.", ex)
		End Try
		Return True
	End Function
End Module
