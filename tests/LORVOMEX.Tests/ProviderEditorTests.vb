Imports System.Security.Principal
Imports System.Windows.Forms
Imports Xunit

' The provider, referring provider and PIN panels on a form, as the main window shows them: a value
' changed in the grid and saved, read back from the practice database; and a mistake each refuses.
' A PIN is added by a user with PIN's add role (PIN.NewPIN checks it).
<Collection("CM")>
Public Class ProviderEditorTests

    Public Sub New(ByVal env As CMEnvironment)
        env.CurrentPractice()
        PracticeData.Execute("DELETE FROM pmPartners", "DELETE FROM referring_provider", "DELETE FROM [CustomerData].[dbo].[Payer_Address]",
                             "DELETE FROM Insurers", "DELETE FROM PracticeAddresses")
    End Sub

    ''' <summary>Shows the panel on a form and gives its grid.</summary>
    Private Shared Function Shown(ByVal form As Form, ByVal editor As LORVOMEX.EditorPart) As DataGridView
        form.Controls.Add(editor)
        form.Show()
        Return editor.Controls.OfType(Of DataGridView).Single
    End Function

    Private Shared Function StatusOf(ByVal editor As LORVOMEX.EditorPart) As String
        Return editor.Controls.OfType(Of Label).Single.Text
    End Function

    ''' <summary>Types a value into a cell as a user does.</summary>
    Private Shared Sub Type(ByVal grid As DataGridView, ByVal row As Integer, ByVal column As String, ByVal value As String)
        grid.CurrentCell = grid.Rows(row).Cells(column)
        grid.BeginEdit(True)
        grid.EditingControl.Text = value
        grid.EndEdit()
    End Sub

    ''' <summary>Saves what the panel shows, which refuses it with a message box; gives the box's text.</summary>
    Private Shared Function RefusedSave(ByVal editor As LORVOMEX.EditorPart) As String
        Return Assert.ThrowsAny(Of Exception)(Sub() CMEnvironment.Quietly(AddressOf editor.Save)).Message
    End Function

    Private Shared Sub AsUser(ByVal job As Action, ByVal ParamArray roles() As String)
        Dim before As IPrincipal = Csla.ApplicationContext.User
        Csla.ApplicationContext.User = New GenericPrincipal(New GenericIdentity("tester"), roles)
        Try
            job()
        Finally
            Csla.ApplicationContext.User = before
        End Try
    End Sub

    <Fact>
    Public Sub AProvidersNameIsChangedAndSaved()
        PracticeData.Execute("INSERT INTO pmPartners (p_Auto_Key, p_lname, p_fname, p_initial) VALUES ('DR1', 'WELBY', 'MARCUS', 'A')")
        Using form As New Form
            Dim editor As New LORVOMEX.ProviderEditor
            Dim grid As DataGridView = Shown(form, editor)
            Type(grid, 0, "LastName", "WELLBY")
            Assert.True(editor.IsDirty)
            editor.Save()
            Assert.False(editor.IsDirty)
        End Using
        Assert.Equal("WELLBY", PracticeData.Scalar("SELECT p_lname FROM pmPartners WHERE p_Auto_Key = 'DR1'"))
    End Sub

    <Fact>
    Public Sub AProviderWithoutACodeIsRefused()
        PracticeData.Execute("INSERT INTO pmPartners (p_Auto_Key, p_lname) VALUES ('DR1', 'WELBY')")
        Using form As New Form
            Dim editor As New LORVOMEX.ProviderEditor
            Type(Shown(form, editor), 0, "Code", "")
            Assert.Contains("Providers: Code required", RefusedSave(editor))
            Assert.Equal("Not saved: Code required", StatusOf(editor))
        End Using
        Assert.Equal("DR1", PracticeData.Scalar("SELECT p_Auto_Key FROM pmPartners"))
    End Sub

    <Fact>
    Public Sub AReferringProvidersNPIIsChangedAndSaved()
        PracticeData.Execute("INSERT INTO referring_provider (rp_id, name, last_name, first_name, status) VALUES (7, 'WELBY, MARCUS', 'WELBY', 'MARCUS', 'ACTIVE')")
        Using form As New Form
            Dim editor As New LORVOMEX.ReferringProviderEditor
            Type(Shown(form, editor), 0, "NPI", "1234567893")
            editor.Save()
            Assert.False(editor.IsDirty)
        End Using
        Assert.Equal("1234567893", PracticeData.Scalar("SELECT NPI FROM referring_provider WHERE rp_id = 7"))
    End Sub

    ''' <summary>Text typed into a whole-number cell is refused on the status line; the cell keeps its value and the row's other edit is saved.</summary>
    <Fact>
    Public Sub AValueOfTheWrongTypeIsRefusedAndTheRestSaved()
        PracticeData.Execute("INSERT INTO referring_provider (rp_id, name, last_name, first_name, status, group_id) VALUES (7, 'WELBY, MARCUS', 'WELBY', 'MARCUS', 'ACTIVE', 3)")
        Using form As New Form
            Dim editor As New LORVOMEX.ReferringProviderEditor
            Dim grid As DataGridView = Shown(form, editor)
            Type(grid, 0, "GroupID", "abc")
            Assert.Contains("abc", StatusOf(editor))
            Type(grid, 0, "NPI", "1234567893")
            editor.Save()
            Assert.False(editor.IsDirty)
        End Using
        Assert.Equal("3 1234567893", PracticeData.Scalar("SELECT group_id || ' ' || NPI FROM referring_provider WHERE rp_id = 7"))
    End Sub

    <Fact>
    Public Sub ReferringProvidersAreAddedAndListedAgain()
        Using form As New Form
            Dim editor As New LORVOMEX.ReferringProviderEditor
            Dim grid As DataGridView = Shown(form, editor)
            For Each name As String In {"WELBY", "KILDARE"}
                editor.Controls.OfType(Of FlowLayoutPanel).Single.Controls.OfType(Of Button).Single(Function(b) b.Text = "Add").PerformClick()
                Type(grid, grid.RowCount - 1, "LastName", name)
            Next
            editor.Save()
            Assert.False(editor.IsDirty)
        End Using
        Assert.Equal(2, CInt(PracticeData.Scalar("SELECT COUNT(*) FROM referring_provider WHERE status = 'ACTIVE'")))
        Using form As New Form
            Dim grid As DataGridView = Shown(form, New LORVOMEX.ReferringProviderEditor)
            Assert.Equal({"KILDARE", "WELBY"}, grid.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells("LastName").Value)))
        End Using
    End Sub

    <Fact>
    Public Sub APINIsChangedAndSaved()
        PracticeData.Execute("INSERT INTO [CustomerData].[dbo].[Payer_Address] (Addresscode, Insurancecode, Insurer_ID, IDQualifier) VALUES ('MAIN', 'AC', 'P123', 'G2')",
                             "INSERT INTO Insurers (insurancecode, Insurancename) VALUES ('AC', 'ACME')",
                             "INSERT INTO PracticeAddresses (addresscode, addressName) VALUES ('MAIN', 'Main office')")
        AsUser(Sub()
                   Using form As New Form
                       Dim editor As New LORVOMEX.PINEditor
                       Dim grid As DataGridView = Shown(form, editor)
                       Assert.Equal("ACME", grid.Rows(0).Cells("InsuranceName").Value)
                       Type(grid, 0, "PinNumber", "P456")
                       editor.Save()
                       Assert.False(editor.IsDirty)
                       Assert.Equal("P456", PracticeData.Scalar("SELECT Insurer_ID FROM [CustomerData].[dbo].[Payer_Address] WHERE Addresscode = 'MAIN' AND Insurancecode = 'AC'"))
                       ' A saved PIN moved to another address keeps its row.
                       Type(grid, 0, "AddressCode", "SIDE")
                       editor.Save()
                   End Using
               End Sub, "SystemAdministrator")
        Assert.Equal("SIDE", PracticeData.Scalar("SELECT Addresscode FROM [CustomerData].[dbo].[Payer_Address] WHERE Insurer_ID = 'P456'"))
        Assert.Equal(1, CInt(PracticeData.Scalar("SELECT count(*) FROM [CustomerData].[dbo].[Payer_Address]")))
    End Sub

    <Fact>
    Public Sub APINForAnAddressAndPayerThatHaveOneIsRefused()
        PracticeData.Execute("INSERT INTO [CustomerData].[dbo].[Payer_Address] (Addresscode, Insurancecode, Insurer_ID) VALUES ('MAIN', 'AC', 'P123')")
        AsUser(Sub()
                   Using form As New Form
                       Dim editor As New LORVOMEX.PINEditor
                       Dim grid As DataGridView = Shown(form, editor)
                       editor.Controls.OfType(Of FlowLayoutPanel).Single.Controls.OfType(Of Button).Single(Function(b) b.Text = "Add").PerformClick()
                       Type(grid, 1, "AddressCode", "MAIN")
                       Type(grid, 1, "InsuranceCode", "AC")
                       Type(grid, 1, "PinNumber", "P999")
                       Assert.Contains("already has a PIN", RefusedSave(editor))
                       Assert.Equal("Not saved: Insurance Code: AC AddressCode: MAIN already has a PIN.", StatusOf(editor))
                   End Using
               End Sub, "SystemAdministrator")
        Assert.Equal(1, CInt(PracticeData.Scalar("SELECT COUNT(*) FROM [CustomerData].[dbo].[Payer_Address]")))
    End Sub

End Class
