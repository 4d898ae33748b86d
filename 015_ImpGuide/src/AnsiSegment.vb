''' <summary>
''' One X12 segment: its fields in order, the segment ID first. Element1 is that ID and Element2
''' the first data element, so for "CLM*A37*100~" Element1 is "CLM" and Element2 is "A37".
''' </summary>
Public Class AnsiSegment

    Private ReadOnly mElements As New List(Of String)
    Private mError As String = ""

    Public Sub New(ByVal ParamArray fields() As String)
        mElements.AddRange(fields)
    End Sub

    ''' <summary>The fields; index 0 is the segment ID, index n the X12 element n (NM103 is 3).</summary>
    Public ReadOnly Property Elements() As List(Of String)
        Get
            Return mElements
        End Get
    End Property

    ''' <summary>The segment ID: ISA, ST, NM1...</summary>
    Public ReadOnly Property Name() As String
        Get
            Return Element(0)
        End Get
    End Property

    Public ReadOnly Property Element1() As String
        Get
            Return Element(0)
        End Get
    End Property

    Public ReadOnly Property Element2() As String
        Get
            Return Element(1)
        End Get
    End Property

    ''' <summary>The field at index, or "" past the end.</summary>
    Public Property Element(ByVal index As Integer) As String
        Get
            If index < mElements.Count Then Return mElements(index)
            Return ""
        End Get
        Set(ByVal value As String)
            While mElements.Count <= index
                mElements.Add("")
            End While
            mElements(index) = value
        End Set
    End Property

    ''' <summary>What MarkErrors found wrong with the segment; "" when nothing.</summary>
    Public Property [Error]() As String
        Get
            Return mError
        End Get
        Set(ByVal value As String)
            mError = value
        End Set
    End Property

    ''' <summary>The fields joined by the separator, without the segment terminator.</summary>
    Public Function ToText(ByVal elementSeparator As Char) As String
        Return String.Join(CStr(elementSeparator), mElements.ToArray)
    End Function

    Public Overrides Function ToString() As String
        Return ToText("*"c)
    End Function

End Class

''' <summary>A list of segments; removing from it leaves the interchange it came from as it is.</summary>
Public Class AnsiSegments
    Inherits List(Of AnsiSegment)
End Class
