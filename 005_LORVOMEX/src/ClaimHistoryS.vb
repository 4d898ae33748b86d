Imports Csla.Data
Imports Advantage.Data.Provider

''' <summary>
''' Read-only list of a claim's history in the CM database: the History rows whose Billing is the
''' claim's billing number (the rows ClaimEditRunner writes after each edit run), oldest first.
''' </summary>
<Serializable()> _
Public Class ClaimHistoryS
    Inherits Csla.ReadOnlyListBase(Of ClaimHistoryS, ClaimHistory)

#Region " Factory Methods "

    Public Shared Function GetList(ByVal billing As Integer) As ClaimHistoryS
        Return Csla.DataPortal.Fetch(Of ClaimHistoryS)(New Criteria(billing))
    End Function

    Private Sub New()
    End Sub

#End Region

#Region " Data Access "

    <Serializable()> _
    Private Class Criteria

        Private mBilling As Integer
        Public ReadOnly Property Billing() As Integer
            Get
                Return mBilling
            End Get
        End Property

        Public Sub New(ByVal billing As Integer)
            mBilling = billing
        End Sub

    End Class

    Private Overloads Sub DataPortal_Fetch(ByVal criteria As Criteria)

        RaiseListChangedEvents = False
        IsReadOnly = False

        Using cm As AdsCommand = CMLibrary.Declares.db.CMConnection.CreateCommand
            cm.CommandType = CommandType.Text
            cm.CommandText = "SELECT HistoryDate, Activity, Notes FROM History WHERE Billing = @Billing ORDER BY HistoryDate"
            cm.Parameters.Add("@Billing", criteria.Billing)
            Using dr As New SafeDataReader(cm.ExecuteReader)
                While dr.Read
                    Add(ClaimHistory.GetClaimHistory(dr))
                End While
            End Using
        End Using

        IsReadOnly = True
        RaiseListChangedEvents = True

    End Sub

#End Region

End Class

''' <summary>
''' Read-only child of ClaimHistoryS: one History row of a claim. Activity holds the
''' HistoryActivityType number as text and Notes the edits found (ClaimEdits.ToString).
''' </summary>
<Serializable()> _
Public Class ClaimHistory
    Inherits Csla.ReadOnlyBase(Of ClaimHistory)

#Region " Business Methods "

    Private mHistoryDate As Date
    Private mActivity As String = ""
    Private mNotes As String = ""

    Public ReadOnly Property HistoryDate() As Date
        Get
            Return mHistoryDate
        End Get
    End Property

    Public ReadOnly Property Activity() As String
        Get
            Return mActivity
        End Get
    End Property

    Public ReadOnly Property Notes() As String
        Get
            Return mNotes
        End Get
    End Property

    Protected Overrides Function GetIdValue() As Object
        Return mHistoryDate
    End Function

#End Region

#Region " Factory Methods "

    Friend Shared Function GetClaimHistory(ByVal dr As SafeDataReader) As ClaimHistory
        Return New ClaimHistory(dr)
    End Function

    Private Sub New(ByVal dr As SafeDataReader)
        Fetch(dr)
    End Sub

#End Region

#Region " Data Access "

    Private Sub Fetch(ByVal dr As SafeDataReader)
        mHistoryDate = dr.GetDateTime("HistoryDate")
        mActivity = dr.GetString("Activity")
        mNotes = dr.GetString("Notes")
    End Sub

#End Region

End Class
