' Login result exposing an authenticated flag and role names as a List(Of String).
Imports System.Collections.Generic

Public Interface ILogin
    ReadOnly Property Roles() As List(Of String)
    ReadOnly Property IsAuthenticated() As Boolean
End Interface
