Imports System.Runtime.InteropServices
Imports System.IO
Imports CMLibrary
Imports DevExpress.XtraEditors

''' <summary>
''' Lists the report files found in the active report folder in a grid and opens, views or deletes
''' them on request. On load it fills the grid, hands a download watcher the configured folder
''' patterns plus the download folder, and starts a five-second timer whose ticks re-sync the grid
''' and call the watcher's AssignWork. SyncLists is the one routine that reconciles mFiles with the
''' folder, and it marshals itself onto the UI thread. Timer ticks are serialized by mSyncLock and
''' mInSync, and OpenReport stops the timer while a report is shown. Viewing chooses a handler by
''' the descriptor's FileType, then marks the report posted and moves files; grid layouts are
''' restored on load and saved on close.
''' </summary>
Public Class ReportBrowser
    Inherits CMLibrary.WinPart

    ''' <summary>
    ''' ShellExecuteInfo is passed ByRef so the shell can write its output fields back into the
    ''' caller's structure; OpenReport falls back to this when starting a program fails.
    ''' </summary>
    Public Declare Function ShellExecuteEx Lib "shell32.dll" (ByRef lpExecInfo As ShellExecuteInfo) As Boolean
    Public Const SW_NORMAL As UInteger = 1

    Private mWatcher As ReportLib.DownloadWatcher
    ''' <summary>
    ''' Declared WithEvents so mSyncTimer_Elapsed handles its ticks.
    ''' </summary>
    Private WithEvents mSyncTimer As New System.Timers.Timer
    ''' <summary>
    ''' Raised while a sync runs, including the direct SyncLists calls in OpenReport, so a timer
    ''' tick arriving meanwhile skips its own sync.
    ''' </summary>
    Private mInSync As Boolean = False
    Private mSyncLock As New Object
    ''' <summary>
    ''' Looked up by bare file name in SyncLists, so each file in the report folder yields at most
    ''' one descriptor.
    ''' </summary>
    Private mFiles As New CMLibrary.ReportDescriptors

    Public Sub New()
        InitializeComponent()
        mWatcher = New ReportLib.DownloadWatcher()
    End Sub

    Private Sub ReportBrowser_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SyncLists()
        Me.ReportDescriptorsBindingSource.DataSource = mFiles
        mWatcher.StatusLabelControl = tbDownloadStatus
        Dim fp As New FolderPatterns
        ' Each pattern is copied into a new FolderFilePattern, so the watcher's list does not hold
        ' the option objects themselves.
        For Each f As FolderFilePattern In practice.Options.DownLoadPatterns
            Dim ff As New FolderFilePattern
            ff.FilePattern = f.FilePattern
            ff.FolderName = f.FolderName
            fp.Add(ff)
        Next
        ' A catch-all "*.*" entry for the active download folder is always appended after the
        ' configured patterns.
        Dim ffp As New FolderFilePattern
        ffp.FolderName = practice.ActiveDownloadFolder
        ffp.FilePattern = "*.*"
        fp.Add(ffp)
        mWatcher.WatchList = fp
        mWatcher.AssignWork()
        tbViewStatus.Caption = ""
        ' 5000 ms, so the grid is re-synced and AssignWork runs about every five seconds once
        ' loading finishes.
        mSyncTimer.Interval = 5000
        mSyncTimer.Start()
        GridAdjustment()
    End Sub

    Private Sub ReportBrowser_CloseWinPart(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.CloseWinPart

    End Sub

    Delegate Sub SyncView()
    Private Sub SyncLists()
        ' When called off the UI thread, for example from a timer tick, the call is re-issued
        ' through Invoke, which blocks until the UI thread finishes the sync.
        If Me.grReports.InvokeRequired Then
            Dim svwi As New SyncView(AddressOf SyncLists)
            Me.grReports.Invoke(svwi)
        Else
            ' BeginUpdate suppresses grid repaints during the rebuild; the Finally guarantees
            ' EndUpdate even if reading the folder throws.
            grReports.BeginUpdate()
            Try
            Dim theReports() As String = Directory.GetFiles(practice.ActiveReportFolder)
            Dim fileList As New System.Collections.Generic.List(Of String)
            fileList.AddRange(theReports)
            For Each ff As String In fileList
                Dim lName As String = Path.GetFileName(ff)
                ' Only files without a descriptor are parsed, so repeated ticks do not reload
                ' reports already listed.
                If Not mFiles.Contains(lName) Then
                    Try
                        Dim rd As ReportDescriptor = ReportDescriptor.FromFile(ff)
                        If Not rd Is Nothing Then
                            mFiles.Add(rd)
                        Else
                            File.Move(ff, String.Format("{0}\{1}", practice.ActiveDownloadFolder, Path.GetFileName(ff)))
                        End If
                    Catch ex As Exception
                    End Try
                End If
            Next
            ' The folder is listed a second time because files moved out in the first pass must
            ' not count as present.
            Array.Clear(theReports, 0, theReports.Length)
            theReports = Directory.GetFiles(practice.ActiveReportFolder)
            fileList.Clear()
            fileList.AddRange(theReports)
            Dim rdItems As New ArrayList
            ' Descriptors whose file is gone are gathered first and removed afterwards, because
            ' changing a collection during its own For Each would invalidate the enumeration.
            For Each fd As CMLibrary.ReportDescriptor In mFiles
                If Not fileList.Exists(Function(f) Path.GetFileName(f) = fd.FileName) Then
                    rdItems.Add(fd)
                End If
            Next
            For Each o As Object In rdItems
                mFiles.Remove(o)
            Next
            ReportDescriptorsBindingSource.DataSource = mFiles
            ' ResetBindings(False) refreshes the values shown without treating the schema as
            ' changed.
            ReportDescriptorsBindingSource.ResetBindings(False)
            grReports.DataSource = ReportDescriptorsBindingSource
            Array.Clear(theReports, 0, theReports.Length)
            Finally
                grReports.EndUpdate()
            End Try
        End If
    End Sub

    Protected Overrides Function GetIdValue() As Object
        ' Returns a fixed string, so every instance reports the same id value.
        Return "Report Browser"
    End Function


    Private Sub ReportBrowser_CurrentPrincipalChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.CurrentPrincipalChanged

    End Sub

    ''' <summary>
    ''' Order: stop the timer so no new sync starts, cancel the watcher, save the grid layout, pause
    ''' one second on the UI thread, then close through the base class.
    ''' </summary>
    Private Sub CloseAll()
        tbViewStatus.Caption = "Shutting Down"
        Me.Cursor = Cursors.WaitCursor
        mSyncTimer.Stop()
        mWatcher.Cancel()
        SaveMyLayout()
        System.Threading.Thread.Sleep(1000)
        Me.Cursor = Cursors.Default
        MyBase.CloseMe()
    End Sub

    ''' <summary>
    ''' The part never reports unsaved changes.
    ''' </summary>
    Public Overrides ReadOnly Property IsDirty() As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Returning False means this part never vetoes a close.
    ''' </summary>
    Public Overrides Function CancelClose() As Boolean
        Return False
    End Function

    Public Overrides Sub CloseMe()
        CloseAll()
    End Sub

    Private Sub btOpen_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles btOpen.ItemClick
        ' Only the first selected row is opened, even when several rows are selected.
        Dim rowhandles() As Integer = gvReports.GetSelectedRows()
        If rowhandles.Length = 0 Then
            XtraMessageBox.Show("No report selected to print.", "", _
             MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Else
            Dim rpt As ReportDescriptor = DirectCast(gvReports.GetRow(rowhandles(0)), ReportDescriptor)
            If Not rpt Is Nothing Then
                OpenReport(rpt, False, "")
            End If
        End If
    End Sub

    Private Sub gvReports_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles gvReports.DoubleClick
        Dim rpt As ReportDescriptor = Nothing
        Dim rowhandles() As Integer = gvReports.GetSelectedRows()
        If rowhandles.Length = 0 Then
            XtraMessageBox.Show("No report selected to print.", "", _
             MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        Else
            rpt = DirectCast(gvReports.GetRow(rowhandles(0)), ReportDescriptor)
        End If
        If Not rpt Is Nothing Then
            OpenReport(rpt, False, "")
        End If
    End Sub

    Private Sub mSyncTimer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles mSyncTimer.Elapsed
        ' TryEnter does not wait; if an earlier tick still holds the lock, this tick returns at
        ' once, so ticks never queue up.
        If Not System.Threading.Monitor.TryEnter(mSyncLock) Then Exit Sub
        Try
            If mInSync Then Exit Sub
            mInSync = True
            Try
                SyncLists()
                mWatcher.AssignWork()
            Finally
                mInSync = False
            End Try
        Finally
            System.Threading.Monitor.Exit(mSyncLock)
        End Try
    End Sub

    Private Sub OpenReport(ByVal rpt As CMLibrary.ReportDescriptor, ByVal runSilent As Boolean, ByVal receiver As String)
        ' The timer is stopped for the whole viewing so no sync changes mFiles meanwhile; every
        ' path out of the Try restarts it in the Finally.
        mSyncTimer.Stop()
        Dim hostForm As Form
        Dim moveList As New List(Of ReportDescriptor)
        ' Descriptors already posted are collected before viewing; the viewed report is added
        ' later, depending on its branch.
        For Each dsc As ReportDescriptor In mFiles
            If dsc.Posted Then moveList.Add(dsc)
        Next
        ' A missing file gets a message and an immediate resync that drops its stale row; the
        ' timer is restarted here because this return happens before the Try.
        If Not (System.IO.File.Exists(String.Format("{0}\{1}", Declares.practice.ActiveReportFolder, rpt.FileName))) Then
            XtraMessageBox.Show("File not found")
            mInSync = True
            SyncLists()
            mInSync = False
            mSyncTimer.Start()
            Exit Sub
        End If
        hostForm = Me.ParentForm
        ' Disabling the host form blocks other input while a viewer runs; it is re-enabled in the
        ' Finally.
        hostForm.Enabled = False
        Try
            tbViewStatus.Caption = String.Format("Viewing {0}", rpt.FileName)
            ' DoEvents lets the "Viewing" caption paint before the viewer takes over the thread.
            Application.DoEvents()
            Dim ansi As CMANSI.AnsiType = CMANSI.AnsiType.GetList
            Dim prt As CMANSI.MachineReportType = CMANSI.MachineReportType.GetList
            ' Branch order matters: a FileType found in both lists goes to the machine branch, not
            ' the ANSI one, and only types in neither list reach the text and external branches.
            If ansi.ContainsKey(rpt.FileType) AndAlso Not prt.ContainsKey(rpt.FileType) Then

                Dim oStream As MemoryStream = rpt.ContentStream
                If Not oStream Is Nothing Then
                    Dim inStream As New ReportLib.AnsiInboundStream
                    inStream.ParentDescriptor = rpt
                    Dim vec() As Byte = oStream.ToArray
                    inStream.Write(vec, 0, vec.Length)
                    tbViewStatus.Caption = ""
                    inStream.ViewReport(runSilent, receiver)
                    inStream.Close()
                    inStream.Dispose()
                    oStream.Close()
                    oStream.Dispose()
                    rpt.WriteFile(practice.ActiveReportFolder, True, False)
                    ' Posted is read after viewing, so the report joins the move list only if it
                    ' is posted at this point.
                    If rpt.Posted Then moveList.Add(rpt)
                    ' With UseImmediateFolder set, the ANSI and machine branches skip moving; the
                    ' text and external branches below move regardless.
                    If Not practice.UseImmediateFolder Then
                        If CMLibrary.Utilities.MoveFilesIfNecessary(moveList, False) Then
                            ' DeleteSelf runs only when MoveFilesIfNecessary returns True.
                            rpt.DeleteSelf(False)
                        End If
                    End If
                Else
                    Exit Sub
                End If
            ElseIf prt.ContainsKey(rpt.FileType) Then
                Dim oStream As MemoryStream = rpt.ContentStream
                If Not oStream Is Nothing Then
                    Dim inStream As New ReportLib.MachineInboundStream
                    inStream.ParentDescriptor = rpt
                    Dim vec() As Byte = oStream.ToArray
                    inStream.Write(vec, 0, vec.Length)
                    tbViewStatus.Caption = ""
                    inStream.ViewReport(runSilent)
                    inStream.Close()
                    inStream.Dispose()
                    oStream.Close()
                    oStream.Dispose()
                    If rpt.Posted Then moveList.Add(rpt)
                    rpt.WriteFile(practice.ActiveReportFolder, True, False)
                    If Not practice.UseImmediateFolder Then
                        If CMLibrary.Utilities.MoveFilesIfNecessary(moveList, False) Then
                            rpt.DeleteSelf(False)
                        End If
                    End If
                Else
                    Exit Sub
                End If
            ElseIf rpt.FileType = "Text File" Then
                Dim tr As New ReportLib.TextReport()
                Dim tl As New ReportLib.TextLines()
                Dim maxlen As Integer = 0
                Dim lines() As String = rpt.ContentLines
                If Not lines Is Nothing Then
                    For Each s As String In rpt.ContentLines
                        If s.Length > maxlen Then maxlen = s.Length
                        tl.Add(New ReportLib.TextLine(s))
                    Next
                    ' Width picks the layout: a longest line of 100 characters gives landscape at
                    ' the default font, while 120 characters gives landscape plus 8-point Courier
                    ' New.
                    If maxlen > 85 Then
                        tr.Landscape = True
                        tr.tbText.Width = 1050
                        If maxlen > 110 Then
                            tr.tbText.Font = New Font("Courier New", 8, FontStyle.Regular, GraphicsUnit.Point)
                        End If
                    End If
                    tr.BindingSource1.DataSource = tl
                    tr.ShowPreview()
                    ' Posted is set here directly, so the text report always joins the move list
                    ' below.
                    rpt.Posted = True
                    mInSync = True
                    SyncLists()
                    mInSync = False
                    tbViewStatus.Caption = ""
                    moveList.Add(rpt)
                    rpt.WriteFile(practice.ActiveReportFolder, True, False)
                    If CMLibrary.Utilities.MoveFilesIfNecessary(moveList, False) Then
                        rpt.DeleteSelf(False)
                    End If
                Else
                    Exit Sub
                End If
            Else
                'a non ANSI
                Dim vFile As String = rpt.WriteFile(False, True)
                ' An empty result from WriteFile means nothing could be prepared to open, so the
                ' report is left unposted.
                If String.IsNullOrEmpty(vFile) Then
                    XtraMessageBox.Show("File load failed.")
                    Exit Sub
                Else
                    Try
                        ' The validated command must end in ".exe", compared case-insensitively;
                        ' anything else is refused with a message and the report stays unposted.
                        Dim cmd As String = CMLibrary.Utilities.ValidateCommandLine(vFile)
                        If cmd.EndsWith(".exe", StringComparison.InvariantCultureIgnoreCase) Then
                            Diagnostics.Process.Start(CMLibrary.Utilities.ValidateCommandLine(cmd))
                        Else
                            XtraMessageBox.Show("Invalid command sent to ShellExecuteEx " & cmd)
                            Exit Sub
                        End If
                    Catch ex As Exception

                        ' If validating or starting the program throws, the file is opened through
                        ' the shell's "open" verb instead, and a failed ShellExecuteEx leaves the
                        ' report unposted.
                        Dim sei As New ShellExecuteInfo
                        ' Size must be set to the marshaled structure size before the call, as the
                        ' Win32 API requires.
                        sei.Size = Marshal.SizeOf(sei)
                        sei.Verb = "open"
                        sei.File = vFile
                        sei.Show = SW_NORMAL

                        If Not ShellExecuteEx(sei) Then
                            Exit Sub
                        End If
                    End Try
                    rpt.Posted = True
                    mInSync = True
                    SyncLists()
                    mInSync = False
                    tbViewStatus.Caption = ""
                    ' Contains guards against a duplicate entry when the report was already posted
                    ' before viewing.
                    If Not moveList.Contains(rpt) Then moveList.Add(rpt)
                    rpt.WriteFile(practice.ActiveReportFolder, True, False)
                    If CMLibrary.Utilities.MoveFilesIfNecessary(moveList, False) Then
                        rpt.DeleteSelf(False)
                    End If
                End If
            End If

        Finally
            hostForm.Enabled = True
            mSyncTimer.Start()
        End Try

    End Sub

    Private Sub BarButtonItem1_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItem1.ItemClick
        Dim rowhandles() As Integer = gvReports.GetSelectedRows()
        If rowhandles.Length = 0 Then
            XtraMessageBox.Show("No report selected to delete.", "", _
             MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Else
            Dim rpt As ReportDescriptor = DirectCast(gvReports.GetRow(rowhandles(0)), ReportDescriptor)
            If Not rpt Is Nothing Then
                Dim doit As Boolean = False
                ' Posted reports are deleted without asking; an unposted one needs an explicit
                ' Yes.
                If rpt.Posted Then
                    doit = True
                Else
                    If XtraMessageBox.Show("This report has not been viewed since it was downloaded to this machine." & Environment.NewLine & _
                                        "Are you sure you want to delete it?", "", MessageBoxButtons.YesNo, _
                                        MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Yes Then
                        doit = True
                    End If
                End If
                If doit Then
                    Dim rptMoves As New List(Of ReportDescriptor)
                    rptMoves.Add(rpt)
                    ' True is passed here, unlike the False used when viewing; DeleteSelf runs
                    ' only when the call returns True.
                    If CMLibrary.Utilities.MoveFilesIfNecessary(rptMoves, True) Then
                        rpt.DeleteSelf(False)
                    End If
                    ' Resync right away so the deleted row leaves the grid without waiting for the
                    ' timer.
                    SyncLists()
                End If
            End If
        End If
    End Sub

    Private Sub GridAdjustment()
        grReports.BeginUpdate()
        Try
            Dim gv As DevExpress.XtraGrid.Views.Grid.GridView
            For Each gv In grReports.ViewCollection
                ' The per-user ApplicationData layout wins over the CommonApplicationData one;
                ' with neither file present the view keeps its designed layout.
                If System.IO.File.Exists(System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & _
                                "\Consultant Management\" & gv.Name & ".xml") Then
                    gv.RestoreLayoutFromXml(System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & _
                                            "\Consultant Management\" & gv.Name & ".xml", DevExpress.Utils.OptionsLayoutBase.FullLayout)
                ElseIf System.IO.File.Exists(System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & _
                                "\Consultant Management\" & gv.Name & ".xml") Then
                    gv.RestoreLayoutFromXml(System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & _
                                            "\Consultant Management\" & gv.Name & ".xml", DevExpress.Utils.OptionsLayoutBase.FullLayout)
                End If
            Next
        Finally
            grReports.EndUpdate()
        End Try
    End Sub

    Private Sub SaveMyLayout()
        Dim gv As DevExpress.XtraGrid.Views.Grid.GridView
        ' The folder is created first so SaveLayoutToXml can write there; layouts are saved only
        ' per user, and GridAdjustment restores them on the next load.
        Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\Consultant Management")
        For Each gv In grReports.ViewCollection
            gv.SaveLayoutToXml(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & _
                            "\Consultant Management\" & gv.Name & ".xml", Nothing)
        Next
    End Sub

End Class
