Imports System.Windows.Forms
Imports Xunit

' The claims editor on a form, as a host shows it: a receiver's claims, edited and saved.
<Collection("CM")>
Public Class ClaimsEditorTests

    Public Sub New(ByVal env As CMEnvironment)
        PracticeData.Execute("DELETE FROM MS17Claim", "DELETE FROM MS17ClaimService", "DELETE FROM MS17ClaimHistory", "DELETE FROM MS17ClaimEdit", "DELETE FROM MS17PickList",
            "INSERT INTO MS17Claim (ClaimNumber, ChartNumber, LastName, EMCReceiver1, ClaimStatus1) VALUES ('101', 'C1', 'DOE', 'RCV1', 'R')",
            "INSERT INTO MS17Claim (ClaimNumber, ChartNumber, LastName, EMCReceiver1, ClaimStatus1) VALUES ('102', 'C2', 'ROE', 'RCV1', 'R')",
            "INSERT INTO MS17Claim (ClaimNumber, ChartNumber, LastName, EMCReceiver1, ClaimStatus1) VALUES ('201', 'C3', 'POE', 'RCV2', 'R')",
            "INSERT INTO MS17ClaimService (ClaimNumber, ProcedureCode, Amount, Diagnosis4, Diagnosis5, Diagnosis7, Diagnosis8) VALUES ('101', '99213', '120.00', 'D4', 'D5', 'D7', 'D8')",
            "INSERT INTO MS17ClaimHistory (ClaimNumber, ActivityType) VALUES ('101', 'Sent')",
            "INSERT INTO MS17ClaimEdit (ClaimNumber, Message) VALUES ('102', 'Missing diagnosis')",
            "INSERT INTO MS17PickList (ListName, PickListID, PickListName) VALUES ('ClaimStatus', 'R', 'Ready')",
            "INSERT INTO MS17PickList (ListName, PickListID, PickListName) VALUES ('ClaimStatus', 'S', 'Sent')")
    End Sub

    ''' <summary>A binding source of the editor's designer (Friend).</summary>
    Private Shared Function Binding(ByVal editor As ClaimsEditor, ByVal name As String) As BindingSource
        Return CType(GetType(ClaimsEditor).GetProperty(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(editor, Nothing), BindingSource)
    End Function

    ''' <summary>The value a services grid column of the editor's designer shows for a service.</summary>
    Private Shared Function Shown(ByVal editor As ClaimsEditor, ByVal column As String, ByVal service As Object) As Object
        Dim col As DevExpress.XtraGrid.Columns.GridColumn = CType(GetType(ClaimsEditor).GetProperty(column, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(editor, Nothing), DevExpress.XtraGrid.Columns.GridColumn)
        Return CallByName(service, col.FieldName, CallType.Get)
    End Function

    <Fact>
    Public Sub AReceiversClaimsAreListedEditedAndSaved()
        Using form As New Form
            Dim editor As New ClaimsEditor
            form.Controls.Add(editor)
            form.Show()
            editor.GetList("RCV1")
            Dim claims As Claims = CType(Binding(editor, "ClaimsBindingSource").DataSource, Claims)
            Assert.Equal({"101", "102"}, claims.Select(Function(c) c.ClaimNumber).ToArray)
            Assert.Equal("99213", claims(0).ClaimServices(0).ProcedureCode)
            Assert.Equal({"D4", "D5", "D7", "D8"}, {"colDiagnosis4", "colDiagnosis5", "colDiagnosis7", "colDiagnosis8"}.Select(Function(c) Shown(editor, c, claims(0).ClaimServices(0))).ToArray)
            Assert.Equal("Sent", claims(0).ClaimHistory(0).ActivityType)
            Assert.Equal("Missing diagnosis", claims(1).ClaimEdits(0).Message)
            Assert.Equal(2, Binding(editor, "ClaimStatusPickListBindingSource").Count)
            Assert.False(editor.IsDirty)

            claims(1).Send = True
            Assert.False(editor.IsDirty)
            claims(1).ClaimStatus1 = "S"
            Assert.True(editor.IsDirty)
            editor.Save()
            Assert.False(editor.IsDirty)
            Assert.Equal("S", PracticeData.Scalar("SELECT ClaimStatus1 FROM MS17Claim WHERE ClaimNumber = '102'"))
            Assert.Equal("R", PracticeData.Scalar("SELECT ClaimStatus1 FROM MS17Claim WHERE ClaimNumber = '101'"))
            Assert.False(editor.CancelClose())
        End Using
    End Sub

End Class
