''' <summary>
''' A communication session (missing from the tree; written from its users in 005 ComSchema,
''' Utilities and VarConnection): how the program reaches a receiver, by its name, the receiver's
''' code, the address it connects to and the user name it logs in with. A PMS back end keeps its
''' sessions and pairs them with receivers by ID (IReceiverSessionList).
''' </summary>
<Serializable()> Public Class Session
    Public Property ID As Guid = Guid.NewGuid
    Public Property Name As String = ""
    Public Property Receiver As String = ""
    ''' <summary>A host name, URL or telephone number.</summary>
    Public Property Address As String = ""
    Public Property UserName As String = ""

    ''' <summary>
    ''' Adds the session to a schema as an object table "Session" in its first band (a new band
    ''' "SS" when it has none), with one field per text property, so that runners and scripts find
    ''' its values by alias (Scripting.GetParmValue). Nothing adds nothing.
    ''' </summary>
    Public Shared Sub AddToSchema(ByVal schema As Schema, ByVal session As Session)
        If session IsNot Nothing Then schema.AddObjectTable("Session", "SS", session)
    End Sub
End Class
