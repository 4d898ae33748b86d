''' <summary>
''' Contract for the terminal host that an ITerminalScript receives in Initialize and then drives
''' from RunScript. Connect, Disconnect and IsConnected manage the session. The waits pause for a
''' number of seconds, for a given string, for any character, or for any entry in the WaitItems
''' list. WaitforItems returns an Integer and the other waits with a timeout return a Boolean.
''' Output can be written raw, written with a line ending, shown as a display line or sent as a file
''' string. Lines and the screen can be searched with or without case. File transfer, the terminal
''' and process views, indexed process start and finish, user prompts, MsgBox overloads, UserCancel
''' and passwords follow.
''' </summary>
Public Interface ITerminal

    Property Result() As ScriptResult
    Function Connect() As Boolean
    Sub Disconnect()
    ReadOnly Property IsConnected() As Boolean
    Sub Wait(ByVal seconds As Integer)
    Function WaitForString(ByVal waitString As String, ByVal timeOutSeconds As Integer) As Boolean
    Sub Write(ByVal sendString As String)
    Sub WriteLine(ByVal sendString As String)
    Sub DisplayLine(ByVal sendString As String)
    Function WaitForAnyChar(ByVal timeOut As Integer) As Boolean
    Property WaitItems() As System.Collections.Generic.List(Of String)
    Function WaitforItems(ByVal timeOutSeconds As Integer) As Integer
    Sub SendFileString(ByVal sendString As String)
    ReadOnly Property UserCancel() As Boolean
    Function LastLineContains(ByVal searchString As String, ByVal ignoreCase As Boolean) As Boolean
    Function ScreenContains(ByVal searchString As String, ByVal ignoreCase As Boolean) As Boolean
    Function SendFile() As Boolean
    Function ReceiveFile(ByVal timeoutSeconds As Integer) As Boolean
    Sub UploadSucceeded(ByVal trueOrfalse As Boolean)
    Sub ShowTerminal()
    Sub ShowProcess()
    Function Prompt(ByVal question As String, ByVal caption As String) As String
    Function MsgBox(ByVal question As String, ByVal caption As String, ByVal buttons As System.Windows.Forms.MessageBoxButtons, ByVal mbIcon As System.Windows.Forms.MessageBoxIcon, ByVal dfltButton As System.Windows.Forms.MessageBoxDefaultButton) As System.Windows.Forms.DialogResult
    Function MsgBox(ByVal question As String, ByVal caption As String, ByVal buttons As System.Windows.Forms.MessageBoxButtons, ByVal mbIcon As System.Windows.Forms.MessageBoxIcon) As System.Windows.Forms.DialogResult
    Function MsgBox(ByVal question As String, ByVal caption As String, ByVal buttons As System.Windows.Forms.MessageBoxButtons) As System.Windows.Forms.DialogResult
    Function MsgBox(ByVal question As String, ByVal caption As String) As System.Windows.Forms.DialogResult
    Function MsgBox(ByVal question As String) As System.Windows.Forms.DialogResult
    Sub StartProcess(ByVal index As Integer)
    Sub FinishProcess(ByVal index As Integer, ByVal success As Boolean)
    ReadOnly Property PassGen() As PasswordGen
    Sub SavePassword(ByVal fieldName As String, ByVal value As String)
End Interface
