Imports System.Windows.Forms
Imports CMLibrary
Imports Xunit

' The receivers, communication sessions and ERA posting codes screens, shown as the main window
' shows them, editing the practice's CM database.
<Collection("CM")>
Public Class ReceiverEditorTests

    Public Sub New(ByVal env As CMEnvironment)
        env.CurrentPractice()
        For Each table As String In {"tblReceiver", "tblSession", "ERAPostingCodes"}
            CMEnvironment.Execute(Declares.db.CMConnection, "DELETE FROM " & table)
        Next
        CMEnvironment.Execute(Declares.db.CMConnection, "INSERT INTO tblReceiver (Code, Name, ClaimNumberFormat) VALUES ('RCV1', 'First', 'Numeric')")
        CMEnvironment.Execute(Declares.db.CMConnection, "INSERT INTO tblReceiver (Code, Name, ClaimNumberFormat) VALUES ('RCV2', 'Second', 'Alphanumeric')")
    End Sub

    Private Shared Function Shown(ByVal part As Control) As Form
        Dim form As New Form
        form.Controls.Add(part)
        form.Show()
        Return form
    End Function

    Private Shared Function Grid(ByVal part As Control) As DataGridView
        Return part.Controls.OfType(Of DataGridView).Single
    End Function

    <Fact>
    Public Sub AReceiversClaimNumberFormatIsSaved()
        Dim editor As New LORVOMEX.ReceiverEditor
        Using Shown(editor)
            Grid(editor).Rows(1).Cells("ClaimNumberFormat").Value = LORVOMEX.R835ClaimNumberFormat.DigitsAtEnd
            Assert.True(editor.IsDirty)
            editor.Save()
            Assert.False(editor.IsDirty)
        End Using
        Assert.Equal("Digits At End", LORVOMEX.Receiver.GetReceiver("RCV2").ClaimNumberFormat)
    End Sub

    <Fact>
    Public Sub AReceiverCodeUsedTwiceIsRefused()
        Dim editor As New LORVOMEX.ReceiverEditor
        Using Shown(editor)
            Grid(editor).Rows(1).Cells("Code").Value = "RCV1"
            Dim asked As Exception = Assert.ThrowsAny(Of Exception)(Sub() CMEnvironment.Quietly(AddressOf editor.Save))
            Assert.Contains("Receiver RCV1 already exists", asked.Message)
            Assert.StartsWith("Not saved", editor.Controls.OfType(Of Label).Single.Text)
        End Using
        Assert.False(LORVOMEX.Receiver.GetReceiver("RCV2").IsNew)
    End Sub

    <Fact>
    Public Sub ASessionIsSavedAndPairedWithItsReceiver()
        Dim id As Guid = Guid.NewGuid
        CMEnvironment.Execute(Declares.db.CMConnection, "INSERT INTO tblSession (ID, Name, Receiver, Address, UserName) VALUES (?, 'Dial-up', 'RCV1', '5551234', 'me')", id.ToString)
        Dim editor As New LORVOMEX.SessionsEditor
        Using Shown(editor)
            Grid(editor).Rows(0).Cells("Receiver").Value = "RCV2"
            editor.Save()
            Assert.False(editor.IsDirty)
        End Using
        Assert.True(LORVOMEX.ReceiverSessionList.GetList().ContainsPair("RCV2", id))
        Assert.False(LORVOMEX.ReceiverSessionList.GetList().ContainsPair("RCV1", id))
    End Sub

    <Fact>
    Public Sub MasterCodesOKSavesAReceiversPostingCode()
        CMEnvironment.Execute(Declares.db.CMConnection, "INSERT INTO ERAPostingCodes (Receiver, ERACode, PMSCode, PMSCodeType) VALUES ('RCV1', '45', 'ADJ', 8)")
        Dim dialog As PMS.IMasterCode = New LORVOMEX.MasterCode
        dialog.Load()
        Using form As Form = CType(dialog, Form)
            AddHandler form.Shown, Sub()
                                       Grid(form).Rows(0).Cells("PMSCode").Value = "ADJ2"
                                       form.AcceptButton.PerformClick()
                                   End Sub
            Assert.Equal(DialogResult.OK, dialog.ShowMe())
        End Using
        Assert.Equal("ADJ2", LORVOMEX.PostingCodes.GetList("RCV1").Single.PMSCode)
    End Sub

End Class
