' Checks whether an installed practice-management program matches a requested version. It reads
' the install folder from the registry and compares a file's FileVersion against the request,
' showing a message box whenever the check fails. Small helpers sit alongside: mapping a version
' string to a product name, picking a release-note line, locking a file for exclusive reading,
' listing or matching files in a folder, copying streams and finding the oldest file creation
' date. The two version checks are private and independent, and the first may write what it finds
' under the current user's key before reading it back. Several helpers turn I/O failures into
' default return values instead of throwing.
#Region "Imports"
Imports System
Imports System.IO
Imports System.Collections.Generic
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports PMS
Imports Xceed.Compression
Imports Xceed.FileSystem
Imports Xceed.Tar
Imports Xceed.Zip
Imports System.Web
Imports System.Web.Mail
#End Region

Partial Public Module Utilities

#Region " Version Verification "

    ''' <summary>
    ''' Returns True when PMS.exe, or pms.dat if the executable is absent, in the registered install
    ''' folder has a FileVersion compatible with rm_pms_version. Every path that ends in False also
    ''' shows a message box.
    ''' </summary>
    Private Function IsValidVersion_Medisoft(ByVal rm_pms_version As String) As Boolean

        ' Opened writable, and Nothing when the key does not exist; that Nothing is what sends the
        ' code into the machine-wide lookup below.
        Dim objPMS_key As Microsoft.Win32.RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Garmevik Software\CheckMed", True)
        Dim is_valid_version As Boolean = False
        Dim error_message As String = ""
        Dim str_regkey As String
        Dim str_regkey_path As String
        Dim objMedisoftKey_Web As Microsoft.Win32.RegistryKey
        Dim objMedisoftKey_Client As Microsoft.Win32.RegistryKey
        Dim str_regkey_value As String = ""
        ' The fallback registry lookup is entered only when this returns the text Unknown.
        Dim pms_version As String = Utilities.GetPMSVersion

        If pms_version = "Unknown" Then

            If Not pms_version Is Nothing And Not pms_version = "Unknown" And Not pms_version = rm_pms_version Then
                rm_pms_version = pms_version
            End If

            ' Machine-wide keys are probed only when the per-user key is missing. The
            ' Administrator Info key is preferred over Practice Info when both exist.
            If objPMS_key Is Nothing Then

                ' Check for WEB INSTALLATION
                objMedisoftKey_Web = Registry.LocalMachine.OpenSubKey("Software\Medisoft\PCHS\" & rm_pms_version & "\Administrator Info", False)

                objMedisoftKey_Client = Registry.LocalMachine.OpenSubKey("Software\Medisoft\PCHS\" & rm_pms_version & "\Practice Info", False)

                If Not objMedisoftKey_Web Is Nothing Then
                    ' The parent is opened writable so the subkey can be created, then the new
                    ' subkey is opened to store the install folder as path, the literal RM as
                    ' version and the installed version string. Appending "" turns each returned
                    ' object into a string, with a missing value stored as empty.
                    objPMS_key = Registry.CurrentUser.OpenSubKey("SOFTWARE\Garmevik Software", True)
                    objPMS_key.CreateSubKey("CheckMed").Close()
                    objPMS_key.Close()
                    objPMS_key = Registry.CurrentUser.OpenSubKey("SOFTWARE\Garmevik Software\CheckMed", True)
                    str_regkey_value = objMedisoftKey_Web.GetValue("InstallDir", "") + ""
                    objPMS_key.SetValue("path", str_regkey_value)
                    objPMS_key.SetValue("version", "RM")
                    str_regkey_value = objMedisoftKey_Web.GetValue("Version", "") + ""
                    objPMS_key.SetValue("rm_pms_version", str_regkey_value)
                    objPMS_key.Close()
                ElseIf Not objMedisoftKey_Client Is Nothing Then
                    objPMS_key = Registry.CurrentUser.OpenSubKey("SOFTWARE\Garmevik Software", True)
                    objPMS_key.CreateSubKey("CheckMed").Close()
                    objPMS_key.Close()
                    objPMS_key = Registry.CurrentUser.OpenSubKey("SOFTWARE\Garmevik Software\CheckMed", True)
                    str_regkey_value = objMedisoftKey_Client.GetValue("InstallDir", "") + ""
                    objPMS_key.SetValue("path", str_regkey_value)
                    objPMS_key.SetValue("version", "RM")
                    str_regkey_value = objMedisoftKey_Client.GetValue("Version", "") + ""
                    objPMS_key.SetValue("rm_pms_version", str_regkey_value)
                    objPMS_key.Close()
                End If

                If Not objMedisoftKey_Web Is Nothing Then objMedisoftKey_Web.Close()
                If Not objMedisoftKey_Client Is Nothing Then objMedisoftKey_Client.Close()

                ' Reopened read-only so the check below reads what was just written. If neither
                ' machine key existed this is still Nothing, and the final Else reports missing
                ' registry information.
                objPMS_key = Registry.CurrentUser.OpenSubKey("SOFTWARE\Garmevik Software\CheckMed", False)

            End If

        End If

        If Not objPMS_key Is Nothing Then

            ' Only the install folder is needed from the key, so it is closed before any file
            ' checks.
            Dim str_install_dir As String = CStr(objPMS_key.GetValue("path", ""))
            objPMS_key.Close()

            If Not str_install_dir = "" Then

                ' Plain concatenation, so the stored path must already end in a separator; C:\App\
                ' gives C:\App\PMS.exe.
                Dim str_exe_fullpath As String = (str_install_dir & "PMS.exe")
                Dim str_pms_dat_fullpath As String = (str_install_dir & "pms.dat")
                Dim exe_version As String = ""

                error_message = "Compatibility Error: " & vbCrLf _
                & "Medical Manager cannot be located, or may not be at its latest version. " & vbCrLf & vbCrLf _
                & "Please refer to ""Settings"" ""System Security"" " _
                & """InfoLinx Redirection"" found under the Practice Information Menu and click on Update Now." & vbCrLf & vbCrLf

                If IO.File.Exists(str_exe_fullpath) = True Then
                    exe_version = FileVersionInfo.GetVersionInfo(str_exe_fullpath).FileVersion
                    If exe_version.StartsWith("2") = True Then
                        is_valid_version = True
                    ElseIf exe_version.StartsWith("1.0.2.") Or exe_version.StartsWith("1.0.4.") Or exe_version.StartsWith("1.0.3.") Or exe_version.StartsWith("1.0.5.") Then
                        '"10.0.2","10.0.3","10.0.4.2","11.0.0","11.1.0"
                        is_valid_version = (rm_pms_version = "10.0.2" Or rm_pms_version = "10.0.3" Or rm_pms_version = "10.0.4.2" _
                                                  Or rm_pms_version = "11.0.0" Or rm_pms_version = "11.1.0")
                    Else
                        is_valid_version = exe_version.StartsWith(rm_pms_version)
                    End If
                    If is_valid_version = False Then
                        MessageBox.Show(error_message, "Version Mismatch", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End If
                Else
                    ' The same three rules are applied to pms.dat when PMS.exe is not in the
                    ' folder.
                    If System.IO.File.Exists(str_pms_dat_fullpath) = True Then
                        exe_version = FileVersionInfo.GetVersionInfo(str_pms_dat_fullpath).FileVersion
                        'not a plain compare; there can be minor and point releases within the same version
                        If exe_version.StartsWith("2") = True Then
                            is_valid_version = True
                        ElseIf exe_version.StartsWith("1.0.2.") Or exe_version.StartsWith("1.0.4.") Or exe_version.StartsWith("1.0.3.") Or exe_version.StartsWith("1.0.5.") Then
                            '"10.0.2","10.0.3","10.0.4.2","11.0.0","11.1.0"
                            is_valid_version = (rm_pms_version = "10.0.2" Or rm_pms_version = "10.0.3" Or rm_pms_version = "10.0.4.2" _
                                                      Or rm_pms_version = "11.0.0" Or rm_pms_version = "11.1.0")
                        Else
                            is_valid_version = exe_version.StartsWith(rm_pms_version)
                        End If
                        If is_valid_version = False Then
                            MessageBox.Show(error_message, "Version Mismatch", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End If
                    Else
                        ' Replaces the compatibility text, since neither file exists to compare.
                        error_message = "Error: " & vbCrLf & "Medical Manager cannot be located."
                        MessageBox.Show(error_message, "Medical Manager Missing", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End If
                End If
            Else
                ' Reached when the path value is missing or empty, so the install folder printed
                ' at the end of the message is empty.
                error_message = "Compatibility Error: " & vbCrLf _
                                            & "Medical Manager cannot be located, or may not be at its latest version. " & vbCrLf & vbCrLf _
                                            & "In the registery, Key ""HKLM\Software\garmevik software\checkmed\path"" can not be read. It currently contains the incorrect install path of: " _
                                             & str_install_dir & "."

                MessageBox.Show(error_message, "Medical Manager Missing", MessageBoxButtons.OK, MessageBoxIcon.Error)
                is_valid_version = False
            End If
        Else
            error_message = "Compatibility Error: " & vbCrLf _
                                        & "Medical Manager cannot be located, or may not be at its latest version. " & vbCrLf & vbCrLf _
                                        & "Cannot find registery information on Medical Manager. Make sure that Medical Manager is installed properly. "
            MessageBox.Show(error_message, "Medical Manager Missing", MessageBoxButtons.OK, MessageBoxIcon.Error)
            is_valid_version = False
        End If
        Return is_valid_version
    End Function


    ''' <summary>
    ''' Reads InstallDirectory from a machine-wide key and compares the FileVersion of LORVOMEX.dll
    ''' there with rm_pms_version. It never writes the registry. When the DLL is missing it returns
    ''' False without a message, while the other failure paths show one.
    ''' </summary>
    Private Function IsValidVersion_Welnenix(ByVal rm_pms_version As String) As Boolean
        Dim objPMS_key As Microsoft.Win32.RegistryKey
        Dim is_valid_version As Boolean = False
        Dim error_message As String = ""
        Dim str_regkey As String
        Dim result As System.Windows.Forms.DialogResult

        objPMS_key = Registry.LocalMachine.OpenSubKey("SOFTWARE\Welnenix\", False)

        If Not objPMS_key Is Nothing Then
            Dim str_install_dir As String = CStr(objPMS_key.GetValue("InstallDirectory", ""))
            objPMS_key.Close()

            If Not str_install_dir = "" Then

                ' Path.Combine inserts a separator only when needed, so InstallDirectory may or
                ' may not end in a backslash.
                Dim str_exe_fullpath As String = Path.Combine(str_install_dir, "LORVOMEX.dll")
                Dim exe_version As String = ""
                Dim err_2 As String = "Incompatible! This version supports Welnenix 11.x upto version 11.0.22.83. "

                If IO.File.Exists(str_exe_fullpath) = True Then
                    exe_version = FileVersionInfo.GetVersionInfo(str_exe_fullpath).FileVersion
                    ' LORVOMEX.dll file versions 11.0.0.x to 11.0.3.x are accepted only for requested
                    ' versions 11.0.0 to 11.0.4. Any other file version must start with the
                    ' requested version.
                    If exe_version.StartsWith("11.0.0.") Or exe_version.StartsWith("11.0.1.") Or exe_version.StartsWith("11.0.2.") Or exe_version.StartsWith("11.0.3.") Then
                        is_valid_version = (rm_pms_version = "11.0.0" Or rm_pms_version = "11.0.1" Or rm_pms_version = "11.0.2" Or rm_pms_version = "11.0.3" Or rm_pms_version = "11.0.4")
                    Else
                        is_valid_version = exe_version.StartsWith(rm_pms_version)
                    End If

                    If is_valid_version = False Then
                        MessageBox.Show(err_2, "Version Mismatch", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End If
                Else
                    ' When LORVOMEX.dll is missing, no message is shown and the result stays False.
                    Dim Msg_1 As String = "Unable to find Welnenix install directory."
                End If


            Else
                Dim str_err As String = "Compatibility Error: " & vbCrLf _
                                            & "Welnenix cannot be located, or may not be at its latest version. " & vbCrLf & vbCrLf _
                                            & "In the registery, Key ""HKLM\Software\welnenix\InstallDirectory"" can not be read. It currently contains the incorrect install path of: " _
                                             & str_install_dir & "."

                MessageBox.Show(str_err, "Welnenix Missing", MessageBoxButtons.OK, MessageBoxIcon.Error)
                is_valid_version = False
            End If
        Else
            Dim str_err As String = "Compatibility Error: " & vbCrLf _
                                        & "Welnenix cannot be located, or may not be at its latest version. " & vbCrLf & vbCrLf _
                                        & "Cannot find registery information on Welnenix. Make sure that Welnenix is installed properly. "
            MessageBox.Show(str_err, "Welnenix Missing", MessageBoxButtons.OK, MessageBoxIcon.Error)
            is_valid_version = False
        End If
        Return is_valid_version

    End Function

    Public Function GetPMSNameFromVersion(ByVal pmsVersion As String) As String
        Dim pms_name As String = ""
        If pmsVersion = "1.1.3.0" Or pmsVersion = "1.1.2.0" Or pmsVersion = "1.1.1.0" Or pmsVersion = "1.1.0.0" Or pmsVersion = "1.0.7.0" Or pmsVersion = "1.0.6.0" Or pmsVersion = "1.0.5.5" Then
            pms_name = "MedisoftRM"
        ElseIf pmsVersion = "11.0.0" Or pmsVersion = "11.0.1" Or pmsVersion = "11.0.2" Or pmsVersion = "11.0.3" Or pmsVersion = "11.1.0" Or pmsVersion = "11.2.0" Or pmsVersion = "11.2.4" Then
            pms_name = "LORVOMEX"
        End If
        Return pms_name
    End Function

    Public Function GetMinorVersionPart(ByVal rm_pms_version As String, ByVal pmsName As String) As String

        Dim arrRelNotes As String() = New String() {"1.1.3.0 - Supports Medical Manager versions: 1.1.3.0 to 1.1.2.0", _
                "1.1.2.0 - Supports Medical Manager versions: 1.1.2.0 to 1.1.1.0", _
                "1.1.1.0 - Supports Medical Manager versions: 1.1.1.0 to 1.1.0.0", _
                "1.1.0.0 - Supports Medical Manager versions: 1.1.0.0 to 1.0.7.0", _
                "1.0.7.0 - Supports Medical Manager versions: 1.0.7.0 to 1.0.6.0", _
                "1.0.6.0 - Supports Medical Manager versions: 1.0.6.0 to 1.0.5.5", _
                "1.0.5.5 - Supports Medical Manager versions: 1.0.5.5 and Medical Billing 5.0", _
                "Medisoft 11.0.0 - Supports Medisoft version 11.0.0 to 11.0.2 and Medical Integration Services 8.5.4 ", _
                "Medisoft 11.0.1 - Supports Medisoft version 11.0.1 and Medical Integration Services 8.5.4 ", _
                "Medisoft 11.0.2 - Supports Medisoft version 11.0.2 and Medical Integration Services 8.5.4 ", _
                "Medisoft 11.0.3 - Supports Medisoft version 11.0.2 to 11.0.3 and Medical Integration Services 8.5.4 ", _
                "Medisoft 11.1.0 - Supports Medisoft version 11.1.0 and Medical Integration Services 8.5.0 ", _
                "Medisoft 11.2.0 - Supports Medisoft version 11.2.0 and Medical Integration Services 9.0.0 ", _
                "Medisoft 11.2.4 - Supports Medisoft version 11.2.4 and Medical Integration Services 9.0.1 "}

        Dim result As String = ""
        Dim search_str As String = ""

        ' The comparison ignores case. Any other name, including an empty one, uses the second
        ' format.
        If String.Compare(pmsName, "medisoftrm", True) = 0 Then
            search_str = String.Format("{0} - Supports Medical Manager versions:", rm_pms_version)
        Else
            search_str = String.Format("Medisoft {0} - Supports Medisoft version", rm_pms_version)
        End If

        For Each current As String In arrRelNotes
            If current.StartsWith(search_str) Then
                ' The first hyphen is the separator because no version text in the entries
                ' contains a hyphen.
                result = current.Substring(current.IndexOf("-") + 1)
                Exit For
            End If
        Next

        Return result
    End Function

    'Lockdown PMS.dat for installations
    Public Function LockFile(ByVal filePathName As String) As FileStream
        ' Opens the file for reading with FileShare.None, so other attempts to open it fail while
        ' the returned stream stays open; the caller releases the lock by closing it. An
        ' IOException, such as the file being in use or not found, gives Nothing. Other
        ' exceptions, such as UnauthorizedAccessException, propagate to the caller.
        Dim fs As FileStream = Nothing
        Try
            fs = New FileStream(filePathName, FileMode.Open, _
                        FileAccess.Read, FileShare.None, 1024, FileOptions.SequentialScan)
        Catch ex As IOException
            ' Return null on lock-failure
        End Try
        Return fs
    End Function

    Public Function GetFiles(ByVal folderName As String) As String()
        ' The default is a one-element array holding an empty string rather than an empty array,
        ' so callers see a length of 1 when the folder is missing. DirectoryNotFoundException is
        ' an IOException and is caught; access or argument errors are not.
        Dim arrFiles As String() = New String() {""}
        Try
            arrFiles = IO.Directory.GetFiles(folderName)
        Catch ex As IOException
            'When the directory cannot be found
        End Try
        Return arrFiles
    End Function

    'Copy one stream into another
    Public Sub StreamCopy(ByVal sourceStream As Stream, ByVal destStream As Stream)
        ' Both streams are rewound to position 0, so both must be seekable. The source is always
        ' copied from its start, and the destination is written from its start without being
        ' truncated first.
        Dim sourceBuffer As Byte()
        Dim buffLength As Integer
        Dim bytesRead As Integer

        Try
            ' A VB array bound is the upper index, so this is a 32,768-byte buffer.
            sourceBuffer = New Byte(32767) {}
            sourceStream.Position = 0
            destStream.Position = 0

            bytesRead = sourceStream.Read(sourceBuffer, 0, sourceBuffer.Length)
            ' Read returns 0 only at end of stream, and a short read writes only the bytesRead
            ' bytes it filled.
            While (bytesRead > 0)
                destStream.Write(sourceBuffer, 0, bytesRead)
                bytesRead = sourceStream.Read(sourceBuffer, 0, sourceBuffer.Length)
            End While
        Finally
            ' No setup, no cleanup
        End Try
    End Sub

    'Find the names of any Welnenix data tables
    Public Function FileNamesThatMatch(ByVal pattern As String, ByVal folderName As String) As List(Of String)
        ' Collects bare file names, without the folder, that match a wildcard pattern such as
        ' *.dat. A missing folder or any exception from the listing gives an empty list.
        Dim listFiles As New List(Of String)
        Try
            If IO.Directory.Exists(folderName) Then
                Dim arrFiles As String() = IO.Directory.GetFiles(folderName, pattern)
                For Each thisfile As String In arrFiles
                    listFiles.Add(IO.Path.GetFileName(thisfile))
                Next
            End If
        Catch ex As Exception
            'nop
        End Try
        Return listFiles
    End Function

    'Find the oldest file date in a folder
    Public Function OldestFileDate(ByVal folderName As String) As DateTime
        ' Starts from the current time, so an empty or missing folder returns DateTime.Now. Only
        ' files created earlier than now can lower the result.
        Dim oldestDate As DateTime = DateTime.Now
        Dim arcHive As New DiskFolder(folderName)
        Dim arcFile As DiskFile
        If arcHive.Exists Then
            ' Each file returned for the folder is compared by CreationDateTime, and the smallest
            ' is kept.
            For Each arcFile In arcHive.GetFiles(False, Nothing)
                If arcFile.CreationDateTime < oldestDate Then
                    oldestDate = arcFile.CreationDateTime
                End If
            Next
        End If
        Return oldestDate
    End Function

#End Region

End Module
