Imports CMLibrary

''' <summary>
''' What a transaction set is sent under: the receiver it goes to, the envelope IDs (ISA05-08, GS02
''' and GS03), the usage indicator (ISA15: P production, T test) and the guide it follows. A value
''' may hold {name} placeholders, filled like the guide's templates.
''' </summary>
<Serializable()> Public Class TransactionSet

    Private mReceiver As String = ""
    Private mSenderQualifier As String = "ZZ"
    Private mSenderID As String = ""
    Private mReceiverQualifier As String = "ZZ"
    Private mReceiverID As String = ""
    Private mApplicationSender As String = ""
    Private mApplicationReceiver As String = ""
    Private mUsage As String = "P"
    Private mGuide As IGuide

    ''' <summary>The receiver code.</summary>
    Public Property Receiver() As String
        Get
            Return mReceiver
        End Get
        Set(ByVal value As String)
            mReceiver = value
        End Set
    End Property

    Public Property SenderQualifier() As String
        Get
            Return mSenderQualifier
        End Get
        Set(ByVal value As String)
            mSenderQualifier = value
        End Set
    End Property

    Public Property SenderID() As String
        Get
            Return mSenderID
        End Get
        Set(ByVal value As String)
            mSenderID = value
        End Set
    End Property

    Public Property ReceiverQualifier() As String
        Get
            Return mReceiverQualifier
        End Get
        Set(ByVal value As String)
            mReceiverQualifier = value
        End Set
    End Property

    Public Property ReceiverID() As String
        Get
            Return mReceiverID
        End Get
        Set(ByVal value As String)
            mReceiverID = value
        End Set
    End Property

    Public Property ApplicationSender() As String
        Get
            Return mApplicationSender
        End Get
        Set(ByVal value As String)
            mApplicationSender = value
        End Set
    End Property

    Public Property ApplicationReceiver() As String
        Get
            Return mApplicationReceiver
        End Get
        Set(ByVal value As String)
            mApplicationReceiver = value
        End Set
    End Property

    Public Property Usage() As String
        Get
            Return mUsage
        End Get
        Set(ByVal value As String)
            mUsage = value
        End Set
    End Property

    Public Property Guide() As IGuide
        Get
            Return mGuide
        End Get
        Set(ByVal value As IGuide)
            mGuide = value
        End Set
    End Property

    ''' <summary>
    ''' A transaction set for a receiver that has none: the receiver code as receiver ID, and the
    ''' standard 270 guide.
    ''' </summary>
    Public Shared Function TempTransactionSet(ByVal receiverCode As String) As TransactionSet
        Dim txSet As New TransactionSet
        txSet.Receiver = receiverCode
        txSet.ReceiverID = receiverCode
        txSet.ApplicationReceiver = receiverCode
        txSet.Guide = IGuide.Eligibility270
        Return txSet
    End Function

    ''' <summary>
    ''' Adds the transaction set to a schema as an object table "TransactionSet" in its first band
    ''' (a new band "TX" when it has none), with one field per text property, so that runners find
    ''' it and its values by alias.
    ''' </summary>
    Public Shared Sub AddToSchema(ByVal schema As Schema, ByVal txSet As TransactionSet)
        schema.AddObjectTable("TransactionSet", "TX", txSet)
    End Sub

End Class
