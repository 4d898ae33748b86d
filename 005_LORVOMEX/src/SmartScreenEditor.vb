Imports System.IO

''' <summary>
''' The practice's smart screens (the custom-field screens listed in Screens) and their fields
''' (ScreenFields), one screen at a time. The business objects store fields and delete them but
''' do not update them, so a stored field is shown read-only: the user ticks fields (Selected) to
''' delete or export them, and imports fields from a file into the shown screen; Save stores the
''' imported fields (SmartScreen.Save gives a taken FieldID a new one).
''' </summary>
Public Class SmartScreenEditor
    Inherits EditorPart
    Implements PMS.ISmartScreenEditor

    Private Const FileFilter As String = "Smart Screen files (*.scr)|*.scr|All files (*.*)|*.*"

    Private ReadOnly mScreenBox As New ComboBox With {.Dock = DockStyle.Top, .DropDownStyle = ComboBoxStyle.DropDownList, .FormattingEnabled = True}
    ' The fields read from the database; every other field of a screen was imported and is not stored yet.
    Private ReadOnly mStored As New HashSet(Of ScreenDetail)
    Private mScreens As SmartScreens

    Public Sub New()
        MyBase.New("Smart Screens")
        Controls.Add(mScreenBox)
        AddButton("Delete", Sub(s, e) DeleteSelected())
        AddButton("Export", AddressOf ExportClicked)
        AddButton("Import", AddressOf ImportClicked)
        AddHandler Grid.DataBindingComplete, Sub(s, e)
                                                 For Each c As DataGridViewColumn In Grid.Columns
                                                     c.ReadOnly = c.DataPropertyName <> "Selected"
                                                 Next
                                             End Sub
        AddHandler mScreenBox.Format, Sub(s, e)
                                          Dim sc As SmartScreen = CType(e.ListItem, SmartScreen)
                                          e.Value = If(sc.Description = "", "Screen " & sc.ScreenID, sc.Description)
                                      End Sub
        AddHandler mScreenBox.SelectedIndexChanged, Sub(s, e) ShowScreen()
        LoadScreens()
    End Sub

    Private Sub LoadScreens()
        Try
            mScreens = SmartScreens.Fetch()
            For Each sc As SmartScreen In mScreens
                mStored.UnionWith(sc.Details)
            Next
            mScreenBox.DataSource = mScreens
            Status.Text = mScreens.Count & " screens"
        Catch ex As Exception
            Status.Text = "The smart screens could not be read: " & ex.Message
        End Try
    End Sub

    Private ReadOnly Property Shown() As SmartScreen
        Get
            Return CType(mScreenBox.SelectedItem, SmartScreen)
        End Get
    End Property

    Private Sub ShowScreen()
        Source.DataSource = If(Shown Is Nothing, Nothing, Shown.Details)
        Source.ResetBindings(False)
    End Sub

    Private Function Imported(ByVal sc As SmartScreen) As List(Of ScreenDetail)
        Return sc.Details.Where(Function(d) Not mStored.Contains(d)).ToList
    End Function

    Protected Overrides Function HasChanges() As Boolean
        Return mScreens IsNot Nothing AndAlso mScreens.Any(Function(sc) Imported(sc).Count > 0)
    End Function

    ''' <summary>Stores the imported fields of each screen.</summary>
    Protected Overrides Sub SaveChanges()
        If mScreens Is Nothing Then Return
        For Each sc As SmartScreen In mScreens
            Dim newFields As List(Of ScreenDetail) = Imported(sc)
            If newFields.Count = 0 Then Continue For
            Dim toSave As New SmartScreen With {.ScreenID = sc.ScreenID, .Description = sc.Description}
            toSave.Details.AddRange(newFields)
            SmartScreen.Save(toSave)
            mStored.UnionWith(newFields)
        Next
        Source.ResetBindings(False)
    End Sub

    ''' <summary>
    ''' Deletes the ticked fields of the shown screen from the database (SmartScreen.DeleteSelf with
    ''' SelectedOnly) and from the screen; a ticked field that was imported and not stored is only
    ''' taken off the screen.
    ''' </summary>
    Private Sub DeleteSelected()
        Grid.EndEdit()
        If Shown Is Nothing Then Return
        Dim ticked As List(Of ScreenDetail) = Shown.Details.Where(Function(d) d.Selected).ToList
        Try
            Dim stored As New SmartScreen With {.ScreenID = Shown.ScreenID, .SelectedOnly = True}
            stored.Details.AddRange(Shown.Details.Where(Function(d) mStored.Contains(d)))
            SmartScreen.DeleteSelf(stored)
            For Each d As ScreenDetail In ticked
                Shown.Details.Remove(d)
                mStored.Remove(d)
            Next
            Status.Text = ticked.Count & " fields deleted"
        Catch ex As Exception
            Status.Text = "Not deleted: " & ex.Message
        End Try
        Source.ResetBindings(False)
    End Sub

    Private Sub ExportClicked(ByVal sender As Object, ByVal e As EventArgs)
        Using dlg As New SaveFileDialog With {.Filter = FileFilter}
            If dlg.ShowDialog(Me) = DialogResult.OK Then ExportTo(dlg.FileName)
        End Using
    End Sub

    Private Sub ImportClicked(ByVal sender As Object, ByVal e As EventArgs)
        Using dlg As New OpenFileDialog With {.Filter = FileFilter}
            If dlg.ShowDialog(Me) = DialogResult.OK Then ImportFrom(dlg.FileName)
        End Using
    End Sub

    ''' <summary>
    ''' Writes the shown screen to a file, branded with this licence: only its ticked fields when
    ''' some are ticked, else all of them.
    ''' </summary>
    Public Sub ExportTo(ByVal fileName As String)
        Grid.EndEdit()
        If Shown Is Nothing Then Return
        Try
            Shown.SelectedOnly = Shown.Details.Any(Function(d) d.Selected)
            SmartScreen.Export(Shown, fileName, True)
            Status.Text = "Exported to " & fileName
        Catch ex As Exception
            Status.Text = "Not exported: " & ex.Message
        Finally
            Shown.SelectedOnly = False
        End Try
    End Sub

    ''' <summary>
    ''' Adds the fields of a screen file to the shown screen (a file branded by another licence is
    ''' refused); Save stores them.
    ''' </summary>
    Public Sub ImportFrom(ByVal fileName As String)
        If Shown Is Nothing Then Return
        Try
            Dim fromFile As SmartScreen = SmartScreen.Import(fileName, True)
            For Each d As ScreenDetail In fromFile.Details
                d.ScreenID = Shown.ScreenID
                d.Selected = False
                Shown.Details.Add(d)
            Next
            Status.Text = fromFile.Details.Count & " fields imported, not saved yet"
        Catch ex As Exception
            Status.Text = "Not imported: " & ex.Message
        End Try
        Source.ResetBindings(False)
    End Sub

#Region " ISmartScreenEditor "

    Private ReadOnly Property Changed() As Boolean Implements PMS.ISmartScreenEditor.IsDirty
        Get
            Return IsDirty
        End Get
    End Property

    Private Sub SaveAll() Implements PMS.ISmartScreenEditor.Save
        Save()
    End Sub

    Private Function KeepOpen() As Boolean Implements PMS.ISmartScreenEditor.CancelClose
        Return CancelClose()
    End Function

    Private Sub CloseAll() Implements PMS.ISmartScreenEditor.CloseMe
        CloseMe()
    End Sub

    Private Sub HideClose() Implements PMS.ISmartScreenEditor.HideCloseButton
        HideCloseButton()
    End Sub

#End Region

End Class
