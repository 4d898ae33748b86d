''' <summary>
''' Minimal host contract exposing only a ScriptResult that IScript receives in Initialize.
''' </summary>
Public Interface IHost

    Property Result() As ScriptResult


End Interface
