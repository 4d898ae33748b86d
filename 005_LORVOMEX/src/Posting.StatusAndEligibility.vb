' Posts payer responses to claim status (277) and eligibility (271) exchanges into the practice
' database. Post277 converts the incoming exchange and asks Identify277 to resolve the practice,
' receiver and payer through the shared db.PracticeChooser. It then writes one history row for
' each response whose claim ID converts to an integer. Post271 first calls Identify271, which
' fills PracticeChooser.Selected from the receiver argument and the response data and resolves the
' insurance code and payer. It then hands each image insert loop response to PostEVTransaction.
' The identify step must run first, because it sets mReceiver, mPayer and the chooser selection
' that Post271 reads afterwards.
Imports CMLibrary
Imports Advantage.Data.Provider
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports ReportLib
Imports DevExpress.XtraEditors
Imports BelriBex.Common

Partial Public Class Posting
    Implements PMS.IPosting

#Region "  Post 277 - 2N1  "

    ''' <summary>
    ''' Stores the converted exchange in the mSRXchg field before validating it. The Nothing check
    ''' only catches a null argument, because CType throws for an object of another type instead of
    ''' returning Nothing.
    ''' </summary>
    Public Function Post277(ByVal objXchg As Object) As Boolean Implements PMS.IPosting.Post277
        mSRXchg = CType(objXchg, ReportLib.StatusResponseXchg)

        If mSRXchg Is Nothing Then
            XtraMessageBox.Show("Warning: could Not convert to needed Class.")
            Return False
        End If
        ' Identification must succeed before any insert, since it loads mReceiver and mPayer. A
        ' False result from the chooser or a missing profile stops the import with no history
        ' written.
        If Not Identify277(mSRXchg) Then Return False
        ' One command is reused for every response, and only the Code parameter changes between
        ' executions. A CommandTimeout of 0 removes the time limit for each insert.
        Using cmd As AdsCommand = CMLibrary.Declares.db.CMConnection.CreateCommand
            cmd.CommandType = CommandType.Text
            cmd.CommandTimeout = 0

            ' The ? placeholders are bound by position, not by name, so the order of the Add calls
            ' below must match the column list.
            cmd.CommandText = "Insert into history (TranDate,ActivityType,Code,Note,Comments,BatchID,Assigned,FileName,UserName,PayerCode) values (?,?,?,?,?,?,?,?,?,?)"
            cmd.Parameters.Add("TranDate", Now())
            cmd.Parameters.Add("ActivityType", HistoryActivityType.StatusReceived)
            cmd.Parameters.Add("Code", DbType.Int32)
            cmd.Parameters.Add("Note", "")
            cmd.Parameters.Add("Comments", "")
            cmd.Parameters.Add("BatchID", 0)
            cmd.Parameters.Add("Note", "N/A")
            cmd.Parameters.Add("FileName", "Archives\" & mSRXchg.ArchiveID.ToString & ".txt")
            cmd.Parameters.Add("UserName", Declares.loginUserName)
            cmd.Parameters.Add("PayerCode", "")

            ' Holds the integer form of the current response's ClaimID, which becomes the history
            ' row's Code.
            Dim hi As Integer = 0

            ' Only the first response view is read, so ResponseViews(0) must exist. Each response
            ' inserts its own row, in the order the responses arrive.
            For Each resp As StatusResponse In mSRXchg.ResponseViews(0).Responses
                Try
                    ' CInt decides which responses are recorded. ClaimID "1234" gives Code 1234
                    ' and a row. "A12" raises InvalidCastException and "99999999999" raises
                    ' OverflowException, and both are skipped silently. "12.5" rounds to even and
                    ' is stored as 12.
                    hi = CInt(resp.ClaimID)
                    cmd.Parameters("Code").Value = hi
                    cmd.ExecuteNonQuery()
                Catch ex As InvalidCastException
                Catch ex As OverflowException
                End Try
            Next
        End Using
        ' Returns True even when every response was skipped and no row was inserted.
        Return True

    End Function
    ''' <summary>
    ''' Builds a readable note from a status response. It starts with a fixed header and today's
    ''' date. It then adds the claim-level status, amount and UDT entries, followed by the same nine
    ''' entries for each service in order. An entry appears only when its code is non-empty, as
    ''' "label - code - definition" with a line break before and after. Service entries reuse the
    ''' claim-level labels, so only their position tells them apart.
    ''' </summary>
    Private Function BuildNote(ByVal resp As StatusResponse) As String
        ' Today is formatted with the default culture format, so the midnight time part of the
        ' date is included.
        Dim myNote As String = Declares.newLine & "Payer, in response to the claim transmission, indicated the following. " & String.Format("Morgan's updates, {0}", Today)
        If Not String.IsNullOrEmpty(resp.STC01_1) Then
            myNote &= Declares.newLine & "Status 1 - " & resp.STC01_1 & " - " & resp.STC01_1Def & Declares.newLine
        End If
        If Not String.IsNullOrEmpty(resp.STC01_2) Then
            myNote &= Declares.newLine & "Status 2 - " & resp.STC01_2 & " - " & resp.STC01_2Def & Declares.newLine
        End If
        If Not String.IsNullOrEmpty(resp.STC01_3) Then
            myNote &= Declares.newLine & "Status 3 - " & resp.STC01_3 & " - " & resp.STC01_3Def & Declares.newLine
        End If
        If Not String.IsNullOrEmpty(resp.STC10_1) Then
            myNote &= Declares.newLine & "Amount 1 - " & resp.STC10_1 & " - " & resp.STC10_1Def & Declares.newLine
        End If
        If Not String.IsNullOrEmpty(resp.STC10_2) Then
            myNote &= Declares.newLine & "Amount 2 - " & resp.STC10_2 & " - " & resp.STC10_2Def & Declares.newLine
        End If
        If Not String.IsNullOrEmpty(resp.STC10_3) Then
            myNote &= Declares.newLine & "Amount 3 - " & resp.STC10_3 & " - " & resp.STC10_3Def & Declares.newLine
        End If
        If Not String.IsNullOrEmpty(resp.STC11_1) Then
            myNote &= Declares.newLine & "UDT 1 - " & resp.STC11_1 & " - " & resp.STC11_1Def & Declares.newLine
        End If
        If Not String.IsNullOrEmpty(resp.STC11_2) Then
            myNote &= Declares.newLine & "UDT 2 - " & resp.STC11_2 & " - " & resp.STC11_2Def & Declares.newLine
        End If
        If Not String.IsNullOrEmpty(resp.STC11_3) Then
            myNote &= Declares.newLine & "UDT 3 - " & resp.STC11_3 & " - " & resp.STC11_3Def & Declares.newLine
        End If
        ' Service entries are appended after all claim-level entries, one service at a time in the
        ' order of resp.Services.
        For Each svc As StatusResponseService In resp.Services
            If Not String.IsNullOrEmpty(svc.STC01_1) Then
                myNote &= Declares.newLine & "Status 1 - " & svc.STC01_1 & " - " & svc.STC01_1Def & Declares.newLine
            End If
            If Not String.IsNullOrEmpty(svc.STC01_2) Then
                myNote &= Declares.newLine & "Status 2 - " & svc.STC01_2 & " - " & svc.STC01_2Def & Declares.newLine
            End If
            If Not String.IsNullOrEmpty(svc.STC01_3) Then
                myNote &= Declares.newLine & "Status 3 - " & svc.STC01_3 & " - " & svc.STC01_3Def & Declares.newLine
            End If
            If Not String.IsNullOrEmpty(svc.STC10_1) Then
                myNote &= Declares.newLine & "Amount 1 - " & svc.STC10_1 & " - " & svc.STC10_1Def & Declares.newLine
            End If
            If Not String.IsNullOrEmpty(svc.STC10_2) Then
                myNote &= Declares.newLine & "Amount 2 - " & svc.STC10_2 & " - " & svc.STC10_2Def & Declares.newLine
            End If
            If Not String.IsNullOrEmpty(svc.STC10_3) Then
                myNote &= Declares.newLine & "Amount 3 - " & svc.STC10_3 & " - " & svc.STC10_3Def & Declares.newLine
            End If
            If Not String.IsNullOrEmpty(svc.STC11_1) Then
                myNote &= Declares.newLine & "UDT 1 - " & svc.STC11_1 & " - " & svc.STC11_1Def & Declares.newLine
            End If
            If Not String.IsNullOrEmpty(svc.STC11_2) Then
                myNote &= Declares.newLine & "UDT 2 - " & svc.STC11_2 & " - " & svc.STC11_2Def & Declares.newLine
            End If
            If Not String.IsNullOrEmpty(svc.STC11_3) Then
                myNote &= Declares.newLine & "UDT 3 - " & svc.STC11_3 & " - " & svc.STC11_3Def & Declares.newLine
            End If
        Next
        Return myNote
    End Function

    ''' <summary>
    ''' Fills the shared PracticeChooser with a description, aliases, title and type built from the
    ''' exchange, then calls Choose(False). If Choose returns False, nothing else is loaded and the
    ''' caller stops.
    ''' </summary>
    Private Function Identify277(ByVal myResponseXchg As StatusResponseXchg) As Boolean

        Dim myDescription As String = "Please choose the practice associated with the batch." & Declares.newLine & "Payer is " & myResponseXchg.PayerName & " - ETIN: " & myResponseXchg.PayerID & Declares.newLine
        myDescription &= "Filed by " & myResponseXchg.SubmitterName & " - ETIN: " & myResponseXchg.SubmitterID & Declares.newLine
        Declares.db.PracticeChooser.Description = myDescription
        ' The submitter ID serves as the practice alias and the payer ID as the receiver alias, so
        ' the chooser can match stored aliases.
        Declares.db.PracticeChooser.PracticeAlias = myResponseXchg.SubmitterID
        Declares.db.PracticeChooser.ReceiverAlias = myResponseXchg.PayerID
        Declares.db.PracticeChooser.Title = "Receipt of " & myResponseXchg.PayerName & " Status Response (277)" & myResponseXchg.SubmitterName
        Declares.db.PracticeChooser.Type = "StatusReceived"
        If Not Declares.db.PracticeChooser.Choose(False) Then
            Return False
        End If
        ' Copies the chooser's multi-practice flag onto the exchange for later processing.
        myResponseXchg.MultiPractice = Declares.db.PracticeChooser.MultiPractice
        ' An IsNew receiver means no stored profile matched the chosen ReceiverCode.
        mReceiver = Receiver.GetReceiver(Declares.db.PracticeChooser.ReceiverCode)
        If mReceiver.IsNew Then
            XtraMessageBox.Show("Warning, could Not find the insurance profile ID " & Declares.db.PracticeChooser.ReceiverCode & ". The '277' and '271' can Not be fully processed until this is corrected. If prompted, enter the exact ID to import this batch. When you exit the software, correct the profile and try.")
            Return False
        End If
        Dim myPayers As Payers = Payers.GetPayers(ECode.ListByCode, Declares.db.PracticeChooser.InsuranceCode)
        ' Exactly one payer must match the chosen insurance code. Both zero matches and duplicate
        ' matches reject the batch.
        If myPayers.Count <> 1 Then
            XtraMessageBox.Show("Warning, could Not find the insurance profile ID " & Declares.db.PracticeChooser.InsuranceCode & ". The '277' can Not be fully processed until this is corrected. If prompted, enter the exact ID to import this batch. When you exit the software, correct the profile and try.")
            Return False
        End If
        mPayer = myPayers(0)
        Return True

    End Function

#End Region

#Region "  Post 271  "
    ''' <summary>
    ''' A conversion failure is caught, so Nothing is passed on to PostEVTransaction. This path
    ''' always returns True once PostEVTransaction returns, and it skips identification and the
    ''' practice chooser entirely.
    ''' </summary>
    Public Function Post271_NoResponse(ByVal objResp As Object, ByVal contents As String) As Boolean Implements PMS.IPosting.Post271_NoResponse
        Dim mResponse As EligibilityResponse
        Try
            mResponse = CType(objResp, EligibilityResponse)
        Catch e As Exception
            mResponse = Nothing
        End Try
        PostEVTransaction(mResponse, contents)
        Return True
    End Function
    ''' <summary>
    ''' Catches a failed conversion and turns it into Nothing, so the message below covers both a
    ''' null argument and an object of the wrong type.
    ''' </summary>
    Public Function Post271(ByVal objXchg As Object, ByVal receiver As String, ByVal contents As String) As Boolean Implements PMS.IPosting.Post271
        Try
            mERXchg = CType(objXchg, ReportLib.EligibilityResponseXchg)
        Catch e As Exception
            mERXchg = Nothing
        End Try
        If mERXchg Is Nothing Then
            XtraMessageBox.Show("Warning: could Not convert to needed Class.")
            Return False
        End If
        ' An exchange with an empty submitter ID is rejected without any message.
        If mERXchg.SubmitterID = "" Then Return False
        If Not Identify271(mERXchg, receiver) Then Return False
        ' Copies the insurance code that Identify271 placed in Selected onto the first response of
        ' the first view.
        CType(mERXchg.ResponseViews(0).Responses(0), EligibilityResponse).InsuranceID = db.PracticeChooser.Selected.InsuranceCode

        For Each resp As EligibilityResponse In mERXchg.ResponseViews(0).Responses
            ' Only responses from the image insert loop are posted. FileInfo(0).Posted becomes
            ' True if at least one response is posted.
            If resp.AnsiSourceLoop = "ImageInsertLoop" Then
                PostEVTransaction(resp, contents)
                mERXchg.FileInfo(0).Posted = True
            End If
        Next
        Return True

    End Function
    ''' <summary>
    ''' Fills PracticeChooser.Selected directly from the current practice name and the receiver
    ''' argument, creating the chooser first if it is missing. It resolves an insurance code and a
    ''' payer, then writes the resolved code back onto the response. Each failed lookup shows a
    ''' message and returns False.
    ''' </summary>
    Private Function Identify271(ByVal myResponseXchg As ReportLib.EligibilityResponseXchg, ByVal receiver As String) As Boolean
        Dim myDescription As String = String.Format("Insurance responded with the following" & Declares.newLine & "{0}, ETIN: {1}, {2}", myResponseXchg.PayerName, myResponseXchg.PayerID, "regarding eligibility.")
        myDescription = String.Format("{0}" & Declares.newLine & Declares.newLine & "{1}, ETIN: {2}, {3}", myDescription, myResponseXchg.SubmitterName, myResponseXchg.SubmitterID, "is a submitter on this account.")
        If db.PracticeChooser Is Nothing Then db.PracticeChooser = New PracticeChooser
        db.PracticeChooser.Description = myDescription
        db.PracticeChooser.PracticeAlias = myResponseXchg.SubmitterID
        db.PracticeChooser.ReceiverAlias = myResponseXchg.PayerID
        db.PracticeChooser.Title = "Receipt of " & myResponseXchg.PayerName & " Eligibility Response (271)" & myResponseXchg.SubmitterName
        db.PracticeChooser.Type = "EligibilityVerificationReceived"
        ' This second assignment replaces the submitter ID set above, so the alias ends up holding
        ' the submitter name.
        db.PracticeChooser.PracticeAlias = myResponseXchg.SubmitterName
        db.PracticeChooser.Selected = New AliasItem
        db.PracticeChooser.Selected.PracticeName = practice.Name
        db.PracticeChooser.Selected.ReceiverCode = receiver
        Dim myInsuranceCode As String = ""

        If myResponseXchg.SubmitterID = "" Then Return False
        ' Reads the eligibility response whose patient, plan and insured IDs drive the insurance
        ' code lookup.
        Dim myResponse As EligibilityResponse = CType(GetResponseData(myResponseXchg), EligibilityResponse)
        Dim sPatient As String
        ' When no insurance code is selected yet, the response needs a patient name. The plan code
        ' is used first, with a fallback to a payer looked up by the insured ID. For example,
        ' PatientName "DOE,JANE" gives sPatient "DOE". A comma at index 0 fails the > 0 test, so
        ' the whole name is kept.
        If db.PracticeChooser.Selected.InsuranceCode.Length <= 0 Then
            If myResponse.PatientName.Length > 0 Then
                If myResponse.PatientName.IndexOf(",") > 0 Then
                    sPatient = myResponse.PatientName.Substring(0, myResponse.PatientName.IndexOf(","))
                Else
                    sPatient = myResponse.PatientName.ToString
                End If
                myInsuranceCode = myResponse.InsurancePlanCode
                If String.IsNullOrEmpty(myInsuranceCode) Then
                    myInsuranceCode = GetPayerByInsuranceID(myResponse.InsuredID)
                End If
            Else
                Return False
            End If
        Else
            myInsuranceCode = db.PracticeChooser.Selected.InsuranceCode
        End If
        ' With no receiver code supplied, the receiver comes from the payer's eligibility record.
        ' This path needs exactly one payer matching the insurance code.
        If db.PracticeChooser.Selected.ReceiverCode.Length <= 0 Then
            Dim mypayers As Payers = Payers.GetPayers(ECode.ListByCode, myInsuranceCode)

            If mypayers.Count <> 1 Then
                XtraMessageBox.Show("Warning, could Not find the insurance profile ID " & myResponseXchg.PayerID & ". This eligibility response can Not be fully processed until it is corrected. When prompted to choose an receiver, click 'Add new' and choose an ID that can Not receive a claim. Click 'ok' when prompted to that no code is found. If prompted for a code, enter the exact ID to import this payment. When having finished with the software, correct the profile and try again.")
                Return False
            End If
            Dim ecdPayer As PayerEligibility = PayerEligibility.GetPayerEligibility(mypayers(0).Code)
            If ecdPayer Is Nothing Then
                XtraMessageBox.Show("Warning, could Not find the insurance profile ID " & mypayers(0).Code & ". When prompted, click YES and choose the proper ID, 999999A.")
                Return False
            End If
            ' The eligibility receiver stored for the payer becomes the selected receiver code.
            db.PracticeChooser.Selected.ReceiverCode = ecdPayer.EligibilityReceiver
            mReceiver = LORVOMEX.Receiver.GetReceiver(db.PracticeChooser.ReceiverCode)
            db.PracticeChooser.Selected.InsuranceCode = mypayers(0).Code
            ' Falls back to the response's InsuranceID when the payer code is empty, then confirms
            ' that code again against exactly one payer.
            If db.PracticeChooser.Selected.InsuranceCode.Length <= 0 Then db.PracticeChooser.Selected.InsuranceCode = myResponse.InsuranceID
            Dim mypayers2 As Payers = Payers.GetPayers(ECode.ListByCode, db.PracticeChooser.Selected.InsuranceCode)
            If mypayers2.Count <> 1 Then
                XtraMessageBox.Show("Warning, could Not find the insurance profile ID " & Declares.db.PracticeChooser.Selected.InsuranceCode & ". The could Not be fully prepared until this is corrected. When prompted, enter the exact ID to import this payment. DO NOT mis-post this payment.")
                Return False
            End If
            mPayer = mypayers2(0)
        Else
            If db.PracticeChooser.Selected.ReceiverCode.Length <= 0 Then
                If Not db.PracticeChooser.Choose(False) Then
                    Return False
                End If
                myResponseXchg.MultiPractice = Declares.db.PracticeChooser.MultiPractice
            End If
            If db.PracticeChooser.Selected.ReceiverCode.Length <= 0 Then
                mReceiver = LORVOMEX.Receiver.GetReceiver(db.PracticeChooser.ReceiverCode)
                If mReceiver.IsNew Then
                    XtraMessageBox.Show("Warning, could Not find the insurance profile ID " & db.PracticeChooser.ReceiverCode & ". This Is Not an Issue. If prompted, enter that exact code to import in the next dialog.")
                    Return False
                End If
            End If
            ' Uses the response's InsuranceID when no insurance code has been selected.
            If db.PracticeChooser.Selected.InsuranceCode.Length <= 0 Then db.PracticeChooser.Selected.InsuranceCode = myResponse.InsuranceID
            If db.PracticeChooser.Selected.InsuranceCode.Length <= 0 Then
                Dim myPayers As Payers = Payers.GetPayers(ECode.ListByCode, Declares.db.PracticeChooser.Selected.InsuranceCode)
                If myPayers.Count <> 1 Then
                    XtraMessageBox.Show("Warning, could Not find the insurance profile ID " & Declares.db.PracticeChooser.Selected.InsuranceCode & ". The '271' can Not be fully processed until this is corrected. If prompted, enter the exact ID to import this batch. When you exit the software, correct the profile and try.")
                    Return False
                End If
                mPayer = myPayers(0)
            End If
        End If
        ' Aligns the response's InsuranceID with the resolved payer code, or with myInsuranceCode
        ' when no payer is loaded. mPayer is not reset in this method, so it may still hold a
        ' payer from an earlier call.
        If mPayer Is Nothing Then
            If myResponse.InsuranceID <> myInsuranceCode Then
                myResponse.InsuranceID = myInsuranceCode
            End If
        Else
            If myResponse.InsuranceID <> mPayer.Code Then
                myResponse.InsuranceID = mPayer.Code
            End If
        End If

        Return True
    End Function
#End Region

#Region "  Print  "
    ''' <summary>
    ''' Exposes the egDataSet field through the posting interface. It stores and returns the same
    ''' reference without copying.
    ''' </summary>
    Public Shadows Property EligibilityDataSet() As PMS.IMapDataSet Implements PMS.IPosting.EligibilityDataSet
        Get
            Return egDataSet
        End Get
        Set(ByVal value As PMS.IMapDataSet)
            egDataSet = value
        End Set
    End Property

#End Region

End Class
