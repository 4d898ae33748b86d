Imports System.IO
Imports CMLibrary
Imports Xunit

' Utilities.CheckPracticeEnvironment, as 019 runs it when the user changes practice: it builds the
' practice's CM database and folders where there are none, then opens and checks them.
<Collection("CM")>
Public Class PracticeEnvironmentTests
    Private ReadOnly env As CMEnvironment

    Public Sub New(ByVal env As CMEnvironment)
        Me.env = env
    End Sub

    <Fact>
    Public Sub CheckBuildsTheCMDatabaseAndFoldersOfANewPractice()
        Dim p As CMPractice = env.AddPractice("NewPractice")
        Declares.practice = p
        Declares.db.CloseCurrentPractice()

        CMEnvironment.Quietly(Sub() Assert.True(Utilities.CheckPracticeEnvironment()))

        For Each folder As String In New String() {"data", "Backup Files", "data/Photos", "data/Shortcuts", "data/Logs", "Import"}
            Assert.True(Directory.Exists(p.CMDataPath & folder), folder)
        Next
        Assert.True(File.Exists(p.CMDataPath & "CMData.adt"))
        ' The database is at the version of this CMLibrary, and holds its tables and first user.
        Assert.Equal(0, Declares.db.CMVersionDiff())
        Assert.Equal(1L, CLng(CMEnvironment.Scalar(Declares.db.CMConnection, "SELECT COUNT(*) FROM CMUsers")))

        ' A second check finds everything in place and builds nothing again.
        Declares.db.CloseCurrentPractice()
        CMEnvironment.Quietly(Sub() Assert.True(Utilities.CheckPracticeEnvironment()))
        Assert.Equal(1L, CLng(CMEnvironment.Scalar(Declares.db.CMConnection, "SELECT COUNT(*) FROM CMUsers")))
    End Sub

    <Fact>
    Public Sub TheDatabaseListIsBuiltAtTheLibraryVersion()
        Assert.Equal(0, Declares.db.CMDBListVersionDiff())
        Assert.True(Declares.db.CanReadData("SELECT * FROM DBList", Declares.db.CMDBListConnection))
    End Sub
End Class
