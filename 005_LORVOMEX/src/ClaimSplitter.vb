Imports System.Data.SqlClient
Imports Csla.Data
Imports CMLibrary.Declares

''' <summary>
''' Dialog that moves service lines of a claim to a new claim (Claim.Split sets Claim and Claims,
''' calls PrepareForm and shows it modally). Move makes the new billing row with Claim.Insert (a
''' row whose uniqMasterBillNum is this claim's billing number), puts the ticked lines on it and
''' adds the new claim to Claims.
''' </summary>
Public Class ClaimSplitter
    Inherits Form

    Private mClaim As Claim = Nothing
    Private mClaims As Claims = Nothing

    Private lblClaim As Label
    Private lvServices As ListView
    Private WithEvents btnMove As Button
    Private btnCancel As Button

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        lblClaim = New Label With {.Left = 12, .Top = 12, .Width = 556, .Height = 20}
        lvServices = New ListView With {.Left = 12, .Top = 36, .Width = 556, .Height = 240, _
            .View = View.Details, .CheckBoxes = True, .FullRowSelect = True}
        lvServices.Columns.Add("Date", 80)
        lvServices.Columns.Add("Code", 80)
        lvServices.Columns.Add("CPT", 70)
        lvServices.Columns.Add("Modifiers", 110)
        lvServices.Columns.Add("Units", 60, HorizontalAlignment.Right)
        lvServices.Columns.Add("Amount", 90, HorizontalAlignment.Right)
        btnMove = New Button With {.Left = 396, .Top = 288, .Width = 84, .Text = "Move"}
        btnCancel = New Button With {.Left = 484, .Top = 288, .Width = 84, .Text = "Cancel", .DialogResult = DialogResult.Cancel}

        Text = "Split Claim"
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(580, 324)
        Controls.AddRange(New Control() {lblClaim, lvServices, btnMove, btnCancel})
        AcceptButton = btnMove
        CancelButton = btnCancel
    End Sub

    Public Property Claim() As Claim
        Get
            Return mClaim
        End Get
        Set(ByVal value As Claim)
            mClaim = value
        End Set
    End Property

    Public Property Claims() As Claims
        Get
            Return mClaims
        End Get
        Set(ByVal value As Claims)
            mClaims = value
        End Set
    End Property

    ''' <summary>
    ''' Shows the claim and lists its service lines, none ticked.
    ''' </summary>
    Public Sub PrepareForm()
        lblClaim.Text = mClaim.ToString
        lvServices.Items.Clear()
        For Each svc As ClaimService In mClaim.Services
            Dim item As New ListViewItem(svc.DateFrom.ToShortDateString)
            item.SubItems.Add(svc.TransactionCode)
            item.SubItems.Add(svc.CPTCode)
            item.SubItems.Add(String.Join(" ", New String() {svc.Modifier1, svc.Modifier2, svc.Modifier3, svc.Modifier4}).Trim)
            item.SubItems.Add(svc.Units.ToString)
            item.SubItems.Add(svc.Amount.ToString("N2"))
            item.Tag = svc
            lvServices.Items.Add(item)
        Next
    End Sub

    ''' <summary>
    ''' Nothing happens while no line is ticked. The new claim is the highest billing number
    ''' mastered to this claim, which is the row Claim.Insert has just made.
    ''' </summary>
    Private Sub btnMove_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnMove.Click
        If lvServices.CheckedItems.Count = 0 Then Return

        mClaim.Insert(mClaims)

        Using cm As New SqlCommand
            cm.Connection = New SqlConnection(db.PracticeConnectionString)
            cm.CommandType = CommandType.Text
            cm.Connection.Open()

            cm.CommandText = "SELECT MAX(uniqBillingNumber) FROM tblBillings WHERE uniqMasterBillNum = @MasterBillingNum"
            cm.Parameters.AddWithValue("@MasterBillingNum", mClaim.Billing)
            Dim newBilling As Integer = CInt(cm.ExecuteScalar)

            cm.Parameters.Clear()
            cm.CommandText = "UPDATE tblBill_Details SET uniqBillingNumber = @NewBillNum WHERE uniqBilLDetailsNumber = @DetailNum"
            cm.Parameters.AddWithValue("@NewBillNum", newBilling)
            cm.Parameters.Add("@DetailNum", SqlDbType.Int)
            For Each item As ListViewItem In lvServices.CheckedItems
                cm.Parameters("@DetailNum").Value = CType(item.Tag, ClaimService).UniqueID
                cm.ExecuteNonQuery()
            Next

            cm.Parameters.Clear()
            cm.CommandText = "SELECT * FROM tblBillings WHERE uniqBillingNumber = @NewBillNum"
            cm.Parameters.AddWithValue("@NewBillNum", newBilling)
            Using dr As New SafeDataReader(cm.ExecuteReader)
                If dr.Read AndAlso mClaims IsNot Nothing Then
                    mClaims.Add(Global.LORVOMEX.Claim.GetClaim(dr))
                End If
            End Using

            cm.Connection.Close()
        End Using

        DialogResult = DialogResult.OK
    End Sub

End Class
