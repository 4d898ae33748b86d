' Records an eligibility exchange in the EVTransactions table as two rows, and supplies the
' lookups used around that step. PostEVTransaction fills in practice.ActiveRequest from the
' response when the request has no patient. It then writes a received 271 row holding the raw
' text, followed by a status row whose code comes from FindStatusFromEB03 and the response's
' validation text. Afterwards it clears the request, so the next call starts afresh.
' GetResponseData picks one EligibilityResponse from an exchange, and the GetPayerByInsuranceID
' pair looks up a payer name in INSCO by trying several name and ID column pairs in turn. Each new
' row ID is one past the table's current maximum, read just before the insert.
Imports System.Data.SqlClient
Imports PMS.Launch
Imports CMLibrary.Declares
Imports System.Text
Imports CMANSI
Imports SS.Db.BLL.CR
Imports SSP = SS.Db.Providers.SQL
Imports CMLibrary
Imports CMLibrary.FinancialData
Imports ReportLib
Imports PMS
Imports PMS.AdjustItemHelpers
Imports LYData = SoltaLio
Imports CMLibrary.StringEscapeUtils
Imports CLibrary
Imports PMS.UB04ItemHelpers
Imports CMLibrary.DateTimeIntervalFormatter
Imports ReportLib.EDITypes
Imports LORVOMEX.AdjustItemHelpers
Imports CMLibrary.PatientUtils
Imports SS.Db.BLL
Imports System.Transactions

Partial Public Class Posting
    Implements PMS.IPosting

#Region "Posting"

    ''' <summary>
    ''' Returns the first matching value of the named column, or an empty string when no row
    ''' matches. The column names are joined into the SQL text as given, so callers pass fixed INSCO
    ''' column names, while the ID travels as a parameter. Each query opens its own connection and
    ''' closes it after reading.
    ''' </summary>
    Private Function GetPayerByInsuranceID(sInsureId As String, sInsuranceNameCol As String, sInsuranceIdCol As String) As String
        Dim sPayerName = ""
        Using icmd As New SqlCommand
            icmd.Connection = New SqlClient.SqlConnection(db.PracticeConnectionString)
            icmd.CommandText = "select " & sInsuranceNameCol & " from INSCO where " & sInsuranceIdCol & " = @insureid"
            icmd.Parameters.AddWithValue("@insureid", sInsureId)
            icmd.Connection.Open()

            'Get Payer based on Insurance ID
            Dim idr As New Csla.Data.SafeDataReader(icmd.ExecuteReader())
            If idr.Read Then
                ' SafeDataReader returns a NULL name as an empty string, which the check below
                ' treats the same as no row.
                sPayerName = idr.GetString(sInsuranceNameCol)
            End If
            icmd.Connection.Close()
        End Using

        'If not found, get payer based on EVInsurancecode
        If sPayerName = "" Then
            Using evCmd As New SqlCommand
                evCmd.Connection = New SqlClient.SqlConnection(db.PracticeConnectionString)
                evCmd.CommandText = "select " & sInsuranceNameCol & " from INSCO where " & sInsuranceIdCol & " = @insureid"
                evCmd.Parameters.AddWithValue("@insureid", sInsureId)
                evCmd.Connection.Open()

                Dim evReader As Object = New Csla.Data.SafeDataReader(evCmd.ExecuteReader())
                If evReader.Read Then
                    sPayerName = evReader.GetString(sInsuranceNameCol)
                End If
                evCmd.Connection.Close()
            End Using
        End If
        Return sPayerName
    End Function

    ''' <summary>
    ''' Picks the one response to use from the exchange, and returns Nothing when there is none. The
    ''' count is taken from the argument, while the multi-response scan reads the class field
    ''' mERXchg. With several responses, the result is therefore the first response from loop 2100C
    ''' in mERXchg's first view, or Nothing if no response has that loop.
    ''' </summary>
    Private Function GetResponseData(ByVal myResponseXchg As EligibilityResponseXchg)
        Dim myResponse As EligibilityResponse = Nothing
        If (myResponseXchg.ResponseViews(0).Responses.Count > 1) Then
            'Adding this code to avoid duplication of data that seems to return from the EV

            For Each myResp In mERXchg.ResponseViews(0).Responses
                If (myResp.AnsiSourceLoop = "2100C") Then
                    myResponse = myResp
                    ' When the second response carries a name that differs from the first, that
                    ' name is copied onto the chosen 2100C response. For example, with names
                    ' SMITH, JONES and a blank 2100C name at index 2, the result is named JONES.
                    ' An empty second name, or one equal to the first, leaves the chosen name
                    ' unchanged.
                    If (Not String.IsNullOrEmpty((mERXchg.ResponseViews(0).Responses(1)).PatientName) And Not ((mERXchg.ResponseViews(0).Responses(0)).PatientName = (mERXchg.ResponseViews(0).Responses(1)).PatientName)) Then
                        myResponse.PatientName = (mERXchg.ResponseViews(0).Responses(1)).PatientName
                    End If
                    Exit For
                End If
            Next
        ElseIf (myResponseXchg.ResponseViews(0).Responses.Count = 1) Then
            myResponse = myResponseXchg.ResponseViews(0).Responses(0)
            ' A lone response without a patient name gets one looked up by its PatientID through
            ' GetPatientNameByChart. Zero responses match neither branch and return Nothing.
            If myResponse.PatientName.Length = 0 Then
                myResponse.PatientName = GetPatientNameByChart(myResponse.PatientID)
            End If
        End If
        Return myResponse
    End Function

    ''' <summary>
    ''' Tries three column pairs in order and stops at the first non-empty name: INSCONAME matched
    ''' on INSCODATAPAYERID, then INMFGBILLNAME matched on INSMEDICAREID, then insconame matched on
    ''' INSMEDICAREID. An ID that matches none of them yields an empty string.
    ''' </summary>
    Private Function GetPayerByInsuranceID(ByVal sInsureId) As String

        Dim sPayerName As String = GetPayerByInsuranceID(sInsureId, "INSCONAME", "INSCODATAPAYERID")
        If String.IsNullOrEmpty(sPayerName) Then
            sPayerName = GetPayerByInsuranceID(sInsureId, "INMFGBILLNAME", "INSMEDICAREID")
        End If
        If String.IsNullOrEmpty(sPayerName) Then
            sPayerName = GetPayerByInsuranceID(sInsureId, "insconame", "INSMEDICAREID")
        End If
        Return sPayerName
    End Function

    ''' <summary>
    ''' Writes two EVTransactions rows for one eligibility response: first the received 271 with its
    ''' raw text, then a status row. It depends on practice.ActiveRequest for the appointment,
    ''' patient, insurance code and case, and rebuilds that request from resp when it has no
    ''' PatientID. Failures in the lookups and in the first insert are swallowed; only a failure of
    ''' the final insert is shown to the user.
    ''' </summary>
    Private Sub PostEVTransaction(ByVal resp As EligibilityResponse, ByVal contents As String)
        Dim cmd As New SqlCommand
        cmd.Connection = New SqlClient.SqlConnection(db.PracticeConnectionString)
        cmd.CommandType = CommandType.Text
        ' A timeout of 0 lets every query on this command wait without limit.
        cmd.CommandTimeout = 0

        If (String.IsNullOrEmpty(practice.ActiveRequest.PatientID)) Then
            Dim myreq As New EVRequest
            ' ApptID comes from the active request only when it is numeric and above zero.
            ' Otherwise the response's PatientID is converted with CInt, which throws for a
            ' non-numeric value because this line has no handler.
            If (Not String.IsNullOrEmpty(practice.ActiveRequest.ApptID) _
                AndAlso (IsNumeric(practice.ActiveRequest.ApptID) = True) _
                AndAlso practice.ActiveRequest.ApptID > 0) Then
                myreq.ApptID = practice.ActiveRequest.ApptID
            Else
                myreq.ApptID = CInt(resp.PatientID)
            End If
            myreq.PatientID = resp.PatientID
            myreq.InsuranceCode = resp.InsuranceID
            ' Fewer than 10 characters keeps a numeric RequestID within Integer range, for example
            ' 999999999. The empty Catch leaves CaseID unset for any value that CInt still
            ' rejects.
            If (Not String.IsNullOrEmpty(resp.RequestID)) AndAlso IsNumeric(resp.RequestID) AndAlso (resp.RequestID.Length < 10) Then
                Try
                    myreq.CaseID = CInt(resp.RequestID)
                Catch ex As Exception

                End Try
            End If
            If (IsNumeric(myreq.ApptID) = True AndAlso myreq.ApptID > 0) Then
                'Get PatientID by ApptID
                cmd.Parameters.Clear()
                cmd.CommandText = "select PatientID from appointments where ApptID=@ApptID"
                cmd.Parameters.AddWithValue("@ApptID", myreq.ApptID)
                Try
                    cmd.Connection.Open()
                    ' ExecuteScalar gives the first column of the first row. If the query fails,
                    ' the catch leaves PatientID as it was copied from the response.
                    myreq.PatientID = cmd.ExecuteScalar
                    cmd.Connection.Close()
                Catch ex As Exception
                    cmd.Connection.Close()
                End Try
            End If
            ' Replacing the active request means every later step, including both inserts, uses
            ' these rebuilt values.
            practice.ActiveRequest = myreq
        End If

        Dim maxTransactionDate As String = ""
        ' The latest earlier transaction date is looked up by appointment first, and by patient
        ' only when that gives nothing. The result ends up in the status row's TransactionType
        ' column.
        If (IsNumeric(practice.ActiveRequest.ApptID) = True AndAlso practice.ActiveRequest.ApptID > 0) Then
            'Get Max TransactionDate by ApptID
            cmd.Parameters.Clear()
            cmd.CommandText = "select max(transactiondate) from evtransactions where ApptId = @defaultApptId"
            cmd.Parameters.AddWithValue("@defaultApptId", practice.ActiveRequest.ApptID)
            Try
                cmd.Connection.Open()
                ' When no row matches, MAX returns DBNull, which cannot convert to String. The
                ' catch then runs and maxTransactionDate stays empty.
                maxTransactionDate = cmd.ExecuteScalar
                cmd.Connection.Close()
            Catch ex As Exception
                cmd.Connection.Close()
            End Try
        End If
        If (String.IsNullOrEmpty(maxTransactionDate) And (String.IsNullOrEmpty(practice.ActiveRequest.PatientID) = False)) Then
            'Get Max TransactionDate by PatientID
            cmd.Parameters.Clear()
            cmd.CommandText = "select max(transactiondate) from evtransactions where patientId = @PatientId"
            cmd.Parameters.AddWithValue("@PatientId", practice.ActiveRequest.PatientID)
            Try
                cmd.Connection.Open()
                maxTransactionDate = cmd.ExecuteScalar
                cmd.Connection.Close()
            Catch ex As Exception
                cmd.Connection.Close()
            End Try
        End If
        ' When neither lookup finds a date, the value becomes none, so an empty result is stored
        ' as that word.
        If maxTransactionDate = "" Then
            maxTransactionDate = "none"
        End If

        ' If the query throws, ID stays 0 and the new ID is 1. MAX on an empty table gives DBNull,
        ' which starts the ID at 1; otherwise the new ID is one past the maximum.
        Dim ID As Object = 0
        cmd.CommandText = "SELECT MAX (TransID) FROM EVTransactions"
        Try
            cmd.Connection.Open()
            ID = cmd.ExecuteScalar
            cmd.Connection.Close()
        Catch ex As Exception

        End Try

        ' companyId holds the TransID of the 271 row.
        Dim companyId As Integer
        If IsDBNull(ID) Then
            companyId = 1
        Else
            companyId = CInt(ID) + 1
        End If
        cmd.Parameters.Clear()
        cmd.CommandText = "insert into  EVTransactions " & _
                                    "(" & _
                                       "[TransID]" & _
                                      ",[Transaction]" & _
                                      ",[TransactionType]" & _
                                      ",[TransactionData]" & _
                                      ",[MakeDate]" & _
                                      ",[MakeUserID]" & _
                                      ",[ApptID]" & _
                                      ",[PatientID]" & _
                                      ",[InsuranceCode]" & _
                                      ",[TransactionDate]" & _
                                      ",[TransStatus]" & _
                                      ",[TransStatusMsg]" & _
                                      ",[CheckDate]" & _
                                      ",[CheckID]" & _
                                      ",[CommID]" & _
                                      ",[ModifiedDate]" & _
                                      ",[ModifiedUserID]" & _
                                      ",[InsCoID]" & _
                                      ",[ApptIDCalc]" & _
                                      ",[CaseID]" & _
                                         ")" & _
     "values " & _
                                     "(" & _
                                       "@TransID" & _
                                      ",@Transaction" & _
                                      ",@TransactionType" & _
                                      ",@TransactionData" & _
                                      ",@MakeDate" & _
                                      ",@MakeUserID" & _
                                      ",@ApptID" & _
                                      ",@PatientID" & _
                                      ",@InsuranceCode" & _
                                      ",@TransactionDate" & _
                                      ",@TransStatus" & _
                                      ",@TransStatusMsg" & _
                                      ",@CheckDate" & _
                                      ",@CheckID" & _
                                      ",@CommID" & _
                                      ",@ModifiedDate" & _
                                      ",@ModifiedUserID" & _
                                      ",@InsCoID" & _
                                      ",@ApptIDCalc" & _
                                      ",@CaseID" & _
                                  ")"
        cmd.Parameters.AddWithValue("@TransID", companyId)
        cmd.Parameters.AddWithValue("@Transaction", "REC")
        Dim myStr As String = ""
        ' An empty contents argument falls back to the raw text of mERXchg. If reading that text
        ' throws, a fixed error text is stored instead, so the row is still written.
        If contents.Length <= 0 Then
            Try
                myStr = mERXchg.RawText
            Catch ex As Exception
                myStr = "Error, see system administrator"
            End Try

        Else
            myStr = contents
        End If

        cmd.Parameters.AddWithValue("@TransactionType", "271")
        cmd.Parameters.AddWithValue("@TransactionData", myStr)
        cmd.Parameters.AddWithValue("@MakeDate", Date.Now)
        cmd.Parameters.AddWithValue("@MakeUserID", loginUserName)
        cmd.Parameters.AddWithValue("@TransactionDate", Date.Today)
        cmd.Parameters.AddWithValue("@ModifiedUserID", loginUserName)

        cmd.Parameters.AddWithValue("@ModifiedDate", DateTime.Now)
        cmd.Parameters.AddWithValue("@ApptID", practice.ActiveRequest.ApptID)
        ' A Nothing PatientID or InsuranceCode is stored as NULL, while an empty string is stored
        ' as it is.
        cmd.Parameters.AddWithValue("@PatientID", If(CObj(practice.ActiveRequest.PatientID), DBNull.Value))
        cmd.Parameters.AddWithValue("@InsuranceCode", If(CObj(practice.ActiveRequest.InsuranceCode), DBNull.Value))
        cmd.Parameters.AddWithValue("@ApptIDCalc", practice.ActiveRequest.ApptID)
        cmd.Parameters.AddWithValue("@CaseID", practice.ActiveRequest.CaseID)
        ' The status, check and company columns are those of the status row written below.
        For Each name As String In New String() {"@TransStatus", "@TransStatusMsg", "@CheckDate", "@CheckID", "@CommID", "@InsCoID"}
            cmd.Parameters.AddWithValue(name, DBNull.Value)
        Next
        ' A failed insert of the 271 row is swallowed, and the status row below is still
        ' attempted.
        Try
            cmd.Connection.Open()
            cmd.ExecuteNonQuery()
            cmd.Connection.Close()
        Catch ex As Exception
            cmd.Connection.Close()
        End Try

        ID = 0
        cmd.Parameters.Clear()
        cmd.CommandText = "SELECT MAX(CheckID) FROM EVTransactions"
        Try
            cmd.Connection.Open()
            ID = cmd.ExecuteScalar
            cmd.Connection.Close()
        Catch ex As Exception

        End Try
        ' As with TransID, an empty table gives 1, a failed query 1 and otherwise one past the maximum.
        Dim checkId As Integer
        If IsDBNull(ID) Then
            checkId = 1
        Else
            checkId = CInt(ID) + 1
        End If

        ID = 0
        cmd.CommandText = "SELECT MAX(CommId) FROM EVTransactions"
        Try
            cmd.Connection.Open()
            ID = cmd.ExecuteScalar
            cmd.Connection.Close()
        Catch ex As Exception

        End Try
        ' As with CheckID; the status row carries this ID as its CommID and its TransID.
        Dim commId As Integer
        If IsDBNull(ID) Then
            commId = 1
        Else
            commId = CInt(ID) + 1
        End If

        ' The status row stores maxTransactionDate in TransactionType rather than a transaction
        ' code. Its PatientID and InsuranceCode are passed without the NULL fallback used for the
        ' 271 row.
        cmd.CommandText = "INSERT INTO EVTransactions " & _
            "([transid]" & _
           ", [checkid]" & _
           ", [commid], [patientid], [insurancecode]" & _
                   ", [apptid], [transactiontype], [transactionDate], [transstatus]" & _
                   ", [transstatusmsg], [modifieduserid], [modifieddate] )" & _
            "VALUES (@transid, @checkid, @commid, @patientid, @insurancecode" & _
                   ", @apptid,  @transactiontype, @transactionDate, @transstatus" & _
                   ", @transstatusmsg, @modifieduserid, @modifieddate) "


        cmd.Parameters.AddWithValue("@transid", commId)
        cmd.Parameters.AddWithValue("@checkid", checkId)
        cmd.Parameters.AddWithValue("@commid", commId)

        cmd.Parameters.AddWithValue("@patientid", practice.ActiveRequest.PatientID)
        cmd.Parameters.AddWithValue("@insurancecode", practice.ActiveRequest.InsuranceCode)
        cmd.Parameters.AddWithValue("@apptid", practice.ActiveRequest.ApptID)
        cmd.Parameters.AddWithValue("@transactiontype", maxTransactionDate)

        Dim transStatus As Integer = 0

        Dim myStatusMsg As String = "Unknown"


        ' The EB03-based status is taken first. A validation text containing FAIL, in any letter
        ' case, then overrides it with -1.
        transStatus = FindStatusFromEB03(resp.Services)
        If (resp.Validation.ToUpper.Contains("FAIL") = True) Then
            transStatus = -1
            ' With exactly one service and a non-empty first message, the text joins that
            ' service's status description and message, for example Inactive, Validation:Invalid
            ' ID. Otherwise the whole validation text is used.
            If (resp.Services.Count = 1) _
                AndAlso (String.IsNullOrEmpty(resp.Services(0).MSGs(0).Message) = False) Then
                myStatusMsg = resp.Services(0).EBStatusDesc & ", Validation:" & resp.Services(0).MSGs(0).Message
            Else
                myStatusMsg = resp.Validation
            End If
        ElseIf (resp.Validation.ToUpper.Contains("SUCCESS") = True) Then
            myStatusMsg = "Eligibility Request"
        End If
        ' The status code decides the final message: 1 and 0 replace any validation-based text,
        ' and -1 does so only when mERXchg holds AAA segments. Any other value, such as
        ' STATUS_PENDING unless it equals one of these, keeps the text set above.
        If (transStatus = 1) Then
            myStatusMsg = "Eligibility is Active"
        ElseIf (transStatus = 0) Then
            myStatusMsg = "Eligibility Not Active"
        ElseIf ((transStatus = -1) AndAlso (IsNothing(mERXchg) = False)) Then
            'If further work will need done on parsing the 271. We will need to add two more columns before the errors could 
            'most likely be parsed. The first column could be named EVStatus1 and the another EVStatus2
            'There will be a need to create a separate database structure to cater for any number of errors from the eligibility/claims transactions
            'For now the whole AAA should suffice
            Try
                ' Each AAA adds one bracketed pair, so two segments give 271 Error:
                ' [Reason:r1,Action:a1][Reason:r2,Action:a2]. An exception here is swallowed,
                ' leaving whatever message had been built so far.
                If mERXchg.ResponseViews(0).AAAs.Count > 0 Then
                    myStatusMsg = "271 Error: "
                    For Each myAAA In mERXchg.ResponseViews(0).AAAs
                        myStatusMsg = myStatusMsg & "[" & "Reason:" & myAAA.RejectReasonDesc
                        myStatusMsg = myStatusMsg & "," & "Action:" & myAAA.FollowupActionDesc & "]"
                    Next
                End If
            Catch ex As Exception

            End Try

        End If
        cmd.Parameters.AddWithValue("@transstatus", transStatus)

        cmd.Parameters.AddWithValue("@transstatusmsg", myStatusMsg)
        'change to the field for mod id for log on user
        cmd.Parameters.AddWithValue("@modifieduserid", loginUserName)

        cmd.Parameters.AddWithValue("@transactionDate", Date.Today)

        cmd.Parameters.AddWithValue("@modifieddate", DateTime.Now)
        ' PatientID and ApptID are cleared only after this insert succeeds, so the next call
        ' rebuilds the request from its own response. On failure the request is kept and the error
        ' text is shown in a message box.
        Try
            cmd.Connection.Open()
            cmd.ExecuteNonQuery()
            cmd.Connection.Close()
            cmd.Dispose()
            practice.ActiveRequest.PatientID = ""
            practice.ActiveRequest.ApptID = 0
        Catch ex As Exception
            DevExpress.XtraEditors.XtraMessageBox.Show(ex.Message)
        End Try

    End Sub

#End Region


    ''' <summary>
    ''' Passes run in priority order: service type "30" first, then any type containing "UB", then
    ''' every service. The first service with a recognised code decides; unrecognised codes are
    ''' skipped. 1 means active, 0 means not active, and -1 means nothing matched, including an
    ''' empty list.
    ''' </summary>
    Private Function FindStatusFromEB03(ByVal services As EligibilityResponseServices) As Integer
        For Each service In services
            If service.EBServiceType = "30" Then
                Select Case service.EBStatusCode
                    ' A blank status code ends the search at once with STATUS_PENDING. Within a
                    ' pass, a blank code on an earlier service therefore outranks a recognised
                    ' code on a later one.
                    Case ""
                        Return STATUS_PENDING
                    ' Codes 1, 2, 3, 4 and 5 give 1, which is logged as "Eligibility is Active";
                    ' codes 6, 7 and A give 0, which is logged as "Eligibility Not Active".
                    Case "1", "2", "3", "4", "5"
                        Return 1
                    Case "6", "7", "A"
                        Return 0
                End Select
            End If
        Next
        For Each service In services
            ' Contains is case-sensitive, so only an upper-case UB in the service type matches.
            If service.EBServiceType.Contains("UB") Then
                Select Case service.EBStatusCode
                    Case ""
                        Return STATUS_PENDING
                    Case "1", "2", "3", "4", "5"
                        Return 1
                    Case "6", "7", "A"
                        Return 0
                End Select
            End If
        Next
        ' Services from the first two passes reach this pass only with unrecognised codes. In
        ' effect, this pass finds the first service of any other type with a blank or recognised
        ' code.
        For Each service In services
            Select Case service.EBStatusCode
                Case ""
                    Return STATUS_PENDING
                Case "1", "2", "3", "4", "5"
                    Return 1
                Case "6", "7", "A"
                    Return 0
            End Select
        Next
        Return -1
    End Function

End Class
