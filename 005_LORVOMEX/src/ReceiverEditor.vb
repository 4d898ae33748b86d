''' <summary>
''' The receivers panel (IReceiverEditor): the receivers (clearing houses) of the practice's CM
''' database, one row each with its code, name and claim number format; rows can be added and
''' removed. A receiver's code is required and unique (Receiver's rules).
''' </summary>
Public Class ReceiverEditor
    Inherits EditorPart
    Implements PMS.IReceiverEditor

    ''' <summary>
    ''' The claim number formats the posting reads: those of responses (Posting.FormatClaimNumber)
    ''' and those of remittances (R835ClaimNumberFormat); "" is none.
    ''' </summary>
    Private Shared ReadOnly Formats() As String = {"", "Alphanumeric", "Numeric", "Numeric No Prefix 0", "Numeric No Prefix >0",
        R835ClaimNumberFormat.ClaimNumber, R835ClaimNumberFormat.FirstCLPWord, R835ClaimNumberFormat.DigitsAtStart, R835ClaimNumberFormat.DigitsAtEnd}

    Private mReceivers As Receivers

    Public Sub New()
        MyBase.New("Receivers")
        Grid.AutoGenerateColumns = False
        AddRowButtons(True)
        Grid.Columns.Add(TextColumn("Code", "Code"))
        Grid.Columns.Add(TextColumn("Name", "Name"))
        Dim format As New DataGridViewComboBoxColumn With {.Name = "ClaimNumberFormat", .DataPropertyName = "ClaimNumberFormat", .HeaderText = "Claim number format"}
        Grid.Columns.Add(format)
        Try
            mReceivers = Receivers.GetReceivers()
            ' A stored format the lists above lack stays choosable, so its row still shows.
            format.Items.AddRange(Formats.Union(mReceivers.Select(Function(r) r.ClaimNumberFormat)).ToArray)
            Source.DataSource = mReceivers
            Status.Text = mReceivers.Count & " receivers"
        Catch ex As Exception
            Status.Text = "The receivers could not be read: " & ex.Message
        End Try
    End Sub

    Protected Overrides Function HasChanges() As Boolean
        Return mReceivers IsNot Nothing AndAlso mReceivers.IsDirty
    End Function

    Protected Overrides Sub SaveChanges()
        If mReceivers Is Nothing Then Return
        CheckRules(mReceivers)
        mReceivers.Save()
    End Sub

#Region " IReceiverEditor "

    Private ReadOnly Property Changed() As Boolean Implements PMS.IReceiverEditor.IsDirty
        Get
            Return IsDirty
        End Get
    End Property

    Private Sub SaveAll() Implements PMS.IReceiverEditor.Save
        Save()
    End Sub

    Private Function KeepOpen() As Boolean Implements PMS.IReceiverEditor.CancelClose
        Return CancelClose()
    End Function

    Private Sub CloseAll() Implements PMS.IReceiverEditor.CloseMe
        CloseMe()
    End Sub

    Private Sub HideClose() Implements PMS.IReceiverEditor.HideCloseButton
        HideCloseButton()
    End Sub

#End Region

End Class
