''' <summary>
''' Read-write record tying a practice, identified by a Guid, to string alias, receiver, and
''' insurance code and name fields.
''' </summary>
Public Interface IAliasItem


    Property PracticeID() As Guid
    Property PracticeName() As String
    Property AliasType() As String
    Property Practicealias() As String
    Property Receiveralias() As String
    Property ReceiverCode() As String
    Property ReceiverName() As String
    Property InsuranceCode() As String
    Property InsuranceName() As String

End Interface
