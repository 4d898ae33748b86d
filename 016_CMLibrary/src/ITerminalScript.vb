''' <summary>
''' Script contract: initialize with an ITerminal host, then run named scripts with parameters.
''' </summary>
Public Interface ITerminalScript
    Sub Initialize(ByVal Host As ITerminal)
    Sub RunScript(ByVal scriptName As String, ByVal parms As System.Collections.ArrayList)

End Interface
