''' <summary>
''' A posting code (post_text): its code, its type (post_text.short, or the PMS code type the posting
''' gives it) and its text.
''' </summary>
Public Class PostingCodePickListItem

    Private ReadOnly mCode As String
    Private ReadOnly mType As String
    Private ReadOnly mText As String

    Public Sub New(ByVal code As String, ByVal type As String, ByVal text As String)
        mCode = code
        mType = type
        mText = text
    End Sub

    Public ReadOnly Property Code() As String
        Get
            Return mCode
        End Get
    End Property

    Public ReadOnly Property Type() As String
        Get
            Return mType
        End Get
    End Property

    Public ReadOnly Property Text() As String
        Get
            Return mText
        End Get
    End Property

End Class
