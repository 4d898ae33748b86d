Public Interface IPracticeChooser
    Property Title As String
    Property Description As String
    Property Type As String
    ''' <summary>
    ''' This is used when the chooser is used to retrieve a practice and aliases
    ''' </summary>
    ''' <remarks></remarks>
    Property PracticeAlias As String
    ''' <summary>
    ''' This is used when the chooser is used to to create a mapping from a 
    ''' receiver to a practice.
    ''' </summary>
    ''' <remarks></remarks>
    Property ReceiverAlias As String
    Property ReceiverCode As String
    Property InsuranceCode As String
    ReadOnly Property Result As System.Windows.Forms.DialogResult
    ''' <summary>
    ''' Choose returns a Boolean, while the read-only Result property exposes a DialogResult that
    ''' only the implementer can set.
    ''' </summary>
    Function Choose(forceChoose As Boolean) As Boolean
    ReadOnly Property MultiPractice As Boolean
    ''' <summary>
    ''' Selected is an IAliasItem, carrying practice, receiver and insurance fields together.
    ''' </summary>
    Property Selected As IAliasItem
End Interface
