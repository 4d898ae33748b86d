Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Imports System.Windows.Forms
Imports CMLibrary
Imports Microsoft.Win32
Imports Moq
Imports Xunit

''' <summary>
''' The machine CMLibrary runs on in these tests: this program's registry key (its values before the
''' tests are put back afterwards) pointing at a temporary root data folder and at the folder of the
''' test build, the CM database list built there by CMLibrary itself, and one practice. Every test
''' of the collection shares it, as the program shares Declares and CMRegistry.
''' </summary>
Public Class CMEnvironment
    Implements IDisposable

    Public ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "cmlib-" & Guid.NewGuid.ToString("N"))
    Public ReadOnly DataPath As String
    Public ReadOnly ProgramFolder As String = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c)
    Private mPractice As CMPractice
    Private ReadOnly mSavedSettings As New Dictionary(Of String, Object)
    Private ReadOnly mHadCompanyKey As Boolean = Registry.CurrentUser.OpenSubKey("BriraVio") IsNot Nothing
    Private ReadOnly mHadSettings As Boolean = Registry.CurrentUser.OpenSubKey("BriraVio\CMCM") IsNot Nothing

    Public Sub New()
        DataPath = Path.Combine(Root, "data")
        Directory.CreateDirectory(DataPath)
        Using key As RegistryKey = Registry.CurrentUser.CreateSubKey("BriraVio\CMCM")
            For Each name As String In key.GetValueNames
                mSavedSettings(name) = key.GetValue(name)
            Next
            key.SetValue("RootDataPath", DataPath)
            key.SetValue("ProgramFolder", ProgramFolder)
            key.SetValue("PMS", "LORVOMEX")
            key.SetValue("PMSwriteVersion", "LY14")
        End Using
        Declares.unattended = True
        Declares.myPMS = PmsWithConnections("Server=127.0.0.1;Database=Practice", "Server=127.0.0.1;Database=Shared")
        Quietly(Sub()
                    Assert.True(Declares.db.CreateCMDBList(DataPath))
                    Assert.True(Declares.db.UpgradeDBList())
                End Sub)
    End Sub

    ''' <summary>A PMS back end whose command line names these practice and shared databases.</summary>
    Public Shared Function PmsWithConnections(ByVal practice As String, ByVal [shared] As String) As PMS.IPMS
        Dim ci As New Mock(Of PMS.ICommandInterpreter)
        ci.SetupGet(Function(c) c.PracticeConnectionString).Returns(practice)
        ci.SetupGet(Function(c) c.SharedConnectionString).Returns([shared])
        Dim pms As New Mock(Of PMS.IPMS)
        pms.SetupGet(Function(p) p.CommandInterpreter).Returns(ci.Object)
        Return pms.Object
    End Function

    ''' <summary>
    ''' Adds a practice to the CM database list, with its CM folder under the root, and returns it
    ''' from CMPracticeList. The folder holds cm4.mdb, as a CM4 practice folder does, so locating
    ''' the practice asks nothing.
    ''' </summary>
    Public Function AddPractice(ByVal name As String) As CMPractice
        Dim folder As String = Path.Combine(Root, name) & "/"
        Directory.CreateDirectory(folder)
        File.WriteAllBytes(folder & "cm4.mdb", New Byte() {})
        Dim id As Guid = Guid.NewGuid
        Execute(Declares.db.CMDBListConnection, "INSERT INTO Practices (Practice_Code, Practice_Name, PM_System_ID, CM_Datapath) VALUES (?, ?, ?, ?)",
                id.ToString, name, name.ToUpper, folder)
        Dim list As CMPracticeList = CMPracticeList.GetList("Practice_Code = '" & id.ToString & "'")
        Assert.Equal(1, list.Count)
        Return list(0)
    End Function

    ''' <summary>The practice the tests of a practice's data work in, its CM database built once.</summary>
    Public Function CurrentPractice() As CMPractice
        If mPractice Is Nothing Then
            mPractice = AddPractice("Main")
            Declares.practice = mPractice
            Quietly(Sub() Assert.True(Utilities.CheckPracticeEnvironment()))
        End If
        Declares.practice = mPractice
        Return mPractice
    End Function

    Public Shared Function Execute(ByVal conn As IDbConnection, ByVal sql As String, ParamArray values() As Object) As Integer
        Using cmd As IDbCommand = conn.CreateCommand
            cmd.CommandText = sql
            For Each v As Object In values
                Dim p As IDbDataParameter = cmd.CreateParameter
                p.Value = v
                cmd.Parameters.Add(p)
            Next
            Return cmd.ExecuteNonQuery()
        End Using
    End Function

    Public Shared Function Scalar(ByVal conn As IDbConnection, ByVal sql As String) As Object
        Using cmd As IDbCommand = conn.CreateCommand
            cmd.CommandText = sql
            Return cmd.ExecuteScalar()
        End Using
    End Function

    Public Shared Function Sha512Hex(ByVal text As String) As String
        Using sha As SHA512 = SHA512.Create()
            Return BitConverter.ToString(sha.ComputeHash(Encoding.UTF8.GetBytes(text))).Replace("-", "")
        End Using
    End Function

    ''' <summary>
    ''' Runs a job with nobody at the screen: a window that asks something (a message box or a
    ''' dialog) is closed as soon as it shows, and the job fails the test with its text.
    ''' </summary>
    Public Shared Sub Quietly(ByVal job As Action)
        Dim shown As New List(Of String)
        Using timer As New Timer With {.Interval = 100}
            AddHandler timer.Tick, Sub()
                                       For Each f As Form In Application.OpenForms.Cast(Of Form).ToList
                                           If f.Modal Then
                                               Dim text As Reflection.FieldInfo = f.GetType.GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                                               shown.Add(f.Text & ": " & If(text Is Nothing, "", CStr(text.GetValue(f))))
                                               f.DialogResult = DialogResult.Cancel
                                               f.Close()
                                           End If
                                       Next
                                   End Sub
            timer.Start()
            job()
            timer.Stop()
        End Using
        Assert.True(shown.Count = 0, "The job asked: " & String.Join(" | ", shown))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Declares.db.CloseAll()
        Registry.CurrentUser.DeleteSubKeyTree(If(mHadCompanyKey, "BriraVio\CMCM", "BriraVio"))
        If mHadSettings Then
            Using key As RegistryKey = Registry.CurrentUser.CreateSubKey("BriraVio\CMCM")
                For Each setting As KeyValuePair(Of String, Object) In mSavedSettings
                    key.SetValue(setting.Key, setting.Value)
                Next
            End Using
        End If
        Try
            Directory.Delete(Root, True)
        Catch ex As IOException
        End Try
    End Sub
End Class

<CollectionDefinition("CM")>
Public Class CMCollection
    Implements ICollectionFixture(Of CMEnvironment)
End Class
