''' <summary>
''' Builds one loosely typed schema object from a receiver code, transaction set and session object.
''' </summary>
Public Interface IComSchema
    Function BuildComSchema(receiverCode As String, txSet As Object, mySession As Object) As Object
End Interface
