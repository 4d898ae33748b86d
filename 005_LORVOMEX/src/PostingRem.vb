' Matches one service line of an 835 remittance to a service record in the practice database. It
' then copies that record's chart, case, claim, provider, modifiers, units and amount into the
' remit's PMSService and into mMasterItem. FindRemitService tries FindServiceByREF6R first, then a
' claim-number query built from CLP01, then FindServiceByName in modes 0, 1 and 2, with
' FindServiceByNameandID between modes 0 and 1 when the practice option allows it. Both
' query-based matchers set responsibility from the payer code, falling back to a second
' insurer-reference query against mPayer.DestinationID, and then pass it through
' CheckForSameInsuranceClassForPrimSec. The shared state read or written is mReceiver, mPayer,
' mMasterItem and db.
Imports System.Diagnostics.EventLog
Imports CMLibrary
Imports BelriBex.Common
Imports SoltaLio
Imports DevExpress.XtraReports.UI
Imports System.Text.RegularExpressions

Partial Public Class Posting
    Implements PMS.IPosting

    ''' <summary>
    ''' Returns the matched service record number, writing the match into remitSvc.PMSService and
    ''' mMasterItem as a side effect. A positive REF6R result ends the search at once. Each later
    ''' fallback runs only while ID is exactly 0, so a result of 0 from every step means no match.
    ''' </summary>
    Private Function FindRemitService(ByVal remitSvc As ReportLib.RemitService) As Integer
        Dim ID As Integer = FindServiceByREF6R(remitSvc)
        If ID > 0 Then
            Return ID
        End If
        Dim remitnm As String = ""
        ' -1 is the "no claim number" value. A parsed 0 is turned into -1 too, so the @ClaimNumber
        ' test is never made against 0.
        Dim claimNumber As Integer = -1
        Dim clpNumber As String = ""
        Dim firstInsCode As String = ""
        Dim secondInsCode As String = ""
        Dim assigneeInsCode As String = ""
        ' A valid claim token takes priority over the receiver's format. The claim number comes
        ' from the token and no CLP text is matched.
        If remitSvc.Claim.TokenIsValid Then
            claimNumber = CInt(remitSvc.Claim.Token_ClaimNumber)
            If claimNumber = 0 Then claimNumber = -1
            clpNumber = ""
        ElseIf mReceiver.ClaimNumberFormat = R835ClaimNumberFormat.ClaimNumber Then
            ' The first run of digits anywhere in CLP01 becomes the claim number. For example,
            ' "AB123-4" gives 123. A digit run beyond Integer range makes CInt throw.
            Dim mtch As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(remitSvc.Claim.CLP01, "\d+")
            If mtch.Success Then
                claimNumber = CInt(mtch.ToString)
                If claimNumber = 0 Then claimNumber = -1
            End If
            clpNumber = ""

        ElseIf mReceiver.ClaimNumberFormat = R835ClaimNumberFormat.FirstCLPWord Then
            ' The whole CLP01 text is matched against the chart number, and no numeric claim
            ' number is used.
            clpNumber = remitSvc.Claim.CLP01
            claimNumber = -1
        ElseIf mReceiver.ClaimNumberFormat = R835ClaimNumberFormat.DigitsAtStart Then
            ' A leading "digits-hyphen" prefix is removed to give the CLP text, and the leading
            ' digits give the claim number. For example, "123-ABC" gives clpNumber "ABC" and
            ' claimNumber 123, while "123ABC" gives clpNumber "" and claimNumber 123. Replace
            ' removes every occurrence of the prefix text, not only the first.
            Dim mtch As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(remitSvc.Claim.CLP01, "^\d+\-")
            If mtch.Success Then
                clpNumber = remitSvc.Claim.CLP01.Replace(mtch.ToString, "")
            End If
            mtch = System.Text.RegularExpressions.Regex.Match(remitSvc.Claim.CLP01, "^\d+")
            If mtch.Success Then
                claimNumber = CInt(mtch.ToString)
                If claimNumber = 0 Then claimNumber = -1
            End If
        ElseIf mReceiver.ClaimNumberFormat = R835ClaimNumberFormat.DigitsAtEnd Then
            ' Trailing digits become the claim number. For example, "ABC-456" gives 456. With any
            ' other format value, both keys keep their defaults of "" and -1.
            Dim mtch As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(remitSvc.Claim.CLP01, "\d+$")
            If mtch.Success Then
                claimNumber = CInt(mtch.ToString)
                If claimNumber = 0 Then claimNumber = -1
            End If
            clpNumber = ""
        End If

        ' Finds policies in cases whose status is not 'C' where the chart number, as text, equals
        ' the CLP text or the policy number equals the claim number. The newest policy comes
        ' first. The assignment row is left-joined only when its referring doctor number equals
        ' the payer code in the slot that holds it.
        Using cmd As New SqlClient.SqlCommand
            cmd.Connection = New SqlClient.SqlConnection(db.PracticeConnectionString)
            cmd.CommandType = CommandType.Text
            ' A timeout of 0 lets the query run without a time limit.
            cmd.CommandTimeout = 0
            cmd.CommandText = "select p.recordnumber, p.patientnumber as ""PolicyCase"", p.policynumberforpatient as ""ClaimNumber"", " & _
                              "s.PrimaryInsCoPayable as ""Primary"", s.SecondaryInsCoPayable as ""Secondary"", s.TertiaryInsCoPayable as ""Tertiary"", A.asn_Name " & _
                              "From Policy P,Scases C, patientDemographics s " & _
                              "LEFT OUTER JOIN Assignments A ON ( (s.PrimaryInsCoPayable = a.ReferringDoctorNumber AND A.ReferringDoctorNumber = @PrimaryCode)  OR (s.SecondaryInsCoPayable = a.ReferringDoctorNumber AND A.ReferringDoctorNumber = @SecondaryCode) OR (s.TertiaryInsCoPayable= a.ReferringDoctorNumber AND A.ReferringDoctorNumber = @TertiaryCode) ) " & _
                              "Where (" & _
                              "Cast(p.ChartNumber as varchar(50)) = @ClpNo " & _
                              "OR p.PolicyNumberForPatient = @ClaimNumber" & _
                              ") and p.InsuredsPatientRecordNumber = s.RecordNumber and p.PatientNumber = c.CaseNumber and C.CaseStatus<>'C' " & _
                              "ORDER BY p.CreationDate DESC"

            cmd.Parameters.AddWithValue("@DateFrom", remitSvc.DateFrom)
            cmd.Parameters.AddWithValue("@ClpNo", clpNumber)
            cmd.Parameters.AddWithValue("@ClaimNumber", claimNumber)
            ' The assignment joined is the one of the remit's payer, in whichever slot holds it.
            For Each slot As String In New String() {"@PrimaryCode", "@SecondaryCode", "@TertiaryCode"}
                cmd.Parameters.AddWithValue(slot, mPayer.Code)
            Next
            cmd.Connection.Open()
            ' Csla's SafeDataReader returns empty strings and zeros for database nulls, so the
            ' string comparisons below never see Nothing.
            Using rdr As New Csla.Data.SafeDataReader(cmd.ExecuteReader)
                Dim responsibility As String = ""
                Dim insCode As String = ""
                ' Rows are examined newest first, and the first row that passes every test is
                ' taken, because the match ends with Exit While.
                While rdr.Read
                    ' And binds tighter than Or in VB, so the "AD" prefix test on SVC01 only
                    ' qualifies the SecondaryCode comparison. Or also evaluates all three
                    ' comparisons rather than short-circuiting.
                    If rdr.GetString("PatientCode") = remitSvc.ServiceCode Or _
                       rdr.GetString("PrimaryCode") = remitSvc.ServiceCode Or _
                       rdr.GetString("SecondaryCode") = remitSvc.ServiceCode And _
                       remitSvc.SVC01.StartsWith("AD") Then
                        ' All four modifiers must equal the remit's exactly. Any difference moves
                        ' on to the next row.
                        If rdr.GetString("M1") <> remitSvc.M1 Then Continue While
                        If rdr.GetString("M2") <> remitSvc.M2 Then Continue While
                        If rdr.GetString("M3") <> remitSvc.M3 Then Continue While
                        If rdr.GetString("M4") <> remitSvc.M4 Then Continue While
                        ' When the practice option is on, the patient's last name must also match
                        ' the remit's patient name, ignoring case.
                        If Declares.practice.Options.RemitMatchLastName Then
                            If String.Compare(rdr.GetString("LastName"), remitSvc.Claim.PatientName03, True) <> 0 Then
                                Continue While
                            End If
                        End If

                        ' Copies the winning row into the remit's PMS service. Amount is read as
                        ' Decimal and stored as Double.
                        ID = rdr.GetInt32("RecordNumber")
                        remitSvc.PMSService.ChartNumber = rdr.GetString("ChartNumber")
                        remitSvc.PMSService.CaseNumber = rdr.GetInt32("CaseNumber")
                        remitSvc.PMSService.ClaimNumber = rdr.GetInt32("ClaimNumber")
                        remitSvc.PMSService.ProviderCode = rdr.GetString("ProviderCode")
                        remitSvc.PMSService.DateFrom = rdr.GetDateTime("BillingDate")
                        remitSvc.PMSService.Mod1 = rdr.GetString("M1")
                        remitSvc.PMSService.Mod2 = rdr.GetString("M2")
                        remitSvc.PMSService.Mod3 = rdr.GetString("M3")
                        remitSvc.PMSService.Mod4 = rdr.GetString("M4")
                        remitSvc.PMSService.ServiceCode = remitSvc.ServiceCode
                        remitSvc.PMSService.ServiceID = rdr.GetInt32("ServiceID")
                        remitSvc.PMSService.Units = rdr.GetFloat("Units")
                        remitSvc.PMSService.Amount = CDbl(rdr.GetDecimal("Amount"))

                        ' mMasterItem mirrors the chart, case and claim of the match so the rest
                        ' of the posting uses the same record.
                        mMasterItem.ChartNumber = remitSvc.PMSService.ChartNumber
                        mMasterItem.CaseNumber = remitSvc.PMSService.CaseNumber
                        mMasterItem.ClaimID = remitSvc.PMSService.ClaimNumber
                        ' The payer code is the default insurance code. It is replaced by a
                        ' reference code only when the insurer lookup below finds one.
                        insCode = mPayer.Code

                        ' The payer code is trimmed and upper-cased before it is compared, but the
                        ' row's codes are compared as stored. Patient is checked first, then
                        ' primary, then secondary.
                        If rdr.GetString("PatientCode") = Trim(mPayer.Code.ToUpper) Then
                            responsibility = ReportLib.eResporg.Patient
                        ElseIf rdr.GetString("PrimaryCode") = Trim(mPayer.Code.ToUpper) Then
                            responsibility = ReportLib.eResporg.Primary
                        ElseIf rdr.GetString("SecondaryCode") = Trim(mPayer.Code.ToUpper) Then
                            responsibility = ReportLib.eResporg.Secondary
                        Else
                            ' The payer is not named directly in the row, so the row's primary,
                            ' secondary and assignee codes are kept for the insurer-reference
                            ' lookup and for the class check after it.
                            firstInsCode = rdr.GetString("PrimaryCode")
                            secondInsCode = rdr.GetString("SecondaryCode")
                            assigneeInsCode = rdr.GetString("asn_name")
                            Dim insRef As String = "(Ins1=" & firstInsCode & " Ins2=" & secondInsCode & " Asgn=" & assigneeInsCode _
                            & ")"
                            ' Closing here means this reader cannot be read again, so the loop
                            ' must end after this row. The Exit While at the end of the match
                            ' ensures that.
                            rdr.Close() ' must close in order to process second qry, then reopen
                            ' Without a destination ID there is nothing to compare reference codes
                            ' against, so responsibility becomes Unknow.
                            If Not String.IsNullOrEmpty(mPayer.DestinationID) Then
                                Using cmd2 As New SqlClient.SqlCommand
                                    cmd2.Connection = New SqlClient.SqlConnection(db.PracticeConnectionString)
                                    cmd2.CommandType = CommandType.Text
                                    ' Lists the insurer reference rows whose trimmed insurer code
                                    ' equals any of the three captured codes, each joined to its
                                    ' reference entry by insurer number.
                                    cmd2.CommandText = "select rtrim(i.InsurerReference) as ""InsurerCode"",r.ReferringDoctorReference as ""RefCode"", rtrim(asn_name) " & _
                                      "From Policy P, InsurerReference R, Insurer I " & _
                                      "LEFT OUTER JOIN Assignments A ON I.InsurerReference = A.ReferringDoctorNumber " & _
                                      "Where " & _
                                      "rtrim(i.InsurerReference) = @InsCode1 AND I.InsurerNumber=R.ReferringDoctorNumber " & _
                                        " OR @InsCode2 = rtrim(i.InsurerReference) AND I.InsurerNumber=R.ReferringDoctorNumber " & _
                                        " OR @InsCode3 = rtrim(i.InsurerReference) AND I.InsurerNumber=R.ReferringDoctorNumber "
                                    cmd2.Parameters.AddWithValue("@InsCode1", firstInsCode)
                                    cmd2.Parameters.AddWithValue("@InsCode2", secondInsCode)
                                    cmd2.Parameters.AddWithValue("@InsCode3", assigneeInsCode)
                                    cmd2.Connection.Open()
                                    Using rdr2 As New Csla.Data.SafeDataReader(cmd2.ExecuteReader)
                                        While rdr2.Read
                                            ' A row counts only when its reference code equals the
                                            ' payer's destination ID, ignoring case. Its insurer
                                            ' code then picks the slot, tested in the order
                                            ' primary, secondary, assignee, and the first
                                            ' qualifying row wins.
                                            If String.Compare(rdr2.GetString("RefCode"), mPayer.DestinationID, True) = 0 Then
                                                If rdr2.GetString("InsurerCode") = firstInsCode Then
                                                    responsibility = ReportLib.eResporg.Primary
                                                    insCode = rdr2.GetString("RefCode")
                                                    Exit While
                                                ElseIf rdr2.GetString("InsurerCode") = secondInsCode Then
                                                    responsibility = ReportLib.eResporg.Secondary
                                                    insCode = rdr2.GetString("RefCode")
                                                    Exit While
                                                ElseIf rdr2.GetString("InsurerCode") = assigneeInsCode Then
                                                    responsibility = ReportLib.eResporg.Assignee
                                                    insCode = rdr2.GetString("RefCode")
                                                    Exit While
                                                End If
                                            End If

                                        End While

                                        rdr2.Close()
                                    End Using
                                    cmd2.Connection.Close()
                                End Using
                                ' No row carried the destination ID, so the responsibility is
                                ' recorded as Unknow instead of being left empty.
                                If String.IsNullOrEmpty(responsibility) Then
                                    responsibility = ReportLib.eResporg.Unknow
                                End If
                            Else
                                responsibility = ReportLib.eResporg.Unknow
                            End If
                        End If

                        ' Any exception from the class check is caught and ignored, so
                        ' responsibility keeps the value computed above.
                        Try
                            ' firstInsCode and secondInsCode are still empty unless the fallback
                            ' branch ran. So for a direct primary or secondary match, the class
                            ' check receives an empty code.
                            responsibility = CheckForSameInsuranceClassForPrimSec(responsibility, mPayer.DestinationID, firstInsCode, secondInsCode)

                        Catch ex As Exception

                        End Try


                        ' The same responsibility goes to both the master item and the PMS
                        ' service. The insurance code is the payer code or the matched reference
                        ' code.
                        mMasterItem.Responsibility = responsibility
                        remitSvc.PMSService.InsuranceCode = insCode
                        remitSvc.PMSService.Responsibility = responsibility
                        Exit While
                    End If

                End While
                ' The reader may already have been closed inside the loop by the insurer lookup,
                ' so it is closed here only if still open.
                If Not rdr.IsClosed Then
                    rdr.Close()
                End If
            End Using
            cmd.Connection.Close()
        End Using
        ' Totals are fetched only for a match found by this query, because the fallbacks below are
        ' separate matchers.
        If ID > 0 Then
            GetServiceTotals(remitSvc)
        End If
        ' The fallback order is name mode 0, then name plus insured ID when RemitMatchFullNameID
        ' is set, then name mode 1, then name mode 2. Each runs only while nothing has matched
        ' yet.
        If ID = 0 Then
            ID = FindServiceByName(remitSvc, 0)
        End If

        If ID = 0 AndAlso Declares.practice.Options.RemitMatchFullNameID Then
            ID = FindServiceByNameandID(remitSvc)

        End If

        If ID = 0 Then
            ID = FindServiceByName(remitSvc, 1)
        End If

        If ID = 0 Then
            ID = FindServiceByName(remitSvc, 2)
        End If
        Return ID

    End Function

    ''' <summary>
    ''' Works in two steps. It first collects the case numbers of open cases whose patient name and
    ''' insured ID match the remit's claim. It then looks for a policy with the remit's CLP01 as its
    ''' policy number within those patients only. It returns 0 when either step finds nothing, and
    ''' otherwise the matched record number after filling in the PMS service and master item.
    ''' </summary>
    Private Function FindServiceByNameandID(ByVal remitsvc As ReportLib.RemitService) As Integer
        Dim retVl As Integer = 0
        Dim remitnm As String = ""
        Dim idList As List(Of Integer) = New List(Of Integer)
        Dim firstInsCode As String = ""
        Dim secondInsCode As String = ""
        Dim assigneeInsCode As String = ""
        Using cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand
            cmd.Connection = New SqlClient.SqlConnection(db.PracticeConnectionString)
            cmd.CommandType = CommandType.Text
            cmd.CommandTimeout = 0
            ' Distinct case numbers where the insured ID equals the policy's insurer ID or the
            ' patient's primary or secondary payable code. The last name must match exactly, and
            ' the stored first name must start with the remit's first name.
            cmd.CommandText = "select distinct p.patientnumber" & _
                              " From Policy P,scases C,PatientDemographics PD" & _
                              " Where " & _
                              "(p.InsurerIDForpatient = @InsNum OR PD.PrimaryInsCoPayable = @InsNum OR  PD.SecondaryInsCoPayable = @InsNum)" & _
                              " AND PD.LastName = @LastName AND PD.FirstName like @FirstName + '%'" & _
                              " and p.InsuredsPatientRecordNumber = PD.RecordNumber and p.PatientNumber = c.CaseNumber" & _
                              " and C.CaseStatus<>'C'"
            cmd.Parameters.AddWithValue("@InsNum", remitsvc.Claim.InsuredID)
            ' Names are upper-cased before matching. The LIKE prefix means a remit first name "JO"
            ' accepts a stored "JOHN" or "JOSEPH".
            cmd.Parameters.AddWithValue("@LastName", remitsvc.Claim.PatientName03.ToUpper)
            cmd.Parameters.AddWithValue("@FirstName", remitsvc.Claim.PatientName04.ToUpper)

            cmd.Connection.Open()
            Using rdr As New Csla.Data.SafeDataReader(cmd.ExecuteReader)
                While rdr.Read
                    idList.Add(rdr.GetInt32("PatientNumber"))
                End While
            End Using
            cmd.Connection.Close()
            ' No candidate patients means the second query would have an empty IN list, so the
            ' method returns 0 here.
            If idList.Count = 0 Then
                Return retVl
            End If
            ' Builds the IN list from integers only. For example, case numbers 12 and 40 become
            ' "12,40" after the trailing comma is trimmed.
            Dim inList As String = ""
            For Each id As Integer In idList
                inList &= id & ","
            Next
            inList = inList.TrimEnd(","c)
            ' The computed InsNum column is 1, 2 or 3 for the first slot whose payable code or
            ' joined assignment equals the insured ID, and -1 otherwise. The query is limited to
            ' policies numbered exactly CLP01, in open cases, among the collected patients, newest
            ' first.
            cmd.CommandText = String.Format("select p.recordnumber, p.patientnumber as ""PolicyCase"", p.policynumberforpatient as ""ClaimNumber"", " & _
                              "s.PrimaryInsCoPayable as ""Primary"", s.SecondaryInsCoPayable as ""Secondary"", s.TertiaryInsCoPayable as ""Tertiary"", ""InsNum""=  " & _
      "Case When s.PrimaryInsCoPayable =@InsNum1 OR A.ReferringDoctorNumber = @InsNum2 Then 1 " & _
      "       When s.SecondaryInsCoPayable =@InsNum3 OR A.ReferringDoctorNumber = @InsNum4 Then 2 " & _
      "       When s.TertiaryInsCoPayable =@InsNum5 OR A.ReferringDoctorNumber = @InsNum6 Then 3" & _
      " Else -1 end, A.asn_Name " & _
"From Policy P,Scases C, patientDemographics s " & _
"LEFT OUTER JOIN Assignments A ON ( (s.PrimaryInsCoPayable = a.ReferringDoctorNumber AND A.ReferringDoctorNumber = @PrimaryCode)  OR (s.SecondaryInsCoPayable = a.ReferringDoctorNumber AND A.ReferringDoctorNumber = @SecondaryCode) OR (s.TertiaryInsCoPayable= a.ReferringDoctorNumber AND A.ReferringDoctorNumber = @TertiaryCode) )" & _
"Where " & _
" p.policynumberforpatient = @ClaimNumber AND " & _
 "p.InsuredsPatientRecordNumber = s.RecordNumber " & _
"and p.PatientNumber = c.CaseNumber " & _
"and C.CaseStatus<>'C' and s.PatientNumber in ({0})" & _
"ORDER BY p.CreationDate DESC", inList)

            ' The same command object is reused, so the first query's parameters stay in the
            ' collection alongside the new ones.
            cmd.Parameters.AddWithValue("@DateFrom", remitsvc.DateFrom)
            ' The insured's number in each slot's test, the payer's assignment and the claim.
            For i As Integer = 1 To 6
                cmd.Parameters.AddWithValue("@InsNum" & i, remitsvc.Claim.InsuredID)
            Next
            For Each slot As String In New String() {"@PrimaryCode", "@SecondaryCode", "@TertiaryCode"}
                cmd.Parameters.AddWithValue(slot, mPayer.Code)
            Next
            ' The raw CLP01 text is the claim number here, with no parsing by the receiver's claim
            ' number format.
            cmd.Parameters.AddWithValue("@ClaimNumber", remitsvc.Claim.CLP01)
            cmd.Connection.Open()
            Using rdr2 As New Csla.Data.SafeDataReader(cmd.ExecuteReader)
                Dim responsibility As String = ""
                Dim insCode As String = ""
                While rdr2.Read
                    ' Uses the same row test as FindRemitService, including VB's And-before-Or
                    ' grouping around the "AD" test.
                    If rdr2.GetString("PatientCode") = remitsvc.ServiceCode Or _
                       rdr2.GetString("PrimaryCode") = remitsvc.ServiceCode Or _
                       rdr2.GetString("SecondaryCode") = remitsvc.ServiceCode And _
                       remitsvc.SVC01.StartsWith("AD") Then
                        ' Only the modifiers are checked here. Names were already constrained by
                        ' the first query, and no RemitMatchLastName test is made.
                        If rdr2.GetString("M1") <> remitsvc.M1 Then Continue While
                        If rdr2.GetString("M2") <> remitsvc.M2 Then Continue While
                        If rdr2.GetString("M3") <> remitsvc.M3 Then Continue While
                        If rdr2.GetString("M4") <> remitsvc.M4 Then Continue While
                        ' The first row that passes, which is the newest policy, supplies the
                        ' record number and every PMS service field.
                        retVl = rdr2.GetInt32("RecordNumber")
                        remitsvc.PMSService.ChartNumber = rdr2.GetString("ChartNumber")
                        remitsvc.PMSService.CaseNumber = rdr2.GetInt32("CaseNumber")
                        remitsvc.PMSService.ClaimNumber = rdr2.GetInt32("ClaimNumber")
                        remitsvc.PMSService.ProviderCode = rdr2.GetString("ProviderCode")
                        remitsvc.PMSService.DateFrom = rdr2.GetDateTime("BillingDate")
                        remitsvc.PMSService.Mod1 = rdr2.GetString("M1")
                        remitsvc.PMSService.Mod2 = rdr2.GetString("M2")
                        remitsvc.PMSService.Mod3 = rdr2.GetString("M3")
                        remitsvc.PMSService.Mod4 = rdr2.GetString("M4")
                        remitsvc.PMSService.ServiceCode = remitsvc.ServiceCode
                        remitsvc.PMSService.ServiceID = rdr2.GetInt32("ServiceID")
                        remitsvc.PMSService.Units = rdr2.GetFloat("Units")
                        remitsvc.PMSService.Amount = CDbl(rdr2.GetDecimal("Amount"))

                        mMasterItem.ChartNumber = remitsvc.PMSService.ChartNumber
                        mMasterItem.CaseNumber = remitsvc.PMSService.CaseNumber
                        mMasterItem.ClaimID = remitsvc.PMSService.ClaimNumber
                        insCode = mPayer.Code
                        ' Unlike FindRemitService, the payer code is compared as stored, without
                        ' trimming or upper-casing.
                        If rdr2.GetString("PatientCode") = mPayer.Code Then
                            responsibility = ReportLib.eResporg.Patient
                        ElseIf rdr2.GetString("PrimaryCode") = mPayer.Code Then
                            responsibility = ReportLib.eResporg.Primary
                        ElseIf rdr2.GetString("SecondaryCode") = mPayer.Code Then
                            responsibility = ReportLib.eResporg.Secondary
                        Else
                            ' These codes feed both the insurer-reference lookup and the class
                            ' check after it. They stay empty when the payer matched a slot
                            ' directly.
                            firstInsCode = rdr2.GetString("PrimaryCode")
                            secondInsCode = rdr2.GetString("SecondaryCode")
                            assigneeInsCode = rdr2.GetString("asn_name")
                            Dim insRef As String = "(Ins1=" & firstInsCode & " Ins2=" & secondInsCode & " Asgn=" & assigneeInsCode _
                            & ")"
                            rdr2.Close() ' must close in order to process second qry, then reopen
                            ' Same destination-ID lookup as in FindRemitService: the first
                            ' reference row equal to DestinationID, ignoring case, picks primary,
                            ' secondary or assignee.
                            If Not String.IsNullOrEmpty(mPayer.DestinationID) Then
                                Using cmd2 As New SqlClient.SqlCommand
                                    cmd2.Connection = New SqlClient.SqlConnection(db.PracticeConnectionString)
                                    cmd2.CommandType = CommandType.Text
                                    cmd2.CommandText = "select rtrim(i.InsurerReference) as ""InsurerCode"",r.ReferringDoctorReference as ""RefCode"", rtrim(asn_name) " & _
                                      "From Policy P, InsurerReference R, Insurer I " & _
                                      "LEFT OUTER JOIN Assignments A ON I.InsurerReference = A.ReferringDoctorNumber " & _
                                      "Where " & _
                                      "rtrim(i.InsurerReference) = @InsCode1 AND I.InsurerNumber=R.ReferringDoctorNumber " & _
                                        " OR @InsCode2 = rtrim(i.InsurerReference) AND I.InsurerNumber=R.ReferringDoctorNumber " & _
                                        " OR @InsCode3 = rtrim(i.InsurerReference) AND I.InsurerNumber=R.ReferringDoctorNumber "
                                    cmd2.Parameters.AddWithValue("@InsCode1", firstInsCode)
                                    cmd2.Parameters.AddWithValue("@InsCode2", secondInsCode)
                                    cmd2.Parameters.AddWithValue("@InsCode3", assigneeInsCode)
                                    cmd2.Connection.Open()
                                    Using rdr3 As New Csla.Data.SafeDataReader(cmd2.ExecuteReader)
                                        While rdr3.Read
                                            If String.Compare(rdr3.GetString("RefCode"), mPayer.DestinationID, True) = 0 Then
                                                If rdr3.GetString("InsurerCode") = firstInsCode Then
                                                    responsibility = ReportLib.eResporg.Primary
                                                    insCode = rdr3.GetString("RefCode")
                                                    Exit While
                                                ElseIf rdr3.GetString("InsurerCode") = secondInsCode Then
                                                    responsibility = ReportLib.eResporg.Secondary
                                                    insCode = rdr3.GetString("RefCode")
                                                    Exit While
                                                ElseIf rdr3.GetString("InsurerCode") = assigneeInsCode Then
                                                    responsibility = ReportLib.eResporg.Assignee
                                                    insCode = rdr3.GetString("RefCode")
                                                    Exit While
                                                End If
                                            End If

                                        End While

                                        rdr3.Close()
                                    End Using
                                    cmd2.Connection.Close()
                                End Using
                                ' No matching reference row leaves the responsibility as Unknow
                                ' rather than empty.
                                If String.IsNullOrEmpty(responsibility) Then
                                    responsibility = ReportLib.eResporg.Unknow
                                End If
                            Else
                                responsibility = ReportLib.eResporg.Unknow
                            End If
                        End If
                        ' A failure in the class check is ignored, keeping the computed
                        ' responsibility.
                        Try
                            responsibility = CheckForSameInsuranceClassForPrimSec(responsibility, mPayer.DestinationID, firstInsCode, secondInsCode)

                        Catch ex As Exception

                        End Try

                        ' Results are written only for the first passing row, after which the loop
                        ' ends.
                        mMasterItem.Responsibility = responsibility
                        remitsvc.PMSService.InsuranceCode = insCode
                        remitsvc.PMSService.Responsibility = responsibility
                        Exit While
                    End If
                End While
                ' The loop may have closed this reader before the insurer lookup, so it is closed
                ' here only if still open.
                If Not rdr2.IsClosed Then
                    rdr2.Close()
                End If
            End Using
            cmd.Connection.Close()
        End Using
        ' Totals are loaded only when a record was matched.
        If retVl > 0 Then
            GetServiceTotals(remitsvc)
        End If

        Return retVl
    End Function
    ''' <summary>
    ''' Returns "Wrong insurance" when a primary or secondary responsibility points to an insurer
    ''' whose class equals insClass, and otherwise returns resp unchanged. The responsibility is
    ''' compared by its literal text. For example, resp "Primary Insurance" with ins1 "ABC", where
    ''' GetInsuranceClass("ABC") equals insClass, gives "Wrong insurance".
    ''' </summary>
    Private Function CheckForSameInsuranceClassForPrimSec(ByVal resp As String, ByVal insClass As String, ByVal ins1 As String, ByVal ins2 As String) As String
        Dim retVl As String = resp
        ' Patient responsibility is never reclassified.
        If resp = "Patient Billing" Then
            Return resp
        End If
        ' An empty insClass skips the check, so resp is returned as passed.
        If Not String.IsNullOrEmpty(insClass) Then
            Dim payerType As String
            Dim insCode As String = ""
            ' Secondary uses the second code and primary the first. Any other value, such as
            ' assignee or unknown, is returned at once.
            If resp = "Secondary Insurance" Then
                insCode = ins2
            ElseIf resp = "Primary Insurance" Then
                insCode = ins1
            Else
                Return resp
            End If

            ' An empty class from the lookup leaves resp unchanged. Only an exact, case-sensitive
            ' equality with insClass changes it.
            payerType = GetInsuranceClass(insCode)
            If Not String.IsNullOrEmpty(payerType) Then
                If payerType = insClass Then
                    retVl = "Wrong insurance"

                End If
            End If
        End If
        Return retVl
    End Function

End Class
