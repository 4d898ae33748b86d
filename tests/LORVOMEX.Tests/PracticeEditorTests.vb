Imports System.Data.SqlClient
Imports System.IO
Imports System.Windows.Forms
Imports CMLibrary
Imports Xunit

' Setup > Practice and the practice and connection wizards, each driven through its own fields and
' buttons, read back from the CM database list and the SQL Server stand-in.
<Collection("CM")>
Public Class PracticeEditorTests

    Private ReadOnly mPractice As CMPractice
    Private ReadOnly mServer As String = New SqlConnectionStringBuilder(PracticeData.Practice).DataSource

    Public Sub New(ByVal env As CMEnvironment)
        mPractice = env.CurrentPractice()
    End Sub

    Private Shared Function Listed(ByVal column As String, ByVal where As String) As Object
        Return CMEnvironment.Scalar(Declares.db.CMDBListConnection, "SELECT " & column & " FROM Practices WHERE " & where)
    End Function

    ''' <summary>Fills the dialog's fields (name, text, ...) and presses OK.</summary>
    Private Shared Sub PressOK(ByVal dialog As Form, ByVal ParamArray fields() As String)
        dialog.Show()
        For i As Integer = 0 To fields.Length - 1 Step 2
            dialog.Controls.Find(fields(i), True).Single.Text = fields(i + 1)
        Next
        CType(dialog.AcceptButton, Button).PerformClick()
    End Sub

    <Fact>
    Public Sub ThePracticeServerIsSavedAndItsPracticeDatabasesListed()
        Dim pms As PMS.IPMS = Declares.myPMS
        ' The editor lists the databases of a server that answers: the tests' server.
        Declares.myPMS = CMEnvironment.PmsWithConnections("", "Data Source=" & mServer & ";User ID=sa;Password=pw")
        Using form As New Form, editor As New LORVOMEX.PracticeEditor
            form.Controls.Add(editor)
            form.Show()
            editor.Controls.OfType(Of DataGridView).Single.Rows(0).Cells("PMSServerName").Value = mServer
            CMEnvironment.Quietly(Sub() CType(editor, PMS.IPracticeEditor).Save())
            Assert.False(CType(editor, PMS.IPracticeEditor).IsDirty)
        End Using
        Assert.Equal(mServer, Listed("PM_ServerName", "Practice_Code = '" & mPractice.Id.ToString & "'"))
        ' With no command line, the practice databases are listed on that server: the practice's own
        ' (its PMS ID) and the tests' catalog.
        Using cn As New SqlConnection(New SqlConnectionStringBuilder(PracticeData.Practice) With {.InitialCatalog = mPractice.PMSID}.ConnectionString)
            cn.Open()
        End Using
        ' A server that cannot be reached is reported, not listed as one without databases.
        Declares.myPMS = CMEnvironment.PmsWithConnections("", "Data Source=127.0.0.1,1;User ID=sa;Password=pw")
        Assert.Contains("Practice Databases: ", Assert.Throws(Of Xunit.Sdk.TrueException)(Sub() CMEnvironment.Quietly(Sub() LORVOMEX.PMSPracticeList.GetList(""))).Message)
        Declares.myPMS = CMEnvironment.PmsWithConnections("", "")
        Try
            Using form As New Form, editor As New LORVOMEX.PracticeEditor
                form.Controls.Add(editor)
                form.Show()
                Assert.Equal("Practice database " & mPractice.PMSID & " on " & mServer, editor.Controls.OfType(Of Label).Single.Text)
                Dim listed As String() = editor.Controls.OfType(Of ListBox).Single.Items.Cast(Of LORVOMEX.PMSPractice).Select(Function(p) p.DataSetName).ToArray
                Assert.Contains(mPractice.PMSID, listed)
                Assert.Contains(New SqlConnectionStringBuilder(PracticeData.Practice).InitialCatalog, listed)
            End Using
        Finally
            Declares.myPMS = pms
        End Try
    End Sub

    <Fact>
    Public Sub APracticeIsAddedWithItsDatabase()
        Dim pmsId As String = "WIZ" & Guid.NewGuid.ToString("N").Substring(0, 8)
        Using dialog As New LORVOMEX.AddPracticeDialog
            PressOK(dialog, "PracticeName", "Wizard " & pmsId, "PMSID", pmsId, "ServerName", mServer, "Password", "pw")
            Assert.Equal(DialogResult.OK, dialog.DialogResult)
        End Using
        Assert.Equal(pmsId, Listed("PM_System_ID", "Practice_Name = 'Wizard " & pmsId & "'"))
        Assert.True(File.Exists(Listed("CM_Datapath", "PM_System_ID = '" & pmsId & "'").ToString & "cm4.mdb"))
        Using cn As New SqlConnection(New SqlConnectionStringBuilder(PracticeData.Practice) With {.InitialCatalog = pmsId}.ConnectionString)
            cn.Open()
            Assert.Equal(0, CInt(New SqlCommand("SELECT COUNT(*) FROM WelnenixSystem", cn).ExecuteScalar))
        End Using
    End Sub

    <Fact>
    Public Sub APracticeNameAlreadyListedIsRefused()
        Using dialog As New LORVOMEX.AddPracticeDialog
            PressOK(dialog, "PracticeName", mPractice.Name, "PMSID", "OTHER", "ServerName", mServer, "Password", "pw")
            Assert.NotEqual(DialogResult.OK, dialog.DialogResult)
            Assert.Contains("already", dialog.Controls.OfType(Of Label).Last.Text)
        End Using
        Assert.Equal(1, CInt(Listed("COUNT(*)", "Practice_Name = '" & mPractice.Name & "'")))
    End Sub

    <Fact>
    Public Sub TheConnectionWizardSetsThePracticeConnection()
        Try
            Using dialog As New LORVOMEX.ConnectionWizard
                PressOK(dialog, "ServerName", mServer, "Password", "pw")
                Assert.Equal(DialogResult.OK, dialog.DialogResult)
            End Using
            Dim cs As New SqlConnectionStringBuilder(Declares.db.PracticeConnectionString)
            Assert.Equal({mServer, mPractice.PMSID, "SA", "pw"}, {cs.DataSource, cs.InitialCatalog, cs.UserID, cs.Password})
            Assert.Equal("pw", Listed("PM_Password", "Practice_Code = '" & mPractice.Id.ToString & "'"))
        Finally
            Declares.db.PracticeConnectionString = PracticeData.Practice
        End Try
    End Sub

End Class
