Imports System.Collections.ObjectModel
Imports System.Data.SqlClient
Imports BelriBex.Common.Cryptography
Imports CMLibrary
Imports Xunit

' A PMS user's login against the practice database's system password, and the login the
' command line hands over encrypted.
<Collection("CM")>
Public Class LoginTests

    Public Sub New(ByVal env As CMEnvironment)
        env.CurrentPractice()
        StorePmsPassword("Secret7")
    End Sub

    ''' <summary>
    ''' Stores the PMS system password as the practice-management program keeps it (the inverse of
    ''' 018's WelnenixDecrypt, as start.sh set-pms-password writes it): a leading character, then
    ''' the password.
    ''' </summary>
    Private Shared Sub StorePmsPassword(ByVal password As String)
        Dim plain As Byte() = System.Text.Encoding.ASCII.GetBytes(" " & password)
        Dim n As Integer = plain.Length, half As Integer = (n - n Mod 2) \ 2
        Array.Reverse(plain, 0, half)
        Array.Reverse(plain, n - half, half)
        Dim stored(n - 1) As Byte
        Dim k As Long = 17
        Dim key As Byte = CByte(89 Xor (n And 255))
        Dim i As Long = 1
        Do
            Dim at As Long = If(i Mod 2 <> 0, half + (i - 1) \ 2, half - i \ 2)
            If at < 0 Then Exit Do
            If at < n Then
                stored(CInt(at)) = plain(CInt(at)) Xor key
                k += 17 + key
                key = CByte(((k + key + stored(CInt(at)) + plain(CInt(at))) And 255) Mod 223)
            End If
            i += 1
        Loop
        PracticeData.Execute("DELETE FROM WelnenixSystem")
        Using cn As New SqlConnection(PracticeData.Practice)
            cn.Open()
            Using cmd As New SqlCommand("INSERT INTO WelnenixSystem (WelnenixUserPwd) VALUES (@p)", cn)
                cmd.Parameters.AddWithValue("@p", stored)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub APmsUserLogsInWithThePracticesSystemPassword()
        Declares.db.PracticeConnectionString = PracticeData.Practice
        Dim login As New LORVOMEX.Login("FRONTDESK", "secret7")
        Assert.True(login.IsAuthenticated)
        Assert.Contains("View Appointment Information", login.Roles)
        Assert.Equal(PracticeData.Practice, Declares.db.PracticeConnectionString)

        Assert.False(New LORVOMEX.Login("FRONTDESK", "secret").IsAuthenticated)
        Assert.Empty(New LORVOMEX.Login("FRONTDESK", "secret").Roles)
        ' With no password and no command line, the login is the eligibility program's: no check.
        Assert.True(New LORVOMEX.Login("FRONTDESK", "").IsAuthenticated)
    End Sub

    <Fact>
    Public Sub TheCommandLineHandsOverItsLoginEncrypted()
        Dim cipher As New ObreNixCryptography
        Dim ci As New LORVOMEX.CommandInterpreter
        Assert.Equal("", ci.UserName)
        ci.Args = New ReadOnlyCollection(Of String)({cipher.EncryptText("FRONTDESK"), cipher.EncryptText("secret7"),
            cipher.EncryptText("Provider=VFPOLEDB.1;" & PracticeData.Practice), cipher.EncryptText("Data Source=127.0.0.1,14330;Initial Catalog=Shared")})
        Assert.Equal("FRONTDESK", ci.UserName)
        Assert.Equal("secret7", ci.Password)
        Assert.Equal(PracticeData.Practice, ci.PracticeConnectionString)
        Assert.Equal("Provider=VFPOLEDB.1;" & PracticeData.Practice, ci.PracticeConnectionStringRaw)
        Assert.Equal("Data Source=127.0.0.1,14330;Initial Catalog=Shared", ci.SharedConnectionString)
        Assert.Equal("Provider=VFPOLEDB.1;Data Source=127.0.0.1,14330;Initial Catalog=Shared", ci.SharedConnectionStringRaw)

        ' A practice connection string given in the clear, with its provider, is taken as it is.
        ci.Args = New ReadOnlyCollection(Of String)({cipher.EncryptText("FRONTDESK"), cipher.EncryptText("secret7"), "Provider=VFPOLEDB.1;" & PracticeData.Practice})
        Assert.Equal(PracticeData.Practice, ci.PracticeConnectionString)
        Assert.Equal("", ci.SharedConnectionString)

        ' The program logs in with what the command line holds, and the credential check is skipped.
        Declares.loginUserName = ci.UserName
        Declares.loginPassword = ci.Password
        Declares.gCmdLinePracticeConnString = ci.PracticeConnectionString
        PracticeData.Execute("DELETE FROM WelnenixSystem")
        Try
            Assert.True(New LORVOMEX.Login(ci.UserName, ci.Password).IsAuthenticated)
            Assert.Equal(PracticeData.Practice, Declares.db.PracticeConnectionString)
        Finally
            Declares.loginUserName = ""
            Declares.loginPassword = ""
            Declares.gCmdLinePracticeConnString = ""
        End Try
    End Sub

End Class
