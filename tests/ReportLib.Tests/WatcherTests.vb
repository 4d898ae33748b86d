Imports System.IO
Imports CMLibrary
Imports ReportLib
Imports Xunit

' Received files are moved from the download folder into the practice's report folder, with the
' line that describes them.
<Collection("CM")>
Public Class WatcherTests

    Private ReadOnly mPractice As CMPractice

    Public Sub New(ByVal env As CMEnvironment)
        mPractice = env.CurrentPractice()
    End Sub

    <Fact>
    Public Sub AMatchingFileIsMovedAsAReportAndAnotherIsLeft()
        Dim downloads As String = mPractice.ActiveDownloadFolder.Replace("\", "/")
        Dim reports As String = mPractice.ActiveReportFolder.Replace("\", "/")
        File.WriteAllText(downloads & "ERA0001.835", Samples.Remit)
        File.WriteAllText(downloads & "readme.doc", "not a report")
        Dim patterns As New FolderPatterns
        patterns.Add(New FolderFilePattern With {.FolderName = mPractice.ActiveDownloadFolder, .FilePattern = "\.835$"})
        Dim watcher As New DownloadWatcher
        watcher.WatchList = patterns
        Try
            watcher.AssignWork()
        Finally
            watcher.Cancel()
        End Try

        Assert.False(File.Exists(downloads & "ERA0001.835"))
        Assert.True(File.Exists(downloads & "readme.doc"))
        Dim rd As ReportDescriptor = ReportDescriptor.FromFile(reports & "ERA0001.835")
        Assert.Equal("835", rd.FileType)
        Assert.Equal("Claim Payment/Advice", rd.Description)
        Assert.Equal("ACMEPAYER", rd.ReceivedFrom)
        Assert.Equal(150D, rd.Amount)
        Assert.False(rd.Posted)
        Assert.Equal(Samples.Remit, New StreamReader(rd.ContentStream).ReadToEnd)
        File.Delete(reports & "ERA0001.835")
        File.Delete(downloads & "readme.doc")
    End Sub

    ' A wildcard pattern takes every file; a text file is a "Text File" report, shown line by line.
    <Fact>
    Public Sub ATextFileBecomesATextReportOfItsLines()
        Dim downloads As String = mPractice.ActiveDownloadFolder.Replace("\", "/")
        IO.File.WriteAllText(downloads & "notice.txt", "Claims received: 2" & vbCrLf & "Claims rejected: 1")
        Dim patterns As New FolderPatterns
        patterns.Add(New FolderFilePattern With {.FolderName = mPractice.ActiveDownloadFolder, .FilePattern = "*.*"})
        Dim watcher As New ImmediateWatcher
        watcher.WatchList = patterns
        watcher.AssignWork()
        watcher.Cancel()

        Dim reportFile As String = mPractice.ActiveReportFolder.Replace("\", "/") & "notice.txt"
        Dim rd As ReportDescriptor = ReportDescriptor.FromFile(reportFile)
        Assert.Equal("Text File", rd.FileType)
        Dim lines As New TextLines
        For Each line As String In rd.ContentLines
            lines.Add(New TextLine(line))
        Next
        Dim report As New TextReport
        report.BindingSource1.DataSource = lines
        Assert.Equal(2, report.BindingSource1.Count)
        Assert.Equal("Claims rejected: 1", CType(report.BindingSource1(1), TextLine).Text)
        Assert.Same(report.BindingSource1, report.DataSource)
        Assert.Equal("Text", report.tbText.DataBindings(0).DataMember)
        IO.File.Delete(reportFile)
    End Sub

End Class
