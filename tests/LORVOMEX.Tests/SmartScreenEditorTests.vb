Imports System.IO
Imports System.Windows.Forms
Imports CMLibrary
Imports Xunit

' The smart screens panel on a form, as the main window shows it: a screen's fields ticked and
' deleted, exported from one screen and imported into another, and saved.
<Collection("CM")>
Public Class SmartScreenEditorTests
    Implements IDisposable

    Private ReadOnly mFile As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N") & ".scr")
    Private ReadOnly mForm As New Form
    Private ReadOnly mEditor As LORVOMEX.SmartScreenEditor

    Public Sub New(ByVal env As CMEnvironment)
        env.CurrentPractice()
        PracticeData.Execute("DELETE FROM ScreenFields", "DELETE FROM Screens", "INSERT INTO Screens (ScreenID) VALUES (1)", "INSERT INTO Screens (ScreenID) VALUES (2)",
                             "INSERT INTO ScreenFields (ScreenID, FieldID, SortOrder, Name, Type, Length, Prompt) VALUES (1, 10, 1, 'Nickname', 1, 20, 'Nickname')",
                             "INSERT INTO ScreenFields (ScreenID, FieldID, SortOrder, Name, Type, Length, Prompt) VALUES (1, 11, 2, 'Employer', 1, 30, 'Employer')")
        mEditor = New LORVOMEX.SmartScreenEditor With {.Dock = DockStyle.Fill}
        mForm.Controls.Add(mEditor)
        mForm.Show()
    End Sub

    Private ReadOnly Property Grid() As DataGridView
        Get
            Return mEditor.Controls.OfType(Of DataGridView).Single
        End Get
    End Property

    Private ReadOnly Property Status() As String
        Get
            Return mEditor.Controls.OfType(Of Label).Single.Text
        End Get
    End Property

    Private Function FieldNames() As String()
        Return Grid.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells("Name").Value)).ToArray
    End Function

    Private Sub Tick(ByVal row As Integer)
        Grid.Rows(row).Cells("Selected").Value = True
    End Sub

    Private Sub Click(ByVal caption As String)
        mEditor.Controls.OfType(Of FlowLayoutPanel).Single.Controls.OfType(Of Button).Single(Function(b) b.Text = caption).PerformClick()
    End Sub

    <Fact>
    Public Sub TickedFieldsAreDeleted()
        Assert.Equal({"Nickname", "Employer"}, FieldNames)
        Tick(0)
        CMEnvironment.Quietly(Sub() Click("Delete"))
        Assert.Equal({"Employer"}, FieldNames)
        Assert.Equal("11", PracticeData.Scalar("SELECT group_concat(FieldID) FROM ScreenFields").ToString)
        Assert.False(mEditor.IsDirty)
    End Sub

    <Fact>
    Public Sub FieldsExportedFromOneScreenAreImportedIntoAnotherAndSaved()
        Tick(1)
        mEditor.ExportTo(mFile)
        mEditor.Controls.OfType(Of ComboBox).Single.SelectedIndex = 1
        Assert.Empty(FieldNames)
        mEditor.ImportFrom(mFile)
        Assert.Equal({"Employer"}, FieldNames)
        Assert.True(mEditor.IsDirty)

        CMEnvironment.Quietly(Sub() mEditor.Save())
        Assert.False(mEditor.IsDirty)
        ' Through dbo.sp_InsertScreenFields; field 11 is screen 1's, so the imported one gets 12.
        Assert.Equal("12", PracticeData.Scalar("SELECT group_concat(FieldID) FROM ScreenFields WHERE ScreenID = 2").ToString)
        Dim again As New LORVOMEX.SmartScreenEditor
        mForm.Controls.Add(again)
        again.Controls.OfType(Of ComboBox).Single.SelectedIndex = 1
        Assert.Equal({"Employer"}, again.Controls.OfType(Of DataGridView).Single.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells("Name").Value)))
    End Sub

    <Fact>
    Public Sub AFileOfAnotherLicenceIsNotImported()
        Dim other As New LORVOMEX.SmartScreen With {.ScreenID = 1, .SerialNumber = "OTHER-SERIAL"}
        other.Details.Add(New LORVOMEX.ScreenDetail With {.FieldID = 30, .Name = "Hobby"})
        LORVOMEX.SmartScreen.Export(other, mFile, False)
        mEditor.ImportFrom(mFile)
        Assert.Equal("Not imported: This Smart Screen Field was created under a different license, and is not compatible with your system.", Status)
        Assert.Equal({"Nickname", "Employer"}, FieldNames)
        Assert.False(mEditor.IsDirty)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        mForm.Dispose()
        File.Delete(mFile)
    End Sub

End Class
