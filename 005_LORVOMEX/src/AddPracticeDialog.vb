Imports System.Data.SqlClient
Imports System.IO
Imports CMLibrary

''' <summary>
''' PMS.IPracticeWizard: adds a practice. It asks the practice's name, its PMS ID (the catalog of its
''' practice database), the SQL Server and its SA password; OK opens the practice database on that
''' server (the SQL Server stand-in makes a catalog it does not have, with the practice schema, when
''' it is first opened), makes the practice's CM folder under the CM root data folder (with an
''' empty cm4.mdb, the mark of a CM4 practice folder) and adds the practice to the CM database list.
''' A name already in the list is refused.
''' </summary>
Public Class AddPracticeDialog
    Inherits SettingsDialog
    Implements PMS.IPracticeWizard

    Private ReadOnly mName As TextBox
    Private ReadOnly mPMSID As TextBox
    Private ReadOnly mServer As TextBox
    Private ReadOnly mPassword As TextBox

    Public Sub New()
        MyBase.New("Add Practice")
        mName = AddField("Practice name", "PracticeName")
        mPMSID = AddField("PMS ID (database)", "PMSID")
        mServer = AddField("SQL Server", "ServerName")
        mPassword = AddField("SA password", "Password", secret:=True)
    End Sub

    Private Function ShowWizard() As DialogResult Implements PMS.IPracticeWizard.ShowDialog
        Return ShowDialog()
    End Function

    Protected Overrides Sub Accept()
        For Each p As CMPractice In CMPracticeList.GetList("")
            If String.Compare(p.Name, mName.Text, True) = 0 Then
                Throw New InvalidOperationException("A practice named " & p.Name & " is already in the list.")
            End If
        Next

        Dim cs As New SqlConnectionStringBuilder With {.DataSource = mServer.Text, .InitialCatalog = mPMSID.Text, .UserID = "SA", .Password = mPassword.Text}
        Using cn As New SqlConnection(cs.ConnectionString)
            cn.Open()
        End Using

        Dim folder As String = Path.Combine(CMRegistry.Instance.RootDataPath, mPMSID.Text) & Path.DirectorySeparatorChar
        Directory.CreateDirectory(folder)
        If Not File.Exists(folder & "cm4.mdb") Then File.WriteAllBytes(folder & "cm4.mdb", New Byte() {})

        Using cmd As IDbCommand = Declares.db.CMDBListConnection.CreateCommand
            cmd.CommandText = "INSERT INTO Practices (Practice_Code, Practice_Name, PM_System_ID, CM_Datapath, PM_ServerName, PM_Password) VALUES (?, ?, ?, ?, ?, ?)"
            For Each value As String In New String() {Guid.NewGuid.ToString, mName.Text, mPMSID.Text, folder, mServer.Text, mPassword.Text}
                Dim p As IDbDataParameter = cmd.CreateParameter
                p.Value = value
                cmd.Parameters.Add(p)
            Next
            cmd.ExecuteNonQuery()
        End Using
    End Sub

End Class
