''' <summary>
''' LogOffMin is an Integer count of minutes. How it combines with AutoLogOff is left to the
''' implementer.
''' </summary>
Public Interface IPracticeOptions
    ''' <summary>
    ''' Id is an Integer, unlike PracticeID on IAliasItem, which is a Guid.
    ''' </summary>
    Property Id As Integer

    ''' <summary>
    ''' Gets or sets a Boolean field when a value indicating whether the
    ''' create billing note option is enabled/disabled.
    ''' </summary>
    Property CreateBillingNotes As Boolean

    ''' <summary>
    ''' Gets or sets a String field when a value for billing note code
    ''' specify the Transaction Type for the Billing Notes that are created.
    ''' </summary>
    Property BillingNoteCode As String

    ''' <summary>
    ''' Gets or sets a Boolean field when a value indicating whether the
    ''' auto log off option is enabled/disabled.
    ''' </summary>
    Property AutoLogOff As Boolean

    ''' <summary>
    ''' Gets or sets a Boolean field when a value indicating whether the
    ''' Automatically Check for Accepted/Rejected Claims on Startup option
    ''' is enabled/disabled.
    ''' </summary>
    Property AutoCheckClaims As Boolean

    ''' <summary>
    ''' Gets or sets the number of minutes of inactive time before forcing the
    ''' user to logoff
    ''' </summary>
    Property LogOffMin As Integer

End Interface
