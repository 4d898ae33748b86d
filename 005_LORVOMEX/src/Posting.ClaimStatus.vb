' Posts the results of EDI exchanges against the practice database. UpdateClaimsSent takes a sent
' claim exchange and passes all its claim IDs to UpdateClaimStatus. That call numbers and updates
' each claim and returns a type list aligned by position with the IDs. UpdateClaimsSent then walks
' the claims again and writes history rows per group number through UpdateHistory. Identify271 has
' the user pick a practice for an eligibility response and loads the matching receiver and payer
' into the shared mReceiver and mPayer fields. Claim IDs, sent IDs and type entries are matched by
' index throughout, so those lists must keep the same order and length.
Imports CMLibrary
Imports System.Collections.Generic
Imports System.Text
Imports ReportLib
Imports ImpGuide
Imports Advantage.Data.Provider
Imports System.Data.SqlClient
Imports PMS
Imports DevExpress.XtraEditors

Imports DevExpress.XtraGrid
Imports DevExpress.XtraVerticalGrid


Partial Public Class Posting
    Implements IPosting

    ''' <summary>
    ''' Fills the practice chooser with the payer and submitter from the response and shows it. It
    ''' then resolves the chosen receiver code and insurance code. It returns False if the user
    ''' cancels, the receiver comes back new, or the payer lookup does not give exactly one match.
    ''' On True, mReceiver and mPayer are ready for the posting that follows.
    ''' </summary>
    Private Function Identify271(ByVal myResponseXchg As EligibilityResponseXchg) As Boolean
        Dim descr As String = "Payer: " & myResponseXchg.PayerName & "(" & myResponseXchg.PayerID & ")" & _
        " Practice: " & myResponseXchg.SubmitterName & "(" & myResponseXchg.SubmitterID & ")"
        db.PracticeChooser.Description = descr
        db.PracticeChooser.PracticeAlias = myResponseXchg.SubmitterID
        db.PracticeChooser.ReceiverAlias = myResponseXchg.PayerID
        db.PracticeChooser.Title = "Select the Practice for receiving replies from : " & _
        myResponseXchg.PayerName & " sent by " & myResponseXchg.SubmitterName

        db.PracticeChooser.Type = ""

        ' A cancelled chooser ends here, before any shared field is changed.
        If db.PracticeChooser.Choose(False) = False Then Return False
        'MULTI: bug 3745
        myResponseXchg.MultiPractice = db.PracticeChooser.MultiPractice
        mReceiver = Receiver.GetReceiver(db.PracticeChooser.ReceiverCode)
        ' A receiver object still marked new is treated as "no receiver found".
        If mReceiver.IsNew Then
            XtraMessageBox.Show("Could not find a Receiver code for" & db.PracticeChooser.ReceiverCode & "")
            Return False
        End If
        Dim sl As Payers = Payers.GetPayers("", db.PracticeChooser.InsuranceCode)

        ' Zero matches and several matches both fail. For example, two payers sharing one
        ' insurance code return False rather than using the first one. mReceiver has already been
        ' assigned by this point.
        If sl.Count <> 1 Then
            XtraMessageBox.Show("Could not find a Payer for ID_CODE_" & db.PracticeChooser.InsuranceCode & "")
            Return False
        End If
        mPayer = sl(0)
        Return True
    End Function

    ''' <summary>
    ''' CType throws if the object is some other type; a Nothing argument passes the cast and is
    ''' caught by the check below.
    ''' </summary>
    Public Sub UpdateClaimsSent(ByVal sentXChg As Object) Implements PMS.IPosting.UpdateClaimsSent
        Dim claimXChg As AnsiXchg = CType(sentXChg, AnsiXchg)

        If claimXChg Is Nothing Then
            XtraMessageBox.Show("EDI response object is empty")
            Exit Sub
        End If
        ' Kept on the instance because UpdateHistory reads it into descript3, so it must be set
        ' before any history call.
        Me.claimArchiveID = claimXChg.ArchiveID
        Dim SqlCm As New SqlClient.SqlCommand
        SqlCm.Connection = New SqlConnection(db.PracticeConnectionString)
        SqlCm.CommandType = CommandType.Text
        SqlCm.CommandTimeout = 0

        Dim claimIDs As New List(Of String)
        Dim sentIDs As New List(Of String)
        Dim hasNoClaimIDs As Boolean = False

        Dim aGroup As List(Of CMLibrary.ClaimGroupItem) = claimXChg.ClaimList
        For Each aClaimGroupItem As CMLibrary.ClaimGroupItem In aGroup
            ' A single blank ID rejects the whole exchange before any status update, so nothing is
            ' half posted.
            If String.IsNullOrEmpty(aClaimGroupItem.ClaimID) Then hasNoClaimIDs = True
            claimIDs.Add(aClaimGroupItem.ClaimID)
        Next

        If hasNoClaimIDs Then
            XtraMessageBox.Show("EDI response does not have claim ids")
            Exit Sub

        End If
        Dim typeList As List(Of String) = New List(Of String)
        ' Batch numbers are passed as 0. The returned list has one entry per claim ID, in the same
        ' order as aGroup.
        typeList = UpdateClaimStatus(claimIDs, 0, 0)
        '------------------------------------
        'Build the History records
        claimIDs = New List(Of String)
        sentIDs = New List(Of String)
        Dim claimTypeList As List(Of String) = New List(Of String)

        ' ItemIndex walks aGroup in the same order used to build the status call's ID list, so
        ' typeList(ItemIndex) belongs to the current claim.
        Dim ItemIndex As Integer = -1
        Dim currentGroup As Integer = aGroup(0).GroupNumber
        For Each aGroupItem As CMLibrary.ClaimGroupItem In aGroup
            ItemIndex = ItemIndex + 1
            ' Groups are split only where the group number changes between neighbours. Items in
            ' groups 1,1,2,1 therefore produce three history calls: group 1, group 2, then group 1
            ' again.
            If aGroupItem.GroupNumber <> currentGroup Then
                ' write to history and re-init
                Me.UpdateHistory(claimIDs, sentIDs, claimXChg.TxSet.Receiver, claimXChg.InterchangeNumber, currentGroup, 0, 0, claimTypeList)
                claimIDs = New List(Of String)
                sentIDs = New List(Of String)
                claimTypeList = New List(Of String)
                currentGroup = aGroupItem.GroupNumber
            End If
            claimIDs.Add(aGroupItem.ClaimID)
            sentIDs.Add(aGroupItem.SentID)
            claimTypeList.Add(typeList(ItemIndex))
        Next
        ' Writes out the last group, which the loop never reaches a change for.
        Me.UpdateHistory(claimIDs, sentIDs, claimXChg.TxSet.Receiver, claimXChg.InterchangeNumber, currentGroup, 0, 0, claimTypeList)
    End Sub

    ''' <summary>
    ''' Inserts one history row per claim through a single reused command. Values shared by the
    ''' group are set once, and the claim key and sent ID are replaced on each pass. sentList and
    ''' typeList must be at least as long as claimList.
    ''' </summary>
    Public Sub UpdateHistory(ByVal claimList As List(Of String), ByVal sentList As List(Of String), ByVal receiver As String, _
    ByVal interchange As Integer, ByVal groupnumber As Integer, ByVal priBatch As Integer, ByVal secBatch As Integer, ByVal typeList As List(Of String))

        ' An empty group writes nothing, so calling this for an empty list has no effect.
        If claimList.Count = 0 Then Exit Sub
        Using Cm As AdsCommand = db.CMConnection.CreateCommand
            Cm.CommandType = CommandType.Text
            Cm.CommandTimeout = 0

            Cm.CommandText = "INSERT INTO history (action_date, activity_name, success, table_context, " _
                & "table_key, descript2, descript3, descript4, user_log ) " _
                & "VALUES (@action_date, @activity_name, @success, @table_context, " _
                & "@table_key, @descript2, @descript3, @descript4, @user_log ) "

            Cm.Parameters.Add("@action_date", Now)
            Cm.Parameters.Add("@activity_name", HistoryActivityType.ClaimSent)
            Cm.Parameters.Add("@success", DbType.String)
            Cm.Parameters.Add("@table_context", receiver)
            ' Pads the interchange to nine digits, for example 42 becomes 000000042. The loop
            ' replaces this value with each claim ID before any row is executed.
            Cm.Parameters.Add("@table_key", Format(interchange, "000000000"))
            Cm.Parameters.Add("@descript2", groupnumber)
            ' Stores the primary batch, secondary batch and archive ID, each followed by a comma,
            ' in one text column.
            Cm.Parameters.Add("@descript3", priBatch & "," & secBatch & "," & Me.claimArchiveID.ToString("") & ",")
            Cm.Parameters.Add("@descript4", Csla.ApplicationContext.User.Identity.Name)
            Cm.Parameters.Add("@user_log", DbType.String)
            Cm.Parameters.Add("@HistoryTypeCode", DbType.String)

            For i As Integer = 0 To claimList.Count - 1
                Cm.Parameters.Item("@table_key").Value = claimList(i)
                Cm.Parameters.Item("@user_log").Value = sentList(i)
                Cm.Parameters.Item("@HistoryTypeCode").Value = typeList(i)

                Cm.ExecuteNonQuery()
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Loads the listed claims, gives each matched claim the next batch number, and updates it. It
    ''' then inserts one row per service of that claim and finally runs one closing update per claim
    ''' type. Any ExecuteSQL result other than OK stops processing and returns the type list as
    ''' filled so far; statements already run stay applied.
    ''' </summary>
    Public Function UpdateClaimStatus(ByVal claimList As List(Of String), ByVal priBatch As Integer, ByVal secBatch As Integer) As List(Of String) Implements PMS.IPosting.UpdateClaimStatus

        Dim rc As DialogResult
        Dim typeMap As New List(Of String)   ' returned value adding type data into History file
        ' An empty input returns an empty list without touching the database.
        If claimList.Count = 0 Then Return typeMap

        Dim claimID As Integer
        Dim rowIndex As Integer
        Dim batchNumber As Integer
        Dim claimIDlist As String
        Dim claimTable As DataTable
        Dim claimServicesList As ClaimServices
        Dim result As Object
        Dim type1Claims As List(Of Integer)
        Dim type2Claims As List(Of Integer)
        Dim sql As String = ""
        Dim sb As New StringBuilder

        ' Each command gets its own connection. S1 and S2 are opened and disposed here, while U1
        ' and N1 are handed to PostingMgr.ExecuteSQL.
        Dim SqlCmS1 As New SqlClient.SqlCommand
        SqlCmS1.Connection = New SqlConnection(db.PracticeConnectionString)
        Dim SqlCmU1 As New SqlClient.SqlCommand
        SqlCmU1.Connection = New SqlConnection(db.PracticeConnectionString)
        Dim SqlCmS2 As New SqlClient.SqlCommand
        SqlCmS2.Connection = New SqlConnection(db.PracticeConnectionString)
        Dim SqlCmN1 As New SqlClient.SqlCommand
        SqlCmN1.Connection = New SqlConnection(db.PracticeConnectionString)

        claimIDlist = ""
        Dim practice As PracticeOptions = PracticeOptions.GetPracticeOptions
        rowIndex = -1
        type1Claims = New List(Of Integer)
        type2Claims = New List(Of Integer)
        claimID = 0
        batchNumber = 0

        SqlCmS1.CommandType = CommandType.Text
        SqlCmS1.CommandTimeout = 60
        SqlCmU1.CommandType = CommandType.Text
        SqlCmU1.CommandTimeout = 60
        SqlCmS2.CommandType = CommandType.Text
        SqlCmS2.CommandTimeout = 60
        SqlCmN1.CommandType = CommandType.Text
        SqlCmN1.CommandTimeout = 60

        sql = ""
        Dim paramIndex As Integer = 0
        ' Each claim ID becomes its own parameter (@claim0, @claim1, …), so the IDs reach the
        ' query as values rather than SQL text. typeMap is seeded with one entry per ID so later
        ' writes can index it by position.
        For Each claimNo As String In claimList
            Dim paramName As String = "@claim" & paramIndex
            SqlCmS1.Parameters.AddWithValue(paramName, claimNo)
            sb.Append(paramName)
            sb.Append("")
            typeMap.Add("")
            paramIndex += 1
        Next
        claimIDlist = sb.ToString.TrimEnd(","c)
        ' The joined parameter names are formatted into the select text.
        SqlCmS1.CommandText = String.Format(sql, claimIDlist)
        claimTable = New DataTable("")
        Try
            SqlCmS1.Connection.Open()
            Using adapter As New SqlClient.SqlDataAdapter(SqlCmS1)
                adapter.Fill(claimTable)
            End Using
        Finally
            SqlCmS1.Connection.Dispose()
        End Try

        sql = ""
        SqlCmU1.CommandText = sql
        SqlCmU1.Parameters.Add("", SqlDbType.Int)
        SqlCmU1.Parameters.Add("", SqlDbType.Int)
        SqlCmU1.Parameters.Add("", SqlDbType.TinyInt)
        SqlCmU1.Parameters.Add("", SqlDbType.VarChar)
        SqlCmU1.Parameters.Add("", SqlDbType.TinyInt)
        SqlCmU1.Parameters.AddWithValue("", Date.Today.Date)

        SqlCmS2.CommandText = ""
        Try
            SqlCmS2.Connection.Open()
            ' The scalar is the starting batch counter. Nothing or DBNull starts it at 0, so the
            ' first claim gets 1.
            result = SqlCmS2.ExecuteScalar
        Finally
            SqlCmS2.Connection.Dispose()
        End Try
        If result Is Nothing OrElse IsDBNull(result) Then
            batchNumber = 0
        Else
            batchNumber = CInt(result)
        End If

        sql = ""
        SqlCmN1.CommandText = sql
        SqlCmN1.Parameters.Add("", SqlDbType.Int)
        SqlCmN1.Parameters.Add("", SqlDbType.Int)
        SqlCmN1.Parameters.Add("", SqlDbType.Int)
        SqlCmN1.Parameters.Add("", SqlDbType.Int)
        SqlCmN1.Parameters.Add("", SqlDbType.TinyInt)
        SqlCmN1.Parameters.Add("", SqlDbType.VarChar)
        SqlCmN1.Parameters.Add("", SqlDbType.TinyInt)
        SqlCmN1.Parameters.AddWithValue("", Date.Today)

        ' Rows arrive in database order, so IndexOf maps each one back to its input position. The
        ' match compares CStr of the integer, so an input ID such as "0042" does not match 42 and
        ' that row is skipped.
        For Each row As DataRow In claimTable.Rows
            claimID = CInt(row(""))
            rowIndex = claimList.IndexOf(CStr(claimID))
            If rowIndex > -1 Then
                ' Numbers are consecutive per matched claim; a stored 100 with three matches gives
                ' 101, 102 and 103.
                batchNumber = batchNumber + 1
                SqlCmU1.Parameters.Item("").Value = batchNumber
                SqlCmU1.Parameters.Item("").Value = claimID
                ' A type value of 1 goes to the type-1 list and sets 1 on both commands. Any other
                ' value is handled as type 2.
                If CInt(row("")) = 1 Then
                    typeMap(rowIndex) = ""
                    type1Claims.Add(claimID)
                    SqlCmU1.Parameters.Item("").Value = CStr(row(""))
                    SqlCmU1.Parameters.Item("").Value = 1
                    SqlCmU1.Parameters.Item("").Value = 1
                    SqlCmN1.Parameters.Item("").Value = 1
                Else
                    typeMap(rowIndex) = ""
                    type2Claims.Add(claimID)
                    SqlCmU1.Parameters.Item("").Value = CStr(row(""))
                    SqlCmU1.Parameters.Item("").Value = 2
                    SqlCmU1.Parameters.Item("").Value = 2
                    SqlCmN1.Parameters.Item("").Value = 2
                End If
                rc = db.PostingMgr.ExecuteSQL(SqlCmU1, "", "")
                If rc <> DialogResult.OK Then Return typeMap

                ' N1 copies values just set on U1, so each service row matches its claim's update.
                ' N1 then runs once per service with that service's ID and item.
                SqlCmN1.Parameters.Item("").Value = claimID
                SqlCmN1.Parameters.Item("").Value = SqlCmU1.Parameters.Item("").Value
                SqlCmN1.Parameters.Item("").Value = SqlCmU1.Parameters.Item("").Value
                SqlCmN1.Parameters.Item("").Value = batchNumber
                claimServicesList = ClaimServices.GetList(claimID)
                For Each service As ClaimService In claimServicesList
                    SqlCmN1.Parameters.Item("").Value = service.UniqueID
                    SqlCmN1.Parameters.Item("").Value = service.Item
                    rc = db.PostingMgr.ExecuteSQL(SqlCmN1, "", "")
                    If rc <> DialogResult.OK Then Return typeMap
                Next
            End If
        Next

        ' Cleared so U1 can be reused for the closing statements, which carry their IDs in the
        ' command text.
        SqlCmU1.Parameters.Clear()
        SqlCmN1.Parameters.Clear()

        sql = ""
        sb.Length = 0
        ' The text is built only from IDs already converted by CInt. A type with no claims leaves
        ' the builder empty and its statement is skipped.
        For Each claimID In type1Claims
            sb.Append(CStr(claimID) & "")
        Next
        If sb.Length > 0 Then
            SqlCmU1.CommandText = String.Format(sql, sb.ToString.TrimEnd(","c))
            rc = db.PostingMgr.ExecuteSQL(SqlCmU1, "", "")
            If rc <> DialogResult.OK Then Return typeMap
        End If

        sql = ""
        sb.Length = 0
        ' Same closing step for claims handled as type 2.
        For Each claimID In type2Claims
            sb.Append(CStr(claimID) & "")
        Next
        If sb.Length > 0 Then
            SqlCmU1.CommandText = String.Format(sql, sb.ToString.TrimEnd(","c))
            rc = db.PostingMgr.ExecuteSQL(SqlCmU1, "", "")
            If rc <> DialogResult.OK Then Return typeMap
        End If

        Return typeMap
    End Function

    ''' <summary>
    ''' Uses a caller-prepared select and insert command. The select looks up carrier and provider
    ''' details for the claim, and the insert writes one billing note from them.
    ''' </summary>
    Private Sub InsertBillingNote(ByVal chartNumber As String, ByVal caseNumber As Integer, ByVal claimNumber As Integer, _
    ByVal noteCode As String, ByVal description As String, ByVal cmN As AdsCommand, ByVal cmS As AdsCommand)

        ' Descriptions over 30 characters keep only their first 27 characters, followed by the
        ' appended text.
        If description.Length > 30 Then
            description = description.Substring(0, 27) & ""
        End If

        'insert billingnote

        cmS.Parameters.Item("@Claim_Number").Value = claimNumber
        ' The connection is opened on every call and closed before returning, so the caller must
        ' pass commands whose connection is closed and may reuse them across calls.
        cmS.Connection.Open()
        Dim dr As New Csla.Data.SafeDataReader(cmS.ExecuteReader)
        ' If no row matches the claim number, no note is written and no message is shown.
        If dr.Read Then
            cmN.Parameters.Item("@Chart_Number").Value = chartNumber
            cmN.Parameters.Item("@Case").Value = caseNumber
            cmN.Parameters.Item("@Claim_Number").Value = claimNumber
            ' Biller, creator and create date come from the looked-up row, not from the caller.
            cmN.Parameters.Item("@Biller_Name").Value = dr.GetString("Carrier_FirstName")
            cmN.Parameters.Item("@Description").Value = description
            cmN.Parameters.Item("@Biller_ID").Value = dr.GetString("Carrier_Code")
            cmN.Parameters.Item("@NoteCode").Value = noteCode
            cmN.Parameters.Item("@Create_by").Value = dr.GetString("provider_id")
            cmN.Parameters.Item("@Create_Date").Value = dr.GetString("EffectiveDate")
            Dim rc As DialogResult = db.PostingMgr.ExecuteSQL(cmN, "", "Error inserting in BillingNotes")
            ' On a failed insert, the reader and connection are closed before leaving so the
            ' commands stay reusable.
            If rc <> DialogResult.OK Then
                dr.Close()
                cmS.Connection.Close()
                Exit Sub
            End If
        End If
        cmS.Connection.Close()
        dr.Close()
    End Sub

End Class
