''' <summary>
''' A received report read from its text: the base of the exchanges the posting takes (835, 277,
''' 271, machine responses). Setting Value reads the text with the kind's Read; the X12 kinds keep
''' its segments, and take the payer (the sender, ISA06) and the submitter (the receiver, ISA08)
''' from the interchange until their own loops name them.
''' </summary>
Public Class AnsiInboundXchg

    Private mArchiveID As Guid = Guid.NewGuid
    Private ReadOnly mFileInfo As New List(Of CMLibrary.ReportDescriptor)
    Private ReadOnly mSegments As New List(Of AnsiIBSegment)
    Private mRawText As String = ""
    Private mSubElementSep As String = ":"
    Private mMultiPractice As Boolean
    Private mPayerID As String = ""
    Private mPayerName As String = ""
    Private mSubmitterID As String = ""
    Private mSubmitterName As String = ""

    ''' <summary>The name the report is kept under in the archive.</summary>
    Public Property ArchiveID() As Guid
        Get
            Return mArchiveID
        End Get
        Set(ByVal value As Guid)
            mArchiveID = value
        End Set
    End Property

    ''' <summary>The report files the exchange was read from.</summary>
    Public ReadOnly Property FileInfo() As List(Of CMLibrary.ReportDescriptor)
        Get
            Return mFileInfo
        End Get
    End Property

    ''' <summary>The text of the report; setting it reads the report.</summary>
    Public Property Value() As String
        Get
            Return mRawText
        End Get
        Set(ByVal value As String)
            mRawText = If(value, "")
            mSegments.Clear()
            Read(mRawText)
        End Set
    End Property

    Public ReadOnly Property RawText() As String
        Get
            Return mRawText
        End Get
    End Property

    ''' <summary>The segments of an X12 report, in order.</summary>
    Public ReadOnly Property Segments() As List(Of AnsiIBSegment)
        Get
            Return mSegments
        End Get
    End Property

    ''' <summary>The separator inside composite elements (ISA16).</summary>
    Public Property SubElementSep() As String
        Get
            Return mSubElementSep
        End Get
        Set(ByVal value As String)
            mSubElementSep = value
        End Set
    End Property

    ''' <summary>Set when the report was chosen to hold several practices.</summary>
    Public Property MultiPractice() As Boolean
        Get
            Return mMultiPractice
        End Get
        Set(ByVal value As Boolean)
            mMultiPractice = value
        End Set
    End Property

    Public Property PayerID() As String
        Get
            Return mPayerID
        End Get
        Set(ByVal value As String)
            mPayerID = value
        End Set
    End Property

    Public Property PayerName() As String
        Get
            Return mPayerName
        End Get
        Set(ByVal value As String)
            mPayerName = value
        End Set
    End Property

    Public Property SubmitterID() As String
        Get
            Return mSubmitterID
        End Get
        Set(ByVal value As String)
            mSubmitterID = value
        End Set
    End Property

    Public Property SubmitterName() As String
        Get
            Return mSubmitterName
        End Get
        Set(ByVal value As String)
            mSubmitterName = value
        End Set
    End Property

    ''' <summary>
    ''' Reads the text as an X12 interchange into Segments; text without an ISA segment leaves them
    ''' empty. The kinds read their own loops after this.
    ''' </summary>
    Protected Overridable Sub Read(ByVal text As String)
        If text.IndexOf("ISA") < 0 Then Return
        Dim xchg As New ImpGuide.AnsiXchg
        Try
            xchg.Load(text)
        Catch ex As FormatException
            Return
        End Try
        mSubElementSep = xchg.SubElementSeparator.ToString
        For Each seg As ImpGuide.AnsiSegment In xchg.Segments("")
            mSegments.Add(New AnsiIBSegment(seg.Elements))
        Next
        For Each seg As AnsiIBSegment In mSegments
            If seg.SegmentType = "ISA" Then
                mPayerID = seg.Element(6).Trim
                mSubmitterID = seg.Element(8).Trim
                Exit For
            End If
        Next
    End Sub

    ''' <summary>A component of a composite element: part 1 is the first.</summary>
    Protected Function Component(ByVal composite As String, ByVal part As Integer) As String
        Dim parts() As String = composite.Split(CChar(mSubElementSep))
        If part > parts.Length Then Return ""
        Return parts(part - 1)
    End Function

    ''' <summary>The transaction set ID (ST01) of the first transaction set; "" without one.</summary>
    Friend ReadOnly Property TransactionSetID() As String
        Get
            For Each seg As AnsiIBSegment In mSegments
                If seg.SegmentType = "ST" Then Return seg.Element1
            Next
            Return ""
        End Get
    End Property

End Class
