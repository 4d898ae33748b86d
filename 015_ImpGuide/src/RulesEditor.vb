Imports CMLibrary
Imports DevExpress.XtraEditors

''' <summary>
''' The panel that edits the CM rule sets, kept in the RuleSets and Rules tables of the CM database
''' list: the sets, the description of the chosen one, its rules and the script of the chosen rule.
''' A set is added from a rule-set file, as a new CM database gets its set, or removed; Save writes
''' the changes.
''' </summary>
Public Class RulesEditor
    Inherits WinPart

    Private mSets As RuleSets
    Private ReadOnly mSetList As New ListBox With {.Dock = DockStyle.Fill, .IntegralHeight = False, .DisplayMember = "Description"}
    Private ReadOnly mDescription As New TextBox With {.Width = 320}
    Private ReadOnly mRules As New ListBox With {.Dock = DockStyle.Left, .Width = 240, .IntegralHeight = False, .DisplayMember = "Description"}
    Private ReadOnly mScript As New TextBox With {.Dock = DockStyle.Fill, .Multiline = True, .ReadOnly = True, .WordWrap = False,
                                                 .ScrollBars = ScrollBars.Both, .Font = New Font(FontFamily.GenericMonospace, 9)}
    Private ReadOnly mStatus As New Label With {.Dock = DockStyle.Bottom, .Height = 20}
    Private mShowing As Boolean

    Public Sub New()
        Dim left As New Panel With {.Dock = DockStyle.Left, .Width = 220}
        left.Controls.Add(mSetList)
        left.Controls.Add(IGuideEditor.ButtonRow(DockStyle.Bottom, IGuideEditor.MakeButton("Import...", AddressOf ImportSet),
                                                 IGuideEditor.MakeButton("Delete", AddressOf DeleteSet)))
        Dim top As New FlowLayoutPanel With {.Dock = DockStyle.Top, .AutoSize = True}
        top.Controls.Add(New Label With {.Text = "Description", .AutoSize = True, .Anchor = AnchorStyles.Left})
        top.Controls.Add(mDescription)

        Dim right As New Panel With {.Dock = DockStyle.Fill}
        right.Controls.Add(mScript)
        right.Controls.Add(New Splitter With {.Dock = DockStyle.Left})
        right.Controls.Add(mRules)
        right.Controls.Add(top)
        right.Controls.Add(IGuideEditor.ButtonRow(DockStyle.Bottom, IGuideEditor.MakeButton("Save", AddressOf SaveClicked),
                                                  IGuideEditor.MakeButton("Close", AddressOf CloseClicked)))
        Controls.Add(right)
        Controls.Add(New Splitter With {.Dock = DockStyle.Left})
        Controls.Add(left)
        Controls.Add(mStatus)

        AddHandler mSetList.SelectedIndexChanged, AddressOf SetChosen
        AddHandler mRules.SelectedIndexChanged, AddressOf RuleChosen
        AddHandler mDescription.TextChanged, AddressOf DescriptionChanged
        LoadSets()
    End Sub

    Protected Overrides Function GetIdValue() As Object
        Return "Rule Sets"
    End Function

    Public Overrides ReadOnly Property IsDirty() As Boolean
        Get
            Return mSets IsNot Nothing AndAlso mSets.IsDirty
        End Get
    End Property

    ''' <summary>Asks to save unsaved changes; True (keep the panel) on Cancel or a failed save.</summary>
    Public Overrides Function CancelClose() As Boolean
        If Not IsDirty Then Return False
        Select Case XtraMessageBox.Show("Save the changes to the rule sets?", "Rule Sets", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
            Case DialogResult.Yes
                Return Not Save()
            Case DialogResult.No
                Return False
        End Select
        Return True
    End Function

    Private ReadOnly Property CurrentSet() As RuleSet
        Get
            Return CType(mSetList.SelectedItem, RuleSet)
        End Get
    End Property

    Private Sub LoadSets()
        mShowing = True
        mSetList.Items.Clear()
        Try
            mSets = RuleSets.GetRuleSets("")
            For Each rs As RuleSet In mSets
                mSetList.Items.Add(rs)
            Next
            mStatus.Text = mSets.Count & " rule sets"
        Catch ex As Exception
            mSets = Nothing
            mStatus.Text = "The rule sets could not be read: " & ex.Message
        End Try
        mShowing = False
        If mSetList.Items.Count > 0 Then mSetList.SelectedIndex = 0 Else SetChosen(Nothing, EventArgs.Empty)
    End Sub

    Private Sub SetChosen(ByVal sender As Object, ByVal e As EventArgs)
        If mShowing Then Return
        mShowing = True
        Dim rs As RuleSet = CurrentSet
        mDescription.Text = If(rs Is Nothing, "", rs.Description)
        mDescription.Enabled = rs IsNot Nothing
        mRules.Items.Clear()
        If rs IsNot Nothing Then
            For Each r As Rule In rs.myRules
                mRules.Items.Add(r)
            Next
        End If
        mShowing = False
        If mRules.Items.Count > 0 Then mRules.SelectedIndex = 0 Else mScript.Text = ""
    End Sub

    Private Sub RuleChosen(ByVal sender As Object, ByVal e As EventArgs)
        ' A rule's ToString is its script.
        mScript.Text = If(mRules.SelectedItem Is Nothing, "", mRules.SelectedItem.ToString.Replace(vbCrLf, vbLf).Replace(vbLf, vbCrLf))
    End Sub

    Private Sub DescriptionChanged(ByVal sender As Object, ByVal e As EventArgs)
        If mShowing OrElse CurrentSet Is Nothing Then Return
        CurrentSet.Description = mDescription.Text
        mShowing = True
        mSetList.Items(mSetList.SelectedIndex) = CurrentSet
        mShowing = False
    End Sub

    ''' <summary>Adds the set of a rule-set file as a new set, under a new ID.</summary>
    Private Sub ImportSet(ByVal sender As Object, ByVal e As EventArgs)
        If mSets Is Nothing Then Return
        Using dlg As New OpenFileDialog With {.Filter = "Rule sets (*.ruleset)|*.ruleset|All files (*.*)|*.*", .Title = "Import Rule Set"}
            If dlg.ShowDialog(Me) <> DialogResult.OK Then Return
            Try
                Dim rs As RuleSet = RuleSet.ImportFromFile(dlg.FileName)
                If rs Is Nothing Then
                    XtraMessageBox.Show("The file holds no rule set.", "Rule Sets")
                    Return
                End If
                rs.ID = Guid.NewGuid()
                rs.MarkMeNew()
                mSets.Add(rs)
                mSetList.Items.Add(rs)
                mSetList.SelectedItem = rs
            Catch ex As Exception
                XtraMessageBox.Show("The rule set could not be imported: " & ex.Message, "Rule Sets")
            End Try
        End Using
    End Sub

    Private Sub DeleteSet(ByVal sender As Object, ByVal e As EventArgs)
        Dim rs As RuleSet = CurrentSet
        If rs Is Nothing Then Return
        If XtraMessageBox.Show("Delete the rule set '" & rs.Description & "'?", "Rule Sets", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return
        mSets.Remove(rs)
        mSetList.Items.Remove(rs)
        If mSetList.Items.Count > 0 Then mSetList.SelectedIndex = 0 Else SetChosen(Nothing, EventArgs.Empty)
    End Sub

    Private Sub SaveClicked(ByVal sender As Object, ByVal e As EventArgs)
        If Save() Then LoadSets()
    End Sub

    Private Sub CloseClicked(ByVal sender As Object, ByVal e As EventArgs)
        If Not CancelClose() Then CloseMe()
    End Sub

    Private Function Save() As Boolean
        If mSets Is Nothing Then Return True
        Try
            mSets = mSets.Save()
        Catch ex As Exception
            XtraMessageBox.Show("The rule sets could not be saved: " & ex.Message, "Rule Sets")
            Return False
        End Try
        Return True
    End Function

End Class
