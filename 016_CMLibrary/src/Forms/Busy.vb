''' <summary>
''' The busy window behind Declares.sysBusy (missing from the tree; written from its users in 016,
''' 002 and 005): a caption and three lines of progress text over a running bar. Pause hides it
''' while a question is asked and Restart shows it again if it was showing.
''' </summary>
Public Class BusyStatusvb
    Inherits Form

    ''' <summary>Step names the claim runner of 005 shows as the third line.</summary>
    Public NotInheritable Class MessageType
        Public Const UNSTR_01 As String = "UNSTR_01"
        Public Const INS3_SIG As String = "INS3_SIG"
        Public Const DTE_01 As String = "DTE_01"
        Public Const OPR_GPN As String = "OPR_GPN"
        Public Const TNI_STR As String = "TNI_STR"
        Public Const AGE_AGP As String = "AGE_AGP"
        Public Const ASB_YYY As String = "ASB_YYY"
        Public Const ASB_GPN As String = "ASB_GPN"
        Public Const LNE_SQN As String = "LNE_SQN"
        Public Const SOF_CDE As String = "SOF_CDE"
        Public Const ATD_LCP As String = "ATD_LCP"
    End Class

    Private ReadOnly mLines(2) As Label
    Private mPaused As Boolean

    Public Sub New()
        Text = "Please wait"
        FormBorderStyle = FormBorderStyle.FixedDialog
        ControlBox = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterScreen
        ClientSize = New Size(420, 110)
        For i As Integer = 0 To 2
            mLines(i) = New Label With {.Left = 12, .Top = 10 + i * 22, .Width = 396, .AutoEllipsis = True}
            Controls.Add(mLines(i))
        Next
        Controls.Add(New ProgressBar With {.Left = 12, .Top = 80, .Width = 396, .Height = 16, .Style = ProgressBarStyle.Marquee})
    End Sub

    Public Property Caption() As String
        Get
            Return Text
        End Get
        Set(ByVal value As String)
            Text = value
        End Set
    End Property

    Public Property Message1() As String
        Get
            Return mLines(0).Text
        End Get
        Set(ByVal value As String)
            SetLine(0, value)
        End Set
    End Property

    Public Property Message2() As String
        Get
            Return mLines(1).Text
        End Get
        Set(ByVal value As String)
            SetLine(1, value)
        End Set
    End Property

    Public Property Message3() As String
        Get
            Return mLines(2).Text
        End Get
        Set(ByVal value As String)
            SetLine(2, value)
        End Set
    End Property

    Public Sub Pause()
        mPaused = Visible
        If Visible Then Hide()
    End Sub

    Public Sub Restart()
        If mPaused Then Show()
        mPaused = False
    End Sub

    Private Sub SetLine(ByVal i As Integer, ByVal value As String)
        mLines(i).Text = value
        If Visible Then mLines(i).Refresh()
    End Sub

End Class

''' <summary>
''' Shows that the program is busy for as long as it lives: the wait cursor, and the message after
''' the title of the active window (019 wraps the opening of each panel in one).
''' </summary>
Public Class StatusBusy
    Implements IDisposable

    Private ReadOnly mForm As Form
    Private ReadOnly mTitle As String

    Public Sub New(ByVal message As String)
        mForm = Form.ActiveForm
        If mForm IsNot Nothing Then
            mTitle = mForm.Text
            mForm.Text = mTitle & " - " & message
        End If
        Cursor.Current = Cursors.WaitCursor
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If mForm IsNot Nothing AndAlso Not mForm.IsDisposed Then mForm.Text = mTitle
        Cursor.Current = Cursors.Default
    End Sub
End Class

''' <summary>
''' A small window with a progress bar that moves one step each Tick, shown while it lives (005
''' wraps long list saves in one).
''' </summary>
Public Class ProgressWorking
    Implements IDisposable

    Private ReadOnly mForm As Form
    Private ReadOnly mBar As ProgressBar

    Public Sub New()
        mForm = New Form With {.Text = "Working...", .FormBorderStyle = FormBorderStyle.FixedDialog, .ControlBox = False, _
            .ShowInTaskbar = False, .StartPosition = FormStartPosition.CenterScreen, .ClientSize = New Size(320, 40)}
        mBar = New ProgressBar With {.Left = 10, .Top = 10, .Width = 300, .Height = 20, .Maximum = 100}
        mForm.Controls.Add(mBar)
        mForm.Show()
        Cursor.Current = Cursors.WaitCursor
    End Sub

    ''' <summary>One more step; after the last step the bar starts again.</summary>
    Public Sub Tick()
        mBar.Value = If(mBar.Value >= mBar.Maximum, 0, mBar.Value + 1)
        mBar.Refresh()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        mForm.Close()
        mForm.Dispose()
        Cursor.Current = Cursors.Default
    End Sub
End Class
