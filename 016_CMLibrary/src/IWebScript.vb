''' <summary>
''' Script contract: initialize with an IBrowser, then run named scripts with parameters.
''' </summary>
Public Interface IWebScript
    Sub Initialize(ByVal browser As IBrowser)
    Sub RunScript(ByVal scriptName As String, ByVal parms As System.Collections.ArrayList)

End Interface
