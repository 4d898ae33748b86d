' Shared helper routines that lenient-parse text into numbers, booleans and dates, normalize
' names, type names and diagnosis codes, prepare print text, start the update programs, and zip or
' unzip the data folder. The edit-update routines share the dates in the CMInit_pm table and the
' AMAEditUpdates folder under the root data path. GetEditUpdate extracts the update archive into
' that folder, InstallEditUpdate reads its ReadMe and launches the installer, and SetLastEditCheck
' records the update as applied. Backup and restore agree on the archive name bzactive.zip.
' Long-running steps show the busy window and hide it afterwards.
Imports System.Data.OleDb
Imports System.Security.Cryptography.X509Certificates
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Text.RegularExpressions
Imports DevExpress.XtraEditors
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraTreeList.Nodes
Imports Advantage.Data.Provider
Imports Csla.Data
Imports System.IO
Imports System.Management

Partial Public Module Utilities

  ''' <summary>
  ''' Win32 P/Invoke declaration whose body stays empty because the DllImport attribute binds the
  ''' call to the native function in user32.
  ''' </summary>
  <DllImport("user32.dll")> _
  Public Function SetForegroundWindow(ByVal hWnd As IntPtr) As Boolean

  End Function

#Region " 'Safe' Type-Conversion Functions "

  '************************************************************************
  '*  SafeInt
  '*  This function returns the integer value of inputString, or 
  '*  defaultValue if inputString is not a valid integer.
  '************************************************************************
  Public Function SafeInt(ByVal inputString As String, ByVal defaultValue As Integer) As Integer
    ' The value goes through Double first so decimal text is accepted; CInt then rounds half to
    ' even, so "2.5" gives 2 and "3.5" gives 4.
    Dim retVal As Double = 0
    Dim objVal As Object = inputString.Trim()
    ' Leading and trailing blanks were trimmed above, so " 42 " counts as numeric and returns 42.
    If IsNumeric(objVal) Then
      retVal = CDbl(objVal)
      Return CInt(retVal)
    Else
      Return defaultValue
    End If
  End Function

  '************************************************************************
  '*  SafeDbl
  '*  This function returns the double value of numberString, or 0 if 
  '*  numberString is not a valid double.
  '************************************************************************
  Public Function SafeDbl(ByVal numberString As String) As Double
    Dim retVal As Double = 0
    Dim objVal As String = numberString.Trim()
    ' Empty or blank text and non-numeric text both return 0, so a caller cannot tell a genuine
    ' zero from bad input.
    If (String.IsNullOrEmpty(objVal)) OrElse _
      (Not IsNumeric(objVal)) Then
      Return retVal
    Else
      retVal = CType(objVal, Double)
      Return retVal
    End If
  End Function

  '************************************************************************
  '*  SafeDec
  '*  This function returns the decimal value of numberString, or 0 if 
  '*  numberString is not a valid decimal.
  '************************************************************************
  Public Function SafeDec(ByVal numberString As String) As Decimal
    Dim retVal As Decimal = 0
    Dim objVal As String = numberString.Trim()
    ' Follows the same rule as SafeDbl: blank or non-numeric text yields 0 rather than an
    ' exception.
    If (String.IsNullOrEmpty(objVal)) OrElse _
      (Not IsNumeric(objVal)) Then
      Return retVal
    Else
      retVal = CType(objVal, Decimal)
      Return retVal
    End If
  End Function

  '************************************************************************
  '*  SafeBool
  '*  This function converts different representations of boolean values,
  '*  such as {"true", "1", "T", "Yes", "Y"} (case insensitive), to a 
  '*  true boolean value. If booleanString cannot be so comfortably pigeon-
  '*  holed, we assume that it is false.
  '************************************************************************
  Public Function SafeBool(ByVal booleanString As String) As Boolean
    ' The input is lowercased before comparing, so the resource values are matched against
    ' lowercased text. Any value that matches none of them, including the empty string, returns
    ' False.
    Select Case booleanString.ToLower()
      Case My.Resources.bTrue, My.Resources.b1, My.Resources.bT, My.Resources.bYes, My.Resources.bY
        Return True
      Case Else
        Return False
    End Select
  End Function

  Public Function SafeDate(ByVal dateString As String) As Date
    ' A Date set to Nothing is Date.MinValue, so the later "= Nothing" tests mean "no parse has
    ' succeeded yet".
    Dim retVal As Date = Nothing
    Try
      ' The general parse is tried first. Only a FormatException falls back to the eight-digit
      ' yyyyMMdd form handled by AnsiDate.
      retVal = Convert.ToDateTime(dateString)
    Catch ex As FormatException
      retVal = AnsiDate(dateString)
    End Try
    ' If the text is still unparsed and longer than 10 characters, the leading 10 are retried,
    ' which handles a date followed by a time or other trailing text.
    If retVal = Nothing AndAlso dateString.Length > 10 Then
      Try
        retVal = Convert.ToDateTime(dateString.Substring(0, 10))
      Catch ex As FormatException

      End Try
    End If
    ' As a last attempt, the first 8 characters are tried, first as a general date and then as
    ' yyyyMMdd.
    If retVal = Nothing AndAlso dateString.Length > 8 Then
      Try
        retVal = Convert.ToDateTime(dateString.Substring(0, 8))
      Catch ex As FormatException
        retVal = AnsiDate(dateString.Substring(0, 8))
      End Try
    End If
    Return retVal
  End Function

  ''' <summary>
  ''' Builds a date from compact yyyyMMdd text. It returns Date.MinValue when the text is not 8
  ''' numeric characters or a part is out of range.
  ''' </summary>
  Public Function AnsiDate(ByVal dateString As String) As Date
    Dim retVal As Date = Nothing
    If dateString.Length = 8 AndAlso _
      IsNumeric(dateString) Then
      Dim month As String = dateString.Substring(4, 2)
      Dim day As String = dateString.Substring(6)
      Dim year As String = dateString.Substring(0, 4)
      ' The ranges are checked by string comparison. This works because each part has a fixed
      ' width, so "07" falls between "01" and "12" while "13" does not.
      If (month >= "01" AndAlso month <= "12") AndAlso _
        (day >= "01" AndAlso day <= "31") AndAlso _
        (year >= "0001" AndAlso year <= "9999") Then
        ' The parts are reassembled in month/day/year order and handed to CDate.
        retVal = CDate(month & "/" & day & "/" & year)
        Return retVal
      End If
    End If
    Return retVal
  End Function

#End Region

#Region " Clean Name String, remove suffix from end of name "
  Public Function CleanNameString(ByVal value As String) As String
    ' The patterns and replacements come from resources. Each step runs on the output of the step
    ' before it, so changing the order changes which periods and name parts survive.
    value = Regex.Replace(value, My.Resources.ConvertToNameDotBeforeSupport, My.Resources.ConvertToNameTempDotBeforeSupport)
    value = Regex.Replace(value, My.Resources.RemoveNonSuffixPeriods, My.Resources.RemoveNonSuffixPeriodsReplacement)
    value = Regex.Replace(value, My.Resources.ConvertToNameDotAfterSupport, My.Resources.ConvertToNameTempDotAfterSupport)
    value = Regex.Replace(value, My.Resources.RemoveSuffix, "")
    value = Regex.Replace(value, My.Resources.RemoveLastName, "")
    value = Regex.Replace(value, My.Resources.RemoveLastName2, "")
    Return value
  End Function
#End Region

  ''' <summary>
  ''' Maps a database type name to the resource-defined equivalent. Any name not listed gets the
  ''' default type.
  ''' </summary>
  Public Function AnsiDataType(ByVal typeName As String) As String
    Select Case typeName
      Case My.Resources.dtText
        Return My.Resources.AnsiDTText
      Case My.Resources.dtVarchar
        Return My.Resources.AnsiDTVarchar
      Case My.Resources.dtSmallint
        Return My.Resources.AnsiDTSmallint
      Case My.Resources.dtInt
        Return My.Resources.AnsiDTInt
      Case My.Resources.dtChar
        Return My.Resources.AnsiDTChar
      Case My.Resources.dtVarbinary
        Return My.Resources.AnsiDTVarbinary
      Case Else
        Return My.Resources.AnsiDTDefault
    End Select
  End Function

#Region " HTML to Paper Functions "

  '************************************************************************
  '*  ChangeControlCodes
  '*
  '*  This routine locates HTML codes of the format "\cN" and converts them
  '*  to the equivalent ascii control character.
  '************************************************************************
  Public Function ChangeControlCodes(ByVal Txt As String) As String
    Dim y As Integer
    ' Matches a literal backslash, the letter c, and then digits or hyphens.
    Dim ex As String = "\\c[0-9-]+"
    Dim s As String = ""
    Dim ctrlCode As String = Txt
    Dim reg As Regex = New Regex(ex, RegexOptions.IgnoreCase)
    Dim match As Match

    For Each match In reg.Matches(Txt)
      ' Drops the leading "\c" and converts the remaining digits to a character code. For example,
      ' "\c13" becomes Chr(13), a carriage return.
      y = CInt(match.Value.Substring(2))
      s = Chr(y)
      ' Prefixing a backslash escapes the match's own backslash, so the regex replaces the literal
      ' code text. Every occurrence is replaced at once, so a repeated match later in the loop
      ' finds nothing left to change.
      ctrlCode = Regex.Replace(ctrlCode, "\" & match.Value, s)
    Next match

    Return ctrlCode
  End Function


  '************************************************************************
  '*  InsertChars
  '*  This function takes a chunk of HTML-code (ms) and inserts carriage 
  '*  returns at linebreaks as determined by the printer for the specific
  '*  report.  The returned string from this function is then sent to the
  '*  printer control and forced out.
  '************************************************************************
  Public Function InsertChars(ByVal ms As MemoryStream, ByVal lineLength As Integer, ByVal addChars As String) As MemoryStream
    ' A stream shorter than one line is returned unchanged as the same instance.
    If ms.Length < lineLength Then Return ms
    ' The 2.5% is only the starting capacity; the MemoryStream grows if the inserted characters
    ' need more room.
    Dim txtOutput As New MemoryStream(CType((CType(ms.Length, Double) * 1.025), Int32)) ' add 2.5%
    Dim ascii As New ASCIIEncoding
    ' The separator text is run through ChangeControlCodes, so a separator written as "\c13\c10"
    ' is inserted as a CR LF pair.
    Dim buffer As Byte() = ascii.GetBytes(ChangeControlCodes(addChars))
    Dim byteString As Byte() = ascii.GetBytes(Space(lineLength))

    ' Reads from the input's current position in lineLength chunks and writes the separator before
    ' each chunk except the first. For example, 25 bytes with lineLength 10 and a two-byte
    ' separator produce chunks of 10, 10 and 5 with two separators between them, 29 bytes in all.
    While ms.Position < ms.Length
      Dim bytesRead As Integer = ms.Read(byteString, 0, lineLength)
      If txtOutput.Length > 0 Then
        txtOutput.Write(buffer, 0, buffer.Length)
      End If
      txtOutput.Write(byteString, 0, bytesRead)
    End While

    ' The returned stream's position is left at its end after the writes, so a reader must seek
    ' back to zero first.
    Return txtOutput
  End Function

#End Region
  Public Function FixDiag(ByVal dxCode As String) As String
    Dim newDiag As String = ""
    If String.IsNullOrEmpty(dxCode) Then
      Return newDiag
    Else
      ' Codes of three characters or fewer are returned as they are.
      If dxCode.Length <= 3 Then
        newDiag = dxCode
        Return newDiag
      Else

        ' A dot is inserted only when none is present. It goes after the fourth character for
        ' codes starting with E and after the third otherwise, so "25000" becomes "250.00" and
        ' "E8490" becomes "E849.0".
        If dxCode.Contains(".") = False Then
          If dxCode.ToUpper().StartsWith("E") Then
            newDiag = dxCode.Substring(0, 4) & "." & dxCode.Substring(4)
          Else
            newDiag = dxCode.Substring(0, 3) & "." & dxCode.Substring(3)
          End If
        Else
          newDiag = dxCode
        End If
        Return newDiag
      End If
    End If
  End Function
  ''' <summary>
  ''' Uses the same dot insertion as FixDiag. Unlike FixDiag, it returns "" for non-empty codes of
  ''' three characters or fewer, and returns the input itself when the input is null or empty.
  ''' </summary>
  Public Function FixDiag_New(ByVal dxCode As String) As String
    Dim newDiag As String = ""
    If String.IsNullOrEmpty(dxCode) = False Then
      If dxCode.Length > 3 Then
        If dxCode.Contains(".") = False Then
          If dxCode.ToUpper().StartsWith("E") Then
            newDiag = dxCode.Substring(0, 4) & "." & dxCode.Substring(4)
          Else
            newDiag = dxCode.Substring(0, 3) & "." & dxCode.Substring(3)
          End If
        Else
          newDiag = dxCode
        End If
      End If
    Else
      newDiag = dxCode
    End If
    Return newDiag
  End Function

#Region "Update check"
  'check for updates when you open cm
  Public Function UpdateNeeded() As Boolean
    Dim lastCheck As DateTime = CMRegistry.Instance.LastUpdateCheck
    ' Returns True once more than 30 days have passed since the stored last-check date. Otherwise
    ' the function ends without a Return, which yields VB's default of False.
    If lastCheck.AddDays(30).Date < Date.Today Then
      Return True
    End If
  End Function

  Public Function GetUpdate() As Boolean
    Dim updateProcessStarted As Boolean = True
    Try
      Dim editsProcess As New Process()
      editsProcess.StartInfo.FileName = ValidateCommandLine(My.Application.Info.DirectoryPath & "\cmAutoUpdate.exe")
      editsProcess.StartInfo.WindowStyle = ProcessWindowStyle.Normal
      ' Process.Start only launches the updater; it does not wait for it. Any failure to start is
      ' reported as False.
      updateProcessStarted = editsProcess.Start()
    Catch ex As Exception
      Return False
    End Try
    Return updateProcessStarted
  End Function

#End Region

#Region "EDITS Update Check and Execution"

  Public Function EditUpdateNeeded() As Boolean
    Dim dbDate As Date = New Date
    Using cmd As AdsCommand = db.CMDBListConnection.CreateCommand()
      With cmd
        .CommandType = CommandType.Text
        .CommandText = "SELECT EditDBUpdateDate FROM CMInit_pm"

        Using reader As SafeDataReader = New SafeDataReader(.ExecuteReader())
          ' If the table has no row, dbDate stays at Date.MinValue, so the 30-day test below
          ' returns True.
          If (reader.Read) Then
            dbDate = reader.GetDateTime(0)
          End If
          reader.Close()
        End Using
      End With
    End Using
    Dim lastCheck As DateTime = dbDate
    If lastCheck.AddDays(30).Date < Date.Today Then
      Return True
    Else
      Return False
    End If
  End Function

  'keep this for 30 days
  Public Function EditUpdateDate() As Date
    ' Starts from a fixed fallback date, returned when the table has no row. GetEditUpdate checks
    ' for this same literal to tell that no update date was recorded.
    Dim dbDate As Date = #7/1/2008#
    Using cmd As AdsCommand = db.CMDBListConnection.CreateCommand()
      With cmd
        .CommandType = CommandType.Text
        .CommandText = "SELECT EditDBUpdateDate FROM CMInit_pm"

        Using reader As SafeDataReader = New SafeDataReader(.ExecuteReader())
          If (reader.Read) Then
            dbDate = reader.GetDateTime(0)
          End If
          reader.Close()
        End Using
      End With
    End Using
    Return dbDate
  End Function

  Public Function GetEditUpdate() As Boolean
    Dim result As Boolean = False
    ' When an install is already pending, the function returns True at once, without extracting
    ' files or starting the program.
    If EditInstallNeeded() Then
      Return True
    End If
    ' The update archive is extracted, overwriting, only when the recorded update date differs
    ' from the fallback literal. The target folder is where InstallEditUpdate later looks for its
    ' ReadMe.
    If db.EditDBUpdateDate.Date <> #7/1/2008# Then
      sysBusy.Message1 = My.Resources.AMAEditUpdate
      sysBusy.Show()
      Dim NewFolder As New Xceed.FileSystem.DiskFolder(CMRegistry.Instance.RootDataPath & "\AMAEditUpdates")
      Dim z As New Xceed.Zip.ZipArchive(New Xceed.FileSystem.DiskFile(My.Application.Info.DirectoryPath & "\cmEditUpdate.zip"))
      z.CopyFilesTo(NewFolder, True, True)
      sysBusy.Hide()
    End If

    result = True

    ' The program is launched even when no extraction took place.
    Dim editsProcess As New Process()
    editsProcess.StartInfo.FileName = My.Application.Info.DirectoryPath & "\cm-ds.exe"
    editsProcess.StartInfo.WindowStyle = ProcessWindowStyle.Normal
    Try
      result = editsProcess.Start()
    Catch ex As Exception
      Return False
    End Try
    Return result
  End Function

  Public Sub SetLastEditCheck()
    Using cmd As AdsCommand = db.CMDBListConnection.CreateCommand()
      With cmd
        .CommandType = CommandType.Text
        ' Copies the update date into EditDBDate on every row of the table. This is the same pair
        ' of dates that EditInstallNeeded compares through properties with these names.
        .CommandText = "UPDATE CMInit_pm SET EditDBDate = EditDBUpdateDate"

        .ExecuteNonQuery()
      End With
    End Using
  End Sub
  'check through license
  Public Function GetNumberOfEdits() As Integer
    Return mylicense.Subscription.NumberOfAMAEdits
  End Function

  Public Function EditInstallNeeded() As Boolean
    ' Only the date part of EditDBDate is used, but EditDBUpdateDate is compared with its full
    ' value.
    If db.EditDBDate.Date < db.EditDBUpdateDate Then
      Return True
    Else
      Return False
    End If
  End Function


  Public Function InstallEditUpdate() As Boolean
    ' The ReadMe must exist in the extraction folder. OpenText throws otherwise, and nothing in
    ' this function catches it.
    Dim text As StreamReader = File.OpenText(CMRegistry.Instance.RootDataPath & "\AMAEditUpdates\ReadMe.txt")
    Dim line2 As String = text.ReadToEnd()
    text.Close()
    Dim title As String = String.Format("Are you sure you want to update the AMA Edit database patch to:" & vbCrLf & vbCrLf & "{0}" & vbCrLf & vbCrLf & _
      "Advanced coders may already have a copy of the new patch." & vbCrLf & vbCrLf & _
      "Click Yes to continue, otherwise click No", _
      line2)

    ' The dialog defaults to No. Because AndAlso is used, NoOtherUsers is checked only after the
    ' user answers Yes.
    If XtraMessageBox.Show(title, "Edit Update Installation", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.Yes AndAlso _
      db.NoOtherUsers(db.MCDConnection) Then

      ' The MCD connection is closed before the installer starts.
      db.CloseMCD()

      Try
        Process.Start(ValidateCommandLine(CMRegistry.Instance.ProgramFolder & "\cmEditUpdate.exe"), "-updateWithNoBackup " & _
              ValidateCommandLine(CMRegistry.Instance.RootDataPath))
      Catch ex As Exception
        XtraMessageBox.Show("Edit Install Error: " & ex.ToString())
        Return False
      End Try
      ' True means only that the installer process started; the function does not wait for it to
      ' finish.
      Return True
    End If
    Return False
  End Function
#End Region

#Region "create csv file"

  Public Sub GenerateIGuideCSV()
    ' The file name is relative, so the file lands in the current working directory. Any existing
    ' file there is overwritten.
    Using sw As StreamWriter = New StreamWriter("CMChargeMasterData.csv")
    Dim row As String = ""
    Using cmd As AdsCommand = db.CMDBListConnection.CreateCommand()
      With cmd
        .CommandType = CommandType.Text
        .CommandText = "SELECT code, description, udf2, price FROM dbas.cmcodes_pm"

        Using reader As SafeDataReader = New SafeDataReader(.ExecuteReader())

          While reader.Read
            ' Each of the four fields is wrapped in double quotes, and each database row produces
            ' one line.
            row = String.Format("""{0}"",""{1}"",""{2}"",""{3}""", reader("code"), reader("description"), reader("udf2"), reader("price"))
            sw.WriteLine(row)
          End While
          reader.Close()
          sw.Close()
        End Using
      End With
    End Using
    End Using
  End Sub
#End Region

#Region "Restore Database From Zip"

  Public Function RestoreDatabase(ByVal zipFrom As String, ByVal zipTo As String, ByVal rdpDir As String) As Boolean
    ' The archive name is appended here, so callers pass only its folder.
    zipFrom += "\bzactive.zip"
    RestoreDatabase = False
    Try
      sysBusy.Message1 = My.Resources.UnzipMessage1
      sysBusy.Message2 = My.Resources.UnzipMessage2
      sysBusy.Message3 = My.Resources.UnzipMessage3
      sysBusy.Show()


      ' The existence check comes before the recursive delete below, so a missing archive leaves
      ' the current data directory in place.
      If Not File.Exists(zipFrom) Then
        Throw New Exception(My.Resources.ZipFromMissing)
      End If
      Dim d As New DirectoryInfo(rdpDir)
      d.Delete(True)
      ' Extraction into zipTo happens only after rdpDir has been removed.
      UnzipArchive(zipFrom, zipTo, "")
      RestoreDatabase = True
    Catch ex As Exception
      sysBusy.Hide()
      RestoreDatabase = False
      XtraMessageBox.Show(ex.Message, _
                          My.Resources.RestoreError, _
                          MessageBoxButtons.OK, _
                          MessageBoxIcon.Error)
    Finally
      sysBusy.Hide()
    End Try
  End Function


#End Region

#Region "Backup Database as Zip"

  Public Function BackupDatabase(ByVal dirToZip As String, ByVal backupDataPath As String) As Boolean

    Dim backupSuccessful As Boolean = False
    Dim msgStr As String = ""
    ' An empty source folder returns False without showing any message.
    If dirToZip = "" Then
      backupSuccessful = False
      Return backupSuccessful
    End If

    ' Only the bzactive subfolder is zipped, into backupDataPath\bzactive.zip, the same name
    ' RestoreDatabase expects.
    dirToZip += "\bzactive"
    msgStr = "The selected patient is not associated with an active data path. "
    msgStr += "The patient has either been purged from the system, "
    msgStr += "or was imported from an external database."
    Try
      If backupDataPath = "" Then
        XtraMessageBox.Show(msgStr, "Backup Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        backupSuccessful = False
        Return backupSuccessful
      End If

    Catch ex As Exception
      XtraMessageBox.Show(msgStr, "Backup Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
      backupSuccessful = False
      Return backupSuccessful
    End Try

    Try
      Dim targetZipFile As String = backupDataPath & "\bzactive.zip"

      sysBusy.Message1 = "Backing up the database..."
      sysBusy.Message2 = "This may take several minutes."
      sysBusy.Message3 = "Please do not cancel until complete."
      sysBusy.Show()

      Xceed.Zip.QuickZip.Zip(targetZipFile, True, True, True, dirToZip)

      'If the code above ran, we have a successful backup
      backupSuccessful = True
    Catch ex As Exception
      backupSuccessful = False
      XtraMessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)

    Finally
      ' The busy window is hidden in the Finally block, so it closes whether the zip succeeds or
      ' throws.
      sysBusy.Hide()

    End Try

    Return backupSuccessful

  End Function

#End Region

  ''' <summary>
  ''' Appends one column description to a schema-style table. The table must already have
  ''' ColumnName, DataType and ColumnSize columns, or the row indexers throw.
  ''' </summary>
  Public Sub AddSchemaRow(ByVal myTable As DataTable, ByVal colName As String, ByVal colType As Type, ByVal colSize As Integer)
    Dim row As DataRow = myTable.NewRow()
    row("ColumnName") = colName
    row("DataType") = colType
    row("ColumnSize") = colSize
    myTable.Rows.Add(row)
  End Sub

End Module
