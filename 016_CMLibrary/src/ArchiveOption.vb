''' <summary>
''' Holds per-report archive settings that are stored as text, one "ReportType|Frequency" pair per
''' ArchiveOption. The string constructor parses that form and ToString rebuilds it. Setting the
''' frequency marks an option dirty. ArchiveOptions joins every option's text with a Chr(30)
''' separator. Its IsDirty compares that text with a snapshot taken by MarkOld, so adding, removing
''' or editing items also counts as a change. Call MarkOld after saving to reset both the flags and
''' the snapshot.
''' </summary>
<Serializable()> _
Public Class ArchiveOption

    Private mFrequencyToArchiveReportAfterOpening As String
    Private mReportType As String
    Private mIsDirty As Boolean = False

    Public ReadOnly Property IsDirty() As Boolean
        Get
            Return mIsDirty
        End Get
    End Property

    Public Property FrequencyToArchiveReportAfterOpening() As String
        Get
            Return mFrequencyToArchiveReportAfterOpening
        End Get
        Set(ByVal value As String)
            mFrequencyToArchiveReportAfterOpening = value
            ' The option is flagged dirty on every assignment, even when the new value equals the
            ' old one.
            mIsDirty = True
        End Set
    End Property

    Public ReadOnly Property ReportType() As String
        Get
            Return mReportType
        End Get

    End Property

    Public Sub New()
    End Sub

    Public Sub MarkOld()
        mIsDirty = False
    End Sub

    Public Sub New(ByVal sArchiveOptions As String)
        ' For example, "Practice Billing Payments|30" splits into two parts. The type becomes
        ' "PracticeBillingPayments" and the frequency becomes "30".
        Dim mArry As String() = sArchiveOptions.Split("|"c)


        ' Input with no pipe, or with more than one pipe, throws. An empty string splits into a
        ' single element, so it throws too.
        If mArry.Length <> 2 Then
            Throw New Exception("Archive option stored incorrectly")
        End If

        ' Lowercasing makes the match case-insensitive, so the spaced spelling is normalised to
        ' the form that ToString writes back.
        If mArry(0).ToLower.Equals("practice billing payments") Then
            mReportType = "PracticeBillingPayments"
        Else
            mReportType = mArry(0)
        End If

        mFrequencyToArchiveReportAfterOpening = mArry(1)

    End Sub

    Public Overrides Function ToString() As String
        Return String.Format("{0}|{1}", mReportType, mFrequencyToArchiveReportAfterOpening)
    End Function

End Class

<Serializable()> _
Public Class ArchiveOptions
    Inherits List(Of ArchiveOption)

    Private mIsDirty As Boolean = False
    Private mOriginalText As String = ""

    ''' <summary>
    ''' The text comparison catches list-level changes such as Add or Remove, which never set
    ''' mIsDirty.
    ''' </summary>
    Public Function IsDirty() As Boolean
        If mIsDirty Then Return True
        'Also treat it as dirty if the text has changed
        If ToString() <> mOriginalText Then Return True
        Return False
    End Function

    Public Sub MarkOld()
        mIsDirty = False
        For Each arrch As ArchiveOption In Me
            arrch.MarkOld()
        Next
        ' The snapshot must be taken after the items are reset, so that a later IsDirty call
        ' compares against the saved state.
        mOriginalText = ToString()
    End Sub

    Public Overrides Function ToString() As String
        Dim mText As String = ""
        For Each Arch As ArchiveOption In Me
            ' Each item is followed by Chr(30), including the last one. Two items give "A|1" &
            ' Chr(30) & "B|2" & Chr(30), and an empty list gives "".
            mText = mText & Arch.ToString & Chr(30)
        Next
        Return mText

    End Function

End Class
