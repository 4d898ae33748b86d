Imports System.Data.SqlClient
Imports CMLibrary.Declares
Imports ReportLib

''' <summary>
''' Shows the items Posting built from a remittance (835): one row per payment, adjustment,
''' deductible, take-back and provider-level item, with whether the remit balances. Post writes
''' each item marked Post that matched a receivable as a payment row of the practice database
''' (PatientReceivablePayments: the claim, case, posting type and amount, the rows
''' Posting.GetServiceTotals sums by type).
''' </summary>
Public Class RemitViewer
    Inherits Form

    Private mRemitXchg As RemitXchg
    Private ReadOnly mGrid As New DataGridView
    Private ReadOnly mSummary As New Label
    Private ReadOnly mPost As New Button
    Private ReadOnly mClose As New Button

    Public Sub New()
        Text = "Remittance"
        Size = New Size(1000, 600)
        StartPosition = FormStartPosition.CenterScreen
        mGrid.Dock = DockStyle.Fill
        mGrid.ReadOnly = True
        mGrid.AllowUserToAddRows = False
        mSummary.Dock = DockStyle.Top
        mSummary.AutoSize = True
        mSummary.Padding = New Padding(4)
        Dim buttons As New FlowLayoutPanel
        buttons.Dock = DockStyle.Bottom
        buttons.FlowDirection = FlowDirection.RightToLeft
        buttons.AutoSize = True
        mClose.Text = "Close"
        mClose.DialogResult = DialogResult.Cancel
        mPost.Text = "Post"
        AddHandler mPost.Click, AddressOf PostClick
        buttons.Controls.Add(mClose)
        buttons.Controls.Add(mPost)
        Controls.Add(mGrid)
        Controls.Add(mSummary)
        Controls.Add(buttons)
        CancelButton = mClose
    End Sub

    Public Property myRemitXchg() As RemitXchg
        Get
            Return mRemitXchg
        End Get
        Set(ByVal value As RemitXchg)
            mRemitXchg = value
            Dim remit As Remit = value.myRemit(0)
            Dim header As RemitHeader = remit.Headers(0)
            mSummary.Text = String.Format("Payer: {0}   Payee: {1}   Check {2} of {3:0.00}   {4} items   {5}", _
                header.PayerName02, header.PayeeName02, header.TRN02, header.BPR02, remit.Items.Count, _
                If(remit.CheckAndBalance, "Balanced", "Out of balance"))
            Dim table As New DataTable
            For Each name As String In New String() {"Chart", "Claim", "Service", "Type", "Code", "Posting Code", "Posting Type", "Responsibility", "Amount", "Post"}
                table.Columns.Add(name, If(name = "Amount", GetType(Decimal), If(name = "Post", GetType(Boolean), GetType(String))))
            Next
            For Each item As RemitItem In remit.Items
                table.Rows.Add(item.ChartNumber, item.ClaimID, item.ServiceLineID, item.Type.ToString, item.InboundCode, _
                    item.PostingCode, item.PostingCodeType, item.Responsibility, item.Amount, item.Post)
            Next
            mGrid.DataSource = table
            mGrid.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
        End Set
    End Property

    Private Sub PostClick(ByVal sender As Object, ByVal e As EventArgs)
        Dim posted As Integer = PostItems(mRemitXchg.myRemit(0))
        If Not unattended Then DevExpress.XtraEditors.XtraMessageBox.Show(posted & " items posted.", Text)
        DialogResult = DialogResult.OK
    End Sub

    ''' <summary>
    ''' Writes the items to post and returns how many were written. A payment posts under its
    ''' payer's type (PaymentPrim 2, PaymentSec 6, PaymentTert 9), any other item under its posting
    ''' code's type; items with no claim or no numeric type are left out.
    ''' </summary>
    Public Shared Function PostItems(ByVal remit As Remit) As Integer
        Dim posted As Integer = 0
        Using cn As New SqlConnection(db.PracticeConnectionString)
            cn.Open()
            For Each item As RemitItem In remit.Items
                Dim fromType As Integer
                Select Case item.PostingCodeType
                    Case "PaymentPrim" : fromType = 2
                    Case "PaymentSec" : fromType = 6
                    Case "PaymentTert" : fromType = 9
                    Case Else
                        If Not Integer.TryParse(item.PostingCodeType, fromType) Then Continue For
                End Select
                If Not item.Post OrElse item.ClaimID <= 0 Then Continue For
                Using cm As New SqlCommand("INSERT INTO PatientReceivablePayments (AppliedTo, CaseNumber, FromType, Amount) " & _
                                           "VALUES (@AppliedTo, @CaseNumber, @FromType, @Amount)", cn)
                    cm.Parameters.AddWithValue("@AppliedTo", item.ClaimID)
                    cm.Parameters.AddWithValue("@CaseNumber", item.CaseNumber)
                    cm.Parameters.AddWithValue("@FromType", fromType)
                    cm.Parameters.AddWithValue("@Amount", item.Amount)
                    cm.ExecuteNonQuery()
                End Using
                posted += 1
            Next
        End Using
        Return posted
    End Function

End Class
