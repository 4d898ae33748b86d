' Runs one eligibility check for the host program. It finds the patient's payer, builds a
' one-claim MapDataSet with a Payer table and an EligibilityLog table, and asks the user to
' confirm unless the call is unattended. It then builds and sends an X12 270 interchange through
' LYEligibilityViewer, polls the report folder for response files and opens each one by its file
' type. GetEVPayer must run before the dataset is built, because it fills the mChart, mCase and
' mProvider fields that BuildEligibilityDataset reads. Each return path of RunRequest hides the
' busy form and sets Declares.practice.UseImmediateFolder back to False.
Imports PMS
Imports CMLibrary
Imports CMANSI
Imports System.IO
Imports CMLibrary.Utilities
Imports System.Runtime.InteropServices

''' <summary>
''' Keeps per-request payer context in instance fields; these fields are only overwritten on success
''' paths, so a reused instance keeps values from its last successful request.
''' </summary>
Public Class EVHandler                                           'must implement PMS.IEVHandler interface
    Implements IEVHandler

    ''' <summary>
    ''' Failure text from dataset building or cancellation, which RunRequest hands back to its
    ''' caller.
    ''' </summary>
    Private mErrMessage As String = ""
    ''' <summary>
    ''' Chart, case and provider are filled by GetEVPayer from the appointment or from the guarantor
    ''' row.
    ''' </summary>
    Private mChart As String = ""
    Private mCase As Integer = 0
    ''' <summary>
    ''' Set by BuildEligibilityDataset from GetEVPayer's result and written to the Payer row and the
    ''' claim.
    ''' </summary>
    Private mInsurance As String = ""
    Private mProvider As String = ""

    ''' <summary>
    ''' Show-window value placed in ShellExecuteInfo.Show for the ShellExecuteEx fallback in
    ''' OpenReport.
    ''' </summary>
    Public Const SW_NORMAL As UInteger = 1

    ''' <summary>
    ''' ShellExecuteInfo is passed ByRef and read natively, so its Size field must be set from
    ''' Marshal.SizeOf before the call; SetLastError keeps the Win32 error readable after a False
    ''' return.
    ''' </summary>
    <DllImport("shell32.dll", EntryPoint:="ShellExecuteEx", SetLastError:=True)>
    Public Shared Function ShellExecuteEx(ByRef lpExecInfo As ShellExecuteInfo) As Boolean
    End Function

#Region " Router Interface to HISData "
    ''' <summary>
    ''' Returns "Request Completed", a cancellation or failure text, or the send error. Dataset
    ''' build, confirmation, 270 build, send, response polling and report opening run strictly in
    ''' that order, and each step stops the request early if it fails.
    ''' </summary>
    Public Function RunRequest(ByVal requestInfo As Object, ByVal quiet As Boolean) As String Implements IEVHandler.RunRequest
        Declares.practice.UseImmediateFolder = True
        ' CType throws if requestInfo is not an EVRequest; the request is also stored globally so
        ' other code can reach it.
        Dim req As CMLibrary.EVRequest = CType(requestInfo, CMLibrary.EVRequest)
        Declares.practice.ActiveRequest = req
        ' This global mode flag is later read by PostError, OpenReport and the report viewers to
        ' decide between posting silently and showing UI.
        Declares.unattended = quiet

        Declares.sysBusy.Caption = "Eligibility Request"
        Declares.sysBusy.Message1 = "Processing Eligibility Request..."
        Declares.sysBusy.Message2 = ""
        Declares.sysBusy.Message3 = ""
        Declares.sysBusy.Show()

        Dim ds As CMLibrary.MapDataSet = BuildEligibilityDataset(req)
        If ds Is Nothing Then
            ' PostError records the failure only when unattended; interactive callers just get
            ' mErrMessage back.
            PostError(Declares.unattended, req, mErrMessage)
            Declares.sysBusy.Hide()
            Declares.practice.UseImmediateFolder = False
            Return mErrMessage
        End If
        If Not Declares.unattended Then
            If Not ConfirmtoSendEligibility(ds) Then
                mErrMessage = "Eligibility Request cancelled."
                ds.Dispose()
                Declares.sysBusy.Hide()
                Declares.practice.UseImmediateFolder = False
                Return mErrMessage
            End If
        End If
        ' The table is renamed only after confirmation, because ConfirmtoSendEligibility still
        ' looks the table up as "Payer".
        ds.Tables("Payer").TableName = "Claim"
        Dim tbl As CMLibrary.MapDataTable = CType(ds.Tables("Claim"), CMLibrary.MapDataTable)


        ds.RowIndex("Claim") = 0
        ' The first column of the first claim row serves as the batch key; it is passed to
        ' OpenReport as the receiver and to Post271 when sending fails.
        Dim batch As String = ds.Tables("Claim").Rows(0)(0).ToString
        db.PMSDataRunner = New LORVOMEX.ClaimEligibilityRunner
        db.AnsiRunner = New ImpGuide.EligibilityIGRunner
        ' Runners are replaced on every request, but the posting manager is created once and then
        ' reused, with this request's dataset attached.
        If db.PostingMgr Is Nothing Then
            db.PostingMgr = New LORVOMEX.Posting
        End If
        db.PostingMgr.EligibilityDataSet = ds
        Declares.sysBusy.Message1 = "Building X12 270 Transaction Set..."
        ' BuildXchg returns Nothing when the 270 cannot be built, which leads to the early return
        ' below.
        Dim ax As ImpGuide.AnsiXchg = CType(db.AnsiRunner.BuildXchg(ds, Declares.unattended), ImpGuide.AnsiXchg)
        Dim szError As String = ""
        If Not ax Is Nothing Then
            Declares.sysBusy.Message2 = "Saving Export File..."
            ' The text is built before MarkErrors runs so that errors are marked against the
            ' generated segments; the busy form is hidden before the viewer form opens.
            ax.BuildText()
            ax.MarkErrors()
            Declares.sysBusy.Hide()
            Dim f As New LYEligibilityViewer(ax)
            ' An empty result from AutoSend counts as a successful send in the check below.
            szError = f.AutoSend
            f.Close()
            f.Dispose()
        Else
            ds.Dispose()
            Declares.sysBusy.Hide()
            Declares.practice.UseImmediateFolder = False
            Return "Error generating X12 270 Transaction Set..."
        End If
        If szError.Length <= 0 Then      'if no error on sending

            Dim watcher As New ReportLib.ImmediateWatcher
            Declares.practice.UseImmediateFolder = True
            Dim patterns As New FolderPatterns
            Dim fp As New FolderFilePattern
            fp.FolderName = Declares.practice.ActiveDownloadFolder
            ' The regex matches "Z3" or "GZ", any four characters, a dot and three digits, e.g.
            ' "GZ1A2B.017". It is not anchored, so it also matches inside longer names.
            fp.FilePattern = "(Z3|GZ)....\.\d{3}"
            patterns.Add(fp)
            watcher.WatchList = patterns
            watcher.AssignWork()
            ' Polling: a 2 s head start, then a check every second. iTimer passes 5 on the sixth
            ' retry, so the wait gives up about 8 s after the watcher starts. Any file at all in
            ' the report folder ends the wait.
            Threading.Thread.Sleep(2000)
            Dim Current As New ReportDescriptors
            Dim res As String() = Directory.GetFiles(Declares.practice.ActiveReportFolder)
            Dim iTimer As Integer = 0
            While res.Length < 1
                Threading.Thread.Sleep(1000)
                res = Directory.GetFiles(Declares.practice.ActiveReportFolder)
                iTimer += 1
                If iTimer > 5 Then
                    szError = "No report files came back. Please try again in a few moments."
                    Exit While
                End If
            End While
            If String.IsNullOrEmpty(szError) Then
                Dim fileList As New List(Of String)
                fileList.AddRange(res)

                ' Each file is parsed on its own; a parse exception is swallowed so that one bad
                ' file does not stop the others.
                For Each str As String In fileList
                    If Not Current.Contains(Path.GetFileName(str)) Then
                        Try
                            Dim descriptor As ReportDescriptor = ReportDescriptor.FromFile(str)
                            If descriptor IsNot Nothing Then
                                Current.Add(descriptor)
                            Else
                                ' Files that do not yield a descriptor are moved back to the
                                ' download folder rather than opened.
                                File.Move(str, String.Format("{0}\{1}", Declares.practice.ActiveDownloadFolder, Path.GetFileName(str)))
                            End If
                        Catch ex As Exception
                        End Try
                    End If
                Next

                ' Removals are collected first and applied afterwards, because removing items from
                ' Current while enumerating it would break the loop.
                Dim removeThese As New ArrayList

                For Each rpt As ReportDescriptor In Current
                    ' The path is rebuilt as folder\name and must match the GetFiles output
                    ' exactly, or the descriptor is dropped.
                    If Not fileList.Contains(String.Format("{0}\{1}", Declares.practice.ActiveReportFolder, rpt.FileName)) Then removeThese.Add(rpt)
                Next

                For Each item As Object In removeThese
                    Current.Remove(CType(item, ReportDescriptor))
                Next
                For Each rpt As ReportDescriptor In Current
                    Dim bDeletePr As Boolean = False
                    ' UseImmediateFolder was set True above, so any file whose name contains "IN."
                    ' is deleted here instead of being opened.
                    If Declares.practice.UseImmediateFolder Then
                        If rpt.FileName.Contains("IN.") Then
                            File.Delete(String.Format("{0}\{1}", Declares.practice.ActiveReportFolder, rpt.FileName))
                            bDeletePr = True
                        End If
                    End If
                    If Not bDeletePr Then OpenReport(rpt, batch)

                Next
            End If
            ' Stops the watcher, then pauses a second so its last work can finish before the
            ' dataset is disposed.
            watcher.Cancel()

            Threading.Thread.Sleep(1000)

        Else    'if error sending
            ' On a send failure the error is posted through PostError when unattended, and in
            ' every mode it is also stored as a 271 response for the batch.
            PostError(Declares.unattended, req, GetExpandedErrorMessage(szError))
            Dim erx As New ReportLib.EligibilityResponseXchg
            erx.Value = szError
            Declares.db.PostingMgr.Post271(erx, batch, "")

        End If


        ds.Dispose()
        Declares.sysBusy.Hide()
        Declares.practice.UseImmediateFolder = False
        ' An empty szError means success.
        If String.IsNullOrEmpty(szError) Then Return "Request Completed"
        Return szError
    End Function

    ''' <summary>
    ''' Posts a "no response" eligibility record with Validation "N", keyed by the request's
    ''' patient, case and insurance. It does nothing when the call is interactive.
    ''' </summary>
    Private Sub PostError(ByVal unattended As Boolean, ByVal req As CMLibrary.EVRequest, ByVal contents As String)
        Dim szError As String = ""
        If unattended Then
            Dim er As New ReportLib.EligibilityResponse
            er.PatientID = req.PatientID
            er.RequestID = CStr(req.CaseID)
            er.InsuranceID = req.InsuranceCode
            er.Validation = "N"

            szError = GetExpandedErrorMessage(contents)
            Declares.db.PostingMgr.Post271_NoResponse(er, szError)
        End If
    End Sub

    ''' <summary>
    ''' Swaps any text containing "CouldNotProcess" for the long user message; other text, including
    ''' Nothing or an empty string, is returned unchanged.
    ''' </summary>
    Private Function GetExpandedErrorMessage(ByVal contents As String) As String
        Dim result As String = contents
        If Not String.IsNullOrEmpty(contents) AndAlso contents.Contains("CouldNotProcess") Then
            result = CStr(GetMsg_CouldNotProcess())
        End If
        Return result
    End Function

    ''' <summary>
    ''' The String is returned as Object, so callers convert it back with CStr.
    ''' </summary>
    Private Function GetMsg_CouldNotProcess() As Object
        Dim result As String = ""
        Dim out As New Text.StringBuilder
        out.AppendLine("Payer cannot be contacted to process this request.")
        out.AppendLine("")
        out.AppendLine("")
        out.AppendLine("Please try again in a few minutes.")
        out.AppendLine("")
        out.AppendLine("Should you continue to encounter this message often, you may also call the")
        out.AppendLine("Customer Support team at the number below to report the problem and to receive")
        out.AppendLine("additional instructions.")
        out.AppendLine("")
        result = out.ToString
        Return result
    End Function
    ''' <summary>
    ''' Routes one response file by type. ANSI types go to AnsiInboundStream, machine types go to
    ''' MachineInboundStream, type "001" is shown as a text report, and anything else is written out
    ''' as a batch file. Each handled branch then marks the file posted, rewrites its descriptor and
    ''' deletes it when MoveFilesIfNecessary reports a move.
    ''' </summary>
    Private Sub OpenReport(ByVal rpt As CMLibrary.ReportDescriptor, ByVal receiver As String)
        If Not File.Exists(String.Format("{0}\{1}", Declares.practice.ActiveReportFolder, rpt.FileName)) Then
            DevExpress.XtraEditors.XtraMessageBox.Show("The selected report no longer exists.")
            Exit Sub
        End If
        ' API095 files are only flagged Posted in memory; nothing is viewed, written or moved.
        If rpt.FileName.Contains("API095") Then
            rpt.Posted = True
            Exit Sub
        End If
        Dim AnsiTypes As AnsiType = AnsiType.GetList
        Dim MachineTypes As MachineReportType = MachineReportType.GetList

        ' A type listed as both ANSI and machine fails this test and falls to the machine branch.
        If AnsiTypes.ContainsKey(rpt.FileType) AndAlso Not MachineTypes.ContainsKey(rpt.FileType) Then
            Dim ms As IO.MemoryStream = rpt.ContentStream()
            ' A missing content stream leaves the report unposted, so it can be handled again
            ' later.
            If ms Is Nothing Then
                Exit Sub
            End If
            Dim inboundStream As New ReportLib.AnsiInboundStream
            inboundStream.ParentDescriptor = rpt
            Dim a As Byte() = ms.ToArray
            inboundStream.Write(a, 0, a.Length)
            ' Only the ANSI viewer receives the batch key passed in as receiver.
            inboundStream.ViewReport(Declares.unattended, receiver)
            rpt.Posted = True
            ' Posting happens only after the viewer returns, so a report that throws while viewing
            ' stays unposted.
            rpt.WriteFile(Declares.practice.ActiveReportFolder, True, False)
            Dim lst As New List(Of CMLibrary.ReportDescriptor)
            lst.Add(rpt)
            If CMLibrary.Utilities.MoveFilesIfNecessary(lst, False) Then rpt.DeleteSelf(False)

        ElseIf MachineTypes.ContainsKey(rpt.FileType) Then

            Dim ms As IO.MemoryStream = rpt.ContentStream()
            If ms Is Nothing Then
                Exit Sub
            End If
            Dim inboundStream As New ReportLib.MachineInboundStream
            inboundStream.ParentDescriptor = rpt
            Dim a As Byte() = ms.ToArray
            inboundStream.Write(a, 0, a.Length)
            inboundStream.ViewReport(Declares.unattended)
            rpt.Posted = True
            rpt.WriteFile(Declares.practice.ActiveReportFolder, True, False)
            Dim lst As New List(Of CMLibrary.ReportDescriptor)
            lst.Add(rpt)
            If CMLibrary.Utilities.MoveFilesIfNecessary(lst, False) Then rpt.DeleteSelf(False)

        Else
            If rpt.FileType = "001" Then
                Dim tr As New ReportLib.TextReport
                Dim lines As New ReportLib.TextLines
                ' Page layout follows the longest line: over 85 characters switches to landscape
                ' at width 1050, and over 110 also shrinks the font to 8 pt. For example, a
                ' 100-character line gets landscape with the default font.
                Dim iLargest As Integer = 0
                Dim content() As String = rpt.ContentLines
                If content IsNot Nothing Then

                    For Each szLine As String In rpt.ContentLines
                        If szLine.Length > iLargest Then iLargest = szLine.Length
                        lines.Add(New ReportLib.TextLine(szLine))
                    Next
                    If iLargest > 85 Then
                        tr.Landscape = True
                        tr.tbText.Width = 1050
                        If iLargest > 110 Then
                            tr.tbText.Font = New Drawing.Font("Lucida Console", 8, Drawing.FontStyle.Regular, Drawing.GraphicsUnit.Point)
                        End If
                    End If
                    tr.BindingSource1.DataSource = lines
                    ' The preview is skipped when unattended, but the report is still marked
                    ' posted below.
                    If Not Declares.unattended Then tr.ShowPreview()

                    rpt.Posted = True
                    rpt.WriteFile(Declares.practice.ActiveReportFolder, True, False)

                    Dim lst As New List(Of CMLibrary.ReportDescriptor)
                    lst.Add(rpt)
                    If CMLibrary.Utilities.MoveFilesIfNecessary(lst, False) Then rpt.DeleteSelf(False)

                End If
            Else
                ' WriteFile returns the written path; an empty result means the file could not be
                ' produced.
                Dim batchPath As String = rpt.WriteFile(False, True)
                If String.IsNullOrEmpty(batchPath) Then
                    DevExpress.XtraEditors.XtraMessageBox.Show("Report cannot be processed.")
                Else
                    ' ShellExecuteEx is tried only when the message box itself throws. If the
                    ' shell call also fails, the sub exits before marking the report posted.
                    Try
                        DevExpress.XtraEditors.XtraMessageBox.Show("The report is being reviewed: " & batchPath)
                    Catch batchException As Exception
                        Dim batchExid As ShellExecuteInfo = New ShellExecuteInfo()
                        batchExid.Size = Marshal.SizeOf(batchExid)
                        batchExid.Verb = "OPEN"
                        batchExid.File = batchPath
                        batchExid.Show = SW_NORMAL
                        If Not ShellExecuteEx(batchExid) Then
                            'since it already failed, we will not try again
                            Exit Sub
                        End If
                    End Try
                    rpt.Posted = True
                    rpt.WriteFile(Declares.practice.ActiveReportFolder, True, False)
                    Dim lst As New List(Of CMLibrary.ReportDescriptor)
                    lst.Add(rpt)
                    If CMLibrary.Utilities.MoveFilesIfNecessary(lst, False) Then rpt.DeleteSelf(False)
                End If
            End If
        End If
    End Sub

    '' need the payer ID from the account?
    Private Function GetEVPayer(ByVal req As CMLibrary.EVRequest) As String
        ' Resolves the insurance code for the request and fills the chart, case and provider
        ' fields. It uses the appointment when ApptID is positive and otherwise treats PatientID
        ' as Case_AM. It returns the code on success or a message text when a lookup fails.
        If req.ApptID > 0 Then
            Dim apts As Appointments = Appointments.GetAppointments(String.Format("Select * From [Appt] Where ApptID = {0}", req.ApptID))
            ' Exactly one appointment row is required; zero or several rows end the lookup.
            If apts.Count <> 1 Then Return "No Appt Found for that Case Id"
            mChart = apts(0).ChartNumber
            mCase = apts(0).CaseNumber
            mProvider = apts(0).Provider

            ' Priority 1 uses the appointment's first carrier, 2 the guarantor row with the latest
            ' statdate, and 3 whichever guarantor row ExecuteScalar returns first. Any other value
            ' gives the "Invalid..." text, which the caller treats as a failure.
            Select Case req.PayerToUse
                Case 1
                    req.InsuranceCode = apts(0).InsuranceCarrier1
                Case 2
                    Using cmd As New SqlClient.SqlCommand
                        cmd.Connection = New SqlClient.SqlConnection(Declares.db.PracticeConnectionString)
                        Dim sqlIns As String = "Select Top 1 Insurance_AM From Guarantors inner join guadetail on guarantors.guarantorid = guadetail.guarantorid Where Chart_AM = @Chart ORDER BY Guadetail.statdate DESC"
                        cmd.CommandText = sqlIns
                        cmd.Parameters.AddWithValue("@Chart", apts(0).ChartNumber)
                        ' A timeout of 0 lets the query wait with no limit.
                        cmd.CommandTimeout = 0
                        cmd.CommandType = CommandType.Text
                        cmd.Connection.Open()
                        ' Convert.ToString turns both no row and DBNull into an empty string,
                        ' which the check after the Select reports as a missing priority.
                        req.InsuranceCode = Convert.ToString(cmd.ExecuteScalar)
                        cmd.Connection.Close()
                        cmd.Dispose()
                    End Using

                Case 3

                    Using cmd As New SqlClient.SqlCommand
                        cmd.Connection = New SqlClient.SqlConnection(Declares.db.PracticeConnectionString)
                        Dim sqlIns As String = "Select Insurance_AM From Guarantors Where Chart_AM = @Chart"
                        cmd.CommandText = sqlIns
                        cmd.Parameters.AddWithValue("@Chart", apts(0).ChartNumber)
                        cmd.CommandTimeout = 0
                        cmd.CommandType = CommandType.Text
                        cmd.Connection.Open()
                        req.InsuranceCode = Convert.ToString(cmd.ExecuteScalar)
                        cmd.Connection.Close()
                        cmd.Dispose()
                    End Using
                Case Else
                    Return "Invalid Attempt to Make an Eligibility Request"
            End Select
            If String.IsNullOrEmpty(req.InsuranceCode) Then Return String.Format("Insurance Priority # {0} Not Found in this Account", req.PayerToUse)
            Return req.InsuranceCode
        ElseIf Not String.IsNullOrEmpty(req.PatientID) Then
            'get account information from Posting Questions
            Using cn As New SqlClient.SqlConnection(Declares.db.PracticeConnectionString), cmd As New SqlClient.SqlCommand
                cmd.Connection = cn
                Dim sqlCol As String = "Insurance_AM"
                ' The column is picked only from fixed names, so formatting it into the SQL keeps
                ' the text under this code's control. Any priority other than 2 or 3 reads
                ' Insurance_AM.
                Select Case req.PayerToUse
                    Case 2
                        sqlCol = "Insurance2_AM"
                    Case 3
                        sqlCol = "Insurance3_AM"
                End Select
                ' Without DESC, Top 1 takes the earliest statdate row for the case.
                Dim sql As String = String.Format("Select Top 1 Chart_AM, {0} ,Provider_AM From Guarantors Inner Join Guadetail on Guarantors.GuarantorID = guadetail.GuarantorID Where Case_AM = @Case Order by statdate", sqlCol)
                cmd.CommandText = sql
                cmd.Parameters.Add("@Case", SqlDbType.VarChar, 10)
                cmd.Parameters("@Case").Value = req.PatientID
                cmd.CommandTimeout = 0
                cmd.CommandType = CommandType.Text
                cmd.Connection.Open()
                ' SafeDataReader returns empty strings for null columns, so nulls reach the
                ' empty-value checks below instead of throwing.
                Using dr As New Csla.Data.SafeDataReader(cmd.ExecuteReader(CommandBehavior.SingleRow))
                    If dr.Read Then
                        mChart = dr.GetString("Chart_AM")
                        ' In this branch the case comes from req.CaseID, not from a database row.
                        mCase = req.CaseID
                        mProvider = dr.GetString("Provider_AM")
                        ' Ordinal 1 is whichever insurance column was chosen above.
                        req.InsuranceCode = dr.GetString(1)
                    Else
                        ' Returning inside the Using blocks still disposes the reader, the command
                        ' and the connection.
                        Return "No Payer Info Found"
                    End If
                    dr.Close()
                    dr.Dispose()
                End Using

                cmd.Connection.Close()
                cmd.Dispose()
            End Using
            ' The checks run in order, so a missing insurance code is reported before a missing
            ' chart or provider.
            If String.IsNullOrEmpty(req.InsuranceCode) Then Return String.Format("Insurance Priority # {0} Not Found in this Account", req.PayerToUse)
            If String.IsNullOrEmpty(mChart) Then Return "No Chart Number Found"
            If String.IsNullOrEmpty(mProvider) Then Return "No Provider Code Found"
            Return req.InsuranceCode
        End If

        ' Reached when there is neither a positive ApptID nor a PatientID.
        Return "Insufficient Information Passed"
    End Function
    '' need the necessary values to pass to the Eligibility Response
    '' Set ErrMessage accordingly.
    Private Function BuildEligibilityDataset(ByVal req As CMLibrary.EVRequest) As CMLibrary.MapDataSet
        ' Returns Nothing with mErrMessage set when the payer is invalid or has no eligibility
        ' record. Otherwise it returns a dataset holding one claim, a filled Payer row and an
        ' EligibilityLog table.
        Declares.sysBusy.Message2 = "Identifying Payer Info..."
        Dim ds As CMLibrary.MapDataSet = Nothing
        Dim res As String = GetEVPayer(req)
        If res.StartsWith("Invalid") Then
            mErrMessage = res
            Return ds
        End If
        mInsurance = res
        ' The result of GetEVPayer is used as the payer key, and only the first eligibility
        ' record's receiver is used.
        Dim PES As PayerEligibilityS = PayerEligibilityS.GetPayerEligibilitys(res)
        If PES.Count < 1 Then
            mErrMessage = String.Format("No Payer Eligibility Record Found for Payer {0}", res)
            Return ds
        End If
        Dim rec As String = PES(0).EligibilityReceiver
        Dim claims As Claims = Claims.Newclaims
        Dim cl As Claim = Claim.NewClaim(mChart, mCase, 1, rec, mInsurance, mProvider, 0)
        claims.Add(cl)
        ds = claims.ToDataset
        Dim tblPayer As CMLibrary.MapDataTable = CType(ds.Tables("Payer"), CMLibrary.MapDataTable)
        Declares.sysBusy.Message2 = "Initializing Eligibility Log Table..."

        ' ReceiverID is the primary key, so Rows.Contains(rec) below looks rows up by receiver.
        ' BatchNo, at most 9 characters, is left unset here.
        Dim ELT As New CMLibrary.MapDataTable("EligibilityLog")
        Dim idKey As New DataColumn("BatchNo")
        idKey.DataType = Type.GetType("System.String")
        idKey.MaxLength = 9
        Dim cname As New DataColumn("ReceiverID")
        cname.DataType = Type.GetType("System.String")
        cname.MaxLength = 30
        ELT.Columns.AddRange(New DataColumn() {idKey, cname})
        Dim nkey(0) As DataColumn
        nkey(0) = cname
        ELT.PrimaryKey = nkey

        Declares.sysBusy.Message2 = "Setting default Payer information..."
        ' Guarantees a row 0 with ClaimID 1 even when ToDataset produced no Payer rows.
        If tblPayer.Rows.Count = 0 Then
            Dim newRow = tblPayer.NewRow
            newRow("ClaimID") = 1
            tblPayer.Rows.Add(newRow)
        End If

        Dim row As DataRow = tblPayer.Rows(0)

        row("ClaimPayer") = rec

        ' Priorities outside 1 to 3 leave PayerCode as ToDataset set it.
        If req.PayerToUse = 1 Then
            row("PayerCode") = "Primary"
        ElseIf req.PayerToUse = 2 Then
            row("PayerCode") = "Secondary"
        ElseIf req.PayerToUse = 3 Then
            row("PayerCode") = "Tertiary"

        End If


        row("Entity") = "PT"
        row("InsuranceCode") = mInsurance
        row("PatientChartNumber") = mChart
        row("ProviderCode") = mProvider

        Dim cmd As New SqlClient.SqlCommand
        Try
            cmd.Connection = New SqlClient.SqlConnection(Declares.db.PracticeConnectionString)
            Dim szTable As String = "Patient"
            Dim szKeyField As String = "ChartNumber"
            Dim szCols As String = ""
            'select from appt or patient
            Select Case req.PayerToUse
                Case 1
                    szTable = "Patient"
                    szKeyField = "ChartNumber"
                    szCols = "SELECT idxPatientPlants, LastName, FirstName FROM Patient WHERE ChartNumber = @ChartID"
                Case 2
                    szTable = "Patient"
                    szKeyField = "ChartNumber"
                    szCols = "SELECT idxPatientPlants, LastName, FirstName FROM Patient WHERE ChartNumber = @ChartID"
                Case 3
                    szTable = "Patient"
                    szKeyField = "ChartNumber"
                    szCols = "SELECT idxPatientPlants, LastName, FirstName FROM Patient WHERE ChartNumber = @ChartID"
                Case Else
                    szCols = "SELECT idxPatientPlants, LastName, FirstName FROM Patient WHERE ChartNumber = @ChartID"
            End Select
            cmd.CommandText = szCols
            cmd.Parameters.AddWithValue("@ChartID", mChart)
            cmd.CommandTimeout = 0
            cmd.CommandType = CommandType.Text
            cmd.Connection.Open()
            Using rdr As New Csla.Data.SafeDataReader(cmd.ExecuteReader)
                ' When no patient row matches, the patient ID and name columns keep their earlier
                ' values.
                If rdr.Read Then
                    row("PatientIDNumber") = rdr.GetInt32(0)
                    row("PatientLastName") = rdr.GetString(1)
                    row("PatientFirstName") = rdr.GetString(2)
                End If
            End Using
            cmd.Connection.Close()
            cmd.Dispose()
        Finally
            If cmd IsNot Nothing Then cmd.Dispose()
        End Try


        ' ELT was created empty just above, so the new log always gets exactly one receiver row
        ' here.
        If Not ELT.Rows.Contains(rec) Then
            Dim newRow = ELT.NewRow
            newRow("ReceiverID") = rec
            ELT.Rows.Add(newRow)
        End If

        ds.AddTable(ELT)

        Return ds
    End Function

    ''' <summary>
    ''' Runs before the Payer table is renamed. It warns above 2,500 rows or when there is more than
    ''' one receiver row, and it aborts on zero rows. Pause and Restart bracket each dialog so the
    ''' busy form does not cover it.
    ''' </summary>
    Private Function ConfirmtoSendEligibility(ByVal ds As DataSet) As Boolean
        Dim tblClaim As CMLibrary.MapDataTable = CType(ds.Tables("Payer"), CMLibrary.MapDataTable)
        Dim viewClaim As DataView = tblClaim.DefaultView
        Declares.sysBusy.Message2 = "Confirming Eligibility Request Information..."
        Declares.sysBusy.Message3 = "Claims to Process..."
        viewClaim.RowFilter = ""
        Declares.sysBusy.Message3 = "Receivers to Receive..."


        If tblClaim.Rows.Count > 2500 Then
            Declares.sysBusy.Pause()
            ' The default button is No, so pressing Enter cancels the export.
            Dim result As DialogResult = DevExpress.XtraEditors.XtraMessageBox.Show("You are about to create an Eligibility Request for " & tblClaim.Rows.Count.ToString & " Accounts. This may exceed claim clearinghouse limits of 2,500 or slow your EHR system down during processing." & vbCrLf & vbCrLf & "Are you sure you want to continue?", "Confirm Export", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2)
            If result = DialogResult.No Then
                viewClaim.Dispose()
                tblClaim.Dispose()
                Declares.sysBusy.Hide()
                Return False
            End If
            Declares.sysBusy.Restart()
        End If
        viewClaim.RowFilter = ""
        Declares.sysBusy.Message3 = "Receivers to Receive..."
        ' Each EligibilityLog row is one receiver; only the first would be processed.
        If ds.Tables("EligibilityLog").Rows.Count > 1 Then
            Declares.sysBusy.Pause()
            Dim result As DialogResult = DevExpress.XtraEditors.XtraMessageBox.Show("You requested Eligibility Information from greater than one Insurance Receiver. This is not supported. Only the first Receiver will be processed. Do you want to continue?", "Confirm Export", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2)
            If result = DialogResult.No Then
                viewClaim.Dispose()
                tblClaim.Dispose()
                Declares.sysBusy.Hide()
                Return False
            End If
            Declares.sysBusy.Restart()
        End If

        If tblClaim.Rows.Count = 0 Then
            Declares.sysBusy.Hide()
            Dim result As DialogResult = DevExpress.XtraEditors.XtraMessageBox.Show("No records meet the current criteria. Export aborted!", "Notify", MessageBoxButtons.OK, MessageBoxIcon.Error)
            viewClaim.Dispose()
            tblClaim.Dispose()
            Return False
        End If
        Declares.sysBusy.Message3 = ""
        ' AcceptChanges commits the added and edited rows as unchanged before the exchange is
        ' built.
        tblClaim.AcceptChanges()
        Return True

    End Function

#End Region  ' Router Interface


End Class
