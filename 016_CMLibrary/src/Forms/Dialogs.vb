''' <summary>
''' The plain dialogs the code asks questions with (missing from the tree; each written from what
''' its callers read): a question, buttons for the answers, and the answer in Result.
''' </summary>
Public Class ChoiceDialog
    Inherits Form

    Private mResult As String = ""
    Private mNextTop As Integer

    Protected Sub New(ByVal title As String, ByVal question As String)
        Text = title
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterScreen
        ClientSize = New Size(420, 80)
        Controls.Add(New Label With {.Left = 12, .Top = 12, .Width = 396, .Height = 40, .Text = question})
        mNextTop = 56
    End Sub

    ''' <summary>The answer chosen; the cancel answer when the window is closed.</summary>
    Public ReadOnly Property Result() As String
        Get
            Return mResult
        End Get
    End Property

    Protected Sub AddChoice(ByVal caption As String, ByVal answer As String, ByVal isCancel As Boolean)
        Dim b As New Button With {.Left = 12, .Top = mNextTop, .Width = 396, .Height = 26, .Text = caption}
        AddHandler b.Click, Sub()
                                mResult = answer
                                DialogResult = If(isCancel, DialogResult.Cancel, DialogResult.OK)
                            End Sub
        Controls.Add(b)
        If isCancel Then
            CancelButton = b
            mResult = answer
        End If
        mNextTop += 32
        ClientSize = New Size(420, mNextTop + 8)
    End Sub
End Class

''' <summary>How to find a practice's CM data that is not where it was looked for (Utilities.PracticeLocation LocateCM).</summary>
Public Class PracticeDialog
    Inherits ChoiceDialog

    Public Sub New()
        MyBase.New("Client Management Location", "The CM data of this practice was not found. How do you want to locate it?")
        AddChoice("Locate the CM4 database file (cm4.mdb)...", _useDialogResult, False)
        AddChoice("Choose the folder that holds it...", _useFolderResult, False)
        AddChoice("Cancel", _cancelResult, True)
    End Sub
End Class

''' <summary>Where to take the CM database list from (Utilities.CMDBListLocation LocateCMDBList).</summary>
Public Class DBListDialog
    Inherits ChoiceDialog

    ''' <summary>offerUpgradeCopy adds the choice to copy the data of the version being upgraded.</summary>
    Public Sub New(ByVal offerUpgradeCopy As Boolean)
        MyBase.New("Client Manager Database", "The Client Manager database list was not found. What do you want to do?")
        AddChoice("Restore it from the previous data folder", "Restore", False)
        AddChoice("Locate the database file...", "Locate", False)
        AddChoice("Create a new database", "Create New", False)
        If offerUpgradeCopy Then AddChoice("Copy the data of the version being upgraded", "UpgradeCopy", False)
        AddChoice("Cancel", "Cancel", True)
    End Sub
End Class

''' <summary>
''' A database error shown to the user, who may try again (Retry) or give up (Cancel); 005 shows
''' one when a write fails.
''' </summary>
Public Class dbErrDialog
    Inherits Form

    Private ReadOnly mDescription As New Label With {.Left = 12, .Top = 12, .Width = 456, .Height = 36}
    Private ReadOnly mProcess As New Label With {.Left = 12, .Top = 52, .Width = 456, .Height = 36}
    Private ReadOnly mDetails As New TextBox With {.Left = 12, .Top = 92, .Width = 456, .Height = 120, .Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Both}
    Private mResult As DialogResult = DialogResult.Cancel

    Public Sub New()
        Text = "Database Error"
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterScreen
        ClientSize = New Size(480, 260)
        Controls.AddRange(New Control() {mDescription, mProcess, mDetails})
        Dim retry As New Button With {.Left = 300, .Top = 224, .Width = 80, .Text = "Retry", .DialogResult = DialogResult.Retry}
        Dim cancel As New Button With {.Left = 388, .Top = 224, .Width = 80, .Text = "Cancel", .DialogResult = DialogResult.Cancel}
        Controls.AddRange(New Control() {retry, cancel})
        AcceptButton = retry
        CancelButton = cancel
    End Sub

    Public Property Description() As String
        Get
            Return mDescription.Text
        End Get
        Set(ByVal value As String)
            mDescription.Text = value
        End Set
    End Property

    Public Property Process() As String
        Get
            Return mProcess.Text
        End Get
        Set(ByVal value As String)
            mProcess.Text = value
        End Set
    End Property

    Public Property Details() As String
        Get
            Return mDetails.Text
        End Get
        Set(ByVal value As String)
            mDetails.Text = value
        End Set
    End Property

    Public ReadOnly Property Result() As DialogResult
        Get
            Return mResult
        End Get
    End Property

    Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
        mResult = DialogResult
        MyBase.OnFormClosed(e)
    End Sub
End Class

''' <summary>
''' Registration of the program (License.vb GetLicense): the user enters the serial number and the
''' registrant; Register sends them to the registration service through License, Continue goes on
''' until the trial ends (Expiration), Cancel quits. Result is OK for Register and Continue.
''' </summary>
Public Class RegDialog
    Inherits Form

    Private mRegistration As RCMLicense.Registration
    Private mResult As DialogResult = DialogResult.Cancel
    Private ReadOnly mExpires As New Label With {.Left = 12, .Top = 12, .Width = 396}
    Private ReadOnly mFields As New Dictionary(Of String, TextBox)

    Public Sub New()
        Text = "Registration"
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterScreen
        Controls.Add(mExpires)
        Dim top As Integer = 40
        For Each name As String In New String() {"Serial number", "Company", "First name", "Last name", "Email"}
            Controls.Add(New Label With {.Left = 12, .Top = top + 3, .Width = 100, .Text = name})
            Dim tb As New TextBox With {.Left = 116, .Top = top, .Width = 292}
            Controls.Add(tb)
            mFields(name) = tb
            top += 28
        Next
        Dim register As New Button With {.Left = 116, .Top = top + 8, .Width = 92, .Text = "Register"}
        Dim continueTrial As New Button With {.Left = 216, .Top = top + 8, .Width = 92, .Text = "Continue"}
        Dim cancel As New Button With {.Left = 316, .Top = top + 8, .Width = 92, .Text = "Cancel", .DialogResult = DialogResult.Cancel}
        AddHandler register.Click, AddressOf Register_Click
        AddHandler continueTrial.Click, Sub()
                                            mResult = DialogResult.OK
                                            DialogResult = DialogResult.OK
                                        End Sub
        Controls.AddRange(New Control() {register, continueTrial, cancel})
        CancelButton = cancel
        ClientSize = New Size(420, top + 44)
    End Sub

    Public Property Registration() As RCMLicense.Registration
        Get
            Return mRegistration
        End Get
        Set(ByVal value As RCMLicense.Registration)
            mRegistration = value
        End Set
    End Property

    ''' <summary>The last day the program may be used without registering.</summary>
    Public Property Expiration() As Date
        Get
            Return CDate(mExpires.Tag)
        End Get
        Set(ByVal value As Date)
            mExpires.Tag = value
            mExpires.Text = "The trial ends on " & value.ToLongDateString & "."
        End Set
    End Property

    Public ReadOnly Property Result() As DialogResult
        Get
            Return mResult
        End Get
    End Property

    Private Sub Register_Click(ByVal sender As Object, ByVal e As EventArgs)
        mRegistration.SerialNumber = mFields("Serial number").Text.Trim
        mRegistration.Company = mFields("Company").Text.Trim
        mRegistration.ContactFirst = mFields("First name").Text.Trim
        mRegistration.ContactLast = mFields("Last name").Text.Trim
        mRegistration.Email = mFields("Email").Text.Trim
        If mylicense.ForceCheckRegistration() Then
            mRegistration = mylicense.Registration
        Else
            DevExpress.XtraEditors.XtraMessageBox.Show("The registration service did not accept the registration.", Text)
        End If
        mResult = DialogResult.OK
        DialogResult = DialogResult.OK
    End Sub
End Class
