''' <summary>
''' Runs one loosely typed request, taking a quiet flag, and returns a string.
''' </summary>
Public Interface IEVHandler
   Function RunRequest(requestInfo As Object, quiet As Boolean) As String
End Interface
