' Opens a remit or claim file by name, first through OpenArchiveFile and otherwise by searching
' the zip archives in the practice's active archive folder. Each routine gathers zip paths with
' two wildcard patterns, opens each with the Xceed zip library and scans all entries for an exact
' name match. The first match is extracted to the temp folder and handed to the shell to open. An
' error on any archive shows a message and ends the search. If nothing matched, every searched
' archive path is written to the log.
Imports System.IO
Imports System.IO.File
Imports System.IO.DirectoryInfo
Imports System.Security.Cryptography
Imports CMLibrary.CommonModule
Imports CMLibrary.Declares
Imports CMLibrary.SharedFunctions
Imports PMS.Common

Imports Microsoft.Win32
Imports System.Security.Permissions
Imports CMLibrary.SharedFunctions.Converts
Imports Microsoft.VisualBasic.CompilerServices.DateType
Imports Microsoft.VisualBasic.CompilerServices.StringType
Imports System.Data.OleDb
Imports System.Resources
Imports System.Management
Imports Microsoft.mshtml
Imports System.Data.SqlClient
Imports System.Web.Mail
Imports System.Net.Mail
Imports System.Drawing.Image
Imports System.Web.UI
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports System.Data.SqlTypes
Imports QWhale.Editor
Imports QWhale.Syntax
Imports Microsoft.VisualBasic.CompilerServices
Imports CMLibrary.Windows
Imports Xceed
Imports Xceed.Zip
Imports Xceed.Ftp

Imports Xceed.FileSystem
Imports Xceed.Compression
Imports Xceed.Tar
Imports DevExpress.XtraPrinting.Native
Imports System.ServiceProcess

Partial Public Module Utilities


#Region "Remit Process"
#Region "Archive Process"
    ''' <summary>
    ''' Searches only archives whose names start with Remit, and returns as soon as one matching
    ''' entry has been opened or has failed to open.
    ''' </summary>
    Public Sub OpenFromRemitArchive(ByVal fileName As String)

        ' When OpenArchiveFile reports success, the archive folder is never scanned.
        If OpenArchiveFile(fileName, "Remit") = True Then Exit Sub

        Dim FoundInArchives As Boolean = False
        Dim Archives As New List(Of String)

        Dim Archives1() As String = Directory.GetFiles(practice.ActiveArchiveFolder, "Remit_*.zip", SearchOption.TopDirectoryOnly)

        For Each AF As String In Archives1
            Archives.Add(AF)
        Next

        ' Any name matched by Remit_*.zip also matches Remit*.zip, so such an archive appears
        ' twice in Archives and is searched and logged twice.
        Dim Archives2() As String = Directory.GetFiles(practice.ActiveArchiveFolder, "Remit*.zip", SearchOption.TopDirectoryOnly)

        For Each AF As String In Archives2
            Archives.Add(AF)
        Next

        For Each ActiveArchive As String In Archives

            Try
                Dim dfArchive As New DiskFile(ActiveArchive)

                If dfArchive.Exists Then
                    'We've opened the archive, let's see if the file is in there.

                    Dim actZip As Xceed.Zip.ZipArchive = New ZipArchive(CType(dfArchive, AbstractFile))
                    If Not actZip Is Nothing Then
                        Dim files() As AbstractFile = actZip.GetFiles(True)

                        For Each fl As AbstractFile In files
                            ' The match is case-sensitive and uses only the entry name, so an
                            ' entry with this name in any subfolder of the zip matches.
                            If fl.Name = fileName Then
                                FoundInArchives = True
                                Dim df As New DiskFolder(Path.GetTempPath)
                                ' True overwrites an earlier extracted copy of the same name in
                                ' the temp folder.
                                fl.CopyTo(CType(df, AbstractFolder), True)
                                Try
                                    ' The path is built by plain concatenation, which relies on
                                    ' GetTempPath ending with a directory separator.
                                    Process.Start(String.Concat(Path.GetTempPath, fl.Name))
                                    Exit Sub
                                Catch ex As Exception
                                    XtraMessageBox.Show("Unable to open file.")
                                    Exit Sub
                                End Try
                            End If
                        Next

                    End If
                End If

            Catch ex As Exception
                ' One unreadable archive ends the whole search, so later archives are not tried
                ' and nothing is logged.
                XtraMessageBox.Show("Error opening archive " & ActiveArchive)
                Exit Sub

            End Try

        Next

        ' Reached only when no archive held the entry, because every match exits the Sub earlier.
        If Not FoundInArchives Then
            'We can't find file, write to the error log.
            Dim s As String = "Claim File " & fileName

            For Each AF As String In Archives
                s &= vbNewLine & "not found in " & AF
            Next

            WriteLog(s)

        End If

    End Sub
#End Region

#End Region

#Region "Claim Process"

#Region "Archive Process"
    ''' <summary>
    ''' Same search as OpenFromRemitArchive, but for archives whose names start with Claim.
    ''' </summary>
    Public Sub OpenFromClaimArchive(ByVal fileName As String)

        If OpenArchiveFile(fileName, "Claim") = True Then Exit Sub

        Dim FoundInArchives As Boolean = False
        Dim Archives As New List(Of String)

        Dim Archives1() As String = Directory.GetFiles(practice.ActiveArchiveFolder, "Claim_*.zip", SearchOption.TopDirectoryOnly)

        For Each AF As String In Archives1
            Archives.Add(AF)
        Next

        ' Claim_*.zip names also match Claim*.zip, so those archives are listed twice.
        Dim Archives2() As String = Directory.GetFiles(practice.ActiveArchiveFolder, "Claim*.zip", SearchOption.TopDirectoryOnly)

        For Each AF As String In Archives2
            Archives.Add(AF)
        Next

        For Each ActiveArchive As String In Archives

            Try
                Dim dfArchive As New DiskFile(ActiveArchive)

                If dfArchive.Exists Then
                    'We've opened the archive, let's see if the file is in there.

                    Dim actZip As Xceed.Zip.ZipArchive = New ZipArchive(CType(dfArchive, AbstractFile))
                    If Not actZip Is Nothing Then
                        Dim files() As AbstractFile = actZip.GetFiles(True)

                        For Each fl As AbstractFile In files
                            If fl.Name = fileName Then
                                FoundInArchives = True
                                Dim df As New DiskFolder(Path.GetTempPath)
                                fl.CopyTo(CType(df, AbstractFolder), True)
                                Try
                                    Process.Start(String.Concat(Path.GetTempPath, fl.Name))
                                    Exit Sub
                                Catch ex As Exception
                                    XtraMessageBox.Show("Unable to open file.")
                                    Exit Sub
                                End Try
                            End If
                        Next

                    End If
                End If

            Catch ex As Exception
                ' As in the remit search, the first failing archive stops the search without
                ' writing a log entry.
                XtraMessageBox.Show("Error opening archive " & ActiveArchive)
                Exit Sub

            End Try

        Next

        If Not FoundInArchives Then
            'We can't find file, write to the error log.
            Dim s As String = "Claim File " & fileName

            For Each AF As String In Archives
                s &= vbNewLine & "not found in " & AF
            Next

            WriteLog(s)

        End If

    End Sub
#End Region

#End Region

End Module
