' Matches one remittance service line to a row of the practice's PatientReceivables table. On a
' match it copies that row's chart, case, claim, provider, modifier, unit and amount data onto the
' line's PMSService and onto mMasterItem, and decides which insurer position the paying payer
' holds: "P", "S", "T" or "U". FindServiceByREF6R looks the row up directly by the REF6R id, while
' FindServiceByName scans the rows for a claim number and service date. Both return the matched
' row id or 0, and both call GetServiceTotals after a match to load the amounts already posted to
' that claim and case. Both read mPayer and write mMasterItem, so mPayer must be set on the
' Posting instance before either runs.
Imports CMLibrary
Imports CMLibrary.Declares
Imports PMS
Imports ReportLib
Imports System.Text
Imports Csla.Data
Imports System.Xml.Serialization
Imports System.Data.SqlClient
Imports CMANSI
Imports CLibrary
Imports CMLibrary.Utilities


Partial Public Class Posting
    Implements IPosting

#Region " Private Find Methods "

    ''' <summary>
    ''' Returns REF6R when the receivable with that id agrees with the remit line on code, service
    ''' date, all four modifiers and, if the practice option RemitMatchLastName is on, the patient
    ''' last name. Otherwise it returns 0 and leaves PMSService and mMasterItem unchanged.
    ''' </summary>
    Private Function FindServiceByREF6R(ByVal remitSvc As RemitService) As Integer
        Dim PMSCode As String = ""
        ' Ends as "P", "S", "T" or "U", unless CheckForSameInsuranceClassForPrimSec later replaces
        ' it.
        Dim strRespons As String = ""
        Dim insCode As String = ""
        ' These three stay empty unless the payer code matches none of the row's three insurer
        ' ids.
        Dim ins1LookupCode As String = ""
        Dim ins2LookupCode As String = ""
        Dim ins3LookupCode As String = ""

        Using cmd As New SqlClient.SqlCommand, cn As New SqlClient.SqlConnection(db.PracticeConnectionString)
            cmd.Connection = cn
            cmd.CommandType = CommandType.Text

            ' A REF6R of zero or less gives no id to look up, so no query runs and the method
            ' returns 0.
            If remitSvc.REF6R > 0 Then
                cmd.CommandText = "select * from PatientReceivables where Id = @ID"
                cmd.Parameters.AddWithValue("@ID", remitSvc.REF6R)

                cmd.Connection.Open()

                ' Id selects a single row, so only the first Read is checked.
                Using dr As New SafeDataReader(cmd.ExecuteReader)
                    If dr.Read Then
                        ' The remit code may equal either the row's Code or its DoctorCode. Or
                        ' evaluates both sides before deciding.
                        If dr.GetString("Code") = remitSvc.ServiceCode Or dr.GetString("DoctorCode") = remitSvc.ServiceCode Then
                            ' Only the date parts are compared, so a time of day stored in the row
                            ' does not prevent a match.
                            If dr.GetDateTime("Date").Date = remitSvc.DateFrom.Date Then
                                ' SafeDataReader yields an empty string for a null column, so an
                                ' empty remit modifier matches a null or empty stored one. The
                                ' comparison is case-sensitive.
                                If dr.GetString("Mod1") = remitSvc.M1 Then
                                    If dr.GetString("Mod2") = remitSvc.M2 Then
                                        If dr.GetString("Mod3") = remitSvc.M3 Then
                                            If dr.GetString("Mod4") = remitSvc.M4 Then
                                                ' OrElse skips the name comparison when the option
                                                ' is off. When the option is on, the names are
                                                ' compared ignoring case.
                                                If (practice.Options.RemitMatchLastName = False) OrElse (String.Compare(dr.GetString("PatientLastName"), remitSvc.Claim.PatientName03, True) = 0) Then

                                                    remitSvc.PMSService.ChartNumber = dr.GetString("PatientId")
                                                    remitSvc.PMSService.CaseNumber = dr.GetInt32("CaseNumber")
                                                    remitSvc.PMSService.ClaimNumber = dr.GetInt32("ClaimId")
                                                    remitSvc.PMSService.ProviderCode = dr.GetString("DoctorCode")
                                                    remitSvc.PMSService.DateFrom = dr.GetDateTime("Date")

                                                    remitSvc.PMSService.Mod1 = dr.GetString("Mod1")
                                                    remitSvc.PMSService.Mod2 = dr.GetString("Mod2")
                                                    remitSvc.PMSService.Mod3 = dr.GetString("Mod3")
                                                    remitSvc.PMSService.Mod4 = dr.GetString("Mod4")

                                                    ' ServiceCode comes from the remit, not the row, so
                                                    ' a match found through DoctorCode still carries the
                                                    ' remit's code.
                                                    remitSvc.PMSService.ServiceCode = remitSvc.ServiceCode
                                                    remitSvc.PMSService.ServiceID = remitSvc.REF6R

                                                    remitSvc.PMSService.Units = dr.GetFloat("Units")
                                                    remitSvc.PMSService.Amount = dr.GetDecimal("Amount")

                                                    ' The master item points at the same chart, case and
                                                    ' claim as the matched service.
                                                    mMasterItem.ChartNumber = remitSvc.PMSService.ChartNumber
                                                    mMasterItem.CaseNumber = remitSvc.PMSService.CaseNumber
                                                    mMasterItem.ClaimID = remitSvc.PMSService.ClaimNumber

                                                    'set default
                                                    insCode = Me.mPayer.Code

                                                    ' The payer's own code is tested against the first,
                                                    ' second and third insurer ids in that order, and
                                                    ' the first equal one sets P, S or T.
                                                    If dr.GetString("InsurerId") = Me.mPayer.Code Then
                                                        strRespons = "P"
                                                    ElseIf dr.GetString("Insurer2Id") = Me.mPayer.Code Then
                                                        strRespons = "S"
                                                    ElseIf dr.GetString("Insurer3Id") = Me.mPayer.Code Then
                                                        strRespons = "T"
                                                    Else
                                                        ins1LookupCode = dr.GetString("Insurer1LookupCode")
                                                        ins2LookupCode = dr.GetString("Insurer2LookupCode")
                                                        ins3LookupCode = dr.GetString("Insurer3LookupCode")

                                                        Dim procLine As String = "LOOP6100:REF*6R:" & ins1LookupCode & "*" & ins2LookupCode & "*" & ins3LookupCode
                                                        dr.Close()

                                                        ' Without a DestinationID there is nothing to
                                                        ' compare ChartRecrPayers rows with, so
                                                        ' responsibility falls to "U".
                                                        If Not String.IsNullOrEmpty(mPayer.DestinationID) Then

                                                            Using ins1Cmd As New SqlCommand
                                                                ' This query runs on its own connection, separate
                                                                ' from cmd's.
                                                                ins1Cmd.Connection = New SqlClient.SqlConnection(db.PracticeConnectionString)
                                                                ins1Cmd.CommandType = CommandType.Text

                                                                ' Fetches the chart payer rows, excluding class PV,
                                                                ' whose InsurerId equals the lookup code for its
                                                                ' priority slot I, S or T, ordered by Priority.
                                                                ins1Cmd.CommandText = "select InsurerId, InsuranceClassCode from ChartRecrPayers " & _
                                                                                      "where Class <> 'PV' and (" & _
                                                                                      "(priority = 'I' and InsurerId = @Ins1Lookup)  " & _
                                                                                      "OR (priority = 'S' and InsurerId = @Ins2Lookup) " & _
                                                                                      "OR (priority = 'T' and InsurerId = @Ins3Lookup) ) " & _
                                                                                      "order by Priority"
                                                                ins1Cmd.Parameters.AddWithValue("@Ins1Lookup", ins1LookupCode)
                                                                ins1Cmd.Parameters.AddWithValue("@Ins2Lookup", ins2LookupCode)
                                                                ins1Cmd.Parameters.AddWithValue("@Ins3Lookup", ins3LookupCode)
                                                                ins1Cmd.Connection.Open()

                                                                Using idr As New SafeDataReader(ins1Cmd.ExecuteReader)
                                                                    ' The first row whose InsurerId equals
                                                                    ' DestinationID, ignoring case, and whose
                                                                    ' InsuranceClassCode equals a lookup code decides
                                                                    ' the result. Codes are tried in order 1, 2, 3. For
                                                                    ' example, a row with InsurerId "ABC", matching
                                                                    ' DestinationID "abc", and a class equal to
                                                                    ' ins2LookupCode gives "S" and insCode "ABC".
                                                                    Do While idr.Read
                                                                        If String.Compare(idr.GetString("InsurerId"), Me.mPayer.DestinationID, True) = 0 Then
                                                                            If idr.GetString("InsuranceClassCode") = ins1LookupCode Then
                                                                                strRespons = "P"
                                                                                insCode = idr.GetString("InsurerId")
                                                                                Exit Do
                                                                            ElseIf idr.GetString("InsuranceClassCode") = ins2LookupCode Then
                                                                                strRespons = "S"
                                                                                insCode = idr.GetString("InsurerId")
                                                                                Exit Do
                                                                            ElseIf idr.GetString("InsuranceClassCode") = ins3LookupCode Then
                                                                                strRespons = "T"
                                                                                insCode = idr.GetString("InsurerId")
                                                                                Exit Do
                                                                            End If
                                                                        End If
                                                                    Loop
                                                                End Using

                                                                ins1Cmd.Connection.Close()
                                                            End Using

                                                            ' If no payer row qualified, the responsibility is
                                                            ' "U".
                                                            If String.IsNullOrEmpty(strRespons) Then
                                                                strRespons = "U"
                                                            End If

                                                        Else
                                                            strRespons = "U"
                                                        End If

                                                    End If

                                                    ' The helper's result replaces strRespons, and any
                                                    ' exception it throws is caught, keeping the value
                                                    ' set above. When the payer code matched directly,
                                                    ' the lookup codes passed here still hold their
                                                    ' initial values.
                                                    Try
                                                        strRespons = CheckForSameInsuranceClassForPrimSec(strRespons, mPayer.DestinationID, ins1LookupCode, ins2LookupCode)
                                                    Catch ex As Exception

                                                    End Try

                                                    If Not dr.IsClosed Then dr.Close()
                                                    ' insCode remains the payer's code unless a
                                                    ' ChartRecrPayers row supplied its InsurerId.
                                                    mMasterItem.Responsibility = strRespons
                                                    remitSvc.PMSService.InsuranceCode = insCode
                                                    remitSvc.PMSService.Responsibility = strRespons
                                                    ' Runs after ClaimNumber and CaseNumber are set,
                                                    ' because GetServiceTotals filters payments by them.
                                                    GetServiceTotals(remitSvc)
                                                    If cmd.Connection.State = ConnectionState.Open Then cmd.Connection.Close()
                                                    ' The REF6R value itself is returned, the same id
                                                    ' stored in ServiceID.
                                                    Return remitSvc.REF6R
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If

                End Using

                ' Reached on any mismatch; the connection is closed before the method returns 0.
                If cmd.Connection.State = ConnectionState.Open Then cmd.Connection.Close()

            End If

        End Using
        Return 0
    End Function

    ''' <summary>
    ''' Sums the Amount of every payment row applied to the service's claim within its case,
    ''' grouping by FromType, and assigns the five totals. For example, rows of FromType 2 for 40,
    ''' 10 for 10 and 8 for 5 give Ins1Paid 50, Adjust 5 and zero for the rest. With no rows, all
    ''' five totals are zero.
    ''' </summary>
    Private Sub GetServiceTotals(ByVal pmsService As PMSRemitService)

        Dim adjustTotal As Double = 0.0
        Dim Ins1PaidTotal As Double = 0.0
        Dim Ins2PaidTotal As Double = 0.0
        Dim Ins3PaidTotal As Double = 0.0
        Dim PatientPaidTotal As Double = 0.0

        Using cmd As New SqlClient.SqlCommand
            cmd.Connection = New SqlClient.SqlConnection(db.PracticeConnectionString)
            cmd.CommandType = CommandType.Text

            cmd.CommandText = "select * from PatientReceivablePayments " & _
                                "where AppliedTo = @claimId and CaseNumber = @caseNumber"
            ' The claim number is compared with the payments' AppliedTo column, not with a claim
            ' id column.
            cmd.Parameters.AddWithValue("@ClaimID", pmsService.ClaimNumber)
            cmd.Parameters.AddWithValue("@CaseNumber", pmsService.CaseNumber)

            cmd.Connection.Open()

            Using dr As New SafeDataReader(cmd.ExecuteReader)
                Do While dr.Read
                    ' Rows with a FromType not listed here are left out of every total. The
                    ' decimal amounts are accumulated as Double.
                    Select Case dr.GetInt32("FromType")
                        Case 2, 10 '3rd Party
                            Ins1PaidTotal += dr.GetDecimal("Amount")
                        Case 3, 4, 5  'Patient
                            PatientPaidTotal += dr.GetDecimal("Amount")
                        Case 6, 11 '4th Party
                            Ins2PaidTotal += dr.GetDecimal("Amount")
                        Case 8, 13
                            adjustTotal += dr.GetDecimal("Amount")
                        Case 9, 12
                            Ins3PaidTotal += dr.GetDecimal("Amount")
                    End Select
                Loop
            End Using

            cmd.Connection.Close()

        End Using
        ' The totals are assigned, not added, so calling this again for the same service does not
        ' double count.
        pmsService.Adjust = adjustTotal
        pmsService.Ins1Paid = Ins1PaidTotal
        pmsService.Ins2Paid = Ins2PaidTotal
        pmsService.Ins3Paid = Ins3PaidTotal
        pmsService.PatientPaid = PatientPaidTotal
    End Sub

    ''' <summary>
    ''' Lets callers pass the remit line; the totals land on its PMSService.
    ''' </summary>
    Private Sub GetServiceTotals(ByVal remitSvc As RemitService)
        GetServiceTotals(remitSvc.PMSService)
    End Sub

    ''' <summary>
    ''' Scans the receivables for the remit's claim number and service date and takes the first row
    ''' that matches code, modifiers and patient last name. It returns that row's id, or 0 when no
    ''' row matches. iSpecial 1 or 2 loosens the name test by removing generational suffixes.
    ''' </summary>
    Private Function FindServiceByName(ByVal remitSvc As RemitService, Optional ByVal iSpecial As Integer = 0) As Integer
        Dim intServiceid As Integer = 0
#Region " filter patient name ="
        Dim lfilterName As String = ""


        Dim ClaimNumber As Integer = -1
        Dim ins1LookupCode As String = ""
        Dim ins2LookupCode As String = ""
        Dim ins3LookupCode As String = ""

        Dim strClaimNumber As String = ""
        ' The claim number comes from the claim token when it is valid, otherwise from CLP01 if
        ' that is numeric. If neither applies, the string stays empty and CInt fails.
        If remitSvc.Claim.TokenIsValid Then
            strClaimNumber = remitSvc.Claim.Token_ClaimNumber
        ElseIf IsNumeric(remitSvc.Claim.CLP01) Then
            strClaimNumber = remitSvc.Claim.CLP01
        End If

        ' Any failed conversion leaves ClaimNumber at 0.
        Try
            ClaimNumber = CInt(strClaimNumber)
        Catch ex As Exception
            ClaimNumber = 0
        End Try

        Using cmd As New SqlClient.SqlCommand, cn As New SqlClient.SqlConnection(db.PracticeConnectionString)

            cmd.Connection = cn
            cmd.CommandType = CommandType.Text
            ' In ADO.NET, a CommandTimeout of 0 lets the query run with no time limit.
            cmd.CommandTimeout = 0

            ' Rows are limited to the remit service date and the numeric claim number worked out
            ' above.
            cmd.CommandText = "select * from PatientReceivables " & _
                                "where Date LIKE @DateFrom " & _
                                "AND ClaimId = @ClaimId2"
            cmd.Parameters.AddWithValue("@DateFrom", remitSvc.DateFrom)
            cmd.Parameters.AddWithValue("@ClaimId", remitSvc.Claim.CLP01)

            cmd.Parameters.AddWithValue("@ClaimId2", ClaimNumber)
            cmd.Connection.Open()
            Using dr As New SafeDataReader(cmd.ExecuteReader)

                Dim strRespons As String = ""
                Dim insCode As String = ""
                Dim lpTName As String = ""
                Dim lpTName1 As String = ""


                ' Rows are tested in reader order, and Exit Do stops at the first match.
                Do While dr.Read

                    lpTName = dr.GetString("PatientLastName")

                    ' Mode 1 removes " JR.", " SR." and " III." from the remit's patient name, so
                    ' "SMITH JR." becomes "SMITH". The stored name is left as it is.
                    If iSpecial = 1 Then

                        If remitSvc.Claim.PatientName03.Contains(" JR.") Or remitSvc.Claim.PatientName03.Contains(" SR.") Or remitSvc.Claim.PatientName03.Contains(" III.") Then
                            lpTName1 = remitSvc.Claim.PatientName03.Replace(" JR.", "")
                            lpTName1 = lpTName1.Replace(" SR.", "")
                            lpTName1 = lpTName1.Replace(" III.", "")
                        Else
                            lpTName1 = remitSvc.Claim.PatientName03
                        End If

                    Else

                        lpTName1 = remitSvc.Claim.PatientName03.ToString


                    End If

                    ' Mode 2 removes " JR", " SR" and " III" from the stored last name instead, so
                    ' "SMITH JR" becomes "SMITH". The remit name is then used unchanged.
                    If iSpecial = 2 Then

                        If lpTName.Contains(" JR") Or lpTName.Contains(" SR") Or lpTName.Contains(" III") Then
                            lpTName = lpTName.Replace(" JR", "")
                            lpTName = lpTName.Replace(" SR", "")
                            lpTName = lpTName.Replace(" III", "")
                        End If

                    End If

                    ' The remit code must equal the row's Code or LineItemCode, or its DoctorCode
                    ' when SVC01 starts with "HC:G". All four modifiers must also be equal, and
                    ' the two names must be equal ignoring case. The date has already been
                    ' filtered by the query.
                    If ((dr.GetString("Code") = remitSvc.ServiceCode) _
                    Or (dr.GetString("LineItemCode") = remitSvc.ServiceCode) _
                    Or (dr.GetString("DoctorCode") = remitSvc.ServiceCode And remitSvc.SVC01.StartsWith("HC:G"))) _
                    AndAlso (dr.GetString("Mod1") = remitSvc.M1) _
                    AndAlso (dr.GetString("Mod2") = remitSvc.M2) _
                    AndAlso (dr.GetString("Mod3") = remitSvc.M3) _
                    AndAlso (dr.GetString("Mod4") = remitSvc.M4) _
                    AndAlso String.Compare(lpTName, lpTName1, True) = 0 Then
                        ' A nonzero id here is what triggers GetServiceTotals after the loop.
                        intServiceid = dr.GetInt32("id")


                        remitSvc.PMSService.ChartNumber = dr.GetString("PatientId")
                        remitSvc.PMSService.CaseNumber = dr.GetInt32("CaseNumber")
                        remitSvc.PMSService.ClaimNumber = dr.GetInt32("ClaimId")
                        remitSvc.PMSService.ProviderCode = dr.GetString("DoctorCode")
                        remitSvc.PMSService.DateFrom = dr.GetDateTime("Date")

                        remitSvc.PMSService.Mod1 = dr.GetString("Mod1")
                        remitSvc.PMSService.Mod2 = dr.GetString("Mod2")
                        remitSvc.PMSService.Mod3 = dr.GetString("Mod3")
                        remitSvc.PMSService.Mod4 = dr.GetString("Mod4")

                        remitSvc.PMSService.ServiceCode = remitSvc.ServiceCode
                        ' ServiceID is the matched row's id.
                        remitSvc.PMSService.ServiceID = dr.GetInt32("id")

                        remitSvc.PMSService.Units = dr.GetFloat("Units")
                        remitSvc.PMSService.Amount = dr.GetDecimal("Amount")

                        mMasterItem.ChartNumber = remitSvc.PMSService.ChartNumber
                        mMasterItem.CaseNumber = remitSvc.PMSService.CaseNumber
                        mMasterItem.ClaimID = remitSvc.PMSService.ClaimNumber

                        'set default
                        insCode = Me.mPayer.Code

                        ' Each lookup code column is compared case-sensitively with the trimmed,
                        ' uppercased payer code, so only uppercase stored codes can match
                        ' directly.
                        If dr.GetString("InsurerLookupCode") = Trim(Me.mPayer.Code.ToUpper) Then
                            strRespons = "P"
                        ElseIf dr.GetString("Insurer2LookupCode") = Trim(Me.mPayer.Code.ToUpper) Then
                            strRespons = "S"
                        ElseIf dr.GetString("Insurer3LookupCode") = Trim(Me.mPayer.Code.ToUpper) Then
                            strRespons = "T"
                        Else
                            ins1LookupCode = dr.GetString("Insurer1LookupCode")
                            ins2LookupCode = dr.GetString("Insurer2LookupCode")
                            ins3LookupCode = dr.GetString("Insurer3LookupCode")

                            Dim procLine As String = "LOOP6100:REF*6R:" & ins1LookupCode & "*" & ins2LookupCode & "*" & ins3LookupCode
                            ' The reader is closed in the middle of the loop. The Exit Do below
                            ' ensures Read is not called again on it.
                            dr.Close()

                            If Not String.IsNullOrEmpty(mPayer.DestinationID) Then

                                Using ins1Cmd As New SqlCommand
                                    ins1Cmd.Connection = New SqlClient.SqlConnection(db.PracticeConnectionString)
                                    ins1Cmd.CommandType = CommandType.Text

                                    ' This is the same payer query and selection rule used in
                                    ' FindServiceByREF6R.
                                    ins1Cmd.CommandText = "select InsurerId, InsuranceClassCode from ChartRecrPayers " & _
                                                          "where Class <> 'PV' and (" & _
                                                          "(priority = 'I' and InsurerId = @Ins1Lookup)  " & _
                                                          "OR (priority = 'S' and InsurerId = @Ins2Lookup) " & _
                                                          "OR (priority = 'T' and InsurerId = @Ins3Lookup) ) " & _
                                                          "order by Priority"
                                    ins1Cmd.Parameters.AddWithValue("@Ins1Lookup", ins1LookupCode)
                                    ins1Cmd.Parameters.AddWithValue("@Ins2Lookup", ins2LookupCode)
                                    ins1Cmd.Parameters.AddWithValue("@Ins3Lookup", ins3LookupCode)
                                    ins1Cmd.Connection.Open()

                                    Using idr As New SafeDataReader(ins1Cmd.ExecuteReader)
                                        Do While idr.Read
                                            If String.Compare(idr.GetString("InsurerId"), Me.mPayer.DestinationID, True) = 0 Then
                                                If idr.GetString("InsuranceClassCode") = ins1LookupCode Then
                                                    strRespons = "P"
                                                    insCode = idr.GetString("InsurerId")
                                                    Exit Do
                                                ElseIf idr.GetString("InsuranceClassCode") = ins2LookupCode Then
                                                    strRespons = "S"
                                                    insCode = idr.GetString("InsurerId")
                                                    Exit Do
                                                ElseIf idr.GetString("InsuranceClassCode") = ins3LookupCode Then
                                                    strRespons = "T"
                                                    insCode = idr.GetString("InsurerId")
                                                    Exit Do
                                                End If
                                            End If
                                        Loop

                                        ' The second connection is closed before its reader is
                                        ' disposed.
                                        ins1Cmd.Connection.Close()
                                        idr.Close()
                                    End Using
                                End Using

                                If String.IsNullOrEmpty(strRespons) Then
                                    strRespons = "U"
                                End If

                            Else
                                strRespons = "U"
                            End If
                        End If


                        ' As in FindServiceByREF6R, a failure in the helper keeps the
                        ' responsibility already worked out.
                        Try
                            strRespons = CheckForSameInsuranceClassForPrimSec(strRespons, mPayer.DestinationID, ins1LookupCode, ins2LookupCode)
                        Catch ex As Exception

                        End Try

                        mMasterItem.Responsibility = strRespons
                        remitSvc.PMSService.InsuranceCode = insCode
                        remitSvc.PMSService.Responsibility = strRespons

                        ' The first matching row ends the scan, even if later rows would also
                        ' match.
                        Exit Do

                    End If

                Loop

                ' The lookup branch may already have closed the reader.
                If Not dr.IsClosed Then dr.Close()

            End Using

            cmd.Connection.Close()

        End Using

        ' Totals are loaded only after a match. With no match, PMSService keeps its prior values.
        If intServiceid > 0 Then

            GetServiceTotals(remitSvc)

        End If

        ' Returns 0 when no row matched.
        Return intServiceid

#End Region 'filter patient name
    End Function

#End Region 'private Find Methods

End Class
