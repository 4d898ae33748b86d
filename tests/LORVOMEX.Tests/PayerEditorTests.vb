Imports System.Windows.Forms
Imports CMLibrary
Imports Xunit

' The set-up panels the main window opens for the practice options and the payers, used as the
' main window uses them: shown, one value changed in the grid, saved through the editor contract.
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
    Public Sub TheEligibilityScreenSavesAReceiver()
        PracticeData.Execute("INSERT INTO Address (AddressName) VALUES ('ACME')",
                             "INSERT INTO PayerCommunication (AddressName, PayerTypeCode, PayerCommunication) VALUES ('ACME', 'ELIG', 'RCV1')")
        CMEnvironment.Execute(Declares.db.CMConnection, "DELETE FROM InsurancePayerCommunication")
        CMEnvironment.Execute(Declares.db.CMConnection, "DELETE FROM Insurance")
        Dim editor As New LORVOMEX.PayerEligibilityEditor
        Shown(editor).Rows(0).Cells("EligibilityReceiver").Value = "RCV2"
        CMEnvironment.Quietly(Sub() CType(editor, PMS.IPayerEligibilityEditor).Save())
        Assert.Equal("RCV2", CMEnvironment.Scalar(Declares.db.CMConnection,
            "SELECT PayerCommunication FROM InsurancePayerCommunication WHERE PayerTypeCode = 'ELIG' AND InsuranceCode = 'ACME'").ToString.Trim)
    End Sub

End Class
