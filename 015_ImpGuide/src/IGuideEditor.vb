Imports CMLibrary
Imports DevExpress.XtraEditors

''' <summary>
''' The panel that edits the implementation guides kept in IGuide.Folder: the list of guides, and
''' for the chosen one its name, transaction set, GS01 and version, and its segment templates, one
''' row for each with its loop and band. A new guide starts from the standard 270 layout.
''' </summary>
Public Class IGuideEditor
    Inherits WinPart

    Private ReadOnly mGuides As New ListBox With {.Dock = DockStyle.Fill, .IntegralHeight = False}
    Private ReadOnly mName As New TextBox
    Private ReadOnly mTransactionSetID As New TextBox
    Private ReadOnly mFunctionalID As New TextBox
    Private ReadOnly mVersion As New TextBox
    Private ReadOnly mTemplates As New DataGridView With {.Dock = DockStyle.Fill}
    Private ReadOnly mStatus As New Label With {.Dock = DockStyle.Bottom, .Height = 20}
    Private mGuide As IGuide
    Private mDirty As Boolean
    Private mShowing As Boolean

    Public Sub New()
        Dim left As New Panel With {.Dock = DockStyle.Left, .Width = 220}
        left.Controls.Add(mGuides)
        left.Controls.Add(ButtonRow(DockStyle.Bottom, MakeButton("New", AddressOf NewGuide), MakeButton("Delete", AddressOf DeleteGuide)))

        Dim fields As New TableLayoutPanel With {.Dock = DockStyle.Top, .ColumnCount = 4, .RowCount = 2, .AutoSize = True}
        AddField(fields, "Name", mName)
        AddField(fields, "Transaction set", mTransactionSetID)
        AddField(fields, "Functional ID (GS01)", mFunctionalID)
        AddField(fields, "Version", mVersion)
        mTemplates.Columns.Add("LoopID", "Loop")
        mTemplates.Columns.Add("Band", "Band")
        mTemplates.Columns.Add("Segment", "Segment template")
        mTemplates.Columns(2).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill

        Dim right As New Panel With {.Dock = DockStyle.Fill}
        right.Controls.Add(mTemplates)
        right.Controls.Add(fields)
        right.Controls.Add(ButtonRow(DockStyle.Bottom, MakeButton("Save", AddressOf SaveGuide), MakeButton("Close", AddressOf CloseClicked)))
        Controls.Add(right)
        Controls.Add(New Splitter With {.Dock = DockStyle.Left})
        Controls.Add(left)
        Controls.Add(mStatus)

        For Each box As TextBox In New TextBox() {mName, mTransactionSetID, mFunctionalID, mVersion}
            AddHandler box.TextChanged, AddressOf Changed
        Next
        AddHandler mTemplates.CellValueChanged, AddressOf Changed
        ' Mono's grid removes its new-row line, the last row, when the grid is shown: that is no change.
        AddHandler mTemplates.RowsRemoved, Sub(s, e) If e.RowIndex < mTemplates.RowCount Then Changed(s, e)
        AddHandler mGuides.SelectedIndexChanged, AddressOf GuideChosen
        LoadGuides(Nothing)
    End Sub

    Protected Overrides Function GetIdValue() As Object
        Return "Implementation Guides"
    End Function

    Public Overrides ReadOnly Property IsDirty() As Boolean
        Get
            Return mDirty
        End Get
    End Property

    ''' <summary>Asks to save unsaved changes; True (keep the panel) on Cancel or a failed save.</summary>
    Public Overrides Function CancelClose() As Boolean
        Return Not SaveOrDiscard()
    End Function

    Private Sub LoadGuides(ByVal selected As IGuide)
        mShowing = True
        mGuides.Items.Clear()
        Try
            For Each guide As IGuide In IGuide.GetGuides(IGuide.Folder)
                mGuides.Items.Add(guide)
                If selected IsNot Nothing AndAlso guide.Name = selected.Name Then mGuides.SelectedItem = guide
            Next
            mStatus.Text = mGuides.Items.Count & " guides in " & IGuide.Folder
        Catch ex As Exception
            mStatus.Text = "The guides could not be read: " & ex.Message
        End Try
        mShowing = False
        If mGuides.SelectedItem Is Nothing AndAlso mGuides.Items.Count > 0 Then mGuides.SelectedIndex = 0
        If mGuides.Items.Count = 0 Then ShowGuide(Nothing)
    End Sub

    Private Sub GuideChosen(ByVal sender As Object, ByVal e As EventArgs)
        If mShowing OrElse mGuides.SelectedItem Is mGuide Then Return
        If Not SaveOrDiscard() Then
            mShowing = True
            mGuides.SelectedItem = mGuide
            mShowing = False
            Return
        End If
        ShowGuide(CType(mGuides.SelectedItem, IGuide))
    End Sub

    Private Sub ShowGuide(ByVal guide As IGuide)
        mShowing = True
        mGuide = guide
        mName.Text = If(guide Is Nothing, "", guide.Name)
        mTransactionSetID.Text = If(guide Is Nothing, "", guide.TransactionSetID)
        mFunctionalID.Text = If(guide Is Nothing, "", guide.FunctionalID)
        mVersion.Text = If(guide Is Nothing, "", guide.Version)
        mTemplates.Rows.Clear()
        If guide IsNot Nothing Then
            For Each lp As IGLoop In guide.Loops
                For Each template As String In lp.Segments
                    mTemplates.Rows.Add(lp.LoopID, lp.Band, template)
                Next
            Next
        End If
        mTemplates.Enabled = guide IsNot Nothing
        mDirty = False
        mShowing = False
    End Sub

    Private Sub Changed(ByVal sender As Object, ByVal e As EventArgs)
        If Not mShowing AndAlso mGuide IsNot Nothing Then mDirty = True
    End Sub

    Private Sub NewGuide(ByVal sender As Object, ByVal e As EventArgs)
        If Not SaveOrDiscard() Then Return
        Dim guide As IGuide = IGuide.Eligibility270
        guide.Name = "New Guide"
        mShowing = True
        mGuides.SelectedIndex = -1
        mShowing = False
        ShowGuide(guide)
        mDirty = True
    End Sub

    Private Sub DeleteGuide(ByVal sender As Object, ByVal e As EventArgs)
        If mGuide Is Nothing Then Return
        If XtraMessageBox.Show("Delete the guide '" & mGuide.Name & "'?", "Implementation Guides", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return
        mGuide.Delete()
        mDirty = False
        mGuide = Nothing
        LoadGuides(Nothing)
    End Sub

    Private Sub SaveGuide(ByVal sender As Object, ByVal e As EventArgs)
        Save()
    End Sub

    Private Sub CloseClicked(ByVal sender As Object, ByVal e As EventArgs)
        If Not CancelClose() Then
            mDirty = False
            CloseMe()
        End If
    End Sub

    ''' <summary>Writes the fields and rows into the guide and saves it; rows of one loop and band stay together.</summary>
    Private Function Save() As Boolean
        If mGuide Is Nothing Then Return True
        mTemplates.EndEdit()
        mGuide.Name = mName.Text.Trim
        mGuide.TransactionSetID = mTransactionSetID.Text.Trim
        mGuide.FunctionalID = mFunctionalID.Text.Trim
        mGuide.Version = mVersion.Text.Trim
        mGuide.Loops.Clear()
        For Each row As DataGridViewRow In mTemplates.Rows
            If row.IsNewRow Then Continue For
            Dim loopID As String = CStr(If(row.Cells(0).Value, "")).Trim
            Dim band As String = CStr(If(row.Cells(1).Value, "")).Trim
            Dim template As String = CStr(If(row.Cells(2).Value, "")).Trim
            If template = "" Then Continue For
            Dim last As IGLoop = If(mGuide.Loops.Count > 0, mGuide.Loops(mGuide.Loops.Count - 1), Nothing)
            If last Is Nothing OrElse last.LoopID <> loopID OrElse last.Band <> band Then
                last = New IGLoop(loopID, band)
                mGuide.Loops.Add(last)
            End If
            last.Segments.Add(template)
        Next
        Try
            mGuide.Save(IGuide.Folder)
        Catch ex As Exception
            XtraMessageBox.Show("The guide could not be saved: " & ex.Message, "Implementation Guides")
            Return False
        End Try
        mDirty = False
        LoadGuides(mGuide)
        Return True
    End Function

    ''' <summary>False when the user cancels or the save fails.</summary>
    Private Function SaveOrDiscard() As Boolean
        If Not mDirty Then Return True
        Select Case XtraMessageBox.Show("Save the changes to '" & mName.Text & "'?", "Implementation Guides", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
            Case DialogResult.Yes
                Return Save()
            Case DialogResult.No
                mDirty = False
                Return True
        End Select
        Return False
    End Function

    Private Shared Sub AddField(ByVal table As TableLayoutPanel, ByVal caption As String, ByVal box As TextBox)
        table.Controls.Add(New Label With {.Text = caption, .AutoSize = True, .Anchor = AnchorStyles.Left})
        box.Width = 180
        table.Controls.Add(box)
    End Sub

    Friend Shared Function MakeButton(ByVal caption As String, ByVal click As EventHandler) As Button
        Dim b As New Button With {.Text = caption, .AutoSize = True}
        AddHandler b.Click, click
        Return b
    End Function

    Friend Shared Function ButtonRow(ByVal dock As DockStyle, ByVal ParamArray buttons() As Button) As FlowLayoutPanel
        Dim row As New FlowLayoutPanel With {.Dock = dock, .AutoSize = True}
        row.Controls.AddRange(buttons)
        Return row
    End Function

End Class
