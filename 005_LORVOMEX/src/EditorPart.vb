Imports CMLibrary
Imports DevExpress.XtraEditors

''' <summary>
''' The frame of LORVOMEX's set-up panels, in the style of ImpGuide's IGuideEditor: a grid over the
''' panel's business objects, a row of buttons (Save and Close, and the panel's own) and a status
''' line. It answers every editor contract of PMS, which all ask the same: IsDirty, Save, CancelClose
''' (closing a dirty panel asks to save it), CloseMe and HideCloseButton.
''' </summary>
Public MustInherit Class EditorPart
    Inherits WinPart
    Implements PMS.IPracticeOptionsEditor, PMS.IPracticeEditor, PMS.IPayerEditor, PMS.IPayerEditsEditor, PMS.IPayerEligibilityEditor,
        PMS.IProviderEditor, PMS.IReferringProviderEditor, PMS.IPINEditor, PMS.IReceiverEditor, PMS.ISessionsEditor,
        PMS.ISmartScreenEditor, PMS.IAppointmentEditor

    Protected ReadOnly Grid As New DataGridView With {.Dock = DockStyle.Fill, .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells}
    Protected ReadOnly Buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .AutoSize = True}
    Protected ReadOnly Status As New Label With {.Dock = DockStyle.Bottom, .Height = 20}
    Private ReadOnly mTitle As String
    Private ReadOnly mClose As Button

    Protected Sub New(ByVal title As String)
        mTitle = title
        AddButton("Save", Sub(s, e) Save())
        mClose = AddButton("Close", Sub(s, e) CloseMe())
        Controls.Add(Grid)
        Controls.Add(Buttons)
        Controls.Add(Status)
    End Sub

    Protected Overrides Function GetIdValue() As Object
        Return mTitle
    End Function

    ''' <summary>Adds a button to the row, after Save and Close.</summary>
    Protected Function AddButton(ByVal caption As String, ByVal click As EventHandler) As Button
        Dim b As New Button With {.Text = caption, .AutoSize = True}
        AddHandler b.Click, click
        Buttons.Controls.Add(b)
        Return b
    End Function

    ''' <summary>Whether the shown objects have changes that are not saved.</summary>
    Protected MustOverride Function HasChanges() As Boolean

    ''' <summary>Saves the shown objects; a failure throws, and its message is shown.</summary>
    Protected MustOverride Sub SaveChanges()

    Public Overrides ReadOnly Property IsDirty() As Boolean Implements PMS.IPracticeOptionsEditor.IsDirty, PMS.IPracticeEditor.IsDirty,
        PMS.IPayerEditor.IsDirty, PMS.IPayerEditsEditor.IsDirty, PMS.IPayerEligibilityEditor.IsDirty, PMS.IProviderEditor.IsDirty,
        PMS.IReferringProviderEditor.IsDirty, PMS.IPINEditor.IsDirty, PMS.IReceiverEditor.IsDirty, PMS.ISessionsEditor.IsDirty,
        PMS.ISmartScreenEditor.IsDirty, PMS.IAppointmentEditor.IsDirty
        Get
            Grid.EndEdit()
            Return HasChanges()
        End Get
    End Property

    Public Sub Save() Implements PMS.IPracticeOptionsEditor.Save, PMS.IPracticeEditor.Save, PMS.IPayerEditor.Save,
        PMS.IPayerEditsEditor.Save, PMS.IPayerEligibilityEditor.Save, PMS.IProviderEditor.Save, PMS.IReferringProviderEditor.Save,
        PMS.IPINEditor.Save, PMS.IReceiverEditor.Save, PMS.ISessionsEditor.Save, PMS.ISmartScreenEditor.Save, PMS.IAppointmentEditor.Save
        Grid.EndEdit()
        Try
            SaveChanges()
            Status.Text = "Saved " & Date.Now.ToShortTimeString
        Catch ex As Exception
            Status.Text = "Not saved: " & ex.Message
            XtraMessageBox.Show(ex.Message, mTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>Asks to save unsaved changes; True (keep the panel) on Cancel or a failed save.</summary>
    Public Overrides Function CancelClose() As Boolean Implements PMS.IPracticeOptionsEditor.CancelClose, PMS.IPracticeEditor.CancelClose,
        PMS.IPayerEditor.CancelClose, PMS.IPayerEditsEditor.CancelClose, PMS.IPayerEligibilityEditor.CancelClose,
        PMS.IProviderEditor.CancelClose, PMS.IReferringProviderEditor.CancelClose, PMS.IPINEditor.CancelClose,
        PMS.IReceiverEditor.CancelClose, PMS.ISessionsEditor.CancelClose, PMS.ISmartScreenEditor.CancelClose, PMS.IAppointmentEditor.CancelClose
        If Not IsDirty Then Return False
        Select Case XtraMessageBox.Show("Save the changes?", mTitle, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
            Case DialogResult.Yes
                Save()
                Return IsDirty
            Case DialogResult.No
                Return False
        End Select
        Return True
    End Function

    Public Overrides Sub CloseMe() Implements PMS.IPracticeOptionsEditor.CloseMe, PMS.IPracticeEditor.CloseMe, PMS.IPayerEditor.CloseMe,
        PMS.IPayerEditsEditor.CloseMe, PMS.IPayerEligibilityEditor.CloseMe, PMS.IProviderEditor.CloseMe, PMS.IReferringProviderEditor.CloseMe,
        PMS.IPINEditor.CloseMe, PMS.IReceiverEditor.CloseMe, PMS.ISessionsEditor.CloseMe, PMS.ISmartScreenEditor.CloseMe, PMS.IAppointmentEditor.CloseMe
        If Not CancelClose() Then MyBase.CloseMe()
    End Sub

    Public Sub HideCloseButton() Implements PMS.IPracticeOptionsEditor.HideCloseButton, PMS.IPracticeEditor.HideCloseButton,
        PMS.IPayerEditor.HideCloseButton, PMS.IPayerEditsEditor.HideCloseButton, PMS.IPayerEligibilityEditor.HideCloseButton,
        PMS.IProviderEditor.HideCloseButton, PMS.IPINEditor.HideCloseButton, PMS.IReceiverEditor.HideCloseButton,
        PMS.ISessionsEditor.HideCloseButton, PMS.ISmartScreenEditor.HideCloseButton, PMS.IAppointmentEditor.HideCloseButton
        mClose.Visible = False
    End Sub

End Class
