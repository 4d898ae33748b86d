' Moves aged report files from subfolders of the practice's active archive folder into
' per-category zip archives, and opens acknowledgement and status files either from a loose
' subfolder or from matching zips. ArchiveNeeded and AddReportsToArchive walk the same seven
' category subfolders with the same age cutoff taken from practice options. AddReportsToArchive
' gets each category's zip from GetCurrentZip, which creates the zip when it is absent and may
' roll it over to a new file. The two open routines first try OpenArchiveFile on a loose copy,
' then scan top-level zips by name pattern, extract the first matching entry to the temp folder
' and launch it. The category paths join practice.ActiveArchiveFolder directly to subfolder names,
' so that value is expected to end with a separator.
Imports System.IO
Imports System.Collections.Generic
Imports System.Management
Imports Microsoft.Win32
Imports Xceed.FileSystem
Imports CLibrary
Imports DevExpress.XtraEditors
Imports Xceed.Ftp
Imports Microsoft.VisualBasic
Imports System.Reflection
Imports PMS.Common.CreditCardProcessing
Imports System.Drawing.Image
Imports System.Windows.Forms
Imports DevExpress.XtraReports.UI
Imports System.Diagnostics
Imports Advantage.Data.Provider
Imports Csla
Imports Xceed.Compression
Imports Xceed.Zip
Imports PMS.Practice
Imports XDocumentEntityCompressor = PMS.Common.XDocumentEntityCompressor

Partial Public Module Utilities


    ''' <summary>
    ''' Returns True as soon as any one of the seven category folders holds a file inside the age
    ''' window, and skips folders that do not exist. The folder list and cutoff match
    ''' AddReportsToArchive, so a category added to one should be added to the other, or this check
    ''' and the archiving will disagree.
    ''' </summary>
    Public Function ArchiveNeeded() As Boolean
        ' The cutoff is today minus AgeToArchiveReports months. With a setting of 6, the filter
        ' window runs from DateTime.MinValue to six months before today, so only older files are
        ' picked up. GetFiles(False, ...) looks only at the top level of each folder.
        Dim archiveFilter As New DateTimeFilter(DateTime.MinValue, DateTime.Today.AddMonths(practice.Options.AgeToArchiveReports * -1))

        Dim folder As New DiskFolder(practice.ActiveArchiveFolder + "Credit Card Charges\")
        If folder.Exists AndAlso folder.GetFiles(False, archiveFilter).Length > 0 Then
            Return True
        End If
        folder = New DiskFolder(practice.ActiveArchiveFolder + "Disbursement Invoices\")
        If folder.Exists AndAlso folder.GetFiles(False, archiveFilter).Length > 0 Then
            Return True
        End If
        folder = New DiskFolder(practice.ActiveArchiveFolder + "Disk Exports\")
        If folder.Exists AndAlso folder.GetFiles(False, archiveFilter).Length > 0 Then
            Return True
        End If
        folder = New DiskFolder(practice.ActiveArchiveFolder + "Pre DB_V11\")
        If folder.Exists AndAlso folder.GetFiles(False, archiveFilter).Length > 0 Then
            Return True
        End If
        folder = New DiskFolder(practice.ActiveArchiveFolder + "Receipts\")
        If folder.Exists AndAlso folder.GetFiles(False, archiveFilter).Length > 0 Then
            Return True
        End If
        folder = New DiskFolder(practice.ActiveArchiveFolder + "Recordkeeping Reports\")
        If folder.Exists AndAlso folder.GetFiles(False, archiveFilter).Length > 0 Then
            Return True
        End If
        folder = New DiskFolder(practice.ActiveArchiveFolder + "Refund Checks\")
        If folder.Exists AndAlso folder.GetFiles(False, archiveFilter).Length > 0 Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' For each existing category folder, every top-level file inside the same age window that
    ''' ArchiveNeeded uses is copied into that category's current zip and then deleted from disk.
    ''' </summary>
    Public Sub AddReportsToArchive()
        Dim archiveFilter As New DateTimeFilter(DateTime.MinValue, DateTime.Today.AddMonths(practice.Options.AgeToArchiveReports * -1))

        Dim folder As New DiskFolder(practice.ActiveArchiveFolder + "Credit Card Charges\")
        If folder.Exists Then
            ' GetCurrentZip returns Object, so the result is cast back. Before returning, it may
            ' create the zip or roll an old one over.
            Dim zip As ZipArchive = DirectCast(GetCurrentZip("Credit Card Charges"), ZipArchive)

            For Each f As Xceed.FileSystem.DiskFile In folder.GetFiles(False, archiveFilter)
                ' The source file is deleted only when CopyToZip reports success, so a failed copy
                ' leaves the original in place to be picked up on the next run. The third argument
                ' is read from the file through ADSFile under the name "adsKey".
                If CopyToZip(f, zip, ADSFile.Read(f.FullName, "adsKey")) Then
                    f.Delete()
                End If
            Next
        End If

        folder = New DiskFolder(practice.ActiveArchiveFolder + "Disbursement Invoices\")
        If folder.Exists Then
            Dim zip As ZipArchive = DirectCast(GetCurrentZip("Disbursement Invoices"), ZipArchive)

            For Each f As Xceed.FileSystem.DiskFile In folder.GetFiles(False, archiveFilter)
                If CopyToZip(f, zip, ADSFile.Read(f.FullName, "adsKey")) Then
                    f.Delete()
                End If
            Next
        End If

        folder = New DiskFolder(practice.ActiveArchiveFolder + "Disk Exports\")
        If folder.Exists Then
            Dim zip As ZipArchive = DirectCast(GetCurrentZip("Disk Exports"), ZipArchive)
            For Each f As Xceed.FileSystem.DiskFile In folder.GetFiles(False, archiveFilter)
                If CopyToZip(f, zip, ADSFile.Read(f.FullName, "adsKey")) Then
                    f.Delete()
                End If
            Next
        End If

        folder = New DiskFolder(practice.ActiveArchiveFolder + "Pre DB_V11\")
        If folder.Exists Then
            Dim zip As ZipArchive = DirectCast(GetCurrentZip("Pre DB_V11"), ZipArchive)

            For Each f As Xceed.FileSystem.DiskFile In folder.GetFiles(False, archiveFilter)
                If CopyToZip(f, zip, ADSFile.Read(f.FullName, "adsKey")) Then
                    f.Delete()
                End If
            Next
        End If

        folder = New DiskFolder(practice.ActiveArchiveFolder + "Receipts\")
        If folder.Exists Then
            Dim zip As ZipArchive = DirectCast(GetCurrentZip("Receipts"), ZipArchive)

            For Each f As Xceed.FileSystem.DiskFile In folder.GetFiles(False, archiveFilter)
                If CopyToZip(f, zip, ADSFile.Read(f.FullName, "adsKey")) Then
                    f.Delete()
                End If
            Next
        End If

        folder = New DiskFolder(practice.ActiveArchiveFolder + "Recordkeeping Reports\")
        If folder.Exists Then
            Dim zip As ZipArchive = DirectCast(GetCurrentZip("Recordkeeping Reports"), ZipArchive)

            For Each f As Xceed.FileSystem.DiskFile In folder.GetFiles(False, archiveFilter)
                If CopyToZip(f, zip, ADSFile.Read(f.FullName, "adsKey")) Then
                    f.Delete()
                End If
            Next
        End If


        folder = New DiskFolder(practice.ActiveArchiveFolder + "Refund Checks\")
        If folder.Exists Then
            Dim zip As ZipArchive = DirectCast(GetCurrentZip("Refund Checks"), ZipArchive)
            For Each f As Xceed.FileSystem.DiskFile In folder.GetFiles(False, archiveFilter)
                If CopyToZip(f, zip, ADSFile.Read(f.FullName, "adsKey")) Then
                    f.Delete()
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Maps a category name to its fixed zip path inside that category's own folder, and every call
    ''' shown passes one of the seven names listed here. The zip is created empty when it is
    ''' missing.
    ''' </summary>
    Private Function GetCurrentZip(ByVal zipType As String) As Object
        Dim zipFileName As String = ""
        Select Case zipType
            Case "Credit Card Charges"
                zipFileName = practice.ActiveArchiveFolder & "Credit Card Charges\CreditCardCharge.zip"
            Case "Disbursement Invoices"
                zipFileName = practice.ActiveArchiveFolder & "Disbursement Invoices\DisbursementInvoice.zip"
            Case "Disk Exports"
                zipFileName = practice.ActiveArchiveFolder & "Disk Exports\DiskExport.zip"
            Case "Pre DB_V11"
                zipFileName = practice.ActiveArchiveFolder & "Pre DB_V11\Pre DB_V11.zip"
            Case "Receipts"
                zipFileName = practice.ActiveArchiveFolder & "Receipts\Receipt.zip"
            Case "Recordkeeping Reports"
                zipFileName = practice.ActiveArchiveFolder & "Recordkeeping Reports\RecordkeepingReport.zip"
            Case "Refund Checks"
                zipFileName = practice.ActiveArchiveFolder & "Refund Checks\RefundCheck.zip"
        End Select

        Dim dFile As New DiskFile(zipFileName)
        If Not dFile.Exists Then
            dFile.Create()
        End If

        ' With AutoArchive on, a zip older than AgeToArchiveReports months by creation time is
        ' renamed, and a new zip takes its place at the original path. With a setting of 6 and a
        ' zip created seven months ago, the test is true and the rollover happens.
        If practice.Options.AutoArchive Then
            Dim iReports As Integer = practice.Options.AgeToArchiveReports
            If dFile.CreationDateTime.AddMonths(iReports) < Now Then
                ' The renamed file is made from the category name, the date as yyyyMMdd and the
                ' current millisecond, which keeps repeated rollovers on the same day from reusing
                ' one name. The rename happens in place, so the old archive stays in the category
                ' folder.
                dFile.Name = zipType + Format(Now, "yyyyMMdd") + " - " & Now.Millisecond
                ' After the rename, dFile refers to the renamed file, so a fresh DiskFile is built
                ' for the original path before the replacement is created.
                dFile = New DiskFile(zipFileName)
                dFile.Create()
            End If
        End If

        ' Entries added through this archive default to Deflate compression with WinZip AES
        ' encryption, and spanning across multiple files is turned off.
        Dim zip As New ZipArchive(dFile)
        zip.DefaultCompressionMethod = CompressionMethod.Deflated
        zip.DefaultEncryptionPassword = ""
        zip.DefaultEncryptionMethod = EncryptionMethod.WinZipAes
        zip.AllowSpanning = False

        Return zip

    End Function

    ''' <summary>
    ''' Looks for a loose file at archive folder\subFolder\fileName. It returns True whenever the
    ''' file exists, even if launching it fails, so callers stop searching once a loose copy is
    ''' found. The launch goes through ValidateCommandLine and the shell file association.
    ''' </summary>
    Private Function OpenArchiveFile(ByVal fileName As String, ByVal subFolder As String) As Boolean
        If File.Exists(practice.ActiveArchiveFolder + "\" + subFolder + "\" + fileName) Then
            Try
                Process.Start(ValidateCommandLine(practice.ActiveArchiveFolder + "\" + subFolder + "\" + fileName))
            Catch ex As Exception
                XtraMessageBox.Show("Could not find program required to view this file type.")
            End Try
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Searches for an acknowledgement file, first as a loose file in Ack_995, then inside
    ''' Ack_997_*.zip and Ack_TA1_*.zip archives at the top level of the archive folder.
    ''' </summary>
    Public Sub OpenFromAckArchive(ByVal fileName As String)
        If OpenArchiveFile(fileName, "Ack_995") Then
            Exit Sub
        End If

        Dim Found As Boolean = False
        Dim notFoundMessage As String
        Dim folders As New List(Of String)
        Dim folder As String
        Dim modulefolder As String

        Dim firstFiles As String() = (Directory.GetFiles(practice.ActiveArchiveFolder, "Ack_997_*.zip", SearchOption.TopDirectoryOnly))
        For Each Item As String In firstFiles
            folders.Add(Item)
        Next
        Dim secondFiles As String() = (Directory.GetFiles(practice.ActiveArchiveFolder, "Ack_TA1_*.zip", SearchOption.TopDirectoryOnly))
        For Each Item As String In secondFiles
            folders.Add(Item)
        Next
        Dim thirdFiles As String() = firstFiles
        For Each Item As String In thirdFiles
            folders.Add(Item)
        Next

        ' Archives are scanned in list order, and the first entry whose name matches exactly is
        ' used. An exception while reading any archive shows the error and ends the whole search,
        ' so later archives are not tried.
        For Each folder In folders
            Try

                Dim openArchive As New DiskFile(folder)

                If openArchive.Exists Then
                    Dim zip As ZipArchive = New ZipArchive(openArchive)
                    If zip IsNot Nothing Then
                        ' GetFiles(True) lists entries recursively, so entries inside subfolders
                        ' of the zip are checked too. Only the entry's name is compared, not its
                        ' path.
                        Dim files As Xceed.FileSystem.AbstractFile() = zip.GetFiles(True)

                        For Each df As Xceed.FileSystem.AbstractFile In files
                            If df.Name = fileName Then

                                Found = True

                                Dim tmpFolder As New DiskFolder(Path.GetTempPath)

                                ' The entry is extracted into the user's temp folder, overwriting
                                ' any earlier extraction with the same name, and that extracted
                                ' copy is what gets opened. It is not removed afterwards.
                                df.CopyTo(tmpFolder, True)
                                Dim fName As String = Path.GetTempPath + "\" + df.Name

                                Try
                                    Process.Start(fName)
                                Catch ex As Exception
                                    XtraMessageBox.Show("Could not find program required to view this file type.")
                                End Try

                                ' Exit Sub leaves both loops and skips the not-found report below.
                                Exit Sub
                            End If

                        Next

                    End If
                End If
            Catch ex As Exception
                XtraMessageBox.Show("Error opening file: " + folder + ex.ToString)
                Exit Sub
            End Try
        Next

        ' The not-found report lists every archive path that was searched, separated by carriage
        ' returns, and is both written to the log and shown to the user.
        If Found = False Then
            notFoundMessage = fileName + " was not located in the archive: "
            For Each modulefolder In folders
                notFoundMessage = notFoundMessage & vbCr & modulefolder
            Next

            WriteLog(notFoundMessage)
            XtraMessageBox.Show(notFoundMessage)
        End If
    End Sub

    ''' <summary>
    ''' Runs the same search as OpenFromAckArchive for status files: a loose copy in Status_278
    ''' first, then Status_276_*.zip and Status_837_999_*.zip archives.
    ''' </summary>
    Public Sub OpenFromStatusArchive(ByVal fileName As String)
        If OpenArchiveFile(fileName, "Status_278") Then
            Exit Sub
        End If

        Dim Found As Boolean = False
        Dim notFoundMessage As String
        Dim folders As New List(Of String)
        Dim folder As String
        Dim modulefolder As String

        Dim firstFiles As String() = (Directory.GetFiles(practice.ActiveArchiveFolder, "Status_276_*.zip", SearchOption.TopDirectoryOnly))
        For Each Item As String In firstFiles
            folders.Add(Item)
        Next
        Dim secondFiles As String() = (Directory.GetFiles(practice.ActiveArchiveFolder, "Status_837_999_*.zip", SearchOption.TopDirectoryOnly))
        For Each Item As String In secondFiles
            folders.Add(Item)
        Next
        Dim thirdFiles As String() = firstFiles
        For Each Item As String In thirdFiles
            folders.Add(Item)
        Next

        For Each folder In folders
            Try

                Dim openArchive As New DiskFile(folder)

                If openArchive.Exists Then
                    Dim zip As ZipArchive = New ZipArchive(openArchive)
                    If zip IsNot Nothing Then
                        Dim files As Xceed.FileSystem.AbstractFile() = zip.GetFiles(True)

                        For Each df As Xceed.FileSystem.AbstractFile In files
                            If df.Name = fileName Then

                                Found = True

                                Dim tmpFolder As New DiskFolder(Path.GetTempPath)

                                df.CopyTo(tmpFolder, True)
                                Dim fName As String = Path.GetTempPath + "\" + df.Name

                                Try
                                    Process.Start(fName)
                                Catch ex As Exception
                                    XtraMessageBox.Show("Could not find program required to view this file type.")
                                End Try

                                Exit Sub
                            End If

                        Next

                    End If
                End If
            Catch ex As Exception
                XtraMessageBox.Show("Error opening file: " + folder + ex.ToString)
                Exit Sub
            End Try
        Next

        ' Unlike the acknowledgement search, a miss here is only written to the log, and no
        ' message is shown to the user.
        If Found = False Then
            notFoundMessage = fileName + " was not located in the archive: "
            For Each modulefolder In folders
                notFoundMessage = notFoundMessage & vbCr & modulefolder
            Next

            WriteLog(notFoundMessage)
        End If
    End Sub

End Module
