' Posts claim acknowledgements and machine responses for a practice's claim batches, and holds
' helper lookups for insurance codes and patient names. PostAck reads batch numbers and statuses
' from the Advantage Claim table through db.CMConnection. When the acknowledgement is a rejection,
' it moves statuses in the SQL Server practice database and then writes one history row per batch.
' PostResponse relies on IdentifyMachineResponse to set mReceiver from the Batch_log first,
' because FormatClaimNumber reads mReceiver.ClaimNumberFormat to turn each claim ID into a batch
' number. The lookup helpers open a fresh SqlConnection per call and return an empty string rather
' than an error.
Imports PMS.PostingMgr
Imports CMLibrary
Imports Advantage.Data.Provider
Imports System.Text
Imports DevExpress.XtraEditors

Partial Public Class Posting
    Implements PMS.IPosting

#Region " Private Functions "

    ''' <summary>
    ''' Tries the insured ID as given, then the postfix-skip and prefix-skip variants, and returns
    ''' the first non-empty code. It falls back to a chart-and-service-date lookup only when all of
    ''' these come back empty. An empty or null insuredID goes straight to the chart lookup, and the
    ''' result is "" when nothing matches.
    ''' </summary>
    Private Function SearchInsuranceCode(ByVal primaryOrSecondary As String, ByVal insuredID As String, ByVal sCLP01 As String, ByVal ssvcDate As String) As String
        Dim result As String = ""

        If Not String.IsNullOrEmpty(insuredID) Then
            'First try to lookup insurance code using insuredID on the claim
            result = GetInsuranceCode(primaryOrSecondary, insuredID)
            If Not String.IsNullOrEmpty(result) Then
                Return result
            End If
            'If result not found, try searching by skipping postfix letter in insuranceID
            result = SearchInsuranceCodeSkipPostFix(primaryOrSecondary, insuredID)
            If Not String.IsNullOrEmpty(result) Then
                Return result
            End If
            'try skipping prefix letter in insuranceID
            result = SearchInsuranceCodeSkipPreFix(primaryOrSecondary, insuredID)
            If Not String.IsNullOrEmpty(result) Then
                Return result
            End If
        End If


        'if search by insurance id failed, then lookup by chartnum 
        'and convert service date to the format of yyyymmdd
        If ssvcDate.IndexOf("/") = 1 Or ssvcDate.IndexOf("/") = 2 Then
            Dim aryDate() As String = ssvcDate.Split("/"c)
            ssvcDate = aryDate(2)
            If aryDate(0).Length = 1 Then
                ssvcDate += "0" + aryDate(0)
            Else
                ssvcDate += aryDate(0)
            End If
            If aryDate(1).Length = 1 Then
                ssvcDate += "0" + aryDate(1)
            Else
                ssvcDate += aryDate(1)
            End If
        End If

        ' SearchInsuranceCodeByChart expects the YYYYMMDD form built above, because
        ' FormatServiceDate cuts it by fixed positions.
        result = SearchInsuranceCodeByChart(primaryOrSecondary, sCLP01, ssvcDate)
        If Not String.IsNullOrEmpty(result) Then
            Return result
        End If

        Return result
    End Function

    ''' <summary>
    ''' Resolves an insurance code from an insured ID. The ID can match InsuranceCoverage_Experian
    ''' directly, or through an alias row in InsuredIDLookup_A whose LookupCode equals it. The query
    ''' then walks from policy to InsuranceCoverage.Insurer to Insurance.Address to reach Code.
    ''' </summary>
    Private Function GetInsuranceCode(ByVal primaryOrSecondary As String, ByVal insuredID As String) As String
        Dim cmd As New SqlClient.SqlCommand
        cmd.Connection = New SqlClient.SqlConnection(db.PracticeConnectionString)
        cmd.CommandType = CommandType.Text
        ' A CommandTimeout of 0 lets the query run with no time limit.
        cmd.CommandTimeout = 0

        If primaryOrSecondary = "Primary" Then
            cmd.CommandText = "SELECT Code FROM Insurance WHERE Address IN (" & _
                "SELECT Insurer from InsuranceCoverage WHERE pk IN (SELECT PolicyPK FROM InsuranceCoverage_Experian WHERE InsuredID=@InsuredID " & _
                "OR InsuredID IN (SELECT Code FROM InsuredIDLookup_A WHERE LookupCode=@InsuredID) ) )"
        Else
            cmd.CommandText = "SELECT Code FROM Insurance WHERE Address IN (" & _
                                "SELECT Insurer from InsuranceCoverage WHERE pk IN (SELECT PolicyPK FROM InsuranceCoverage_Experian WHERE InsuredID=@InsuredID " & _
                                "OR InsuredID IN (SELECT Code FROM InsuredIDLookup_A WHERE LookupCode=@InsuredID) ) )"
        End If

        Dim result As String = ""
        Try
            cmd.Parameters.AddWithValue("@InsuredID", insuredID)

            cmd.Connection.Open()
            ' ExecuteScalar gives the first column of the first row, or Nothing when there are no
            ' rows. A NULL Code fails the conversion to String and lands in the Catch.
            result = cmd.ExecuteScalar()
            ' In Visual Basic, comparing a String with Nothing also treats "" as equal, so both
            ' no-row and empty-code cases return "".
            If result = Nothing Then
                Return ""
            End If
            Return result

        Catch ex As Exception
            'Do nothing

        Finally
            ' Finally also runs after the Return inside the Try, so the connection is closed and
            ' the command disposed on every path.
            cmd.Connection.Close()
            cmd.Dispose()
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Splits a compact date by fixed positions, so "12345678" becomes "1234/56/78". Input shorter
    ''' than 8 characters makes Substring throw.
    ''' </summary>
    Private Function FormatServiceDate(ByVal input As String) As String
        Return String.Format("{0}/{1}/{2}", input.Substring(0, 4), input.Substring(4, 2), input.Substring(6, 2))
    End Function

    ''' <summary>
    ''' Finds the insurance code for a patient chart and service date. For "Primary" it takes the
    ''' policy of one Visit row that matches both values. For any other value it takes the patient's
    ''' coverage rows with MyPriority not 0, excluding that visit's policy, and ExecuteScalar
    ''' returns only the first code found.
    ''' </summary>
    Private Function SearchInsuranceCodeByChart(ByVal primaryOrSecondary As String, ByVal sChart As String, ByVal ssvcDate1 As String) As String
        Dim cmd As New SqlClient.SqlCommand
        cmd.Connection = New SqlClient.SqlConnection(db.PracticeConnectionString)
        cmd.CommandType = CommandType.Text
        cmd.CommandTimeout = 0
        If primaryOrSecondary = "Primary" Then
            cmd.CommandText = "SELECT Code FROM Insurance WHERE Address IN " & _
                    "(SELECT Insurer from InsuranceCoverage WHERE pk IN (SELECT TOP 1 PolicyPK from Visit WHERE patient=@Chart AND ServiceBeginDate=@FormatDate))"
        Else
            cmd.CommandText = "SELECT Code FROM Insurance WHERE Address IN ( " & _
                    "SELECT Insurer FROM InsuranceCoverage WHERE pk IN ( " & _
                    "    SELECT PK FROM InsuranceCoverage WHERE PK NOT IN ( " & _
                    "        SELECT TOP 1 PolicyPK FROM Visit WHERE Patient=@Chart AND ServiceBeginDate=@FormatDate) " & _
                    "    AND Patient=@Chart AND MyPriority<>0 ) )"
        End If

        Dim result As String = ""
        Try
            cmd.Parameters.AddWithValue("@Chart", sChart)
            ' FormatServiceDate runs inside the Try, so a date that is too short to cut ends in
            ' the Catch and the method returns "".
            cmd.Parameters.AddWithValue("@FormatDate", FormatServiceDate(ssvcDate1))

            cmd.Connection.Open()
            result = cmd.ExecuteScalar()
            If result = Nothing Then
                Return ""
            End If
            Return result
        Catch ex As Exception
            'Do nothing
        Finally
            cmd.Connection.Close()
            cmd.Dispose()
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Returns the PatientName for a chart number. It gives "" when no row matches or on any error,
    ''' and uses the same open, close and dispose pattern as the other lookups.
    ''' </summary>
    Private Function GetPatientNameByChart(ByVal sChart As String) As String
        Dim cmd As New SqlClient.SqlCommand
        cmd.Connection = New SqlClient.SqlConnection(db.PracticeConnectionString)
        cmd.CommandType = CommandType.Text
        cmd.CommandTimeout = 0
        cmd.CommandText = "SELECT PatientName FROM Patient WHERE ChartNumber=@Chart"
        Dim result As String = ""
        Try
            cmd.Parameters.AddWithValue("@Chart", sChart)

            cmd.Connection.Open()
            result = cmd.ExecuteScalar()
            If result = Nothing Then
                Return ""
            End If
            Return result
        Catch ex As Exception
            'Do nothing
        Finally
            cmd.Connection.Close()
            cmd.Dispose()
        End Try
        Return result
    End Function
#End Region

#Region " Public Functions "
    ''' <summary>
    ''' Returns False only for an empty claim list and True otherwise, whatever the status updates
    ''' report. The status changes happen only when rejected is True, while history rows are written
    ''' for every batch the Advantage query finds.
    ''' </summary>
    Public Function PostAck(ByVal claimList As List(Of String), ByVal rejected As Boolean, ByVal fileName As String, ByVal groupNumber As Integer, ByVal ackType As String) As Boolean Implements PMS.IPosting.PostAck
        ' An empty list returns before the busy dialog is shown, so nothing is left on screen.
        If claimList.Count = 0 Then
            Return False
        End If

        'batch status update has to be done seperately since claims are grouped on the remit within the batch
        Dim claimNumberList As New List(Of Integer)
        Dim result As DialogResult
        Dim acceptedBatchNumbers As New StringBuilder
        Dim rejectedBatchNumbers As StringBuilder
        Dim claimStatus As New List(Of String)

        sysBusy.Caption = "Please wait!"
        sysBusy.Message1 = "Processing Acknowledgement..."
        sysBusy.Message2 = ""
        sysBusy.Message3 = ""
        sysBusy.Show()
        rejectedBatchNumbers = New StringBuilder

        ' Builds a quoted IN list from the raw claim strings, doubling embedded quotes so that
        ' ab'c becomes 'ab''c'. The trailing comma is trimmed when the query is built.
        For Each claim As String In claimList
            rejectedBatchNumbers.Append("'")
            rejectedBatchNumbers.Append(Replace(claim, "'", "''"))
            rejectedBatchNumbers.Append("',")
        Next

        Using cmd As AdsCommand = db.CMConnection.CreateCommand
            cmd.CommandType = CommandType.Text
            ' BatchNumber is converted to SQL_INTEGER so GetInt32 can read it. Claims with no
            ' matching row add nothing, so claimNumberList can be shorter than claimList.
            cmd.CommandText = String.Format("SELECT Convert(BatchNumber,'SQL_INTEGER') AS BatchNumber, Status FROM Claim WHERE BatchNumber IN ({0})", rejectedBatchNumbers.ToString.TrimEnd(","c))
            cmd.Parameters.Add("@GroupNumber", groupNumber)
            Using myReader As New Csla.Data.SafeDataReader(cmd.ExecuteReader)
                While myReader.Read
                    ' The two lists are filled in lockstep, so index i in claimNumberList and
                    ' claimStatus describes the same row; the loop below depends on this.
                    claimNumberList.Add(myReader.GetInt32("BatchNumber"))
                    claimStatus.Add(myReader.GetString("Status"))
                End While
            End Using
        End Using

        If rejected Then
            rejectedBatchNumbers.Length = 0
            Dim receivedBatchNumbers As New StringBuilder
            ' Sorts batches by current status: P goes to the ACK list, H to the ACR list, and J to
            ' both; other statuses are left alone. For rows (101,P), (102,H) and (103,J), the
            ' accepted list is "101,103," and the received list is "102,103,". Because ACK runs
            ' first and ACR second, batch 103 ends as ACR.
            For index As Integer = 0 To claimNumberList.Count - 1
                If claimStatus(index) = "P" Then
                    acceptedBatchNumbers.Append(claimNumberList(index))
                    acceptedBatchNumbers.Append(",")
                ElseIf claimStatus(index) = "H" Then
                    receivedBatchNumbers.Append(claimNumberList(index))
                    receivedBatchNumbers.Append(",")
                ElseIf claimStatus(index) = "J" Then
                    acceptedBatchNumbers.Append(claimNumberList(index))
                    acceptedBatchNumbers.Append(",")
                    receivedBatchNumbers.Append(claimNumberList(index))
                    receivedBatchNumbers.Append(",")
                End If
            Next

            sysBusy.Message1 = "Posting Acknowledged claims..."
            'update accepted batches 
            Using cmd As New SqlClient.SqlCommand
                cmd.Connection = New SqlClient.SqlConnection(db.PracticeConnectionString)
                cmd.CommandType = CommandType.Text
                cmd.CommandTimeout = 0
                result = DialogResult.OK
                If acceptedBatchNumbers.Length > 0 Then
                    cmd.CommandText = String.Format("UPDATE Claim SET Status='ACK' WHERE BatchNumber IN ({0})", acceptedBatchNumbers.ToString.TrimEnd(","c))
                    result = db.PostingMgr.ExecuteSQL(cmd, "Posting status update", "Batch status update error")
                End If
                ' The ACR update runs only when the ACK update reports OK or has no batch, so a
                ' failed first update leaves the received batches untouched. The history entries
                ' below are written either way.
                If result = DialogResult.OK Then
                    If receivedBatchNumbers.Length > 0 Then
                        ' The same command object is reused, with only CommandText replaced, so
                        ' the connection set up above serves both updates.
                        cmd.CommandText = String.Format("UPDATE Claim SET Status='ACR' WHERE BatchNumber IN ({0})", receivedBatchNumbers.ToString.TrimEnd(","c))
                        result = db.PostingMgr.ExecuteSQL(cmd, "Posting status update", "Batch status update error")
                    End If
                End If
            End Using

        End If

        sysBusy.Message1 = "Adding Batch ACK History item..."
        ' The stored procedure parameters are set once, and only @BatchNumber changes per loop
        ' pass, so each batch read earlier gets its own ClaimAcknowledged row. The Note records
        ' whether the file was treated as rejected or accepted, and @ClaimStatus carries ackType.
        Using AuditCmd As AdsCommand = db.CMConnection.CreateCommand
            AuditCmd.CommandType = CommandType.StoredProcedure
            AuditCmd.CommandTimeout = 0
            AuditCmd.CommandText = "AddBatchHistoryActivity"
            AuditCmd.Parameters.Add("@ActivityDate", Now)
            AuditCmd.Parameters.Add("@ActivityType", HistoryActivityType.ClaimAcknowledged)
            AuditCmd.Parameters.Add("@BatchNumber", DbType.Int32)
            AuditCmd.Parameters.Add("@Code", "")
            AuditCmd.Parameters.Add("@Description", "")
            AuditCmd.Parameters.Add("@GroupNumber", groupNumber)
            If rejected Then
                AuditCmd.Parameters.Add("@Note", "[Rejected]: " & fileName)
            Else
                AuditCmd.Parameters.Add("@Note", "[Accepted]: " & fileName)
            End If
            AuditCmd.Parameters.Add("@UserName", loginUserName)
            AuditCmd.Parameters.Add("@Value", "")
            AuditCmd.Parameters.Add("@ClaimStatus", ackType)

            Dim claimNO As Integer
            For Each claimNO In claimNumberList
                ' This overwrites the placeholder that @BatchNumber was added with before each
                ' execution.
                AuditCmd.Parameters("@BatchNumber").Value = claimNO
                AuditCmd.ExecuteNonQuery()
            Next
        End Using

        sysBusy.Hide()
        Return True
    End Function

    ''' <summary>
    ''' Pulls an integer batch number out of a claim ID according to the receiver's
    ''' ClaimNumberFormat. It returns 0 when there is no receiver or it is new. It returns -1 when
    ''' no digits are found, the value is zero, the format is "Numeric" or the format is not listed.
    ''' A digit run above Integer.MaxValue makes CInt throw here.
    ''' </summary>
    Private Function FormatClaimNumber(ByVal claimNumberString As String) As Integer
        If mReceiver Is Nothing OrElse mReceiver.IsNew Then
            Return 0
        End If

        Dim claimNumber As Integer = -1
        Dim m As System.Text.RegularExpressions.Match

        Select Case mReceiver.ClaimNumberFormat
            Case "Alphanumeric"
                ' Takes the first run of digits, so "AB0042X7" gives 42, while "X000" gives 0 and
                ' becomes -1.
                m = System.Text.RegularExpressions.Regex.Match(claimNumberString, "\d+")
                If m.Success Then
                    claimNumber = CInt(m.ToString)
                    If claimNumber = 0 Then
                        claimNumber = -1
                    End If
                End If
            ' "Numeric" always yields -1, so PostResponse skips claims from such receivers.
            Case "Numeric"
                claimNumber = -1
            Case "Numeric No Prefix 0"
                ' The pattern can't start with 0, so leading zeros are skipped: "00420" matches
                ' "420" and gives 420.
                m = System.Text.RegularExpressions.Regex.Match(claimNumberString, "[1-9][0-9]*")
                If m.Success Then
                    claimNumber = CInt(m.ToString)
                    If claimNumber = 0 Then
                        claimNumber = -1
                    End If
                End If
            Case "Numeric No Prefix >0"
                ' This takes the whole digit run including leading zeros, so "00420" matches
                ' "00420" and CInt gives 420.
                m = System.Text.RegularExpressions.Regex.Match(claimNumberString, "[0-9]+")
                If m.Success Then
                    claimNumber = CInt(m.ToString)
                    If claimNumber = 0 Then
                        claimNumber = -1
                    End If
                End If
        End Select

        Return claimNumber
    End Function
#End Region

#Region " Machine Response "

    ''' <summary>
    ''' For each claim response in the first response view, it converts ClaimID to a batch number
    ''' and logs a StatusReceived history row. For rejected claims whose ID is numeric, it also sets
    ''' the claim and its transmissions to status J. It returns False on a failed identification or
    ''' a failed update, stopping mid-loop with earlier rows and updates kept.
    ''' </summary>
    Public Function PostResponse(ByVal objXchg As Object) As Boolean Implements PMS.IPosting.PostResponse
        ' CType throws for an object of another type instead of giving Nothing, so the check below
        ' only handles a Nothing argument.
        mMRXchg = CType(objXchg, ReportLib.MachineResponseXchg)

        If mMRXchg Is Nothing Then
            XtraMessageBox.Show("Transmission is not RemitMachineResponse Format.")
            Return False
        End If

        ' This must succeed first because it sets mReceiver, which FormatClaimNumber needs;
        ' without it every batch number would be 0 and nothing would be posted.
        If Not IdentifyMachineResponse(mMRXchg) Then
            Return False
        End If

        Using LogCmd As AdsCommand = db.CMConnection.CreateCommand
            LogCmd.CommandType = CommandType.StoredProcedure
            LogCmd.CommandTimeout = 0
            LogCmd.CommandText = "AddBatchHistoryActivity"
            LogCmd.Parameters.Add("@ActivityDate", Now)
            LogCmd.Parameters.Add("@ActivityType", HistoryActivityType.StatusReceived)
            LogCmd.Parameters.Add("@BatchNumber", DbType.Int32)
            LogCmd.Parameters.Add("@Code", "")
            LogCmd.Parameters.Add("@Description", "")
            LogCmd.Parameters.Add("@GroupNumber", 0)
            LogCmd.Parameters.Add("@Note", "Batchset reference: " & mMRXchg.ArchiveID.ToString("B"))
            LogCmd.Parameters.Add("@UserName", loginUserName)
            LogCmd.Parameters.Add("@Value", "")
            ' The first inbound file's FileType is logged as the claim status on every history row
            ' from this response.
            LogCmd.Parameters.Add("@ClaimStatus", CType(mMRXchg, ReportLib.AnsiInboundXchg).FileInfo(0).FileType)
            Dim batchNumber As Integer = 0
            Dim result As DialogResult
            For Each vPayer As ReportLib.ClaimResponsePayer In mMRXchg.ResponseViews(0).Payers
                For Each vClaim As ReportLib.ClaimResponse In vPayer.Responses
                    batchNumber = Me.FormatClaimNumber(vClaim.ClaimID)
                    ' A result of 0 or -1 skips both the history row and the status updates for
                    ' that claim.
                    If batchNumber > 0 Then
                        LogCmd.Parameters("@BatchNumber").Value = batchNumber
                        LogCmd.ExecuteNonQuery()

                        ' The raw ClaimID, not the extracted number, is bound as @BatchNumber, so
                        ' the whole ID must be numeric. An Alphanumeric "AB42" logs history for
                        ' batch 42 but changes no status.
                        If vClaim.Rejected = True AndAlso IsNumeric(vClaim.ClaimID) Then
                            Using db1Cmd As New SqlClient.SqlCommand
                                db1Cmd.Connection = New SqlClient.SqlConnection(db.PracticeConnectionString)
                                db1Cmd.CommandType = CommandType.Text
                                db1Cmd.CommandTimeout = 0
                                ' Only unprocessed claims still in H or P move to J; claims
                                ' already processed or in another status are left alone.
                                db1Cmd.CommandText = "UPDATE Claim SET Status='J' " & _
                                                     "WHERE Processed=0 AND (Status='H' OR Status='P') AND BatchNumber=@BatchNumber"
                                db1Cmd.Parameters.AddWithValue("@BatchNumber", vClaim.ClaimID)
                                result = db.PostingMgr.ExecuteSQL(db1Cmd, "Posting rejected status", "Error posting rejected status")
                                ' Returning here leaves the Using blocks, which disposes both
                                ' commands; earlier history rows and updates stay in place.
                                If result <> DialogResult.OK Then
                                    Return False
                                End If

                                ' Reuses the same @BatchNumber to mark every Transmission linked
                                ' to the batch through TransmissionBatch as J, skipping those
                                ' already J.
                                db1Cmd.CommandText = "UPDATE t1 SET t1.Status='J' FROM Transmission t1 INNER JOIN TransmissionBatch t2 ON t1.ID=t2.Transmission " & _
                                    "WHERE t1.Status<>'J' AND t2.BatchNumber=@BatchNumber"
                                result = db.PostingMgr.ExecuteSQL(db1Cmd, "Posting Transmission status", "Error posting transmission status")
                                If result <> DialogResult.OK Then
                                    Return False
                                End If
                            End Using
                        End If
                    End If
                Next
            Next
        End Using
        Return True
    End Function

    ''' <summary>
    ''' Looks up the batch processor three ways in turn: FileNumber as text, FileNumber as a
    ''' FileSequence integer, then FileSequence plus a ClaimFile ending in the FileNumber text. The
    ''' newest Batch_log row (BatchLog lists by Date_Created DESC) wins each time.
    ''' </summary>
    Private Function IdentifyMachineResponse(ByVal myResponseXchg As ReportLib.MachineResponseXchg) As Boolean
        Dim receivers As BatchLog

        If Not String.IsNullOrEmpty(myResponseXchg.ResponseViews(0).FileNumber) Then
            ' The FileNumber text is placed inside a quoted literal, so single quotes are doubled
            ' first.
            receivers = BatchLog.GetList(String.Format("FileNumber = '{0}'", Replace(myResponseXchg.ResponseViews(0).FileNumber, "'", "''")))
            If receivers.Count > 0 Then
                mReceiver = Receiver.GetReceiver(receivers(0).Receiver)
                ' A receiver that comes back IsNew ends the search with a message instead of
                ' trying the later lookups.
                If mReceiver.IsNew Then
                    XtraMessageBox.Show("Batch processor """ & receivers(0).Receiver & """ no longer exists.")
                    Return False
                End If
                Return True
            End If
        End If

        ' SafeInt gives 0 when FileNumber is empty or not a number, so this query then looks for
        ' FileSequence 0.
        receivers = BatchLog.GetList(String.Format("FileSequence = {0}", CMLibrary.Utilities.SafeInt(myResponseXchg.ResponseViews(0).FileNumber, 0)))
        If receivers.Count > 0 Then
            mReceiver = Receiver.GetReceiver(receivers(0).Receiver)
            If mReceiver.IsNew Then
                XtraMessageBox.Show("Batch processor """ & receivers(0).Receiver & """ no longer exists.")
                Return False
            End If
            Return True
        End If

        ' The compared text is the converted integer, and its length comes from the original
        ' FileNumber text. A null FileNumber throws on .Length and drops to the message below.
        Try
            receivers = BatchLog.GetList( _
                    String.Format("FileSequence = {0} AND Right(ClaimFile,{1})='{0}'", _
                       CMLibrary.Utilities.SafeInt(myResponseXchg.ResponseViews(0).FileNumber, 0), _
                       myResponseXchg.ResponseViews(0).FileNumber.Length))

            If receivers.Count > 0 Then
                mReceiver = Receiver.GetReceiver(receivers(0).Receiver)
                If mReceiver.IsNew Then
                    XtraMessageBox.Show("Batch processor """ & receivers(0).Receiver & """ no longer exists.")
                    Return False
                End If
                Return True
            End If
            ' When this third query finds nothing, it returns False without a message; the message
            ' below is reached only when the Try block throws.
            Return False
        Catch ex As System.Exception
            'Do nothing, rather catch this exception in case if right function is not supported.
        End Try

        XtraMessageBox.Show("There is no claim in this response file.")
        Return False
    End Function

#End Region
End Class
