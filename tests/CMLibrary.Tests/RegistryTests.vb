Imports CMLibrary
Imports Microsoft.Win32
Imports Xunit

' CMRegistry: the program's settings in the registry (Mono keeps it under ~/.mono/registry).
<Collection("CM")>
Public Class RegistryTests
    Private ReadOnly env As CMEnvironment

    Public Sub New(ByVal env As CMEnvironment)
        Me.env = env
    End Sub

    <Fact>
    Public Sub SettingsAreReadFromAndWrittenToTheRegistry()
        Dim reg As CMRegistry = CMRegistry.Instance
        Assert.Equal(env.DataPath, reg.RootDataPath)
        Assert.Equal(env.ProgramFolder, reg.ProgramFolder)
        Assert.Equal("LORVOMEX", reg.PMSName)
        Assert.Equal("LY14", reg.PMSVersion)
        Assert.Equal("False", reg.VersionUpgrade)

        Dim id As Guid = Guid.NewGuid
        reg.SetLastPractice(id)
        Assert.Equal(id.ToString, reg.LastPractice)
        Using key As RegistryKey = Registry.CurrentUser.OpenSubKey("BriraVio\CMCM")
            Assert.Equal(id.ToString, CStr(key.GetValue("LastPractice")))
        End Using

        reg.SetUserKey("BriraVio\CMCM\Tests", "Answer", "42")
        Assert.Equal("42", CStr(reg.GetUserKey("BriraVio\CMCM\Tests", "Answer")))
        Assert.Equal("", CStr(reg.GetUserKey("BriraVio\CMCM\Tests", "NoSuchValue")))
        Assert.Null(reg.GetUserKey("BriraVio\NoSuchKey", "Answer"))
    End Sub
End Class
