' Writes posting-related records. It adds billing notes, updates a Receiver field, and logs a
' status-sent audit row for each claim found in a sent exchange. ExecuteSQL is the shared runner
' for a single command: it opens the connection if needed and closes it after success. On a
' database error it asks the user whether to retry or cancel. UpdateStatusSent takes the claim
' identifiers from the exchange's CLM segments and passes them, with the receiver, to
' UpdateStatusHistory, which runs one parameterized insert per claim.
#Region "Imports"

Imports CMLibrary
Imports CMLibrary.Declares
Imports Advantage.Data.Provider
Imports ClaimManager.MS17Data
Imports PMS.ClaimPayment
Imports CMANSI.CMMS
Imports BelriBex.Common
Imports System.Text
Imports PMS
Imports Csla.Data
Imports DevExpress.XtraEditors

#End Region

Partial Public Class Posting : Implements IPosting

#Region "Sub Classes"

	Private Class ServiceRates : Inherits List(Of ServiceRate)
	End Class

	''' <summary>
	''' Groups one claim service with its rate, charge, payment and adjustment amounts, and the ANSI
	''' segments held in CASs.
	''' </summary>
	Private Class ServiceRate
		Public Service As ClaimService
		Public Rate As Double = 0
		Public Charge As Decimal = 0
		Public Payment As Decimal = 0
		Public Adjustment As Decimal = 0
		Public CASs As New List(Of ReportLib.AnsiIBSegment)
	End Class

#End Region

#Region "Methods"

	''' <summary>
	''' Reads the claim through cmS, which must take claim_no and return insurer_no, ins_type,
	''' patient_no and claim_id. It then fills cmN and runs it through ExecuteSQL. When cmS returns
	''' no row, no note is written. cmS's connection is opened here, so it must be closed when this
	''' is called.
	''' </summary>
	Private Sub InsertBillingNote(ByVal chartNumber As String, ByVal caseNumber As Integer, ByVal claimNumber As Integer, ByVal noteCode As String, ByVal description As String, ByVal cmN As AdsCommand, ByVal cmS As AdsCommand)

		' Caps notes at 30 characters: a 40-character description keeps its first 27 characters
		' plus "...", giving exactly 30.
		If description.Length > 30 Then
			description = description.Substring(0, 27) & "..."
		End If

		cmS.Parameters("claim_no").Value = claimNumber

		cmS.Connection.Open()

		Dim dr As SafeDataReader = New SafeDataReader(cmS.ExecuteReader)

		If dr.Read Then
			cmN.Parameters("referral_no").Value = chartNumber
			cmN.Parameters("case_no").Value = caseNumber
			cmN.Parameters("claim_no").Value = claimNumber
			cmN.Parameters("ins_code").Value = dr.GetString("insurer_no")
			cmN.Parameters("note").Value = description
			cmN.Parameters("ins_type").Value = dr.GetString("ins_type")
			cmN.Parameters("code").Value = noteCode
			cmN.Parameters("patpol").Value = dr.GetString("patient_no")
			cmN.Parameters("claim_id").Value = dr.GetString("claim_id")
			Dim rtn1 As DialogResult = db.PostingMgr.ExecuteSQL(cmN, "Inserting Payment Billing Note to the [bill_note] Table.", "Someone May Be Creating a Note On the Same Claim")
			' On Cancel the note is dropped, and the lookup is closed the same way as on success.
			If rtn1 <> DialogResult.OK Then
				'the message is ignored
				cmS.Connection.Close()
				dr.Close()
				Exit Sub
			End If
		End If

		cmS.Connection.Close()
		dr.Close()

	End Sub

#End Region

	''' <summary>
	''' Returns only OK or Cancel. Only AdsException is caught, so any other exception reaches the
	''' caller.
	''' </summary>
	Public Function ExecuteSQL(ByVal cm As IDbCommand, ByVal desc As String, ByVal conflict As String) As DialogResult Implements IPosting.ExecuteSQL

		'this function is designed to execute a sql statement as specified by the command
		'object. It checks to see if the connection to the database is open, and will open it
		'if it is not, prior to executing the command. It closes the connection after
		'execution.

		Do

			Try
				If cm.Connection.State <> ConnectionState.Open Then
					cm.Connection.Open()
				End If

				cm.ExecuteNonQuery()
				cm.Connection.Close()
				Return DialogResult.OK

			Catch ex As AdsException
				' The busy indicator is paused while the modal dialog is shown and restarted
				' afterwards.
				sysBusy.Pause()
				Dim d As New dbErrDialog
				d.Description = "An error was encountered on execution of the following Process: " & desc & "."
				d.Process = "Conflicting Processes: " & conflict & "; " & mylicense.PMSName & " Update."
				d.Details = ex.ToString & vbCrLf & cm.CommandText
				d.ShowDialog()
				sysBusy.Restart()
				If d.Result = DialogResult.Cancel Then
					cm.Connection.Close()
					Return DialogResult.Cancel
				Else
					' Any result other than Cancel reruns the same command with the same parameter
					' values.
					Continue Do
				End If
			End Try

		Loop

	End Function

	Public Sub UpdateReceiver(ByVal code As String, ByVal fieldName As String, ByVal value As String) Implements IPosting.UpdateReceiver

		' fieldName is spliced into the SQL as a column name, so only identifier-shaped names
		' pass. "Status" is accepted; "Status; x" makes the method return without doing anything.
		If fieldName Is Nothing OrElse Not System.Text.RegularExpressions.Regex.IsMatch(fieldName, "^[A-Za-z_][A-Za-z0-9_]*$") Then
			Exit Sub
		End If

		Dim cm As New AdsCommand
		cm.Connection = New AdsConnection(db.PracticeConnectionString)

		cm.CommandText = "UPDATE Receiver SET " & fieldName & " = ? WHERE ReceiverCode = ?"

		' The ? placeholders are positional, so value must be added before code.
		Dim p As IDataParameter = cm.CreateParameter
		p.ParameterName = "Value"
		p.Value = value
		cm.Parameters.Add(p)

		p = cm.CreateParameter
		p.ParameterName = "ReceiverCode"
		p.Value = code
		cm.Parameters.Add(p)

		' Errors from open or execute are caught and dropped; the command is disposed either way.
		Try
			cm.Connection.Open()
			cm.ExecuteNonQuery()
			cm.Connection.Close()

		Catch ex As Exception

		Finally
			cm.Dispose()

		End Try

	End Sub

	Public Sub UpdateStatusSent(ByVal sentXChg As Object) Implements IPosting.UpdateStatusSent

		' DirectCast throws for any type other than AnsiXchg; Nothing passes through to the check
		' below.
		Dim xchg As ImpGuide.AnsiXchg = DirectCast(sentXChg, ImpGuide.AnsiXchg)

		If xchg Is Nothing Then
			XtraMessageBox.Show("No transaction was recognized.")
			Exit Sub
		End If

		Dim segments As ImpGuide.AnsiSegments = xchg.Segments("ISA")
		Dim claimList As New List(Of String)
		If segments.Count = 0 Then
			Exit Sub
		End If

		Dim tempList As New List(Of ImpGuide.AnsiSegment)

		'remove all segments other than CLM
		For Each segment As ImpGuide.AnsiSegment In segments
			' Non-CLM segments are collected and removed after the loop, because the collection
			' cannot change while it is being enumerated.
			If segment.Element1 <> "CLM" Then
				tempList.Add(segment)
			Else
				claimList.Add(segment.Element2)
			End If
		Next

		For Each segment As ImpGuide.AnsiSegment In tempList
			' This removes segments from the exchange object the caller passed in.
			segments.Remove(segment)
		Next

		tempList.Clear()

		If segments.Count = 0 Then
			Exit Sub
		End If

		Dim sqlU As New AdsCommand
		sqlU.Connection = New AdsConnection(db.PracticeConnectionString)
		sqlU.CommandType = CommandType.Text
		sqlU.CommandTimeout = 0

		' The transaction set's receiver is recorded as the ActivityCode of each audit row.
		UpdateStatusHistory(claimList, xchg.TxSet.Receiver)

	End Sub

#Region "Helper Methods"

	''' <summary>
	''' Writes one audit row per claim identifier and does nothing for an empty list.
	''' </summary>
	Private Sub UpdateStatusHistory(ByVal claimList As List(Of String), ByVal receiver As String)

		If claimList.Count = 0 Then
			Exit Sub
		End If

		Using iCmd As AdsCommand = db.CMConnection.CreateCommand

			iCmd.CommandType = CommandType.Text
			iCmd.CommandTimeout = 0
			' DataTag1 is always the literal 1; the other values are bound per row.
			iCmd.CommandText = "INSERT INTO Audit (" & _
			"Date, " & _
			"Activity, " & _
			"ActivityState, " & _
			"ActivityCode, " & _
			"ActivityAmount, " & _
			"User, " & _
			"Notes, " & _
			"CaseNumber, " & _
			"ClaimNumber, " & _
			"DataTag1, " & _
			"DataTag2) " & _
			"VALUES (" & _
			"@Date, " & _
			"@Activity, " & _
			"@ActivityState, " & _
			"@ActivityCode, " & _
			"@ActivityAmount, " & _
			"@User, " & _
			"@Notes, " & _
			"@CaseNumber, " & _
			"@ClaimNumber, " & _
			"1, " & _
			"@DataTag2" & _
			")"

			' Now is read once, so every row in a batch shares the same timestamp.
			iCmd.Parameters.Add("@Date", Now)
			iCmd.Parameters.Add("@Activity", HistoryActivityType.StatusSent)
			iCmd.Parameters.Add("@ActivityState", DbType.String)
			iCmd.Parameters.Add("@ActivityCode", receiver)
			iCmd.Parameters.Add("@ActivityAmount", "0")
			iCmd.Parameters.Add("@ClaimNumber", 0)
			iCmd.Parameters.Add("@Notes", "")
			iCmd.Parameters.Add("@User", Csla.ApplicationContext.User.Identity.Name)
			iCmd.Parameters.Add("@DataTag2", DbType.String)
			iCmd.Parameters.Add("@CaseNumber", DbType.String)

			Dim i As Integer = 0
			' Each claim string fills both ClaimNumber and DataTag2, and CaseNumber is blank. For
			' example, two CLM segments produce two rows that differ only in those two fields.
			Do While i <= claimList.Count - 1

				iCmd.Parameters("@DataTag2").Value = claimList(i)
				iCmd.Parameters("@ClaimNumber").Value = claimList(i)
				iCmd.Parameters("@CaseNumber").Value = ""

				iCmd.ExecuteNonQuery()

				i += 1
			Loop

		End Using

	End Sub

#End Region

End Class
