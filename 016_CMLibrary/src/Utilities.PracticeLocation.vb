' Checks that the practice's CM data folder is usable and reads product versions.
' CheckPracticeEnvironmentOnly first calls LocateCM, which finds cm4.mdb or asks the user where it
' is and saves that choice into the shared practice object. It then creates the database if
' needed, creates the working subfolders, and verifies that db can open, read and stay connected.
' Its last step updates the PMS database list. Every later step builds paths by appending names
' directly to practice.CMDataPath, so the path must end in a separator. IsValidVersion checks a
' PMS data version against a fixed list and per-product rules, and GetPMSVersion reads a file
' version from a library installed above the running assembly.
Imports System.IO
Imports CMLibrary.Constants
Imports CMLibrary.Classes
Imports CMLibrary.SharedMemory
Imports PMS.Library.DataBuilder
Imports DevExpress.XtraEditors

Public Module Utilities

#Region "Locate Practice and ECW Dir"

	''' <summary>
	''' Attempts to locate the CM4 data directory used by CM4 for the current member of the workgroup.
	''' </summary>
	''' <remarks>First checks for a file named cm4.mdb in the practice's data directory.
	''' If the file isn't found, then the user is prompted to either locate the directory containing cm4.mdb
	''' manually, or to use a file selector dialog.  If the user chooses to use a dialog, then the user must 
	''' find the file cm4.mdb, and select it.  Then the directory location of the file is then set as the path
	''' to cm4.mdb.  If the user decides to use a folder browser, then the user must choose the directory 
	''' containing the file cm4.mdb.</remarks>
	Public Function CheckPracticeEnvironmentOnly() As Boolean
		' LocateCM may replace practice.CMDataPath and save it, so every later step works on the
		' folder the user picked.
		If LocateCM() = False Then
			Return False
		End If

		' AndAlso means CreateCM4 runs only when cm4.mdb is absent. If creation fails, the method
		' returns False without a message of its own.
		If Not File.Exists(practice.CMDataPath & "cm4.mdb") AndAlso db.CreateCM4(practice.CMDataPath) = False Then
			Return False
		End If

		' Each subfolder has its own Try so the message names the folder that failed. The first
		' failure stops the method, and any folders already created stay on disk.
		Try
			If Not Directory.Exists(practice.CMDataPath & "Patients") Then
				Directory.CreateDirectory(practice.CMDataPath & "Patients")
			End If
		Catch ex As Exception
			XtraMessageBox.Show("Failed to create the Patients directory in '" & practice.CMDataPath & "'.  Please verify " & _
					"that the current user has write permissions at the specified path.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
			Return False
		End Try

		Try
			If Not Directory.Exists(practice.CMDataPath & "EventFiles") Then
				Directory.CreateDirectory(practice.CMDataPath & "EventFiles")
			End If
		Catch ex As Exception
			XtraMessageBox.Show("Failed to create the EventFiles directory in '" & practice.CMDataPath & "'.  Please verify " & _
					"that the current user has write permissions at the specified path.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
			Return False
		End Try

		Try
			If Not Directory.Exists(practice.CMDataPath & "ZipFiles") Then
				Directory.CreateDirectory(practice.CMDataPath & "ZipFiles")
			End If
		Catch ex As Exception
			XtraMessageBox.Show("Failed to create the ZipFiles directory in '" & practice.CMDataPath & "'.  Please verify " & _
					"that the current user has write permissions at the specified path.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
			Return False
		End Try

		Try
			If Not Directory.Exists(practice.CMDataPath & "TempFiles") Then
				Directory.CreateDirectory(practice.CMDataPath & "TempFiles")
			End If
		Catch ex As Exception
			XtraMessageBox.Show("Failed to create the TempFiles directory in '" & practice.CMDataPath & "'.  Please verify " & _
					"that the current user has write permissions at the specified path.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
			Return False
		End Try

		Try
			If Not Directory.Exists(practice.CMDataPath & "Graveyard") Then
				Directory.CreateDirectory(practice.CMDataPath & "Graveyard")
			End If
		Catch ex As Exception
			XtraMessageBox.Show("Failed to create the Graveyard directory in '" & practice.CMDataPath & "'.  Please verify " & _
					"that the current user has write permissions at the specified path.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
			Return False
		End Try

		Try
			If Not Directory.Exists(practice.CMDataPath & "ImportFiles") Then
				Directory.CreateDirectory(practice.CMDataPath & "ImportFiles")
			End If
		Catch ex As Exception
			XtraMessageBox.Show("Failed to create the ImportFiles directory in '" & practice.CMDataPath & "'.  Please verify " & _
					"that the current user has write permissions at the specified path.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
			Return False
		End Try

		Try
			' From here on, an exception is wrapped in an ApplicationException and rethrown
			' instead of being shown. A message and False come only when the db call itself
			' reports failure.
			If db.CanOpenCMConnection() = False Then
				XtraMessageBox.Show("Common messenger cannot open a connection to the cm4.mdb database in '" & _
						practice.CMDataPath & "'.  Please verify that the current user has write permissions at the specified path.", _
						"Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
				Return False
			End If
		Catch ex As Exception
			Throw New ApplicationException("An error occurred while attempting to open a connection to common messenger's database.", ex)
		End Try

		Try
			' Reads from CMPractice through db.CMConnection, so it depends on the connection
			' opened by the previous check.
			If db.CanReadData("SELECT * FROM CMPractice", db.CMConnection) = False Then
				XtraMessageBox.Show("The common messenger database connection cannot read data from the cm4.mdb database in '" & _
						practice.CMDataPath & "'.  Please verify that the current user has read and write permissions at the specified path.", _
						"Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
				Return False
			End If
		Catch ex As Exception
			Throw New ApplicationException("An error occurred while attempting to read data from the cm4.mdb database.", ex)
		End Try

		Try
			' Confirms the connection is still open after the read. This message reports
			' CMRegistry.Instance.RootDataPath, not practice.CMDataPath.
			If db.CMConnection.State <> ConnectionState.Open Then
				XtraMessageBox.Show("Failed to open a connection to the cm4.mdb database in '" & _
						CMRegistry.Instance.RootDataPath & "'.  Please verify that the user has read and write permissions at the specified path.", _
						"Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
				Return False
			End If
		Catch ex As Exception
			Throw New ApplicationException("An error occurred while trying to open the database connection to the cm4.mdb database.", ex)
		End Try

		Try
			' Last check. True is reached only when every earlier step has passed.
			If db.SetPMSDBListLocation() = False Then
				XtraMessageBox.Show("Failed to update the " & mylicense.PMSName & "Databases table in CMPractice table " & "" & _
						" Please verify that the datapath in CMSYNC table is valid. Valid datapath in CMSYNC table is required to use common messenger with " & mylicense.PMSName & "" & " ", _
						 "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
				Return False
			End If
		Catch ex As Exception
			Throw New ApplicationException("Failed to update the Databases table in CMPractice table.", ex)
		End Try
		Return True
	End Function

    ''' <summary>
    ''' Returns True at once when cm4.mdb already exists at the stored path. Otherwise it keeps
    ''' showing PracticeDialog until the user cancels, which returns False, or picks a valid
    ''' location, which is saved and returns True.
    ''' </summary>
    Private Function LocateCM() As Boolean
        Dim currentPath As String = practice.CMDataPath
        If File.Exists(currentPath & "cm4.mdb") Then
            Return True
        End If

        ' The loop ends only through Return. Cancelling a file or folder dialog, an invalid
        ' folder, or a SecurityException all bring PracticeDialog back.
        While True
            Using f As New PracticeDialog
            f.ShowDialog()
            ' A result other than the three constants matches no Case, and the loop shows the
            ' dialog again.
            Select Case f.Result
                Case _cancelResult
                    Return False
                Case _useDialogResult
                    Using d As New OpenFileDialog
                    d.CheckFileExists = True
                    d.DereferenceLinks = True
                    d.FileName = "cm4.mdb"
                    d.Filter = "cm4 (.mdb)|cm4.mdb"
                    d.Multiselect = False
                    d.Title = "Locate CM4 Database..."
                    If Directory.Exists(currentPath) Then
                        d.InitialDirectory = currentPath
                    End If

                    Dim result As DialogResult = d.ShowDialog()

                    ' Example: choosing C:\Data\CM\cm4.mdb gives the directory C:\Data\CM, which
                    ' becomes C:\Data\CM\ after the separator is added.
                    If result <> DialogResult.Cancel Then
                        Try
                            currentPath = WithTrailingSeparator(Path.GetFullPath(Path.GetDirectoryName(d.FileName)))
                            practice.CMDataPath = currentPath
                            ' The object returned by Clone.Save replaces the shared practice, so
                            ' later code reads the saved instance.
                            practice = practice.Clone.Save
                            Return True
                        Catch ex As System.Security.SecurityException
                            result = XtraMessageBox.Show("An error occurred while changing the current directory to '" & currentPath & "'." & vbCrLf & vbCrLf & _
                            "Please verify that the user is able to change to that directory.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End Try
                    End If
                    End Using

                Case _useFolderResult
                    ' A folder browser does not require cm4.mdb to exist, so CheckCM4Location
                    ' decides below whether the chosen folder is accepted.
                    Using d As New FolderBrowserDialog
                    d.ShowNewFolderButton = True
                    d.Description = "Locate a folder containing the CM4 Database ('cm4.mdb')"
                    If Directory.Exists(practice.CMDataPath) Then
                        d.SelectedPath = practice.CMDataPath
                    End If
                    Dim result As DialogResult = d.ShowDialog()
                    If result <> DialogResult.Cancel Then
                        Try
                            currentPath = WithTrailingSeparator(Path.GetFullPath(d.SelectedPath))
                            ' The path is stored and saved only when CheckCM4Location returns
                            ' True. Otherwise the loop shows PracticeDialog again.
                            If CheckCM4Location(currentPath) Then
                                practice.CMDataPath = currentPath
                                practice = practice.Clone.Save
                                Return True
                            End If
                        Catch ex As System.Security.SecurityException
                            result = XtraMessageBox.Show("An error occurred while changing the current directory to '" & currentPath & "'." & vbCrLf & vbCrLf & _
                            "Please verify that the user is able to change to that directory.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                            'continue to locate path for database
                        End Try
                    End If
                    End Using
            End Select
            End Using
        End While
    End Function

    ''' <summary>
    ''' Example: "C:\Data" becomes "C:\Data\", and "C:\Data\" is returned unchanged. Callers append
    ''' "cm4.mdb" and subfolder names directly, so the trailing separator is required.
    ''' </summary>
    Private Function WithTrailingSeparator(ByVal p As String) As String
        If p.EndsWith(Path.DirectorySeparatorChar.ToString()) Then
            Return p
        End If
        Return p & Path.DirectorySeparatorChar
    End Function

#End Region

#Region "IsValidVersion"

    ''' <summary>
    ''' The list check only shows a message. The returned value comes from the product branch below,
    ''' so the product check alone decides the result.
    ''' </summary>
    Public Function IsValidVersion(ByVal rm_pms_version As String, ByVal pmsName As String) As Boolean
        Dim StrArr As String() = {"4.31", "4.32", "4.33", "4.332", "8.00", "8.024", _
                       "8.03", "8.04", "8.1", "8.10", "8.11", "8.111", "8.12", "9.0"}
        Dim ValidP8Version As Boolean = False
        ' Array.IndexOf matches whole strings exactly, which is why both "8.1" and "8.10" appear.
        ' For example, "8.100" is not in the list and triggers the message.
        If Array.IndexOf(StrArr, rm_pms_version) = -1 Then
            Dim msg As String = pmsName & " data version (" & rm_pms_version & ") will not work with " & pmsName & " Interface"
            MessageBox.Show(msg, "Invalid data version", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ValidP8Version = False
        End If

        ' Product names are compared case-insensitively; any name other than Medisoft or Welnenix
        ' shows an error and returns False.
        If String.Compare(pmsName, "Medisoft", True) = 0 Then
            ValidP8Version = IsValidVersion_Medisoft(rm_pms_version)
        ElseIf String.Compare(pmsName, "Welnenix", True) = 0 Then
            ValidP8Version = IsValidVersion_Welnenix(rm_pms_version)
        Else
            Dim msg1 As String = "Common Messenger does not support " & pmsName & " data version . "
            MessageBox.Show(msg1, "Unknown PMS", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ValidP8Version = False
        End If
        Return ValidP8Version
    End Function

#End Region

#Region "Check Version"

    ''' <summary>
    ''' Probes three library files in a fixed order and returns a prefix of the first one found's
    ''' FileVersion, or "Unknown" if none exists.
    ''' </summary>
    Public Function GetPMSVersion() As String
        Dim executionLocation As String = System.Reflection.Assembly.GetExecutingAssembly().Location
        Dim executableDir As String
        Dim appDir As DirectoryInfo
        Dim Medi8FileName As String
        Dim WelnenixFileName As String
        Dim EcwFileName As String
        Dim ExecutableDirectory As DirectoryInfo
        Dim flag As Boolean = False
        Dim PMSVersion As String = ""

        Dim version As String = ""
        Dim strMediVersion As String

        If executionLocation.IndexOf(_binDebugPath) > -1 Or executionLocation.IndexOf(_objDebugPath) > -1 Then
            flag = True
        End If

        ExecutableDirectory = New DirectoryInfo(executionLocation)
        ' Location is the assembly file, so the first Parent is the folder holding it and the
        ' second Parent is the folder above. Example: C:\App\bin\CMLibrary.dll gives C:\App.
        appDir = ExecutableDirectory.Parent.Parent
        executableDir = appDir.FullName
        WelnenixFileName = executableDir & "\cslib60.dll"
        Medi8FileName = executableDir & "\m8ctl.ocx"
        EcwFileName = executableDir & "\RcmCoreLibrary.dll"

        ' The order sets priority: if both cslib60.dll and m8ctl.ocx exist, the Welnenix file is
        ' the one read.
        If File.Exists(WelnenixFileName) = True Then
            strMediVersion = FileVersionInfo.GetVersionInfo(WelnenixFileName).FileVersion
            version = strMediVersion.Substring(0, 2)
        ElseIf File.Exists(Medi8FileName) = True Then
            strMediVersion = FileVersionInfo.GetVersionInfo(Medi8FileName).FileVersion
            version = strMediVersion.Substring(0, 2)
        ElseIf File.Exists(EcwFileName) = True Then
            strMediVersion = FileVersionInfo.GetVersionInfo(EcwFileName).FileVersion
            version = strMediVersion.Substring(0, 4)
        Else
            version = "Unknown"
        End If
        Return version

    End Function

#End Region

End Module
