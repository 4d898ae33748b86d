''' <summary>
''' A part of an interchange read into an object (a transaction set, a claim, a service line),
''' with the segments it was read from.
''' </summary>
Public Class AnsiBase

    Private ReadOnly mSegments As New AnsiSegments

    Public ReadOnly Property Segments() As AnsiSegments
        Get
            Return mSegments
        End Get
    End Property

End Class
