' Exposes a Csla name-value list of String keys and Guid values, and checks for a receiver-session
' pair.
Imports Csla

Public Interface IReceiverSessionList
    ReadOnly Property MyList As NameValueListBase(Of String, Guid)
    Function ContainsPair(rcvr As String, sess As Guid) As Boolean

End Interface
