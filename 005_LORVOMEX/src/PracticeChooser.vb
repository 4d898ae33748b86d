Imports CMLibrary
Imports CMLibrary.Declares

''' <summary>
''' Settles which practice, receiver and payer an inbound report belongs to. The CM database
''' list's aliases map a type of report ("3" remits, "StatusReceived", "EligibilityVerificationReceived",
''' "" other replies) with the practice's and the receiver's names in the report to a practice,
''' receiver code and insurance code. Choose takes the stored alias when one matches and the
''' choice is not forced; otherwise the user picks them in this dialog, and a choice whose receiver
''' code names a receiver is stored as an alias for the next report. ReceiverCode and InsuranceCode
''' are those of Selected.
''' </summary>
Public Class PracticeChooser
    Inherits Form
    Implements PMS.IPracticeChooser

    Private mType As String = ""
    Private mPracticeAlias As String = ""
    Private mReceiverAlias As String = ""
    Private mResult As DialogResult = DialogResult.None
    Private mMultiPractice As Boolean
    Private mSelected As PMS.IAliasItem = New AliasItem

    Private ReadOnly mDescription As New Label
    Private ReadOnly mPractices As New ComboBox
    Private ReadOnly mReceiverCode As New TextBox
    Private ReadOnly mInsuranceCode As New TextBox

    Public Sub New()
        Size = New Size(520, 300)
        StartPosition = FormStartPosition.CenterScreen
        FormBorderStyle = FormBorderStyle.FixedDialog
        Dim layout As New TableLayoutPanel
        layout.Dock = DockStyle.Fill
        layout.ColumnCount = 2
        mDescription.AutoSize = True
        layout.Controls.Add(mDescription, 0, 0)
        layout.SetColumnSpan(mDescription, 2)
        mPractices.DropDownStyle = ComboBoxStyle.DropDownList
        mPractices.DisplayMember = "Name"
        mPractices.Width = 300
        mReceiverCode.Width = 200
        mInsuranceCode.Width = 200
        layout.Controls.Add(New Label With {.Text = "Practice", .AutoSize = True}, 0, 1)
        layout.Controls.Add(mPractices, 1, 1)
        layout.Controls.Add(New Label With {.Text = "Receiver code", .AutoSize = True}, 0, 2)
        layout.Controls.Add(mReceiverCode, 1, 2)
        layout.Controls.Add(New Label With {.Text = "Insurance code", .AutoSize = True}, 0, 3)
        layout.Controls.Add(mInsuranceCode, 1, 3)
        Dim buttons As New FlowLayoutPanel
        buttons.Dock = DockStyle.Bottom
        buttons.FlowDirection = FlowDirection.RightToLeft
        buttons.AutoSize = True
        Dim ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK}
        Dim cancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel}
        buttons.Controls.Add(cancel)
        buttons.Controls.Add(ok)
        Controls.Add(layout)
        Controls.Add(buttons)
        AcceptButton = ok
        CancelButton = cancel
    End Sub

#Region " IPracticeChooser "

    Public Property Title() As String Implements PMS.IPracticeChooser.Title
        Get
            Return Text
        End Get
        Set(ByVal value As String)
            Text = value
        End Set
    End Property

    Public Property Description() As String Implements PMS.IPracticeChooser.Description
        Get
            Return mDescription.Text
        End Get
        Set(ByVal value As String)
            mDescription.Text = value
        End Set
    End Property

    Public Property Type() As String Implements PMS.IPracticeChooser.Type
        Get
            Return mType
        End Get
        Set(ByVal value As String)
            mType = value
        End Set
    End Property

    Public Property PracticeAlias() As String Implements PMS.IPracticeChooser.PracticeAlias
        Get
            Return mPracticeAlias
        End Get
        Set(ByVal value As String)
            mPracticeAlias = value
        End Set
    End Property

    Public Property ReceiverAlias() As String Implements PMS.IPracticeChooser.ReceiverAlias
        Get
            Return mReceiverAlias
        End Get
        Set(ByVal value As String)
            mReceiverAlias = value
        End Set
    End Property

    Public Property ReceiverCode() As String Implements PMS.IPracticeChooser.ReceiverCode
        Get
            Return mSelected.ReceiverCode
        End Get
        Set(ByVal value As String)
            mSelected.ReceiverCode = value
        End Set
    End Property

    Public Property InsuranceCode() As String Implements PMS.IPracticeChooser.InsuranceCode
        Get
            Return mSelected.InsuranceCode
        End Get
        Set(ByVal value As String)
            mSelected.InsuranceCode = value
        End Set
    End Property

    Public ReadOnly Property Result() As DialogResult Implements PMS.IPracticeChooser.Result
        Get
            Return mResult
        End Get
    End Property

    ''' <summary>True when more than one stored alias fits the report.</summary>
    Public ReadOnly Property MultiPractice() As Boolean Implements PMS.IPracticeChooser.MultiPractice
        Get
            Return mMultiPractice
        End Get
    End Property

    Public Property Selected() As PMS.IAliasItem Implements PMS.IPracticeChooser.Selected
        Get
            Return mSelected
        End Get
        Set(ByVal value As PMS.IAliasItem)
            mSelected = value
        End Set
    End Property

    Public Function Choose(ByVal forceChoose As Boolean) As Boolean Implements PMS.IPracticeChooser.Choose
        Dim aliases As New AliasItems
        aliases.Fetch()
        Dim found As AliasItem = aliases.Match(mType, mPracticeAlias, mReceiverAlias)
        mMultiPractice = aliases.MatchCount(mType, mPracticeAlias, mReceiverAlias) > 1
        If found IsNot Nothing AndAlso Not forceChoose Then
            mSelected = found
            mResult = DialogResult.OK
            Return True
        End If
        Return Ask(aliases, found)
    End Function

#End Region

    ''' <summary>
    ''' Chooses the receiver of a remittance (type "3") from a payer known by its insurance code:
    ''' the stored alias for that code, else the user's choice, stored under that code.
    ''' </summary>
    Public Sub ChooseReceiver(ByVal insuranceCode As String)
        mType = "3"
        mPracticeAlias = ""
        mReceiverAlias = insuranceCode
        Title = "Receiver of the remittance from " & insuranceCode
        Description = "Please choose the receiver of the remittance from payer " & insuranceCode & "."
        Dim aliases As New AliasItems
        aliases.Fetch()
        For Each item As AliasItem In aliases
            If item.AliasType = mType AndAlso item.InsuranceCode = insuranceCode AndAlso item.ReceiverCode <> "" Then
                mSelected = item
                mResult = DialogResult.OK
                Exit Sub
            End If
        Next
        Dim guess As New AliasItem
        guess.InsuranceCode = insuranceCode
        Ask(aliases, guess)
    End Sub

    ''' <summary>Shows the dialog, filled from the guess; on OK stores the choice as an alias when its receiver exists.</summary>
    Private Function Ask(ByVal aliases As AliasItems, ByVal guess As AliasItem) As Boolean
        Dim practices As CMPracticeList = CMPracticeList.GetList("")
        mPractices.DataSource = practices
        Dim practiceID As Guid = If(guess Is Nothing OrElse guess.PracticeID = Guid.Empty, practice.Id, guess.PracticeID)
        For i As Integer = 0 To practices.Count - 1
            If practices(i).Id = practiceID Then mPractices.SelectedIndex = i
        Next
        mReceiverCode.Text = If(guess Is Nothing, "", guess.ReceiverCode)
        mInsuranceCode.Text = If(guess Is Nothing, "", guess.InsuranceCode)
        mResult = ShowDialog()
        If mResult <> DialogResult.OK OrElse mPractices.SelectedItem Is Nothing Then Return False
        Dim chosen As CMPractice = CType(mPractices.SelectedItem, CMPractice)
        Dim item As New AliasItem
        item.PracticeID = chosen.Id
        item.PracticeName = chosen.Name
        item.AliasType = mType
        item.Practicealias = mPracticeAlias
        item.Receiveralias = mReceiverAlias
        item.ReceiverCode = mReceiverCode.Text.Trim
        Dim chosenReceiver As Receiver = Receiver.GetReceiver(item.ReceiverCode)
        item.ReceiverName = chosenReceiver.Name
        item.InsuranceCode = mInsuranceCode.Text.Trim
        If Not chosenReceiver.IsNew Then
            aliases.Add(item)
            aliases.Update()
        End If
        mSelected = item
        Return True
    End Function

End Class
