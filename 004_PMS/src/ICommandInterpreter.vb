' Read-only practice name, user name and password, and practice and shared connection strings in
' both plain and raw forms. Args is the only settable member: a read-only collection of strings.
Imports System.Collections.ObjectModel

Public Interface ICommandInterpreter
   ReadOnly Property PracticeName() As String
   ReadOnly Property PracticeConnectionString() As String
   ReadOnly Property PracticeConnectionStringRaw() As String
   ReadOnly Property SharedConnectionStringRaw() As String
   ReadOnly Property SharedConnectionString() As String
   Property Args() As ReadOnlyCollection(Of String)
   ReadOnly Property UserName() As String
   ReadOnly Property Password() As String
End Interface
