Imports System.Windows.Forms
Imports CMLibrary
Imports Xunit

' The set-up panels the main window opens for the practice options and the payers, used as the
' main window uses them: shown, values changed in the grid, saved through the editor contract and
' shown again by a new panel.
<Collection("CM")>
Public Class PayerEditorTests
    Implements IDisposable

    Private ReadOnly mForm As New Form

    Public Sub New(ByVal env As CMEnvironment)
        env.CurrentPractice()
        PracticeData.Execute("DELETE FROM Address", "DELETE FROM PayerCommunication")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        mForm.Dispose()
    End Sub

    Private Function Shown(ByVal editor As LORVOMEX.EditorPart) As DataGridView
        mForm.Controls.Add(editor)
        mForm.Show()
        Return editor.Controls.OfType(Of DataGridView).Single
    End Function

    ''' <summary>The values of one column, row by row, as text.</summary>
    Private Shared Function Cells(ByVal grid As DataGridView, ByVal column As String) As String()
        Return grid.Rows.Cast(Of DataGridViewRow).Select(Function(r) Convert.ToString(r.Cells(column).Value)).ToArray
    End Function

    Private Shared Function AutoCheckClaims() As Boolean
        Return CBool(CMEnvironment.Scalar(Declares.db.CMConnection, "SELECT AUTO_CHECK_CLAIMS FROM PRACTICE_OPTIONS"))
    End Function

    Private Shared Sub OptionsAre(ByVal autoCheckClaims As Boolean)
        CMEnvironment.Execute(Declares.db.CMConnection, "DELETE FROM PRACTICE_OPTIONS")
        CMEnvironment.Execute(Declares.db.CMConnection, "INSERT INTO PRACTICE_OPTIONS (AUTO_CHECK_CLAIMS) VALUES (?)", autoCheckClaims)
    End Sub

    <Fact>
    Public Sub TheOptionsScreenSavesAutoCheckClaims()
        OptionsAre(False)
        Dim editor As New LORVOMEX.PracticeOptionsEditor
        Shown(editor).Rows(0).Cells("AutoCheckClaims").Value = True
        CMEnvironment.Quietly(Sub() CType(editor, PMS.IPracticeOptionsEditor).Save())
        Assert.True(AutoCheckClaims())
    End Sub

    <Fact>
    Public Sub TheEligibilityScreenSavesReceiversAndShowsThemAgain()
        PracticeData.Execute("INSERT INTO Address (AddressName) VALUES ('ACME')", "INSERT INTO Address (AddressName) VALUES ('BLUE')",
                             "INSERT INTO PayerCommunication (AddressName, PayerTypeCode, PayerCommunication) VALUES ('ACME', 'ELIG', 'RCV1')",
                             "INSERT INTO PayerCommunication (AddressName, PayerTypeCode, PayerCommunication) VALUES ('BLUE', 'ELIG', '')")
        CMEnvironment.Execute(Declares.db.CMConnection, "DELETE FROM InsurancePayerCommunication")
        CMEnvironment.Execute(Declares.db.CMConnection, "DELETE FROM Insurance")
        Dim editor As New LORVOMEX.PayerEligibilityEditor
        Dim grid As DataGridView = Shown(editor)
        grid.Rows(0).Cells("EligibilityReceiver").Value = "RCV2"
        grid.Rows(1).Cells("EligibilityReceiver").Value = "RCV3"
        CMEnvironment.Quietly(Sub() CType(editor, PMS.IPayerEligibilityEditor).Save())
        Assert.Equal({"RCV2", "RCV3"}, Cells(Shown(New LORVOMEX.PayerEligibilityEditor), "EligibilityReceiver"))
    End Sub

    <Fact>
    Public Sub ThePayersScreenListsThePayersAndSavesAChange()
        PracticeData.Execute("DELETE FROM Insurance", "DELETE FROM InsuranceAddress", "DELETE FROM InsurancePayerCommunication",
                             "INSERT INTO Insurance (InsuranceCode, InsuranceName) VALUES ('ACME', 'ACME HEALTH')",
                             "INSERT INTO Insurance (InsuranceCode, InsuranceName) VALUES ('BLUE', 'BLUE SHIELD')",
                             "INSERT INTO InsurancePayerCommunication (InsuranceCode, PayerTypeCode, UseMCD) VALUES ('ACME', 'ELIG', 1)")
        Dim editor As New LORVOMEX.PayerEditor
        Dim grid As DataGridView = Shown(editor)
        Assert.Equal({"ACME", "BLUE"}, Cells(grid, "Code"))
        Assert.Equal({"True", "False"}, Cells(grid, "UseMCD"))
        grid.Rows(1).Cells("City").Value = "Chicago"
        CMEnvironment.Quietly(Sub() CType(editor, PMS.IPayerEditor).Save())
        Assert.Equal({"", "Chicago"}, Cells(Shown(New LORVOMEX.PayerEditor), "City"))
    End Sub

    ''' <summary>
    ''' Saved twice: the first save adds each changed payer's Insur row to the CM database, the
    ''' second changes the row it finds there.
    ''' </summary>
    <Fact>
    Public Sub ThePayerEditsScreenSavesTheSettingsOfEachPayer()
        PracticeData.Execute("DELETE FROM PMS$.dbo.payers", "INSERT INTO PMS$.dbo.payers (PayerID, PAYERNAME) VALUES ('ACME', 'ACME HEALTH')",
                             "INSERT INTO PMS$.dbo.payers (PayerID, PAYERNAME) VALUES ('BLUE', 'BLUE SHIELD')")
        CMEnvironment.Execute(Declares.db.CMConnection, "DELETE FROM Insur")
        For Each useMCD As Boolean In {True, False}
            Dim editor As New LORVOMEX.PayerEditsEditor
            Dim grid As DataGridView = Shown(editor)
            Assert.Equal({"ACME", "BLUE"}, Cells(grid, "Code"))
            grid.Rows(0).Cells("UseMCD").Value = useMCD
            grid.Rows(1).Cells("UseCCI").Value = True
            CMEnvironment.Quietly(Sub() CType(editor, PMS.IPayerEditsEditor).Save())
            Dim again As DataGridView = Shown(New LORVOMEX.PayerEditsEditor)
            Assert.Equal({useMCD.ToString, "False"}, Cells(again, "UseMCD"))
            Assert.Equal({"False", "True"}, Cells(again, "UseCCI"))
        Next
        Assert.Equal(2, CInt(CMEnvironment.Scalar(Declares.db.CMConnection, "SELECT COUNT(*) FROM Insur")))
    End Sub

End Class
