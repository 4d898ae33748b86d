''' <summary>
''' One composite of an HI (health care information) segment, such as "ABK:J449" or
''' "BH:11:D8:20240105": the code list qualifier, the code, and the date or amount some qualifiers
''' carry.
''' </summary>
Public Class HInfo

    Private ReadOnly mQualifier As String
    Private ReadOnly mCode As String
    Private ReadOnly mDateFormat As String
    Private ReadOnly mDate As String
    Private ReadOnly mAmount As String

    Public Sub New(ByVal composite As String, ByVal subElementSeparator As Char)
        Dim parts As String() = composite.Split(subElementSeparator)
        mQualifier = Part(parts, 0)
        mCode = Part(parts, 1)
        mDateFormat = Part(parts, 2)
        mDate = Part(parts, 3)
        mAmount = Part(parts, 4)
    End Sub

    Public ReadOnly Property Qualifier() As String
        Get
            Return mQualifier
        End Get
    End Property

    Public ReadOnly Property Code() As String
        Get
            Return mCode
        End Get
    End Property

    ''' <summary>D8 for one date, RD8 for a range.</summary>
    Public ReadOnly Property DateFormat() As String
        Get
            Return mDateFormat
        End Get
    End Property

    Public ReadOnly Property [Date]() As String
        Get
            Return mDate
        End Get
    End Property

    Public ReadOnly Property Amount() As String
        Get
            Return mAmount
        End Get
    End Property

    Private Shared Function Part(ByVal parts As String(), ByVal index As Integer) As String
        If index < parts.Length Then Return parts(index)
        Return ""
    End Function

End Class
