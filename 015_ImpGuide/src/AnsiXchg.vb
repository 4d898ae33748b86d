''' <summary>
''' An X12 interchange held as its list of segments: ISA, the functional groups (GS..GE) with their
''' transaction sets (ST..SE), then IEA. Load reads one from text; a runner adds segments with Add,
''' and BuildText writes the text, setting the trailer counts and control numbers first.
''' </summary>
Public Class AnsiXchg

    Private ReadOnly mSegments As New AnsiSegments
    Private mElementSeparator As Char = "*"c
    Private mSubElementSeparator As Char = ":"c
    Private mSegmentTerminator As Char = "~"c
    Private mText As String = ""
    Private mTxSet As TransactionSet
    Private mArchiveID As Guid = Guid.NewGuid

    Public Property ElementSeparator() As Char
        Get
            Return mElementSeparator
        End Get
        Set(ByVal value As Char)
            mElementSeparator = value
        End Set
    End Property

    ''' <summary>The separator inside composite elements; written as ISA16.</summary>
    Public Property SubElementSeparator() As Char
        Get
            Return mSubElementSeparator
        End Get
        Set(ByVal value As Char)
            mSubElementSeparator = value
        End Set
    End Property

    Public Property SegmentTerminator() As Char
        Get
            Return mSegmentTerminator
        End Get
        Set(ByVal value As Char)
            mSegmentTerminator = value
        End Set
    End Property

    ''' <summary>The text last loaded or built.</summary>
    Public ReadOnly Property Text() As String
        Get
            Return mText
        End Get
    End Property

    ''' <summary>The transaction set (receiver, sender, guide) the interchange was built for.</summary>
    Public Property TxSet() As TransactionSet
        Get
            Return mTxSet
        End Get
        Set(ByVal value As TransactionSet)
            mTxSet = value
        End Set
    End Property

    ''' <summary>The name the archived copy is kept under.</summary>
    Public Property ArchiveID() As Guid
        Get
            Return mArchiveID
        End Get
        Set(ByVal value As Guid)
            mArchiveID = value
        End Set
    End Property

    ''' <summary>The interchange control number, ISA13; 0 without an ISA.</summary>
    Public ReadOnly Property InterchangeNumber() As Integer
        Get
            Dim number As Integer = 0
            For Each seg As AnsiSegment In mSegments
                If seg.Name = "ISA" Then
                    Integer.TryParse(seg.Element(13), number)
                    Exit For
                End If
            Next
            Return number
        End Get
    End Property

    ''' <summary>
    ''' The claims the interchange carries, each with the group (GS06) it is sent in: CLM01 of each
    ''' CLM and, in a 270 or 276, the trace number TRN02 of each request (TRN01 1).
    ''' </summary>
    Public ReadOnly Property ClaimList() As List(Of CMLibrary.ClaimGroupItem)
        Get
            Dim result As New List(Of CMLibrary.ClaimGroupItem)
            Dim group As Integer = 0
            Dim setID As String = ""
            For Each seg As AnsiSegment In mSegments
                Dim claimID As String = Nothing
                Select Case seg.Name
                    Case "GS" : Integer.TryParse(seg.Element(6), group)
                    Case "ST" : setID = seg.Element(1)
                    Case "CLM" : claimID = seg.Element(1)
                    Case "TRN" : If seg.Element(1) = "1" AndAlso (setID = "270" OrElse setID = "276") Then claimID = seg.Element(2)
                End Select
                If claimID IsNot Nothing Then result.Add(New CMLibrary.ClaimGroupItem With {.ClaimID = claimID, .GroupNumber = group})
            Next
            Return result
        End Get
    End Property

    ''' <summary>
    ''' A new list of segments: all of them for "", each envelope from its header to its trailer
    ''' for ISA, GS and ST, otherwise the segments with that ID.
    ''' </summary>
    Public ReadOnly Property Segments(ByVal name As String) As AnsiSegments
        Get
            Dim result As New AnsiSegments
            Dim trailer As String = EnvelopeTrailer(name)
            Dim inside As Boolean = False
            For Each seg As AnsiSegment In mSegments
                If String.IsNullOrEmpty(name) Then
                    result.Add(seg)
                ElseIf trailer = "" Then
                    If seg.Name = name Then result.Add(seg)
                Else
                    If seg.Name = name Then inside = True
                    If inside Then result.Add(seg)
                    If seg.Name = trailer Then inside = False
                End If
            Next
            Return result
        End Get
    End Property

    ''' <summary>Appends a segment made of these fields, the segment ID first.</summary>
    Public Function Add(ByVal ParamArray fields() As String) As AnsiSegment
        Dim seg As New AnsiSegment(fields)
        mSegments.Add(seg)
        Return seg
    End Function

    ''' <summary>
    ''' Reads an interchange from text. The element separator is the character after "ISA", the
    ''' sub-element separator is ISA16 and the segment terminator the character after it; line
    ''' breaks after terminators are dropped.
    ''' </summary>
    Public Sub Load(ByVal text As String)
        Dim start As Integer = If(text, "").IndexOf("ISA")
        If start < 0 OrElse text.Length < start + 4 Then Throw New FormatException("The text holds no ISA segment.")
        text = text.Substring(start)
        Dim sep As Char = text(3)
        ' ISA16 follows the 16th separator; the terminator follows ISA16.
        Dim pos As Integer = 3
        For i As Integer = 2 To 16
            pos = text.IndexOf(sep, pos + 1)
            If pos < 0 Then Throw New FormatException("The ISA segment has fewer than 16 elements.")
        Next
        If text.Length < pos + 3 Then Throw New FormatException("The ISA segment is cut short.")
        mElementSeparator = sep
        mSubElementSeparator = text(pos + 1)
        mSegmentTerminator = text(pos + 2)
        mSegments.Clear()
        For Each part As String In text.Split(mSegmentTerminator)
            part = part.Trim(ControlChars.Cr, ControlChars.Lf)
            If part.Length > 0 Then mSegments.Add(New AnsiSegment(part.Split(mElementSeparator)))
        Next
        mText = text
    End Sub

    ''' <summary>
    ''' Writes the interchange as text, one terminator after each segment. SE, GE and IEA first get
    ''' their counts and the control number of their header, and ISA16 the sub-element separator.
    ''' </summary>
    Public Function BuildText() As String
        Dim isa As AnsiSegment = Nothing, gs As AnsiSegment = Nothing, st As AnsiSegment = Nothing
        Dim groups As Integer = 0, sets As Integer = 0, count As Integer = 0
        Dim sb As New System.Text.StringBuilder
        For Each seg As AnsiSegment In mSegments
            count += 1
            Select Case seg.Name
                Case "ISA"
                    isa = seg
                    groups = 0
                    seg.Element(16) = mSubElementSeparator
                Case "GS"
                    gs = seg
                    groups += 1
                    sets = 0
                Case "ST"
                    st = seg
                    sets += 1
                    count = 1
                Case "SE"
                    seg.Element(1) = count.ToString
                    If st IsNot Nothing Then seg.Element(2) = st.Element(2)
                Case "GE"
                    seg.Element(1) = sets.ToString
                    If gs IsNot Nothing Then seg.Element(2) = gs.Element(6)
                Case "IEA"
                    seg.Element(1) = groups.ToString
                    If isa IsNot Nothing Then seg.Element(2) = isa.Element(13)
            End Select
            sb.Append(seg.ToText(mElementSeparator)).Append(mSegmentTerminator)
        Next
        mText = sb.ToString
        Return mText
    End Function

    ''' <summary>
    ''' Checks the envelopes and sets each segment's Error: segments outside their envelope,
    ''' envelopes left open, trailers whose count or control number does not match, IDs that are no
    ''' segment IDs and segments without data. Returns the number of segments marked.
    ''' </summary>
    Public Function MarkErrors() As Integer
        ' The open envelopes, innermost on top; a header is pushed only where it belongs.
        Dim open As New Stack(Of AnsiSegment)
        Dim stCount As Integer = 0, groups As Integer = 0, sets As Integer = 0
        For Each seg As AnsiSegment In mSegments
            seg.Error = ""
            Dim level As Integer = open.Count
            stCount += 1
            Select Case seg.Name
                Case "ISA", "GS", "ST"
                    Dim expected As Integer = Array.IndexOf(New String() {"ISA", "GS", "ST"}, seg.Name)
                    If level <> expected Then
                        seg.Error = seg.Name & " is not where it belongs (" & If(level = 0, "outside an interchange", "inside " & open.Peek.Name) & ")."
                    ElseIf seg.Name = "ISA" AndAlso seg.Elements.Count <> 17 Then
                        seg.Error = "ISA must have 16 elements."
                    End If
                    If level = expected Then
                        open.Push(seg)
                        If seg.Name = "GS" Then groups += 1 : sets = 0
                        If seg.Name = "ST" Then sets += 1 : stCount = 1
                        If seg.Name = "ISA" Then groups = 0
                    End If
                Case "IEA", "GE", "SE"
                    Dim expected As String = EnvelopeHeader(seg.Name)
                    If level = 0 OrElse open.Peek.Name <> expected Then
                        seg.Error = seg.Name & " closes no " & expected & "."
                    Else
                        Dim header As AnsiSegment = open.Pop
                        Dim count As Integer = If(seg.Name = "SE", stCount, If(seg.Name = "GE", sets, groups))
                        Dim controlIndex As Integer = If(seg.Name = "SE", 2, If(seg.Name = "GE", 6, 13))
                        If seg.Element(1) <> count.ToString Then
                            seg.Error = String.Format("{0}01 is {1} but the envelope holds {2}.", seg.Name, seg.Element(1), count)
                        ElseIf seg.Element(2) <> header.Element(controlIndex) Then
                            seg.Error = String.Format("{0}02 does not match {1}{2:00}.", seg.Name, header.Name, controlIndex)
                        End If
                    End If
                Case Else
                    If level < 3 Then
                        seg.Error = "Segment outside a transaction set."
                    ElseIf Not System.Text.RegularExpressions.Regex.IsMatch(seg.Name, "^[A-Z][A-Z0-9]{1,2}$") Then
                        seg.Error = "'" & seg.Name & "' is not a segment ID."
                    ElseIf seg.Elements.Skip(1).All(Function(e) e.Trim = "") Then
                        seg.Error = "Segment has no data."
                    End If
            End Select
        Next
        For Each unclosed As AnsiSegment In open
            If unclosed.Error = "" Then unclosed.Error = "No " & EnvelopeTrailer(unclosed.Name) & " closes this " & unclosed.Name & "."
        Next
        Return mSegments.Where(Function(s) s.Error <> "").Count
    End Function

    ''' <summary>One line per segment, with what MarkErrors found, for a grid.</summary>
    Public Function ViewItems() As AnsiViewItems
        Dim items As New AnsiViewItems
        For i As Integer = 0 To mSegments.Count - 1
            items.Add(New AnsiViewItem(i + 1, mSegments(i).ToText(mElementSeparator), mSegments(i).Error))
        Next
        Return items
    End Function

    Private Shared Function EnvelopeTrailer(ByVal header As String) As String
        Select Case header
            Case "ISA" : Return "IEA"
            Case "GS" : Return "GE"
            Case "ST" : Return "SE"
        End Select
        Return ""
    End Function

    Private Shared Function EnvelopeHeader(ByVal trailer As String) As String
        Select Case trailer
            Case "IEA" : Return "ISA"
            Case "GE" : Return "GS"
            Case "SE" : Return "ST"
        End Select
        Return ""
    End Function

End Class
