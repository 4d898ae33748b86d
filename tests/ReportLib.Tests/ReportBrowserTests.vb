Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports CMLibrary
Imports Xunit

' The report browser (013) lists the practice's reports, the ones arriving in its download folder
' among them.
<Collection("CM")>
Public Class ReportBrowserTests

    Private ReadOnly mPractice As CMPractice

    Public Sub New(ByVal env As CMEnvironment)
        mPractice = env.CurrentPractice()
    End Sub

    <Fact>
    Public Sub AFileArrivingInTheDownloadFolderIsListed()
        Dim downloads As String = mPractice.ActiveDownloadFolder.Replace("\", "/")
        File.WriteAllText(downloads & "ERA0003.835", Samples.Remit)
        Using form As New Form
            Dim browser As New Reports.ReportBrowser
            form.Controls.Add(browser)
            form.Show()
            Dim files As ReportDescriptors = CType(GetType(Reports.ReportBrowser).GetField("mFiles", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(browser), ReportDescriptors)
            Dim until As Date = Now.AddSeconds(15)
            While Not files.Contains("ERA0003.835") AndAlso Now < until
                Application.DoEvents()
                Threading.Thread.Sleep(50)
            End While
            browser.CloseMe()
            Assert.True(files.Contains("ERA0003.835"))
            Assert.Equal(150D, files.First(Function(f) f.FileName = "ERA0003.835").Amount)
        End Using
        File.Delete(mPractice.ActiveReportFolder.Replace("\", "/") & "ERA0003.835")
    End Sub

End Class
