' Posts an electronic remittance (ERA) into the practice system and then shows it for review.
' PostRemit checks that the exchange holds exactly one payee header and loads the adjustment,
' remark and posting code tables. GetInsurancePostingCodes then adds the default posting codes,
' and each claim is walked service by service to build RemitItems. The items are balanced and
' shown in a modal RemitViewer. The shared mMasterItem, mPostingCodes, mRemarkCodes and pcList
' fields carry lookup data and per-claim values between these steps, so they must be filled before
' items are built.
Imports System.Text.RegularExpressions
Imports CMLibrary.ASContextFunctions
Imports DevExpress.XtraEditors
Imports ReportLib


Partial Public Class Posting
    Implements PMS.IPosting


#Region " Fields "

    Private stChart As String
    Private stClaim As String
    Private stCode As String
    Private stAmount As String
    Private stDate As String

    Private mRemitXchg As ReportLib.RemitXchg

    Private mRemit As ReportLib.Remit
    Private mReceiver As Receiver
    Private mPayer As Payer

    Private mAdjustmentCodes As CMLibrary.AdjustmentCodes
    Private mRemarkCodes As CMLibrary.RemarkCodes
    Private mPostingCodes As PostingCodes

    Private mClaim As ReportLib.RemitClaim
    Private mService As ReportLib.RemitService

    ''' <summary>
    ''' Shared working item that carries claim-level values such as ClaimID, ServiceLineID and
    ''' InsuranceName between steps; FindClaim replaces it with a fresh instance instead of clearing
    ''' fields.
    ''' </summary>
    Private mMasterItem As New ReportLib.RemitItem
    Private mServiceID As Integer
    Private mCodeSet As String = "IBM_5011"
    ''' <summary>
    ''' Filled in PostRemit before any claim is processed and read by AddServiceItems when a
    ''' negative payment has to be recoded.
    ''' </summary>
    Private pcList As New PostingCodePickList

    Private mMRXchg As ReportLib.MachineResponseXchg
    Private mSRXchg As ReportLib.StatusResponseXchg
    Private mERXchg As ReportLib.EligibilityResponseXchg

    Private egDataSet As PMS.IMapDataSet
    Private claimArchiveID As Guid
#End Region
#Region " Public Methods "

    ''' <summary>
    ''' Entry point for posting. Any early Exit Sub leaves the remit unposted and shows nothing
    ''' beyond the message box.
    ''' </summary>
    Public Sub PostRemit(ByVal objXchg As Object) Implements PMS.IPosting.PostRemit
        ' CType returns Nothing for a Nothing argument but throws for an object of another type,
        ' so the Nothing check below only catches a missing exchange.
        mRemitXchg = CType(objXchg, ReportLib.RemitXchg)
        If mRemitXchg Is Nothing Then
            XtraMessageBox.Show("Remit data exchanged failed")
            Exit Sub
        End If

        ' Only the first remit in the exchange is processed; the header checks below both run
        ' against this same object.
        mRemit = CType(mRemitXchg.myRemit(0), Remit)
        If mRemit.Headers.Count > 1 Then
            XtraMessageBox.Show("Do not support remit with multiple payees yet")
            Exit Sub
        End If

        If mRemitXchg.myRemit(0).Headers.Count = 0 Then
            XtraMessageBox.Show("Bad Remit, no Header loaded.")
            Exit Sub
        End If

        Dim myRemitHead As RemitHeader = mRemit.Headers.Item(0)

        ' The lookup tables are loaded only once the header is identified, and the posting codes
        ' are keyed by the receiver's code.
        If IdentifyRemit(myRemitHead, mRemit.Services) Then
            mAdjustmentCodes = CMLibrary.AdjustmentCodes.GetList
            mRemarkCodes = CMLibrary.RemarkCodes.GetList
            mPostingCodes = PostingCodes.GetList(mReceiver.Code)

            ' The prompt applies only when the practice does not use insurance posting codes and
            ' no codes came back for the receiver.
            If Not CMLibrary.Declares.practice.Options.UseInsurancePostingCodes Then
                If mPostingCodes.Count < 1 Then
                    'Need to get an insurance company ERA posting code
                    Dim msgBoxResult As DialogResult = XtraMessageBox.Show("You must set up Insurance ERA posting codes before posting an electronic remittance file." & vbCrLf & _
                                    "Do you wish to do so now?", "Required Settings Missing", MessageBoxButtons.OKCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
                    ' Cancel stops posting; OK falls through to GetInsurancePostingCodes, which
                    ' can still stop the run if required defaults are missing.
                    If msgBoxResult = DialogResult.Cancel Then Exit Sub
                End If
            End If

            ' Must run before any items are built, because it fills the remit defaults and appends
            ' the default codes that later lookups read.
            If Not GetInsurancePostingCodes() Then Exit Sub

            Dim newChart As String = ""

            Try
                CMLibrary.Declares.sysBusy.Caption = "Remit Processing"
                CMLibrary.Declares.sysBusy.Message1 = "Reviewing PMS data against data to be posted"
                CMLibrary.Declares.sysBusy.Message2 = ""
                CMLibrary.Declares.sysBusy.Message3 = ""
                CMLibrary.Declares.sysBusy.Show()

                ' The pick list is fetched, then gets Withhold (type 8) and TakeBack (13) entries,
                ' so negative-payment codes can resolve to those types.
                pcList.Fetch("LORVOMEX Comm 4010")
                pcList.Add(New PostingCodePickListItem("Withhold", 8, "withhold"))
                pcList.Add(New PostingCodePickListItem("TakeBack", 13, "takeback"))

                ' Claims are processed in header order, and every RemitItem is built in this loop
                ' before the provider-level adjustments are added.
                For Each currentClaim As ReportLib.RemitClaim In myRemitHead.Claims

                    CMLibrary.Declares.sysBusy.Message2 = "Claim Review"

                    ' Resetting ClaimID keeps the previous claim's ID from carrying into this
                    ' claim's items.
                    mMasterItem.ClaimID = 0
                    ' Create RemitItems based on Services here

                    If currentClaim.Services.Count > 0 Then
                        ' The loop variable is the mService field itself, so after the loop that
                        ' field still holds the last service processed.
                        For Each mService In currentClaim.Services
                            ' ServiceLineID is written to the shared master item before
                            ' AddServiceItems builds the item for the same service.
                            mMasterItem.ServiceLineID = FindRemitService(mService)
                            AddServiceItems(mService)
                        Next
                    Else
                        ' Claims with no service lines still produce items at claim level.
                        AddClaimItems(currentClaim)
                    End If
                Next

                ' Grab the End of the Remit Level Adjustments
                AddProviderAdjustments()

                ' Runs after every item, including the provider adjustments, exists and before
                ' balancing, so the balance covers the final item set.
                RebuildPLBsForReportDisplay()

                CMLibrary.Declares.sysBusy.Message2 = "Balancing remit"
                mRemit.CheckAndBalance()

                ShowRemit(mRemitXchg)

            Finally
                ' Hides the busy display even when an exception escapes the loop; on the normal
                ' path ShowRemit has already hidden it.
                CMLibrary.Declares.sysBusy.Hide()
            End Try

        End If
    End Sub

    ''' <summary>
    ''' Shows the remit modally; execution resumes only after the viewer closes, and the form is
    ''' then disposed.
    ''' </summary>
    Public Sub ShowRemit(ByVal xChg As ReportLib.RemitXchg)
        Dim frmRemit As New RemitViewer
        frmRemit.myRemitXchg = xChg
        CMLibrary.Declares.sysBusy.Hide()
        frmRemit.Activate()
        frmRemit.ShowDialog()
        frmRemit.Dispose()
    End Sub

    ''' <summary>
    ''' Returns False, after showing the missing settings, when required default codes are absent;
    ''' PostRemit stops on that result.
    ''' </summary>
    Private Function GetInsurancePostingCodes() As Boolean
        mMasterItem.InsuranceName = mPayer.Name
        ' Each index is looked up again after the previous RemoveAt because removing an entry
        ' shifts the later indices. Each of the four codes is removed at most once.
        Dim iCode As Integer = PostingCodes.IndexOfERACode("220") 'Medicare (non-ERA)
        If iCode > -1 Then
            mPostingCodes.RemoveAt(iCode)
        End If
        iCode = PostingCodes.IndexOfERACode("222") 'DME (non-ERA)
        If iCode > -1 Then
            mPostingCodes.RemoveAt(iCode)

        End If
        iCode = PostingCodes.IndexOfERACode("221") 'Medicare Prepayment
        If iCode > -1 Then
            mPostingCodes.RemoveAt(iCode)
        End If
        iCode = PostingCodes.IndexOfERACode("E221") 'Medicare EFT
        If iCode > -1 Then
            mPostingCodes.RemoveAt(iCode)
        End If

        ' The remit defaults come from practice options; the defaults checked below are read back
        ' from these fields.
        mRemit.InsuranceCode = mPayer.Code
        mRemit.DefaultPaymentCode = CMLibrary.Declares.practice.Options.ERADefaultPostingCodeWithhold
        mRemit.DefaultAdjustmentCode = CMLibrary.Declares.practice.Options.ERADefaultPostingCodeAdjustment
        mRemit.DefaultDeductibleCode = ""
        mRemit.DefaultTakeBackCode = CMLibrary.Declares.practice.Options.ERADefaultPostingCodeTakeBack
        mRemit.DefaultWithHoldCode = CMLibrary.Declares.practice.Options.ERADefaultPostingCodeWithhold

        Dim newPostingCode As PostingCode
        Dim error_str As String = String.Empty

        ' Each missing default adds its name to error_str. For example, with the deductible option
        ' set but no adjustment or take-back defaults, error_str becomes ", Adjustment Code,
        ' TakeBack Code".
        If Not String.IsNullOrEmpty(CMLibrary.Declares.practice.Options.ERADefaultPostingCodeDeductible) Then
            newPostingCode = New PostingCode
            newPostingCode.ERACode = "DeductibleCode"
            newPostingCode.PMSCode = CMLibrary.Declares.practice.Options.ERADefaultPostingCodeDeductible
            newPostingCode.PMSCodeType = 6
            ' Appended default codes carry numeric types 6, 8, -1 and 13. They are found later
            ' through IndexOfERACode using the ERACode names set here.
            mPostingCodes.Add(newPostingCode)
        Else
            error_str = error_str & "Deductible Code"
        End If
        If Not String.IsNullOrEmpty(mRemit.DefaultAdjustmentCode) Then
            newPostingCode = New PostingCode
            newPostingCode.ERACode = "AdjustmentCode"
            newPostingCode.PMSCode = mRemit.DefaultAdjustmentCode
            newPostingCode.PMSCodeType = 8
            mPostingCodes.Add(newPostingCode)
        Else
            error_str = error_str & ", Adjustment Code"
        End If
        If Not String.IsNullOrEmpty(mRemit.DefaultDeductibleCode) Then
            newPostingCode = New PostingCode
            newPostingCode.ERACode = "DeductibleCode"
            newPostingCode.PMSCode = mRemit.DefaultDeductibleCode
            newPostingCode.PMSCodeType = -1
            mPostingCodes.Add(newPostingCode)
        End If
        If Not String.IsNullOrEmpty(mRemit.DefaultTakeBackCode) Then
            newPostingCode = New PostingCode
            newPostingCode.ERACode = "TakeBackCode"
            newPostingCode.PMSCode = mRemit.DefaultTakeBackCode
            newPostingCode.PMSCodeType = 13
            mPostingCodes.Add(newPostingCode)
        Else
            error_str = error_str & ", TakeBack Code"
        End If
        If Not String.IsNullOrEmpty(error_str) Then
            'Setup necessary ERA posting codes
            error_str = "The following required posting codes are not set up: " & error_str & vbCrLf & _
                        "NOTE: The payer specific codes can be set up programmatically"
            XtraMessageBox.Show("You must set up Insurance ERA posting codes prior to eligibility/status checking." & vbCrLf & error_str, _
                            "Required Settings Missing", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' A single message lists every missing code at once, instead of failing on the first
            ' one.
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Resolves PostingCode and PostingCodeType on an item. A lookup that misses leaves the item's
    ''' existing values unchanged, except in the second-stage lookups below, which clear them.
    ''' </summary>
    Private Sub GetPostingCode(ByVal newItem As RemitItem, ByVal typeStr As String)
        Dim mCodeIndex As Integer
        ' With insurance posting codes enabled, only the adjustment group code matters. OA, CO, PI
        ' and PR all resolve to "Other Adjustment", AM resolves to "Error Correction", and any
        ' other group leaves the item untouched.
        If CMLibrary.Declares.practice.Options.UseInsurancePostingCodes Then

            Select Case typeStr
                Case "OA"
                    mCodeIndex = PostingCodes.IndexOfERACode("Other Adjustment")
                    If mCodeIndex > -1 Then
                        newItem.PostingCode = mPostingCodes.Item(mCodeIndex).PMSCode
                        newItem.PostingCodeType = CStr(mPostingCodes.Item(mCodeIndex).PMSCodeType)
                    End If
                Case "CO", "PI", "PR"
                    mCodeIndex = PostingCodes.IndexOfERACode("Other Adjustment")
                    If mCodeIndex > -1 Then
                        newItem.PostingCode = mPostingCodes.Item(mCodeIndex).PMSCode
                        newItem.PostingCodeType = CStr(mPostingCodes.Item(mCodeIndex).PMSCodeType)
                    End If
                Case "AM"
                    mCodeIndex = PostingCodes.IndexOfERACode("Error Correction")
                    If mCodeIndex > -1 Then
                        newItem.PostingCode = mPostingCodes.Item(mCodeIndex).PMSCode
                        newItem.PostingCodeType = CStr(mPostingCodes.Item(mCodeIndex).PMSCodeType)
                    End If
            End Select
        Else
            ' Otherwise the item's own inbound code is looked up. The PMS code found may be a
            ' placeholder name that needs a second lookup.
            mCodeIndex = PostingCodes.IndexOfERACode(newItem.InboundCode)
            If mCodeIndex > -1 Then
                newItem.PostingCode = mPostingCodes.Item(mCodeIndex).PMSCode
                ' The type is stored as text, so the numeric PMSCodeType becomes, for example,
                ' "8".
                newItem.PostingCodeType = CStr(mPostingCodes.Item(mCodeIndex).PMSCodeType)
                'find the correct posting code for writeoff
                If newItem.PostingCode = "Contractual" Then
                    ' A "Contractual" placeholder is replaced by the WriteOff entry; with no such
                    ' entry, both fields are cleared so the item carries no code.
                    mCodeIndex = PostingCodes.IndexOfERACode("WriteOff")
                    If mCodeIndex > -1 Then
                        newItem.PostingCode = mPostingCodes.Item(mCodeIndex).PMSCode
                        newItem.PostingCodeType = CStr(mPostingCodes.Item(mCodeIndex).PMSCodeType)
                    Else
                        newItem.PostingCode = ""
                        newItem.PostingCodeType = ""
                    End If
                ElseIf newItem.PostingCode = "NonCovered" Then
                    'find the correct posting code for NonCovered
                    mCodeIndex = PostingCodes.IndexOfERACode("NonAllowed")
                    ' Same two-stage resolution: "NonCovered" is looked up again as "NonAllowed",
                    ' and a miss clears both fields.
                    If mCodeIndex > -1 Then
                        newItem.PostingCode = mPostingCodes.Item(mCodeIndex).PMSCode
                        newItem.PostingCodeType = CStr(mPostingCodes.Item(mCodeIndex).PMSCodeType)
                    Else
                        newItem.PostingCode = ""
                        newItem.PostingCodeType = ""
                    End If
                ElseIf newItem.PostingCode = "ContractualObligations" Then
                    'find the correct posting code for ContractualObligations
                    mCodeIndex = PostingCodes.IndexOfERACode("Obligation")
                    ' "ContractualObligations" is looked up again as "Obligation", and a miss
                    ' clears both fields.
                    If mCodeIndex > -1 Then
                        newItem.PostingCode = mPostingCodes.Item(mCodeIndex).PMSCode
                        newItem.PostingCodeType = CStr(mPostingCodes.Item(mCodeIndex).PMSCodeType)
                    Else
                        newItem.PostingCode = ""
                        newItem.PostingCodeType = ""
                    End If

                ElseIf newItem.PostingCode = "PatientResponsibility" Then
                    'find the correct posting code for the transfer to patient responsibility
                    mCodeIndex = PostingCodes.IndexOfERACode("PatientTransfer")
                    ' "PatientResponsibility" is looked up again as "PatientTransfer", and a miss
                    ' clears both fields.
                    If mCodeIndex > -1 Then
                        newItem.PostingCode = mPostingCodes.Item(mCodeIndex).PMSCode
                        newItem.PostingCodeType = CStr(mPostingCodes.Item(mCodeIndex).PMSCodeType)
                    Else
                        newItem.PostingCode = ""
                        newItem.PostingCodeType = ""
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Matches a remit claim to a practice claim and sets chart, claim ID, responsibility and
    ''' insurance code on a new master item. If nothing matches, the new item keeps its default
    ''' values.
    ''' </summary>
    Private Sub FindClaim(ByVal myClaim As ReportLib.RemitClaim)
        mMasterItem = New RemitItem
        Dim miscSting1 As String
        Dim miscSting2 As String
        Dim miscSting3 As String
        Dim claimNo As Integer = -1
        Dim insuranceCode As String
        Dim acctMatch As System.Text.RegularExpressions.Match
        ' Starts as cLIAB. This value survives unless one of the branches below assigns another.
        Dim strResponsibility As String = cLIAB
        insuranceCode = ""
        ' Check for embedded patient account number in Patient Account Number text. Get it if it's there
        acctMatch = Regex.Match(myClaim.CLP01, rePatientAccountNo)
        miscSting1 = ""
        miscSting2 = ""
        miscSting3 = ""

        ' The claim number comes from a valid token first and falls back to the regex match on
        ' CLP01. If neither succeeds, the query runs with -1.
        If myClaim.TokenIsValid Then
            claimNo = CType(myClaim.Token_ClaimNumber, Integer)
        ElseIf acctMatch.Success Then
            claimNo = CInt(acctMatch.ToString)
        End If
        Using cn As New SqlClient.SqlConnection(CMLibrary.Declares.db.PracticeConnectionString), cm As New SqlClient.SqlCommand
            cm.Connection = cn
            cm.CommandType = CommandType.Text
            ' Each claim link row comes with its insurer. Only the first row returned is read
            ' below, so a claim with several links is judged by that row alone.
            cm.CommandText = "SELECT ch.ChartNumber, i.Name, ch.dmgName, i.Code, clx.PolicyNumber, clx.GroupName, clx.GroupNumber " + _
                              "FROM dbo.Claim c " + _
                              "JOIN dbo.Appointment a on a.AppointmentID = c.AppointmentID " + _
                              "JOIN dbo.Chart ch on ch.ChartID = a.ChartID " + _
                              "JOIN dbo.ClaimLink clx ON clx.ClaimID = c.ClaimID " + _
                              "JOIN dbo.Insurer i ON i.InsurerID = clx.InsurerID " + _
                              "WHERE c.ClaimNumber = @ClaimNumber"

            cm.Parameters.AddWithValue("@ClaimNumber", claimNo)
            cm.Connection.Open()
            Using sdr As New Csla.Data.SafeDataReader(cm.ExecuteReader)
                ' Prior to this point we verify the claim number and the patient name
                If sdr.Read Then
                    ' The patient name must match the remit's name ignoring case; otherwise no
                    ' claim data is copied to the master item.
                    If String.Compare(sdr.GetString("dmgName"), myClaim.PatientName03, True) = 0 Then

                        mMasterItem.ChartNumber = sdr.GetString("ChartNumber")
                        mMasterItem.CaseNumber = 0
                        mMasterItem.ClaimID = claimNo

                        insuranceCode = mPayer.Code

                        ' The payer code is compared in turn against the insurer code, then
                        ' PolicyNumber, then GroupName, and the first equal field decides primary,
                        ' secondary or tertiary.
                        If sdr.GetString("Code") = mPayer.Code Then
                            strResponsibility = cPRIM
                        ElseIf sdr.GetString("PolicyNumber") = mPayer.Code Then
                            strResponsibility = cSEC
                        ElseIf sdr.GetString("GroupName") = mPayer.Code Then
                            strResponsibility = cTERT
                        Else
                            ' No direct match: the link's policy, group name and group number are
                            ' kept for the fallback search and for
                            ' CheckForSameInsuranceClassForPrimSec.
                            miscSting1 = sdr.GetString("PolicyNumber")
                            miscSting2 = sdr.GetString("GroupName")
                            miscSting3 = sdr.GetString("GroupNumber")
                            Dim missingClaimMessage As String = "Claim# " & miscSting1 & vbCrLf & _
                                "Group Name: " & miscSting2 & " for Group Number: " & miscSting3 & vbCrLf
                            sdr.Close()
                            If Not String.IsNullOrEmpty(mPayer.DestinationID) Then
                                Using destCn As New SqlClient.SqlConnection(CMLibrary.Declares.db.PracticeConnectionString), destCmd As New SqlClient.SqlCommand
                                    destCmd.Connection = destCn
                                    destCmd.CommandType = CommandType.Text
                                    ' The fallback matches links on the first 15 characters of
                                    ' policy and group number plus the exact group name, across
                                    ' all claims.
                                    destCmd.CommandText = "SELECT dbo.Insurer.Code, dbo.Claim.ClaimID, " + _
                                    "dbo.ClaimLink.ClaimLinkID, dbo.ClaimLink.ResponsibilityStatus " + _
                                    "FROM dbo.Claim INNER JOIN " + _
                                    "dbo.ClaimLink ON dbo.Claim.ClaimID = dbo.ClaimLink.ClaimID INNER JOIN " + _
                                    "dbo.Insurer ON dbo.ClaimLink.InsurerID = dbo.Insurer.InsurerID " + _
                                    "WHERE LEFT(dbo.ClaimLink.PolicyNumber,15) = @PolicyNumber " + _
                                    "AND dbo.ClaimLink.GroupName = @GroupName AND LEFT(dbo.ClaimLink.GroupNumber,15) = @GroupNumber"
                                    destCmd.Parameters.AddWithValue("@PolicyNumber", miscSting1)
                                    destCmd.Parameters.AddWithValue("@GroupName", miscSting2)
                                    destCmd.Parameters.AddWithValue("@GroupNumber", miscSting3)
                                    destCmd.Connection.Open()
                                    Using destRdr As New Csla.Data.SafeDataReader(destCmd.ExecuteReader())
                                        While destRdr.Read()
                                            ' The first row whose insurer code equals the payer's
                                            ' DestinationID, ignoring case, and whose status is
                                            ' primary, secondary or tertiary sets both the
                                            ' responsibility and the insurance code.
                                            If String.Compare(destRdr.GetString("Code"), mPayer.DestinationID, True) = 0 Then
                                                If destRdr.GetString("ResponsibilityStatus") = cPRIM Then
                                                    strResponsibility = cPRIM
                                                    insuranceCode = destRdr.GetString("Code")
                                                    Exit While
                                                ElseIf destRdr.GetString("ResponsibilityStatus") = cSEC Then
                                                    strResponsibility = cSEC
                                                    insuranceCode = destRdr.GetString("Code")
                                                    Exit While
                                                ElseIf destRdr.GetString("ResponsibilityStatus") = cTERT Then
                                                    strResponsibility = cTERT
                                                    insuranceCode = destRdr.GetString("Code")
                                                    Exit While
                                                End If
                                            End If
                                        End While
                                    End Using
                                    destCmd.Connection.Close()
                                End Using
                                ' With no matching row, strResponsibility still holds its starting
                                ' value. "UK" replaces it only when that value is empty.
                                If String.IsNullOrEmpty(strResponsibility) Then
                                    strResponsibility = "UK"
                                End If
                            Else
                                ' With no DestinationID the fallback search is skipped and the
                                ' responsibility is unknown.
                                strResponsibility = cUNKNOWN
                            End If
                        End If

                        Try
                            ' Any exception here is swallowed, so strResponsibility keeps the
                            ' value found above. miscSting1 and miscSting2 are empty unless the
                            ' fallback branch ran.
                            strResponsibility = CheckForSameInsuranceClassForPrimSec(strResponsibility, mPayer.DestinationID, miscSting1, miscSting2)


                        Catch ex As Exception
                            ' Possible error from no PrimOrSec matching for the current insurance.
                        End Try
                        If Not sdr.IsClosed Then sdr.Close()
                        mMasterItem.Responsibility = strResponsibility
                        ' insuranceCode is the payer's code unless a fallback row supplied a
                        ' different insurer code.
                        mMasterItem.InsuranceCode = insuranceCode
                    End If
                End If


            End Using
            cm.Connection.Close()
        End Using
    End Sub

    ''' <summary>
    ''' Builds the payment item for one service line, attaches its remarks, registers it on the
    ''' remit and claim, and then processes that service's adjustments.
    ''' </summary>
    Private Sub AddServiceItems(ByVal remitSvc As ReportLib.RemitService)
        Dim newItem As RemitItem = GetNewItem(remitSvc)
        Dim postingCodeIndex As Integer
        Dim remark As CodeDef
        Dim textSeg2 As String

        ' We don't really know how to apply anything more than the patient's 
        ' withhold to the account. So that's what we'll deal with for now.
        newItem.Amount = remitSvc.PaidAmount
        ' The default payment code applies first. For any responsibility other than provider, a
        ' "PaymentCode" posting code replaces it when one exists.
        newItem.PostingCode = mRemit.DefaultPaymentCode

        If newItem.Responsibility <> cPROV Then
            postingCodeIndex = PostingCodes.IndexOfERACode("PaymentCode")
            If postingCodeIndex > -1 Then
                newItem.PostingCode = mPostingCodes.Item(postingCodeIndex).PMSCode
            End If
        End If

        ' The type label follows responsibility; anything other than primary, secondary or
        ' tertiary becomes "Unknown".
        Select Case newItem.Responsibility
            Case cPRIM
                newItem.PostingCodeType = "PaymentPrim"
            Case cSEC
                newItem.PostingCodeType = "PaymentSec"
            Case cTERT
                newItem.PostingCodeType = "PaymentTert"
            Case Else
                newItem.PostingCodeType = "Unknown"
        End Select

        newItem.RemitService = remitSvc
        newItem.RemitClaim = remitSvc.Claim
        newItem.Type = RemitItemType.Payment
        ' A negative paid amount is recoded only when the practice option is on. The configured
        ' code must exist in pcList; otherwise both the code and the type are cleared. The item
        ' stays a Payment either way.
        If newItem.Amount < 0.0 AndAlso CMLibrary.Declares.practice.Options.ChangeNegativePayments Then
            Dim pcPLI As PostingCodePickListItem
            pcPLI = pcList.ItemByCode(CMLibrary.Declares.practice.Options.NegativePaymentCode)
            If pcPLI IsNot Nothing Then
                newItem.PostingCode = CMLibrary.Declares.practice.Options.NegativePaymentCode
                newItem.PostingCodeType = CStr(pcPLI.Type)
                newItem.Type = RemitItemType.Payment
            Else
                newItem.PostingCode = ""
                newItem.PostingCodeType = ""
                newItem.Type = RemitItemType.Payment
            End If
        End If
        ' Create CodeDefs from the service remarks
        For Each pA As AnsiIBSegment In remitSvc.Remarks
            ' Only the second element of each remark segment is used, and empty ones are skipped.
            textSeg2 = pA.Element2
            If Not String.IsNullOrEmpty(textSeg2) Then
                remark = New CodeDef
                remark.Code = textSeg2
                postingCodeIndex = mRemarkCodes.IndexOfCode(textSeg2)
                If postingCodeIndex > -1 Then
                    ' An unknown remark code keeps its code but gets the generic description
                    ' "RemarkCode".
                    remark.Def = mRemarkCodes(postingCodeIndex).Description
                Else
                    remark.Def = "RemarkCode"
                End If
                ' Each remark is stored on both the item and the service. The remit-wide list
                ' holds each code only once.
                newItem.Remarks.Add(remark) ' 4010 Item Level Remarks
                remitSvc.RemarkCodes.Add(remark) ' 5010 SVC SubLoop Level
                If Not mRemit.Remarks.ContainsCode(remark.Code) Then
                    mRemit.Remarks.Add(remark)
                End If
            End If
        Next
        ' The item is registered on the remit and claim before its adjustments are processed.
        mRemit.Items.Add(newItem)
        remitSvc.Claim.ServiceItems.Add(newItem)
        remitSvc.IsCommented = False

        For Each servAdj As AnsiIBSegment In remitSvc.ServiceAdjustments
            ' The first element of each adjustment segment is passed as the adjustment group code.
            AddServiceAdjustments(remitSvc, servAdj, servAdj.Element1)
        Next
        ' An item is held back from posting only when all three conditions hold: the adjustments
        ' flagged the service as commented, the paid amount is zero, and the responsibility is
        ' cNA. For example, a zero-paid cNA line with no flagged adjustment still posts.
        If remitSvc.IsCommented AndAlso newItem.Amount = 0.0 AndAlso newItem.Responsibility = cNA Then
            newItem.Post = False
        Else
            newItem.Post = True
        End If
    End Sub
#End Region

End Class
