''' <summary>
''' One segment of a received X12 file: its ID (SegmentType) and its elements in order. ChildList(0)
''' holds element 01, so Element(n) is the X12 element n; Element1 and Element2 are elements 01 and
''' 02 (for "CAS*CO*45*12.50~" Element1 is "CO" and Element(3) is "12.50").
''' </summary>
Public Class AnsiIBSegment

    Private mSegmentType As String = ""
    Private ReadOnly mChildList As New List(Of AnsiIBElement)

    Public Sub New()
    End Sub

    Public Sub New(ByVal fields As IList(Of String))
        mSegmentType = fields(0)
        For i As Integer = 1 To fields.Count - 1
            Dim element As New AnsiIBElement
            element.Value = fields(i)
            mChildList.Add(element)
        Next
    End Sub

    Public Property SegmentType() As String
        Get
            Return mSegmentType
        End Get
        Set(ByVal value As String)
            mSegmentType = value
        End Set
    End Property

    Public ReadOnly Property ChildList() As List(Of AnsiIBElement)
        Get
            Return mChildList
        End Get
    End Property

    ''' <summary>Element n of the segment, or "" past its end.</summary>
    Public ReadOnly Property Element(ByVal index As Integer) As String
        Get
            If index < 1 OrElse index > mChildList.Count Then Return ""
            Return mChildList(index - 1).Value
        End Get
    End Property

    Public ReadOnly Property Element1() As String
        Get
            Return Element(1)
        End Get
    End Property

    Public ReadOnly Property Element2() As String
        Get
            Return Element(2)
        End Get
    End Property

    ''' <summary>The segment as X12 text, without its terminator.</summary>
    Public Overrides Function ToString() As String
        Dim text As New System.Text.StringBuilder(mSegmentType)
        For Each element As AnsiIBElement In mChildList
            text.Append("*"c).Append(element.Value)
        Next
        Return text.ToString
    End Function

End Class

''' <summary>One element of a received segment.</summary>
Public Class AnsiIBElement

    Private mValue As String = ""

    Public Property Value() As String
        Get
            Return mValue
        End Get
        Set(ByVal value As String)
            mValue = value
        End Set
    End Property

End Class
