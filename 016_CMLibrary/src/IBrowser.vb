''' <summary>
''' Contract for the browser host that an IWebScript receives in Initialize and then drives from
''' RunScript. Members fall into groups: open, navigate, load checking and close for the session;
''' writing a value into a named HTML item and clicking a named button for the page; sending a file,
''' receiving one within a timeout in seconds, and reporting whether an upload succeeded. Prompt
''' returns the user's typed answer. The five MsgBox overloads each drop one trailing Windows Forms
''' option and return a DialogResult. Result carries a ScriptResult, and PassGen with SavePassword
''' covers passwords stored by field name.
''' </summary>
Public Interface IBrowser

    Property Result() As ScriptResult

    Function Open() As Boolean
    Function Navigate(ByVal URL As String) As Boolean
    Sub Close()
    Function Loaded() As Boolean
    Function Write(ByVal value As String, ByVal htmlItem As String) As Boolean
    Sub ClickButton(ByVal buttonName As String)
    Function SendFile() As Boolean
    Function ReceiveFile(ByVal timeoutSeconds As Integer) As Boolean
    Sub UploadSucceeded(ByVal trueOrfalse As Boolean)
    Function Prompt(ByVal question As String, ByVal caption As String) As String
    Function MsgBox(ByVal question As String, ByVal caption As String, ByVal buttons As System.Windows.Forms.MessageBoxButtons, ByVal mbIcon As System.Windows.Forms.MessageBoxIcon, ByVal dfltButton As System.Windows.Forms.MessageBoxDefaultButton) As System.Windows.Forms.DialogResult
    Function MsgBox(ByVal question As String, ByVal caption As String, ByVal buttons As System.Windows.Forms.MessageBoxButtons, ByVal mbIcon As System.Windows.Forms.MessageBoxIcon) As System.Windows.Forms.DialogResult
    Function MsgBox(ByVal question As String, ByVal caption As String, ByVal buttons As System.Windows.Forms.MessageBoxButtons) As System.Windows.Forms.DialogResult
    Function MsgBox(ByVal question As String, ByVal caption As String) As System.Windows.Forms.DialogResult
    Function MsgBox(ByVal question As String) As System.Windows.Forms.DialogResult
    ReadOnly Property PassGen() As PasswordGen
    Sub SavePassword(ByVal fieldName As String, ByVal value As String)
End Interface
