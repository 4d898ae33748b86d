Imports System.ComponentModel

''' <summary>
''' The master codes dialog (IMasterCode): the ERA posting codes of each receiver, which the posting
''' reads (PostingCodes, the CM table ERAPostingCodes). A receiver is chosen from the receivers and
''' its codes are edited one a row: the ERA code, the PMS code it posts as and that code's type. Load
''' reads them; OK saves the codes of every receiver shown, Cancel drops the changes.
''' </summary>
Public Class MasterCode
    Inherits Form
    Implements PMS.IMasterCode

    Private ReadOnly mReceiver As New ComboBox With {.Dock = DockStyle.Top, .DropDownStyle = ComboBoxStyle.DropDownList}
    ' Rows are added and removed with the Add and Delete buttons: Mono's grid fails when a row is typed
    ' into its new row, or when the current row of a bound list is deleted.
    Private ReadOnly mGrid As New DataGridView With {.Dock = DockStyle.Fill, .AllowUserToAddRows = False, .AllowUserToDeleteRows = False}
    Private ReadOnly mSource As New BindingSource
    Private ReadOnly mStatus As New Label With {.Dock = DockStyle.Bottom, .Height = 20}
    ''' <summary>The codes of the receivers shown so far, by receiver code.</summary>
    Private ReadOnly mCodes As New Dictionary(Of String, BindingList(Of PostingCode))

    Public Sub New()
        Text = "ERA Posting Codes"
        Size = New Size(560, 420)
        StartPosition = FormStartPosition.CenterParent
        Dim ok As New Button With {.Text = "OK"}
        Dim cancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel}
        Dim add As New Button With {.Text = "Add"}
        AddHandler add.Click, Sub(s, e) If mSource.DataSource IsNot Nothing Then mSource.AddNew()
        Dim delete As New Button With {.Text = "Delete"}
        AddHandler delete.Click, AddressOf DeleteClicked
        AddHandler ok.Click, AddressOf OKClicked
        AcceptButton = ok
        CancelButton = cancel
        Dim buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .AutoSize = True, .FlowDirection = FlowDirection.RightToLeft}
        buttons.Controls.Add(cancel)
        buttons.Controls.Add(ok)
        buttons.Controls.Add(delete)
        buttons.Controls.Add(add)
        Controls.Add(mGrid)
        Controls.Add(mReceiver)
        Controls.Add(buttons)
        Controls.Add(mStatus)
        AddHandler mReceiver.SelectedIndexChanged, AddressOf ReceiverChosen
    End Sub

    Public Function ShowMe() As DialogResult Implements PMS.IMasterCode.ShowMe
        Return ShowDialog()
    End Function

    ''' <summary>Lists the receivers and shows the first one's codes.</summary>
    Public Shadows Sub Load() Implements PMS.IMasterCode.Load
        mCodes.Clear()
        mReceiver.Items.Clear()
        Try
            For Each rcvr As Receiver In Receivers.GetReceivers()
                mReceiver.Items.Add(rcvr.Code)
            Next
            If mReceiver.Items.Count > 0 Then mReceiver.SelectedIndex = 0
            mStatus.Text = mReceiver.Items.Count & " receivers"
        Catch ex As Exception
            mStatus.Text = "The posting codes could not be read: " & ex.Message
        End Try
    End Sub

    Private Sub ReceiverChosen(ByVal sender As Object, ByVal e As EventArgs)
        mGrid.EndEdit()
        If mReceiver.SelectedItem Is Nothing Then Return
        Dim code As String = CStr(mReceiver.SelectedItem)
        Try
            If Not mCodes.ContainsKey(code) Then mCodes(code) = New BindingList(Of PostingCode)(PostingCodes.GetList(code).ToList)
            mSource.DataSource = mCodes(code)
            If mGrid.DataSource Is Nothing Then mGrid.DataSource = mSource
        Catch ex As Exception
            mStatus.Text = "The posting codes could not be read: " & ex.Message
        End Try
    End Sub

    ''' <summary>Removes the current row, once the grid has no current cell.</summary>
    Private Sub DeleteClicked(ByVal sender As Object, ByVal e As EventArgs)
        Dim index As Integer = mSource.Position
        If index < 0 Then Return
        mGrid.CurrentCell = Nothing
        mSource.RemoveAt(index)
    End Sub

    Private Sub OKClicked(ByVal sender As Object, ByVal e As EventArgs)
        mGrid.EndEdit()
        Try
            For Each receiverCodes As KeyValuePair(Of String, BindingList(Of PostingCode)) In mCodes
                PostingCodes.Save(receiverCodes.Key, receiverCodes.Value)
            Next
            DialogResult = DialogResult.OK
        Catch ex As Exception
            mStatus.Text = "Not saved: " & ex.Message
        End Try
    End Sub

End Class
