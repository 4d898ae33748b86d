' Archives report files from the active report folder and supplies small helpers: resource
' extraction, event-log writing, random numbers, practice lookup by interchange number, help-file
' naming and command-line filtering. The archiving routine reads the shared practice object for
' folder paths, per-type archive options and the LastAutoArchive timestamp. It hands each chosen
' file to SaveReport before deleting it, and writes the timestamp back through Options.Save once
' anything was archived. The string overload of PracticeIDForInterchange parses its text and
' delegates to the integer overload, which queries the database list connection. The remaining
' helpers stand alone and only read shared practice and registry state.
Imports System.IO
Imports System.Reflection

Partial Public Module Utilities
#Region "Archiving"
    ''' <summary>
    ''' The forced path returns True in every case; otherwise the result is True only when at least
    ''' one posted report was saved to archives and deleted. Paths join ActiveReportFolder and
    ''' FileName with no separator added, so the folder value must already end with one.
    ''' </summary>
    Function MoveFilesIfNecessary(ByVal files As List(Of ReportDescriptor), Optional ByVal forceMove As Boolean = False) As Boolean
        ' The forced path ignores Posted, the per-type options and the delay, and archives every
        ' listed file that exists on disk.
        If forceMove = True Then
            For Each report As ReportDescriptor In files
                If File.Exists(String.Format("{0}{1}", practice.ActiveReportFolder, report.FileName)) Then
                    SaveReport(String.Format("{0}{1}", practice.ActiveReportFolder, report.FileName), "Saving Report For Archiving")
                    File.Delete(String.Format("{0}{1}", practice.ActiveReportFolder, report.FileName))
                End If
            Next
            Return True
        Else
            ' Only the save-and-delete branch sets this, and it decides both the return value and
            ' whether LastAutoArchive is reset after the loop.
            Dim bAtLeastOneArchived As Boolean = False
            For Each report As ReportDescriptor In files
                ' Reports that are not posted are left in place untouched.
                If (report.Posted) Then
                    ' The empty Catch swallows any exception for one report, so the loop carries
                    ' on with the next report.
                    Try
                        Dim canMoveFiles As Boolean = False
                        Dim needsArchive As Boolean = False
                        ' Each known type name asks IsArchiveReportReady with the same string, and
                        ' these comparisons are case-sensitive, so a FileType of "eob" falls
                        ' through to the Else and is not archived.
                        If report.FileType = "EOB" Then
                            If practice.Options.IsArchiveReportReady("EOB") = True Then
                                needsArchive = True
                            End If
                        ElseIf report.FileType = "Statement" Then
                            If practice.Options.IsArchiveReportReady("Statement") = True Then
                                needsArchive = True
                            End If
                        ElseIf report.FileType = "Bill" Then
                            If practice.Options.IsArchiveReportReady("Bill") = True Then
                                needsArchive = True
                            End If
                        ElseIf report.FileType = "Claim" Then
                            If practice.Options.IsArchiveReportReady("Claim") = True Then
                                needsArchive = True
                            End If
                        ElseIf report.FileType = "ReprintEOB" Then
                            If practice.Options.IsArchiveReportReady("ReprintEOB") = True Then
                                needsArchive = True
                            End If
                        ElseIf report.FileType = "Facesheet" Then
                            If practice.Options.IsArchiveReportReady("Facesheet") = True Then
                                needsArchive = True
                            End If
                        ElseIf report.FileType = "Referral" Then
                            If practice.Options.IsArchiveReportReady("Referral") = True Then
                                needsArchive = True
                            End If
                        ElseIf report.FileType = "Document" Then
                            If practice.Options.IsArchiveReportReady("Document") = True Then
                                needsArchive = True
                            End If
                        ElseIf report.FileType = "SuperBill" Then
                            If practice.Options.IsArchiveReportReady("SuperBill") = True Then
                                needsArchive = True
                            End If
                        ElseIf report.FileType = "InsuranceCard" Then
                            If practice.Options.IsArchiveReportReady("InsuranceCard") = True Then
                                needsArchive = True
                            End If
                        ElseIf report.FileType = "LeftHippaFormReport" Then
                            If practice.Options.IsArchiveReportReady("LeftHippaFormReport") = True Then
                                needsArchive = True
                            End If
                        ElseIf report.FileType = "RightHippaFormReport" Then
                            If practice.Options.IsArchiveReportReady("RightHippaFormReport") = True Then
                                needsArchive = True
                            End If
                        ElseIf report.FileType = "LargePaymentPlanReport1" Then
                            If practice.Options.IsArchiveReportReady("LargePaymentPlanReport1") = True Then
                                needsArchive = True
                            End If
                        ElseIf report.FileType = "LargePaymentPlanReport2" Then
                            If practice.Options.IsArchiveReportReady("LargePaymentPlanReport2") = True Then
                                needsArchive = True
                            End If
                        ElseIf report.FileType = "UBReport" Then
                            If practice.Options.IsArchiveReportReady("UBReport") = True Then
                                needsArchive = True
                            End If
                        ElseIf report.FileType = "WorkersCompReport" Then
                            If practice.Options.IsArchiveReportReady("WorkersCompReport") = True Then
                                needsArchive = True
                            End If
                        ElseIf report.FileType.ToUpper() = "NEO_ATTACHMENT" Then
                            If practice.Options.IsArchiveReportReady(GlobalArchiveOptions.NEO_ATTACHMENT_ARCHIVE_OPTION) = True Then
                                needsArchive = True
                            End If
                        Else
                            needsArchive = False
                        End If
                        If needsArchive = True Then
                            ' The delay counts from the single LastAutoArchive time shared by all
                            ' types, not from when this report was posted. Example: twoHours with
                            ' LastAutoArchive at 09:00 gives False at 10:30 and True from 11:00
                            ' on. An enum value with no Case leaves canMoveFiles False.
                            Select Case practice.Options.AutoArchiveAfterAsEnum(report.FileType)
                                Case AutoArchiveAfter.never
                                    canMoveFiles = False
                                Case AutoArchiveAfter.Immediately
                                    canMoveFiles = True
                                Case AutoArchiveAfter.oneHour
                                    If Date.Now >= practice.Options.LastAutoArchive.AddHours(1) Then canMoveFiles = True
                                Case AutoArchiveAfter.twoHours
                                    If Date.Now >= practice.Options.LastAutoArchive.AddHours(2) Then canMoveFiles = True
                                Case AutoArchiveAfter.threeHours
                                    If Date.Now >= practice.Options.LastAutoArchive.AddHours(3) Then canMoveFiles = True
                                Case AutoArchiveAfter.fourHours
                                    If Date.Now >= practice.Options.LastAutoArchive.AddHours(4) Then canMoveFiles = True
                                Case AutoArchiveAfter.fiveHours
                                    If Date.Now >= practice.Options.LastAutoArchive.AddHours(5) Then canMoveFiles = True
                                Case AutoArchiveAfter.sixHours
                                    If Date.Now >= practice.Options.LastAutoArchive.AddHours(6) Then canMoveFiles = True
                                Case AutoArchiveAfter.sevenHours
                                    If Date.Now >= practice.Options.LastAutoArchive.AddHours(7) Then canMoveFiles = True
                                Case AutoArchiveAfter.eightHours
                                    If Date.Now >= practice.Options.LastAutoArchive.AddHours(8) Then canMoveFiles = True
                                Case AutoArchiveAfter.nineHours
                                    If Date.Now >= practice.Options.LastAutoArchive.AddHours(9) Then canMoveFiles = True
                                Case AutoArchiveAfter.tenHours
                                    If Date.Now >= practice.Options.LastAutoArchive.AddHours(10) Then canMoveFiles = True
                                Case AutoArchiveAfter.elevenHours
                                    If Date.Now >= practice.Options.LastAutoArchive.AddHours(11) Then canMoveFiles = True
                                Case AutoArchiveAfter.twelveHours
                                    If Date.Now >= practice.Options.LastAutoArchive.AddHours(12) Then canMoveFiles = True
                                Case AutoArchiveAfter.fifteenHours
                                    If Date.Now >= practice.Options.LastAutoArchive.AddHours(15) Then canMoveFiles = True
                                Case AutoArchiveAfter.twentyFourHours
                                    If Date.Now >= practice.Options.LastAutoArchive.AddDays(1) Then canMoveFiles = True
                                Case AutoArchiveAfter.fiveDays
                                    If Date.Now >= practice.Options.LastAutoArchive.AddDays(5) Then canMoveFiles = True
                                Case AutoArchiveAfter.sevenDays
                                    If Date.Now >= practice.Options.LastAutoArchive.AddDays(7) Then canMoveFiles = True
                                Case AutoArchiveAfter.tenDays
                                    If Date.Now >= practice.Options.LastAutoArchive.AddDays(10) Then canMoveFiles = True
                                Case AutoArchiveAfter.fifteenDays
                                    If Date.Now >= practice.Options.LastAutoArchive.AddDays(15) Then canMoveFiles = True
                                Case AutoArchiveAfter.thirtyDays
                                    If Date.Now >= practice.Options.LastAutoArchive.AddDays(30) Then canMoveFiles = True
                                Case AutoArchiveAfter.sixtyDays
                                    If Date.Now >= practice.Options.LastAutoArchive.AddDays(60) Then canMoveFiles = True
                                Case AutoArchiveAfter.ninetyDays
                                    If Date.Now >= practice.Options.LastAutoArchive.AddDays(90) Then canMoveFiles = True
                                Case AutoArchiveAfter.oneEightyDays
                                    If Date.Now >= practice.Options.LastAutoArchive.AddDays(180) Then canMoveFiles = True
                            End Select
                        End If
                        ' canMoveFiles can only be True when needsArchive is True, because the
                        ' Select above runs only inside that If.
                        If canMoveFiles = True Then
                            If needsArchive = True Then ' Make sure that a report should get stored in archives folder.
                                ' AutoArchive Report.
                                If System.IO.File.Exists(String.Format("{0}{1}", practice.ActiveReportFolder, report.FileName)) Then
                                    SaveReport(String.Format("{0}{1}", practice.ActiveReportFolder, report.FileName), "Saving Posted Files To Archives")
                                    File.Delete(String.Format("{0}{1}", practice.ActiveReportFolder, report.FileName))
                                    bAtLeastOneArchived = True
                                    Continue For
                                Else
                                    Continue For
                                End If
                            End If
                        Else
                            'Just move files to archive folder.
                        End If

                        ' Posted reports reach this point when their type is not archivable or
                        ' their delay has not passed. Unless the common report folder is in use,
                        ' they move into the Archives subfolder of CMDataPath. File.Move throws if
                        ' a file of that name is already there, and the Catch absorbs it.
                        If practice.Options.UseCommonReportFolder = False Then
                            System.IO.File.Move(String.Format("{0}{1}", practice.ActiveReportFolder, report.FileName), _
                            String.Format("{0}{1}", String.Concat(practice.CMDataPath, "\Archives\"), report.FileName))
                        End If
                    Catch ex As Exception
                    End Try
                End If
            Next
            ' Resetting the shared timestamp restarts the delay window for every type, so later
            ' calls wait the full period again before archiving.
            If bAtLeastOneArchived Then
                practice.Options.LastAutoArchive = DateTime.Now
                practice.Options.Save()
            End If
            Return bAtLeastOneArchived
        End If
    End Function
#End Region
#Region "Misc"
    ''' <summary>
    ''' Copies an embedded manifest resource into a new or truncated file and returns True, with no
    ''' path that returns False. The resource name must match the manifest name of the executing
    ''' assembly exactly.
    ''' </summary>
    Function ExtractResourceToDisk(ByVal ResourceName As String, ByVal FileToExtractTo As String) As Boolean

        Dim ResourceStream As Stream = Assembly.GetExecutingAssembly.GetManifestResourceStream(ResourceName)
        Dim FileToExtract As New FileStream(FileToExtractTo, FileMode.Create)
        Dim ByteBuffer() As Byte

        ' ReDim takes an upper bound, so the array holds Length + 1 bytes; a 10-byte resource
        ' gives an 11-element array.
        ReDim ByteBuffer(CInt(ResourceStream.Length)) 'Resize byte array to hold incoming bytes

        ResourceStream.Read(ByteBuffer, 0, CInt(ResourceStream.Length))

        ' Writing ByteBuffer.Length - 1 bytes therefore writes exactly the resource length, 10 in
        ' the example, and leaves out the spare element.
        FileToExtract.Write(ByteBuffer, 0, ByteBuffer.Length - 1)
        FileToExtract.Flush()
        FileToExtract.Close()

        FileToExtract = Nothing
        Return True

    End Function

    ' WriteLog(ByVal message As String) As Boolean
    Function WriteLog(ByVal message As String) As Boolean
        ' Returns True when logging is switched off or the entry was written, and False only if
        ' writing threw.
        Try
            ' The entry is skipped only when practice and its Options both exist and WriteLogFile
            ' is not True. If either object is Nothing, the entry is still written.
            If Not practice Is Nothing AndAlso Not practice.Options Is Nothing AndAlso Not practice.Options.WriteLogFile = True Then
                Return True
            End If
            ' The event source is the friendly name of the current app domain, and the message is
            ' prefixed with a line break.
            EventLog.WriteEntry(AppDomain.CurrentDomain.FriendlyName, Environment.NewLine & message, EventLogEntryType.Information)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    'RandomNumber(ByVal MaxNumber As Integer, Optional ByVal MinNumber As Integer = 0) As Integer
    Function RandomNumber(ByVal MaxNumber As Integer, Optional ByVal MinNumber As Integer = 0) As Integer
        ' The seed is the millisecond part of the current time, a value from 0 to 999.
        Dim rndNumber As New Random(DateTime.Now.Millisecond)
        Dim iTemp As Integer
        ' Arguments given in the wrong order are swapped: RandomNumber(2, 8) makes MinNumber 2 and
        ' MaxNumber 8 before the call.
        If MinNumber > MaxNumber Then
            iTemp = MinNumber
            MinNumber = MaxNumber
            MaxNumber = iTemp
        End If
        ' Random.Next excludes its upper bound, so RandomNumber(10) yields 0 to 9 and
        ' RandomNumber(2, 8) yields 2 to 7.
        Return rndNumber.Next(MinNumber, MaxNumber)
    End Function

    ''' <summary>
    ''' Returns Guid.Empty for text that is not numeric or does not fit an Integer; otherwise it
    ''' returns the result of the integer overload.
    ''' </summary>
    Function PracticeIDForInterchange(ByVal interchangeString As String) As Guid
        ' IsNumeric accepts text that CInt cannot turn into an Integer, such as "3000000000",
        ' which overflows and is caught below. Text like "2.5" passes, and CInt rounds it to the
        ' even value 2.
        If Not IsNumeric(interchangeString) Then
            Return Guid.Empty
        End If
        Dim interchange As Integer = 0
        Try
            interchange = CInt(interchangeString)
        Catch ex As Exception
            Return Guid.Empty
        End Try
        Return PracticeIDForInterchange(interchange)
    End Function

    ''' <summary>
    ''' Looks up the practice row in tPM0 by its Interchange column and returns its Id, or
    ''' Guid.Empty when no row matches. If several rows share the number, only the first one read is
    ''' used.
    ''' </summary>
    Function PracticeIDForInterchange(ByVal interchange As Integer) As Guid
        Dim gPracticeID As Guid = Guid.Empty
        Using _cmd As Advantage.Data.Provider.AdsCommand = db.CMDBListConnection.CreateCommand()
            _cmd.CommandType = CommandType.Text
            _cmd.CommandText = "SELECT * FROM tPM0 WHERE Interchange = @pInterchange"
            ' The value is passed as a command parameter rather than spliced into the SQL text.
            _cmd.Parameters.Add("@pInterchange", interchange)
            ' The reader is wrapped and closed by its own Using before the command is disposed.
            Using _sdr As New Csla.Data.SafeDataReader(_cmd.ExecuteReader)
                If _sdr.Read() Then
                    gPracticeID = _sdr.GetGuidString("Id")
                End If
            End Using
            _cmd.Dispose()
        End Using
        Return gPracticeID
    End Function

    'Created For Prod ID: 75
    Public Function GetHelpFileName() As String
        Dim strHelpFileName As String
        ' Builds the help file name from the last character of PMSName, upper-cased, so a name
        ' ending in "x" gives CS6CentricityXHelp.chm. An empty or missing name yields an empty
        ' string.
        Dim sPMSName As String = CMRegistry.Instance.PMSName
        strHelpFileName = ""
        If Not String.IsNullOrEmpty(sPMSName) Then
            ' Substring from Length - 1 returns just the final character, so a one-character name
            ' also works.
            Dim sTmpString As String = sPMSName.Substring((sPMSName.Length - 1))

            strHelpFileName = String.Format("CS6Centricity{0}Help.chm", sTmpString.ToUpper)
        Else
            Return String.Empty
        End If

        Return strHelpFileName
    End Function

    'Created For Prod ID: 75
    Public Function ValidateCommandLine(ByVal sCmd As String) As String
        Dim strRetVal As String = ""
        ' Returns an empty string when the argument is null or empty, or when it contains aMODE,
        ' aPMSCODE or aSource anywhere. The match is case-sensitive, so "aMode" is returned
        ' unchanged, as is any other text.
        If Not String.IsNullOrEmpty(sCmd) Then
            If sCmd.Contains("aMODE") = True Then
                strRetVal = ""
                Return strRetVal
            ElseIf sCmd.Contains("aPMSCODE") = True Then
                strRetVal = ""
                Return strRetVal
            ElseIf sCmd.Contains("aSource") = True Then
                strRetVal = ""
                Return strRetVal

            Else
                strRetVal = sCmd
            End If
        End If
        Return strRetVal
    End Function


#End Region
End Module
