''' <summary>
''' Script contract: initialize with an IHost, then run named scripts with parameters.
''' </summary>
Public Interface IScript
    Sub Initialize(ByVal Host As IHost)
    Sub RunScript(ByVal scriptName As String, ByVal parms As System.Collections.ArrayList)

End Interface
