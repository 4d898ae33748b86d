Imports CMLibrary

''' <summary>
''' One finding of the claim edits (ClaimEditRunner): where it came from, the message, how severe
''' it is and a reference such as the LCD it rests on. Kept in the claim's ClaimEdits; not saved.
''' </summary>
<Serializable()> _
Public Class ClaimEdit
    Implements IClaimEdit

    Private mSource As String = ""
    Private mMessage As String = ""
    Private mSeverity As Declares.Severity = Declares.Severity.Low
    Private mReference As String = ""

    Public Property Source() As String Implements IClaimEdit.Source
        Get
            Return mSource
        End Get
        Set(ByVal value As String)
            mSource = value
        End Set
    End Property

    Public Property Message() As String Implements IClaimEdit.Message
        Get
            Return mMessage
        End Get
        Set(ByVal value As String)
            mMessage = value
        End Set
    End Property

    Public Property Severity() As Declares.Severity Implements IClaimEdit.Severity
        Get
            Return mSeverity
        End Get
        Set(ByVal value As Declares.Severity)
            mSeverity = value
        End Set
    End Property

    Public Property Reference() As String Implements IClaimEdit.Reference
        Get
            Return mReference
        End Get
        Set(ByVal value As String)
            mReference = value
        End Set
    End Property

End Class
