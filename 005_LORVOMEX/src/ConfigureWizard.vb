Imports System.Data.SqlClient
Imports CMLibrary

''' <summary>
''' PMS.IConfigureWizard: the SQL Server that holds the practice databases and its SA password. OK
''' sets db.SharedConnectionString, the server's shared connection that PMSPracticeList lists the
''' practice databases through. The fields start with the current practice's server.
''' </summary>
Public Class ConfigureWizard
    Inherits SettingsDialog
    Implements PMS.IConfigureWizard

    Private ReadOnly mServer As TextBox
    Private ReadOnly mPassword As TextBox

    Public Sub New()
        MyBase.New("Configure SQL Server")
        mServer = AddField("SQL Server", "ServerName", If(Declares.practice Is Nothing, "", Declares.practice.PMSServerName))
        mPassword = AddField("SA password", "Password", If(Declares.practice Is Nothing, "", Declares.practice.PMSPassword), True)
    End Sub

    Private Function ShowWizard() As DialogResult Implements PMS.IConfigureWizard.ShowDialog
        Return ShowDialog()
    End Function

    Protected Overrides Sub Accept()
        Dim cs As New SqlConnectionStringBuilder With {.DataSource = mServer.Text, .UserID = "SA", .Password = mPassword.Text}
        Declares.db.SharedConnectionString = cs.ConnectionString
    End Sub

End Class
