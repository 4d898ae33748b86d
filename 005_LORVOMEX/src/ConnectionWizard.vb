Imports System.Data.SqlClient
Imports CMLibrary

''' <summary>
''' PMS.IConnectionWizard: the SQL Server and SA password of the current practice's database. OK
''' saves them in the CM database list (PM_ServerName, PM_Password, which PMSPractice reads) and
''' points db.PracticeConnectionString at the practice's catalog (its PMS ID) on that server.
''' </summary>
Public Class ConnectionWizard
    Inherits SettingsDialog
    Implements PMS.IConnectionWizard

    Private ReadOnly mServer As TextBox
    Private ReadOnly mPassword As TextBox

    Public Sub New()
        MyBase.New("Practice Database Connection")
        mServer = AddField("SQL Server", "ServerName", If(Declares.practice Is Nothing, "", Declares.practice.PMSServerName))
        mPassword = AddField("SA password", "Password", If(Declares.practice Is Nothing, "", Declares.practice.PMSPassword), True)
    End Sub

    Private Function ShowWizard() As DialogResult Implements PMS.IConnectionWizard.ShowDialog
        Return ShowDialog()
    End Function

    Protected Overrides Sub Accept()
        Declares.practice.PMSServerName = mServer.Text
        Declares.practice.PMSPassword = mPassword.Text
        Declares.practice = Declares.practice.Save()
        Dim cs As New SqlConnectionStringBuilder With {.DataSource = mServer.Text, .InitialCatalog = Declares.practice.PMSID, .UserID = "SA", .Password = mPassword.Text}
        Declares.db.PracticeConnectionString = cs.ConnectionString
    End Sub

End Class
