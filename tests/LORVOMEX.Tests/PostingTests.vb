Imports System.Windows.Forms
Imports CMLibrary
Imports ReportLib
Imports Xunit

' Received reports read by ReportLib and handed to LORVOMEX's posting, as the program's report
' browser does once the back end is loaded; the tests read back the rows the posting writes. The
' report's payer (BCBS), its receiver (ACMEGATE) and the aliases the practice chooser finds them by
' are set up as a practice has them.
<Collection("CM")>
Public Class PostingTests

    Public Sub New(ByVal env As CMEnvironment)
        env.CurrentPractice()
        PracticeData.Execute("DELETE FROM EVTransactions", "DELETE FROM appointments", "DELETE FROM INSCO", "DELETE FROM Insurance",
                             "DELETE FROM PatientReceivables", "DELETE FROM PatientReceivablePayments", "DELETE FROM Claim",
                             "DELETE FROM Transmission", "DELETE FROM TransmissionBatch",
                             "INSERT INTO appointments (ApptID, PatientID) VALUES (5501, 'C100')",
                             "INSERT INTO INSCO (INSCONAME, INSCODATAPAYERID) VALUES ('ACME INSURANCE', 'W123')",
                             "INSERT INTO Insurance (InsuranceCode, InsuranceName) VALUES ('BCBS', 'BLUE CROSS')")
        For Each sql As String In {"DELETE FROM tblReceiver", "DELETE FROM History", "DELETE FROM Claim", "DELETE FROM ERAPostingCodes",
                                   "INSERT INTO tblReceiver (Code, Name, ClaimNumberFormat) VALUES ('ACMEGATE', 'ACME GATEWAY', 'Numeric No Prefix >0')"}
            CMEnvironment.Execute(Declares.db.CMConnection, sql)
        Next
        CMEnvironment.Execute(Declares.db.CMDBListConnection, "DELETE FROM aliases")
        Declares.db.PostingMgr = New LORVOMEX.Posting
        Declares.db.PracticeChooser = New LORVOMEX.PracticeChooser
    End Sub

    ''' <summary>An alias of the practice chooser: reports of this type and these names belong to ACMEGATE and BCBS.</summary>
    Private Shared Sub Alias_(ByVal type As String, ByVal practiceAlias As String, ByVal receiverAlias As String)
        CMEnvironment.Execute(Declares.db.CMDBListConnection, "INSERT INTO aliases (PracticeID, AliasType, Practicealias, Receiveralias, ReceiverCode, InsuranceCode) " &
                              "VALUES (?, ?, ?, ?, 'ACMEGATE', 'BCBS')", Declares.practice.Id.ToString, type, practiceAlias, receiverAlias)
    End Sub

    Private Shared Function Posted(ByVal text As String, ByVal fileType As String, Optional ByVal quietly As Boolean = True) As ReportDescriptor
        Dim rd As ReportDescriptor = Nothing
        If quietly Then CMEnvironment.Quietly(Sub() rd = Samples.Open(text, Samples.Descriptor(fileType))) Else rd = Samples.Open(text, Samples.Descriptor(fileType))
        Return rd
    End Function

    <Fact>
    Public Sub AnEligibilityReplyIsPostedForTheAppointmentAskedAbout()
        Declares.practice.ActiveRequest = New EVRequest With {.ApptID = 5501, .PatientID = "C100"}
        Dim subscriberOnly As String = Samples.Eligibility.Replace("HL*4*3*23*0~TRN*2*5502*9MAINST~NM1*03*1*DOE*JANE~AAA*N**67*C~", "")
        Dim rd As ReportDescriptor = Nothing
        CMEnvironment.Quietly(Sub() rd = Samples.Open(subscriberOnly, Samples.Descriptor("271"), "RCV1"))
        Assert.True(rd.Posted)
        ' The reply's text, then its status (EB01 1, Active Coverage).
        Assert.Contains("EB*1**30", CStr(PracticeData.Scalar("SELECT TransactionData FROM EVTransactions WHERE [Transaction] = 'REC' AND ApptID = 5501 AND PatientID = 'C100'")))
        Assert.Equal("Eligibility is Active", PracticeData.Scalar("SELECT TransStatusMsg FROM EVTransactions WHERE [Transaction] IS NULL AND ApptID = 5501 AND PatientID = 'C100'"))
    End Sub

    ''' <summary>
    ''' A reply opened in the report browser, with no request active (the practice as the program
    ''' opens it): the payer is found by the insured's ID (INSCO), its receiver by its eligibility
    ''' entry, and the appointment is the one the reply names.
    ''' </summary>
    <Fact>
    Public Sub AnEligibilityReplyOpenedOnItsOwnIsPostedForTheAppointmentItNames()
        PracticeData.Execute("DELETE FROM Address", "DELETE FROM PayerCommunication",
                             "INSERT INTO Insurance (InsuranceCode, InsuranceName) VALUES ('ACME INSURANCE', 'ACME INSURANCE')",
                             "INSERT INTO Address (AddressName) VALUES ('ACME INSURANCE')",
                             "INSERT INTO PayerCommunication (AddressName, PayerTypeCode, PayerCommunication) VALUES ('ACME INSURANCE', 'ELIG', 'ACMEGATE')")
        Dim opened As CMPractice = Declares.practice
        Declares.practice = CMPracticeList.GetList("Practice_Code = '" & opened.Id.ToString & "'")(0)
        Try
            Assert.True(Posted(Samples.Eligibility.Replace("REF*EJ*C100", "REF*EJ*5501").Replace("HL*4*3*23*0~TRN*2*5502*9MAINST~NM1*03*1*DOE*JANE~AAA*N**67*C~", ""), "271").Posted)
        Finally
            Declares.practice = opened
        End Try
        Assert.Equal("ACME INSURANCE Eligibility is Active", PracticeData.Scalar("SELECT InsuranceCode || ' ' || TransStatusMsg FROM EVTransactions " &
                                                                               "WHERE [Transaction] IS NULL AND ApptID = 5501 AND PatientID = 'C100'"))
    End Sub

    ''' <summary>A reply for two subscribers (no dependents): each one's reply and status are written for the appointment it names.</summary>
    <Fact>
    Public Sub EachSubscriberOfAReplyIsPosted()
        Assert.Equal("5501:Eligibility is Active,5502:Eligibility Not Active", PostedStatuses(Subscribers("EB*1**30", "EB*7**30")))
        Assert.Equal("5501,5502", PracticeData.Scalar("SELECT group_concat(ApptID) FROM (SELECT ApptID FROM EVTransactions WHERE [Transaction] = 'REC' ORDER BY rowid)"))
        Assert.Equal("1,2", PracticeData.Scalar("SELECT group_concat(TransID) FROM (SELECT TransID FROM EVTransactions WHERE [Transaction] = 'REC' ORDER BY rowid)"))
        ' Each status row's TransID, CommID and CheckID.
        Assert.Equal("1:1:1,2:2:2", PracticeData.Scalar("SELECT group_concat(TransID || ':' || CommID || ':' || CheckID) FROM (SELECT TransID, CommID, CheckID FROM EVTransactions WHERE [Transaction] IS NULL ORDER BY rowid)"))
    End Sub

    ''' <summary>A reply's payer is looked up by the insured's ID (INSCO); the lookup closes its connection, so a pool of one serves each post.</summary>
    <Fact>
    Public Sub APoolOfOneConnectionServesEachPost()
        Dim reply As String = Subscribers("EB*1**30")
        Declares.db.PracticeConnectionString = PracticeData.Practice & ";Max Pool Size=1;Application Name=PoolOfOne"
        PostedStatuses(reply)
        PostedStatuses(reply)
    End Sub

    ''' <summary>
    ''' EB01 1 to 5 are active, 6, 7 and A not: read from the benefit of service type 30, else of a
    ''' UB type, else from the first benefit.
    ''' </summary>
    <Fact>
    Public Sub ACoverageIsActiveOrNotByItsEB01()
        Assert.Equal("5501:Eligibility Not Active,5502:Eligibility is Active,5503:Eligibility Not Active,5504:Eligibility is Active",
                     PostedStatuses(Subscribers("EB*6**30", "EB*5**30", "EB*1**98~EB*6**UB", "EB*5**98")))
    End Sub

    ''' <summary>
    ''' The sample reply with subscribers, of the benefits given, in place of the first and its
    ''' dependent; each names its appointment (5501 on), as a reply to the program's request does.
    ''' </summary>
    Private Shared Function Subscribers(ByVal ParamArray benefits() As String) As String
        For i As Integer = 1 To benefits.Length - 1
            PracticeData.Execute(String.Format("INSERT INTO appointments (ApptID, PatientID) VALUES ({0}, 'C{1}')", 5501 + i, 100 + i))
        Next
        Dim loops As String = String.Concat(benefits.Select(Function(eb, i) String.Format("HL*{0}*2*22*0~TRN*2*{1}*9MAINST~NM1*IL*1*DOE*JOHN{0}****MI*W123~REF*EJ*{1}~{2}~", i + 3, 5501 + i, eb)))
        Return Samples.Eligibility.Substring(0, Samples.Eligibility.IndexOf("HL*3*")) & loops & Samples.Eligibility.Substring(Samples.Eligibility.IndexOf("SE*"))
    End Function

    ''' <summary>Posts the reply with no request active and returns the appointments and statuses written, in order.</summary>
    Private Shared Function PostedStatuses(ByVal reply As String) As String
        Declares.practice.ActiveRequest = New EVRequest
        Dim rd As ReportDescriptor = Nothing
        CMEnvironment.Quietly(Sub() rd = Samples.Open(reply, Samples.Descriptor("271"), "RCV1"))
        Assert.True(rd.Posted)
        Return CStr(PracticeData.Scalar("SELECT group_concat(ApptID || ':' || TransStatusMsg) FROM (SELECT * FROM EVTransactions WHERE [Transaction] IS NULL ORDER BY rowid)"))
    End Function

    ''' <summary>A reply from a payer the practice does not know is not posted, so it stays listed.</summary>
    <Fact>
    Public Sub AReplyOfAnUnknownPayerIsNotMarkedPosted()
        Dim shown As New List(Of String)
        Answering(Function(f)
                      shown.Add(f.Text)
                      Return False
                  End Function, Sub() Assert.False(Posted(Samples.Eligibility.Replace("MI*W123", "MI*Z999"), "271", False).Posted))
        Assert.Single(shown)
        Assert.Equal(0L, PracticeData.Scalar("SELECT COUNT(*) FROM EVTransactions"))
    End Sub

    ''' <summary>
    ''' A remittance from BCBS with no alias: the chooser asks by the payer's code. An answer naming
    ''' no receiver is not kept, so the next remittance asks again; one naming ACMEGATE is kept as a
    ''' remittance's alias, even after a reply of another type.
    ''' </summary>
    <Fact>
    Public Sub AChoosersAnswerIsKeptOnlyWhenItsReceiverExists()
        Dim asked As New List(Of String)
        Dim answers As New Queue(Of String)({"NOSUCH", "ACMEGATE"})
        Dim chooser As New Func(Of Form, Boolean)(
            Function(f)
                If TypeOf f IsNot LORVOMEX.PracticeChooser Then Return False
                asked.Add(f.Text)
                f.Controls.OfType(Of TableLayoutPanel).Single.Controls.OfType(Of TextBox).First.Text = answers.Dequeue
                CType(f.AcceptButton, Button).PerformClick()
                Return True
            End Function)
        Answering(chooser, Sub() Posted(Samples.Remit, "835", False))
        Answering(chooser, Sub() Posted(Samples.Remit, "835", False))
        Assert.Equal({"Receiver of the remittance from BCBS", "Receiver of the remittance from BCBS"}, asked)
        Dim saved As New AliasItems
        saved.Fetch()
        Assert.Equal("3 BCBS ACMEGATE", String.Join("|", saved.Cast(Of AliasItem).Select(Function(a) a.AliasType & " " & a.InsuranceCode & " " & a.ReceiverCode)))
        Declares.db.PracticeChooser.Type = "EligibilityVerificationReceived"
        Answering(chooser, Sub() Posted(Samples.Remit, "835", False))
        Assert.Equal(2, asked.Count)
    End Sub

    ''' <summary>Runs the job, handing each dialog it opens to answer; one not answered (False) is cancelled.</summary>
    Private Shared Sub Answering(ByVal answer As Func(Of Form, Boolean), ByVal job As Action)
        Using timer As New Timer With {.Interval = 100}
            AddHandler timer.Tick, Sub()
                                       For Each f As Form In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Modal).ToList
                                           If answer(f) Then Continue For
                                           f.DialogResult = DialogResult.Cancel
                                           f.Close()
                                       Next
                                   End Sub
            timer.Start()
            job()
        End Using
    End Sub

    <Fact>
    Public Sub ARequestWithNoReplyIsPostedWithWhatTheSendingSaid()
        Declares.practice.ActiveRequest = New EVRequest With {.ApptID = 5501, .PatientID = "C100"}
        CMEnvironment.Quietly(Sub() Assert.True(Declares.db.PostingMgr.Post271_NoResponse(New EligibilityResponse, "No connection to the receiver")))
        Assert.Equal("No connection to the receiver", PracticeData.Scalar("SELECT TransactionData FROM EVTransactions WHERE [Transaction] = 'REC'"))
    End Sub

    ''' <summary>
    ''' The claim token 1042-BCBS names the payer; the first line is found by its REF*6R, the second
    ''' (of another case) by its date and claim. Post on the remittance writes a payment row for each
    ''' line paid and an adjustment for the contractual one.
    ''' </summary>
    <Fact>
    Public Sub ARemittanceIsPostedToTheReceivablesItPays()
        Alias_("3", "", "")
        PracticeData.Execute("INSERT INTO PatientReceivables (Id, ClaimId, CaseNumber, PatientId, PatientLastName, Date, Code, Mod1, Units, Amount, InsurerId, InsurerLookupCode) " &
                             "VALUES (777, 1042, 3, 'C100', 'DOE', '2019-12-16 00:00:00', '99213', '25', 1, 120, 'BCBS', 'BCBS')",
                             "INSERT INTO PatientReceivables (Id, ClaimId, CaseNumber, PatientId, PatientLastName, Date, Code, Units, Amount, InsurerId, InsurerLookupCode) " &
                             "VALUES (778, 1042, 4, 'C100', 'DOE', '2019-12-15 00:00:00', '85025', 1, 80, 'BCBS', 'BCBS')")
        Assert.Empty(PostedRemit(Samples.Remit))
        Assert.Equal("3:2:100 3:8:-20 4:2:60", PracticeData.Scalar("SELECT group_concat(CaseNumber || ':' || FromType || ':' || CAST(Amount AS int), ' ') FROM " &
                                                                   "(SELECT * FROM PatientReceivablePayments WHERE AppliedTo = 1042 ORDER BY CaseNumber, FromType)"))
    End Sub

    ''' <summary>
    ''' Posts a remittance through its viewer's Post button, with ACMEGATE's posting codes and the
    ''' default ones set up; the titles of the other dialogs it showed.
    ''' </summary>
    Private Shared Function PostedRemit(ByVal text As String) As List(Of String)
        For Each code As String() In {New String() {"PaymentCode", "INSPAY", "2"}, New String() {"45", "WO45", "8"}}
            CMEnvironment.Execute(Declares.db.CMConnection, "INSERT INTO ERAPostingCodes (Receiver, ERACode, PMSCode, PMSCodeType) VALUES ('ACMEGATE', ?, ?, ?)", code(0), code(1), CInt(code(2)))
        Next
        With Declares.practice.Options
            .ERADefaultPostingCodeDeductible = "DED"
            .ERADefaultPostingCodeAdjustment = "ADJ"
            .ERADefaultPostingCodeTakeBack = "TKB"
        End With
        Dim asked As New List(Of String)
        Using timer As New Timer With {.Interval = 100}
            AddHandler timer.Tick, Sub()
                                       For Each f As Form In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Modal).ToList
                                           If TypeOf f Is LORVOMEX.RemitViewer Then
                                               f.Controls.OfType(Of FlowLayoutPanel).Single.Controls.OfType(Of Button).Single(Function(b) b.Text = "Post").PerformClick()
                                           Else
                                               asked.Add(f.Text)
                                               f.Close()
                                           End If
                                       Next
                                   End Sub
            timer.Start()
            Assert.True(Samples.Open(text, Samples.Descriptor("835")).Posted)
        End Using
        Return asked
    End Function

    ''' <summary>
    ''' A claim paid as secondary, its first service without a date of its own: the payer is the
    ''' patient's other coverage than the one of the visit on the claim's date, and its receiver
    ''' comes from the aliases without asking.
    ''' </summary>
    <Fact>
    Public Sub ASecondaryRemittanceFindsItsPayerByTheVisitOfItsDate()
        Alias_("3", "OTHER PAYEE", "OTHER TRACE")
        PracticeData.Execute("DELETE FROM Visit", "DELETE FROM InsuranceCoverage",
                             "INSERT INTO Visit (VisitId, PolicyPK, Patient, ServiceBeginDate) VALUES (1, 1, '1042', '2019/12/15')",
                             "INSERT INTO InsuranceCoverage (PK, Insurer, Patient, MyPriority) VALUES (1, 'A1', '1042', 1)",
                             "INSERT INTO InsuranceCoverage (PK, Insurer, Patient, MyPriority) VALUES (2, 'A2', '1042', 2)",
                             "INSERT INTO Insurance (Code, Address) VALUES ('MEDI', 'A1')", "INSERT INTO Insurance (Code, Address) VALUES ('BCBS', 'A2')")
        Assert.Empty(PostedRemit(Samples.Remit.Replace("CLP*1042-BCBS*1*", "CLP*1042*2*").Replace("DTM*472*20191216~", "")))
    End Sub

    <Fact>
    Public Sub AClaimStatusReplyIsWrittenToEachClaimsHistory()
        Alias_("StatusReceived", "S123", "12345")
        Assert.True(Posted(Samples.Status, "277").Posted)
        Assert.StartsWith("1042 Archives\", CStr(CMEnvironment.Scalar(Declares.db.CMConnection,
            "SELECT Code || ' ' || FileName FROM History WHERE ActivityType = " & CInt(HistoryActivityType.StatusReceived))))
    End Sub

    ''' <summary>Group 17's first claim file was accepted and its second rejected: the rejected batch is marked acknowledged.</summary>
    <Fact>
    Public Sub AnAcknowledgementMarksTheBatchesItNames()
        For Each batch As String() In {New String() {"0001", "H"}, New String() {"0002", "P"}}
            CMEnvironment.Execute(Declares.db.CMConnection, "INSERT INTO Claim (BatchNumber, Status) VALUES (?, ?)", batch(0), batch(1))
        Next
        PracticeData.Execute("INSERT INTO Claim (ClaimID, BatchNumber, Status) VALUES ('1042', 2, 'P')")
        Assert.True(Posted(Samples.Acknowledgement, "999").Posted)
        Assert.Equal("ACK", PracticeData.Scalar("SELECT Status FROM Claim WHERE BatchNumber = 2"))
        Assert.Equal("1:[Accepted]: report.999 2:[Rejected]: report.999", CMEnvironment.Scalar(Declares.db.CMConnection,
            "SELECT group_concat(BatchID || ':' || Note, ' ') FROM (SELECT * FROM History WHERE ActivityType = " & CInt(HistoryActivityType.ClaimAcknowledged) & " ORDER BY BatchID)"))
    End Sub

    ''' <summary>The machine response to file F0042 (sent through ACMEGATE): claim 1043 was rejected.</summary>
    <Fact>
    Public Sub AMachineResponseMarksTheRejectedBatches()
        CMEnvironment.Execute(Declares.db.CMDBListConnection, "DELETE FROM Batch_log")
        CMEnvironment.Execute(Declares.db.CMDBListConnection, "INSERT INTO Batch_log (Practice_ID, Receiver, FileNumber, Date_Created) VALUES (?, 'ACMEGATE', 'F0042', NOW())", Declares.practice.Id.ToString)
        PracticeData.Execute("INSERT INTO Claim (ClaimID, BatchNumber, Status, Processed) VALUES ('1043', 1043, 'P', 0)",
                             "INSERT INTO Transmission (ID, Status) VALUES (9, 'S')", "INSERT INTO TransmissionBatch (Transmission, BatchNumber) VALUES (9, 1043)")
        Dim rd As ReportDescriptor = Nothing
        CMEnvironment.Quietly(Sub() rd = Samples.OpenResponse(Samples.MachineResponse, Samples.Descriptor("MRR")))
        Assert.True(rd.Posted)
        Assert.Equal("J J", PracticeData.Scalar("SELECT (SELECT Status FROM Claim WHERE BatchNumber = 1043) || ' ' || (SELECT Status FROM Transmission WHERE ID = 9)"))
        Assert.Equal("1042 1043", CMEnvironment.Scalar(Declares.db.CMConnection,
            "SELECT group_concat(BatchID, ' ') FROM (SELECT * FROM History WHERE ActivityType = " & CInt(HistoryActivityType.StatusReceived) & " ORDER BY BatchID)"))
    End Sub

End Class
