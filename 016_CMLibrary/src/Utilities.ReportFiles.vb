Imports System.IO
Imports System.Environment
Imports Advantage.Data.Provider
Imports Csla
Imports DevExpress.XtraEditors
Imports System.Text.RegularExpressions
Imports Xceed.Compression
Imports Xceed.Zip
Imports Xceed.Tar
Imports Xceed.FileSystem

Partial Public Module Utilities

#Region "Retreive Data Helpers"

  Public Function GetMiscellanousMapDataTable() As MapDataTable
    ' create a table with the appropriate structure 
    Dim results As New MapDataTable("Miscellaneous")
    Dim col1 As New DataColumn("ID")
    col1.DataType = System.Type.GetType("System.Int32")
    Dim col2 As New DataColumn("Code")
    col2.DataType = System.Type.GetType("System.Int32")
    Dim col3 As New DataColumn("Name")
    col3.DataType = System.Type.GetType("System.String")
    Dim col4 As New DataColumn("ShortCode")
    col4.DataType = System.Type.GetType("System.String")
    col4.MaxLength = 50
    Dim col5 As New DataColumn("CategoryCode")
    col5.DataType = System.Type.GetType("System.String")
    col5.MaxLength = 50

    results.Columns.AddRange(New DataColumn() {col1, col2, col3, col4, col5})
    Return results
  End Function

  Public Function GetGlobalServiceType() As String
    Dim clsCm As New AdsCommand
    clsCm.Connection = New AdsConnection(Declares.db.PracticeConnectionString)
    Dim strType As String = ""
    clsCm.CommandTimeout = 0
    clsCm.CommandText = "select NoVal from Miscellaneous where Category = 'GLOBALSERVICETYPE'"
    Try
      clsCm.Connection.Open()
      Using datareader As New Csla.Data.SafeDataReader(clsCm.ExecuteReader)
        Do While datareader.Read
          strType = datareader.GetString("NoVal")
        Loop
      End Using
    Finally
      clsCm.Connection.Close()
      clsCm.Dispose()
    End Try
    Return strType
  End Function

#End Region

#Region "Retreive from Temp Table Helpers"
  Public Function ColumnSQL(ByVal colRow As DataRow) As String
    Dim strColSql As String = "Select " + colRow("MappingString").ToString + " " + " From MapTemp "

    Select Case colRow("DBType").ToString()
      Case "integer"
        strColSql += " "
      Case "numeric"
        strColSql += " "
      Case "text"
        strColSql += " "
      Case "char"
        strColSql += " "
      Case "varchar"
        strColSql += " "
      Case "longvarchar"
        strColSql += " "
      Case "boolean"
        If colRow("MappingString").ToString = "Uninsured" Then
          strColSql += "Where IsNull(BillInfo.ProvID,'')<>UPPER(BillInfo.ProvID)"
        Else
          strColSql = strColSql + "Where IsNumeric(" + colRow("MappingString").ToString + ") = 1 "
        End If
      Case "logical"
        strColSql += " "
      Case "timestamp"
        strColSql += " "
      Case "date"
        strColSql = strColSql + "Where IsDate(" + colRow("MappingString").ToString + ") = 1"
      Case "binary"
        strColSql += " "
      Case Else
        XtraMessageBox.Show("Invalid DB Type: " + colRow("DBType").ToString)
        strColSql = ""
    End Select

    Return strColSql

  End Function
#End Region


  Public Function FriendlyParmName(ByVal parmName As String) As String
    ' Remove leading @ or : from parmName
    If parmName.StartsWith("@") Then parmName = parmName.Substring(1)
    If parmName.StartsWith(":") Then parmName = parmName.Substring(1)
    Dim parts() As String = parmName.Split(New Char() {CType("_", Char)})
    If parts.Length = 3 Then
      Return parts(1) + " " + parts(2) + " "
    Else
      Return parmName
    End If

  End Function

#Region " Update CM Receiver"

  Public Sub UpdateCMReceiver(ByVal code As String, ByVal fieldName As String, ByVal value As String)
    Dim cm As IDbCommand

    If Not Regex.IsMatch(fieldName, "^\w+$") Then Throw New ArgumentException("Invalid field name: " & fieldName)

    cm = db.CMConnection.CreateCommand
    cm.CommandText = "update tblReceiver set " & fieldName & " = ? where Code = ?"

    Dim parm As IDataParameter

    parm = cm.CreateParameter
    parm.ParameterName = "?"
    parm.Value = value
    cm.Parameters.Add(parm)

    parm = cm.CreateParameter
    parm.ParameterName = "?"
    parm.Value = code
    cm.Parameters.Add(parm)

    Try
      cm.ExecuteNonQuery()
    Catch ex As Exception
      Throw
    Finally
      cm.Dispose()
    End Try
  End Sub
#End Region

  Public Function CompressFile(ByVal sourceFileName As String, ByVal compressedFileName As String, ByVal password As String) As Boolean
    CompressFile = False

    Dim sourceFile As New Xceed.FileSystem.DiskFile(sourceFileName)

    If Not sourceFile.Exists Then Return False

    Dim destFile As New Xceed.FileSystem.DiskFile(compressedFileName)

    If destFile.Exists Then
      destFile.Delete()
    End If
    destFile.Create()
    Dim destZip As New Xceed.Zip.ZipArchive(destFile)

    destZip.DefaultCompressionMethod = Xceed.Compression.CompressionMethod.Deflated
    destZip.DefaultEncryptionPassword = password
    destZip.DefaultEncryptionMethod = Xceed.Zip.EncryptionMethod.WinZipAes
    destZip.AllowSpanning = False

    sourceFile.CopyTo(destZip, True)

    CompressFile = True
  End Function

  Public Function AddToZip(ByVal sourceFileName As String, ByVal compressedFileName As String, ByVal password As String) As Boolean

    Dim sourceFile As New Xceed.FileSystem.DiskFile(sourceFileName)

    If Not sourceFile.Exists Then Return False

    Dim destFile As New Xceed.FileSystem.DiskFile(compressedFileName)

    If Not destFile.Exists Then
      destFile.Create()
    End If

    Dim destZip As New Xceed.Zip.ZipArchive(destFile)

    destZip.DefaultCompressionMethod = Xceed.Compression.CompressionMethod.Deflated
    destZip.DefaultEncryptionPassword = password
    destZip.DefaultEncryptionMethod = Xceed.Zip.EncryptionMethod.WinZipAes
    destZip.AllowSpanning = False

    sourceFile.CopyTo(destZip, False)

    Return True
  End Function

  Public Function UnzipArchive(ByVal archiveName As String, ByVal destPath As String, ByVal password As String) As Boolean
    Dim archiveFile As New Xceed.FileSystem.DiskFile(archiveName)

    If Not archiveFile.Exists Then Return False

    Dim destFolder As New Xceed.FileSystem.DiskFolder(destPath)

    If Not destFolder.Exists Then Return False

    Dim sourceZip As New Xceed.Zip.ZipArchive(archiveFile)

    sourceZip.DefaultCompressionMethod = Xceed.Compression.CompressionMethod.Deflated
    sourceZip.DefaultEncryptionPassword = password
    sourceZip.DefaultEncryptionMethod = Xceed.Zip.EncryptionMethod.WinZipAes
    sourceZip.AllowSpanning = False
    sourceZip.CopyFilesTo(destFolder, True, True)

    Return True
  End Function


  Public Function UntarStream(ByVal ms As MemoryStream, ByVal destPath As String, ByVal archiveName As String) As Boolean
    Dim mPath As String
    Dim destFolder As New Xceed.FileSystem.DiskFolder(destPath)
    If Not destFolder.Exists Then Return False

    mPath = System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
    Dim tarFile As New Xceed.FileSystem.DiskFile(mPath & "\temptar.tar")
    If tarFile.Exists Then
      tarFile.Delete()
    End If

    Dim s As Stream = tarFile.CreateWrite()
    Try
      StreamCopy(ms, s)
    Finally
      s.Close()
    End Try

    Try
      Dim sourceTar As New Xceed.Tar.TarArchive(tarFile)

      For Each sourceFile As Xceed.FileSystem.AbstractFile In sourceTar.GetFiles(True, Nothing)
        sourceFile.CopyTo(destFolder, True)
      Next
    Catch ex1 As Xceed.FileSystem.FileSystemNotSupportedException
      Return False
    Catch ex2 As Xceed.FileSystem.FileSystemIOException
      Return False
    Catch ex As Exception
      Throw ex
    End Try
    Return True
  End Function

  Public Function UnzipStream(ByVal ms As MemoryStream, ByVal destPath As String, ByVal password As String, ByVal archiveName As String) As Boolean
    Dim mPath As String
    Dim destFolder As New Xceed.FileSystem.DiskFolder(destPath)
    If Not destFolder.Exists Then Return False

    mPath = System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
    Dim zipFile As New Xceed.FileSystem.DiskFile(mPath & "\tempzip.zip")
    If zipFile.Exists Then
      zipFile.Delete()
    End If
    Dim s As Stream = zipFile.CreateWrite()
    StreamCopy(ms, s)
    s.Close()

    Dim sourceZip As New Xceed.Zip.ZipArchive(zipFile)

    sourceZip.DefaultCompressionMethod = Xceed.Compression.CompressionMethod.Deflated
    sourceZip.DefaultDecryptionPassword = password
    sourceZip.DefaultEncryptionMethod = Xceed.Zip.EncryptionMethod.WinZipAes
    sourceZip.AllowSpanning = False

    Try
      For Each sourceFile As Xceed.Zip.ZippedFile In sourceZip.GetFiles(True, Nothing)
        sourceFile.CopyTo(destFolder, True)
      Next
    Catch ex As Xceed.Zip.InvalidDecryptionPasswordException
      Try
        RetryPasswordUnzip(sourceZip, destFolder, archiveName)
      Catch cancelled As OperationCanceledException
        Return False
      End Try
    Catch ex As Exception
      Throw ex
    End Try

    Return True
  End Function

  Private Sub RetryPasswordUnzip(ByVal zip As Xceed.Zip.ZipArchive, ByVal dest As Xceed.FileSystem.DiskFolder, ByVal archiveName As String)

    Dim strName As String = Path.GetFileName(archiveName)

    Do

      Dim password As String = InputBox("Enter password for archive " & strName & ".", "Password needed", "")

      If String.IsNullOrEmpty(password) Then Throw New OperationCanceledException()

      Try
        zip.DefaultDecryptionPassword = password
        For Each sourceFile As Xceed.Zip.ZippedFile In zip.GetFiles(True, Nothing)
          sourceFile.CopyTo(dest, True)
        Next
      Catch ex As Xceed.Zip.InvalidDecryptionPasswordException
        Continue Do
      Catch ex As Exception
        Throw ex
      End Try
      Exit Do
    Loop
  End Sub

  Private Function CopyToZip(ByVal sourceFile As Xceed.FileSystem.AbstractFile, ByVal zip As Xceed.Zip.ZipArchive, ByVal comment As String) As Boolean

    Dim zippedFile As Xceed.FileSystem.AbstractFile = zip.GetFile(sourceFile.Name)

    If zippedFile.Exists Then
      Dim newName As String = System.IO.Path.GetFileNameWithoutExtension(sourceFile.Name) & Format(Now, "MMdd") & Format(System.Environment.TickCount, "000") & Path.GetExtension(sourceFile.Name)
      zippedFile = zip.GetFile(newName)
    End If

    Dim target As Xceed.Zip.ZippedFile = CType(zippedFile, Xceed.Zip.ZippedFile)
    target.Comment = comment
    Try
      sourceFile.CopyTo(target, False)
    Catch
      Return False
    End Try

    Return True
  End Function

  Private Function SaveReportFile(ByVal sourceFileName As String, ByVal comment As String, ByVal folderName As String, ByVal title As String) As Boolean

    Dim sourceFile As New Xceed.FileSystem.DiskFile(sourceFileName)

    If Not sourceFile.Exists Then Return False

    Dim destFolder As New Xceed.FileSystem.DiskFolder(folderName)
    If Not destFolder.Exists Then destFolder.Create()

    Try
      sourceFile.CopyTo(destFolder, True)
      CLibrary.ADSFile.Write(title, destFolder.FullName & sourceFile.Name, "Title")
      CLibrary.ADSFile.Write(comment, destFolder.FullName & sourceFile.Name, "Comment")
    Catch ex As IO.IOException
      Return False
    Catch ex As Xceed.FileSystem.FileSystemInternalException
      Return False
    End Try

    Return True
  End Function

  Public Function SaveAck(ByVal sourceFileName As String, ByVal comment As String) As Boolean
    Return SaveAck(sourceFileName, comment, "TA1")
  End Function


  Public Function SaveAck(ByVal sourceFileName As String, ByVal comment As String, ByVal ackType As String) As Boolean
    Return SaveReportFile(sourceFileName, comment, Declares.practice.ActiveArchiveFolder & "ANSI\", "Acknowledgment (" & ackType & ")")
  End Function

  Public Function SaveStatus(ByVal sourceFileName As String, ByVal comment As String) As Boolean
    Return SaveReportFile(sourceFileName, comment, Declares.practice.ActiveArchiveFolder & "Status\", "STAT")
  End Function

  Public Function SaveEligibility(ByVal sourceFileName As String, ByVal comment As String) As Boolean
    Return SaveReportFile(sourceFileName, comment, Declares.practice.ActiveArchiveFolder & "Eligibility\", "ELIG")
  End Function

  Public Function SaveDownload(ByVal sourceFileName As String, ByVal comment As String) As Boolean
    Return SaveReportFile(sourceFileName, comment, Declares.practice.ActiveArchiveFolder & "Downloads\", "DNLD")
  End Function


  Public Function SaveReport(ByVal sourceFileName As String, ByVal comment As String) As Boolean
    Return SaveReportFile(sourceFileName, comment, Declares.practice.ActiveArchiveFolder & "Reports\", "RPT")
  End Function

  Public Function SaveRemitPreview(ByVal sourceFileName As String, ByVal comment As String) As Boolean
    Return SaveReportFile(sourceFileName, comment, Declares.practice.ActiveArchiveFolder & "RemitPreview\", "RMTPV")
  End Function

  Public Function SaveRemitPosting(ByVal sourceFileName As String, ByVal comment As String) As Boolean
    Return SaveReportFile(sourceFileName, comment, Declares.practice.ActiveArchiveFolder & "RemitPosting\", "RMT")
  End Function

  Public Function SaveClaimPreview(ByVal sourceFileName As String, ByVal comment As String) As Boolean
    Return SaveReportFile(sourceFileName, comment, Declares.practice.ActiveArchiveFolder & "ClaimPreview\", "CLMPV")
  End Function


  Public Function OKtoArchive() As Boolean
    Dim strMessage As String = "You are currently uploading reports to your archive folder." & vbCrLf & _
    "Manual archive process deletes all reports that are in your Archiving folder." & vbCrLf & _
    "Has the archiving folder been copied to another device for storage?"
    Dim dlg As DialogResult

    dlg = DevExpress.XtraEditors.XtraMessageBox.Show(strMessage, "Confirm Archive", MessageBoxButtons.OKCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)

    If dlg = Windows.Forms.DialogResult.OK Then

      Return True
    Else
      Return False
    End If
  End Function

End Module
