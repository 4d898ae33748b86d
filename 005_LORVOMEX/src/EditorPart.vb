Imports CMLibrary
Imports DevExpress.XtraEditors

''' <summary>
''' The frame of LORVOMEX's set-up panels, in the style of ImpGuide's IGuideEditor: a grid over the
''' panel's business objects, a row of buttons (Save and Close, and the panel's own) and a status
''' line. It holds what every editor contract of PMS asks (IsDirty, Save, CancelClose: closing a
''' dirty panel asks to save it, CloseMe and HideCloseButton); each panel answers its own contract
''' with these members, as the main window finds an open panel by its contract.
''' </summary>
Public MustInherit Class EditorPart
    Inherits WinPart

    Protected ReadOnly Grid As New DataGridView With {.Dock = DockStyle.Fill}
    ''' <summary>The shown objects: the grid's data source.</summary>
    Protected ReadOnly Source As New BindingSource
    Protected ReadOnly Buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .AutoSize = True}
    Protected ReadOnly Status As New Label With {.Dock = DockStyle.Bottom, .Height = 20}
    Private ReadOnly mTitle As String
    Private ReadOnly mClose As Button

    Protected Sub New(ByVal title As String)
        mTitle = title
        AddButton("Save", Sub(s, e) Save())
        mClose = AddButton("Close", Sub(s, e) CloseMe())
        ' Columns fit their cells once bound: Mono's grid stops making a bound list's columns when it
        ' sizes them to the cells from the start.
        AddHandler Grid.DataBindingComplete, Sub(s, e) If Grid.ColumnCount > 0 Then Grid.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
        ' Rows are added and removed with the panels' own buttons: Mono's grid fails when a row is
        ' typed into its new row, or when the current row of a bound list is deleted.
        Grid.AllowUserToAddRows = False
        Grid.AllowUserToDeleteRows = False
        ' A value the cell's type refuses is shown on the status line, and the cell keeps its value.
        AddHandler Grid.DataError, Sub(s, e)
                                       Status.Text = e.Exception.Message
                                       Grid.CancelEdit()
                                   End Sub
        ' The business objects' state flags and broken rules are no columns.
        AddHandler Grid.ColumnAdded, Sub(s, e) If StateColumns.Contains(e.Column.DataPropertyName) Then e.Column.Visible = False
        Grid.DataSource = Source
        Controls.Add(Grid)
        Controls.Add(Buttons)
        Controls.Add(Status)
    End Sub

    Protected Overrides Function GetIdValue() As Object
        Return mTitle
    End Function

    Private Shared ReadOnly StateColumns As String() = {"IsNew", "IsDirty", "IsDeleted", "IsValid", "IsSavable", "BrokenRulesCollection"}

    ''' <summary>Adds an Add button (a new object in the shown list) and, with delete, a Delete button (the current one).</summary>
    Protected Sub AddRowButtons(ByVal withDelete As Boolean)
        AddButton("Add", Sub(s, e)
                             Try
                                 If Source.DataSource IsNot Nothing Then Source.AddNew()
                             Catch ex As Exception
                                 Status.Text = "Not added: " & ex.Message
                             End Try
                         End Sub)
        If withDelete Then
            AddButton("Delete", Sub(s, e)
                                    If Source.Position < 0 Then Return
                                    Grid.CurrentCell = Nothing
                                    Source.RemoveAt(Source.Position)
                                End Sub)
        End If
    End Sub

    ''' <summary>Refuses objects whose rules are broken, with the reasons of the first.</summary>
    Protected Shared Sub CheckRules(ByVal items As IEnumerable)
        For Each item As Csla.Core.BusinessBase In items
            If Not item.IsValid Then Throw New InvalidOperationException(item.BrokenRulesCollection.ToString)
        Next
    End Sub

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

    Public Overrides ReadOnly Property IsDirty() As Boolean
        Get
            Grid.EndEdit()
            Return HasChanges()
        End Get
    End Property

    Public Sub Save()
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
    Public Overrides Function CancelClose() As Boolean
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

    Public Overrides Sub CloseMe()
        If Not CancelClose() Then MyBase.CloseMe()
    End Sub

    Public Sub HideCloseButton()
        mClose.Visible = False
    End Sub

End Class
