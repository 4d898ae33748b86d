Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Threading

''' <summary>
''' Watches the download folders of its WatchList: AssignWork moves the files there whose names
''' match their folder's pattern into the practice's report folder, as reports with their
''' describing line (ReportDescriptor), and goes on doing so every second until Cancel. The file
''' type is the transaction set of an X12 file, MRR for a machine response, else "Text File". The
''' state shows in StatusLabelControl.
''' </summary>
Public Class DownloadWatcher

    Private mWatchList As New CMLibrary.FolderPatterns
    Private mStatusLabel As DevExpress.XtraBars.BarStaticItem
    Private mTimer As Timer
    Private mContext As SynchronizationContext
    Private mReceived As Integer
    Private ReadOnly mLock As New Object

    Public Property WatchList() As CMLibrary.FolderPatterns
        Get
            Return mWatchList
        End Get
        Set(ByVal value As CMLibrary.FolderPatterns)
            mWatchList = value
        End Set
    End Property

    Public Property StatusLabelControl() As DevExpress.XtraBars.BarStaticItem
        Get
            Return mStatusLabel
        End Get
        Set(ByVal value As DevExpress.XtraBars.BarStaticItem)
            mStatusLabel = value
        End Set
    End Property

    ''' <summary>Moves what has arrived, then keeps watching.</summary>
    Public Sub AssignWork()
        If mContext Is Nothing Then mContext = SynchronizationContext.Current
        Scan()
        SyncLock mLock
            If mTimer Is Nothing Then mTimer = New Timer(AddressOf OnTimer, Nothing, 1000, 1000)
        End SyncLock
    End Sub

    Public Sub Cancel()
        SyncLock mLock
            If mTimer IsNot Nothing Then
                mTimer.Dispose()
                mTimer = Nothing
            End If
        End SyncLock
        ShowStatus("")
    End Sub

    Private Sub OnTimer(ByVal state As Object)
        Scan()
    End Sub

    Private Sub Scan()
        If Not Monitor.TryEnter(mLock) Then Return
        Try
            Dim reportFolder As String = CMLibrary.Declares.practice.ActiveReportFolder
            For Each pattern As CMLibrary.FolderFilePattern In mWatchList
                If Not Directory.Exists(pattern.FolderName) Then Continue For
                For Each file As String In Directory.GetFiles(pattern.FolderName)
                    If Matches(pattern.FilePattern, Path.GetFileName(file)) AndAlso MoveToReports(file, reportFolder) IsNot Nothing Then
                        mReceived += 1
                    End If
                Next
            Next
            ShowStatus(String.Format("Watching {0} folder(s), {1} report(s) received", mWatchList.Count, mReceived))
        Catch ex As IOException
            ShowStatus("Download folder unavailable: " & ex.Message)
        Finally
            Monitor.Exit(mLock)
        End Try
    End Sub

    ''' <summary>
    ''' Whether a file name matches a folder's pattern: a regular expression found in the name, or,
    ''' when the pattern is no regular expression ("*.*"), a wildcard pattern of the whole name.
    ''' </summary>
    Friend Shared Function Matches(ByVal pattern As String, ByVal fileName As String) As Boolean
        If String.IsNullOrEmpty(pattern) Then Return False
        Try
            Return Regex.IsMatch(fileName, pattern, RegexOptions.IgnoreCase)
        Catch ex As ArgumentException
            Dim wildcard As String = "^" & Regex.Escape(pattern).Replace("\*", ".*").Replace("\?", ".") & "$"
            Return Regex.IsMatch(fileName, wildcard, RegexOptions.IgnoreCase)
        End Try
    End Function

    ''' <summary>
    ''' Writes the file into the report folder with its describing line and deletes it; Nothing when
    ''' the file is still being written.
    ''' </summary>
    Friend Shared Function MoveToReports(ByVal file As String, ByVal reportFolder As String) As CMLibrary.ReportDescriptor
        Dim content As Byte()
        Try
            Using source As New FileStream(file, FileMode.Open, FileAccess.Read, FileShare.None)
                content = New Byte(CInt(source.Length) - 1) {}
                source.Read(content, 0, content.Length)
            End Using
        Catch ex As IOException
            Return Nothing
        End Try
        Dim rd As New CMLibrary.ReportDescriptor
        Dim name As String = Path.GetFileName(file)
        rd.OriginalName = name
        rd.FileName = name
        Dim copy As Integer = 0
        While IO.File.Exists(reportFolder & rd.FileName)
            copy += 1
            rd.FileName = String.Format("{0}_{1}{2}", Path.GetFileNameWithoutExtension(name), copy, Path.GetExtension(name))
        End While
        rd.FileDate = IO.File.GetLastWriteTime(file)
        rd.PrepDate = Now
        Describe(rd, Encoding.Default.GetString(content))
        Using target As New FileStream(reportFolder & rd.FileName, FileMode.CreateNew, FileAccess.Write)
            Dim header As Byte() = Encoding.Default.GetBytes(rd.ToString)
            target.Write(header, 0, header.Length)
            target.Write(content, 0, content.Length)
        End Using
        IO.File.Delete(file)
        Return rd
    End Function

    ''' <summary>The type, description, sender, receiver and amount of a received report.</summary>
    Private Shared Sub Describe(ByVal rd As CMLibrary.ReportDescriptor, ByVal text As String)
        If text.TrimStart.StartsWith("ISA") Then
            Dim report As New AnsiInboundXchg
            report.Value = text
            rd.FileType = report.TransactionSetID
            rd.ReceivedFrom = report.PayerID
            rd.SentTo = report.SubmitterID
            Dim types As CMANSI.AnsiType = CMANSI.AnsiType.GetList
            rd.Description = If(types.ContainsKey(rd.FileType), types(rd.FileType), "X12 " & rd.FileType)
            If rd.FileType = "835" Then
                Dim remit As New RemitXchg
                remit.Value = text
                For Each header As RemitHeader In remit.myRemit(0).Headers
                    rd.Amount += header.BPR02
                Next
            End If
        ElseIf text.StartsWith(MachineResponseXchg.HeaderRecord & "|") Then
            rd.FileType = MachineResponseXchg.HeaderRecord
            rd.Description = CMANSI.MachineReportType.GetList()(rd.FileType)
        Else
            rd.FileType = "Text File"
            rd.Description = "Text File"
        End If
    End Sub

    Private Sub ShowStatus(ByVal text As String)
        If mStatusLabel Is Nothing Then Return
        If mContext IsNot Nothing Then
            mContext.Post(Sub(s) mStatusLabel.Caption = text, Nothing)
        Else
            mStatusLabel.Caption = text
        End If
    End Sub

End Class

''' <summary>
''' The watcher of the folder that the answers to a request sent now arrive in, while they are
''' awaited (CMPractice.UseImmediateFolder).
''' </summary>
Public Class ImmediateWatcher
    Inherits DownloadWatcher
End Class
