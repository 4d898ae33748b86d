Imports System.IO
Imports System.Windows.Forms
Imports CMLibrary
Imports ImpGuide
Imports Xunit

' Support > Export / Import Connection: a practice's connection settings written to a file by one
' dialog and read back by the other.
<Collection("CM")>
Public Class VarConnectionTests
    Implements IDisposable

    Private ReadOnly mFile As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N") & ".vcn")

    Public Sub New(ByVal env As CMEnvironment)
        env.CurrentPractice()
        CMEnvironment.Execute(Declares.db.CMConnection, "DELETE FROM tblSession")
        CMEnvironment.Execute(Declares.db.CMConnection, "DELETE FROM tblReceiver")
        CMEnvironment.Execute(Declares.db.CMConnection, "INSERT INTO tblReceiver (Code, Name) VALUES (?, ?)", "RCV1", "Clearing House")
    End Sub

    Private Shared Function Field(Of T As Control)(ByVal form As Form, ByVal name As String) As T
        Return CType(form.Controls.Find(name, True).Single, T)
    End Function

    Private Shared Sub Click(ByVal form As Form, ByVal caption As String)
        Dim all As New List(Of Control)
        Dim add As Action(Of Control) = Sub(c)
                                             all.Add(c)
                                             For Each child As Control In c.Controls
                                                 add(child)
                                             Next
                                         End Sub
        add(form)
        all.OfType(Of Button).Single(Function(b) b.Text = caption).PerformClick()
    End Sub

    Private Sub FillExporter(ByVal exporter As LORVOMEX.VarConnExporter, ByVal receiver As String)
        Field(Of TextBox)(exporter, "Receiver").Text = receiver
        Dim guides As ComboBox = Field(Of ComboBox)(exporter, "Guide")
        guides.SelectedItem = guides.Items.Cast(Of IGuide).Single(Function(g) g.Name = "Test 270")
        Field(Of TextBox)(exporter, "SessionName").Text = "Portal"
        Field(Of TextBox)(exporter, "Address").Text = "edi.example.com"
        Field(Of TextBox)(exporter, "UserName").Text = "clinic1"
        Field(Of TextBox)(exporter, "Password").Text = "s3cret"
        Field(Of TextBox)(exporter, "FileName").Text = mFile
    End Sub

    ''' <summary>The receiver, the session and the guide, deleted after the export, are stored again by the import.</summary>
    <Fact>
    Public Sub AConnectionIsExportedAndImportedBack()
        Dim guide As IGuide = IGuide.Eligibility270
        guide.Name = "Test 270"
        guide.Save(IGuide.Folder)
        Using exporter As New LORVOMEX.VarConnExporter
            exporter.Show()
            FillExporter(exporter, "RCV1")
            CMEnvironment.Quietly(Sub() Click(exporter, "Export"))
            Assert.Equal("Exported to " & mFile, Field(Of Label)(exporter, "Status").Text)
        End Using
        guide.Delete()
        CMEnvironment.Execute(Declares.db.CMConnection, "DELETE FROM tblReceiver")

        Using importer As New LORVOMEX.VarConnImporter
            importer.Show()
            Field(Of TextBox)(importer, "FileName").Text = mFile
            CMEnvironment.Quietly(Sub() Click(importer, "Import"))
            Assert.Equal("Imported from " & mFile, Field(Of Label)(importer, "Status").Text)
            Dim conn As LORVOMEX.VarConnection = importer.Imported
            Assert.Equal("Clearing House", conn.Receiver.Name)
            Assert.Equal({"Portal", "RCV1", "edi.example.com", "clinic1"}, {conn.Session.Name, conn.Session.Receiver, conn.Session.Address, conn.Session.UserName})
            Assert.Equal("s3cret", conn.Password)
            Dim back As IGuide = IGuide.GetGuides(IGuide.Folder).Single(Function(g) g.Name = "Test 270")
            Assert.Equal(guide.Loops.Count, back.Loops.Count)
            back.Delete()
        End Using
        Assert.Equal("RCV1 Clearing House", LORVOMEX.Receivers.GetReceivers().Select(Function(r) r.Code & " " & r.Name).Single)
        Assert.Equal("Portal RCV1 edi.example.com", LORVOMEX.Sessions.GetList().Select(Function(s) s.Name & " " & s.Receiver & " " & s.Address).Single)
    End Sub

    <Fact>
    Public Sub AConnectionToAnUnknownReceiverIsNotExported()
        Dim guide As IGuide = IGuide.Eligibility270
        guide.Name = "Test 270"
        guide.Save(IGuide.Folder)
        Using exporter As New LORVOMEX.VarConnExporter
            exporter.Show()
            FillExporter(exporter, "NOPE")
            CMEnvironment.Quietly(Sub() Click(exporter, "Export"))
            Assert.Equal("Not exported: There is no receiver NOPE.", Field(Of Label)(exporter, "Status").Text)
        End Using
        guide.Delete()
        Assert.False(File.Exists(mFile))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        File.Delete(mFile)
    End Sub

End Class
