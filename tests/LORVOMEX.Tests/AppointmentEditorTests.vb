Imports System.Windows.Forms
Imports CMLibrary
Imports Xunit

' The appointments panel (Eligibility in the main window): the practice's appointments, and an
' eligibility request for the chosen one answered in the status line.
<Collection("CM")>
Public Class AppointmentEditorTests

    Public Sub New(ByVal env As CMEnvironment)
        env.CurrentPractice()
        PracticeData.Execute("DELETE FROM EVTransactions", "DELETE FROM Appt", "DELETE FROM Address", "DELETE FROM PayerCommunication",
                             "INSERT INTO Appt (ApptID, ChartNumber, CaseNumber, Provider, InsuranceCarrier1) VALUES (5501, 'C100', 1, 'DR1', 'ACME')")
        Declares.db.PostingMgr = New LORVOMEX.Posting
    End Sub

    <Fact>
    Public Sub ARequestForAPayerWithNoEligibilityRecordIsAnsweredInTheStatusLine()
        Using form As New Form
            Dim editor As New LORVOMEX.AppointmentEditor With {.Dock = DockStyle.Fill}
            form.Controls.Add(editor)
            form.Show()
            Dim grid As DataGridView = editor.Controls.OfType(Of DataGridView).Single
            Assert.Equal("5501", grid.Rows.Cast(Of DataGridViewRow).Single.Cells(0).FormattedValue.ToString)
            Try
                CMEnvironment.Quietly(Sub() editor.Controls.OfType(Of FlowLayoutPanel).Single.Controls.OfType(Of Button).Single(Function(b) b.Text = "Check Eligibility").PerformClick())
            Finally
                Declares.unattended = True
            End Try
            Assert.Equal("No Payer Eligibility Record Found for Payer ACME", editor.Controls.OfType(Of Label).Single.Text)
            Assert.Equal(0, CInt(PracticeData.Scalar("SELECT COUNT(*) FROM EVTransactions")))
            Assert.False(editor.IsDirty)
        End Using
    End Sub

End Class
