Imports Csla.Data

''' <summary>
''' Read-only list of the tree headers of a claim: the vw_OBTreeHeader rows whose OwnerID is the
''' claim's billing number. Their ClaimServiceNumber is what ClaimServices and ClaimServiceDetails
''' read the vw_OBTreeDetails rows by.
''' </summary>
<Serializable()> _
Public Class HistoryHeaders
    Inherits Csla.ReadOnlyListBase(Of HistoryHeaders, HistoryHeader)

#Region " Factory Methods "

    Public Shared Function GetList(ByVal billing As Integer) As HistoryHeaders
        Return Csla.DataPortal.Fetch(Of HistoryHeaders)(New Criteria(billing))
    End Function

    Private Sub New()
    End Sub

#End Region

#Region " Data Access "

    <Serializable()> _
    Private Class Criteria

        Private mOwnerID As Integer
        Public ReadOnly Property OwnerID() As Integer
            Get
                Return mOwnerID
            End Get
        End Property

        Public Sub New(ByVal ownerID As Integer)
            mOwnerID = ownerID
        End Sub

    End Class

    Private Overloads Sub DataPortal_Fetch(ByVal criteria As Criteria)

        RaiseListChangedEvents = False
        IsReadOnly = False

        Using cm As New SqlClient.SqlCommand
            cm.Connection = New SqlClient.SqlConnection(CMLibrary.Declares.db.PracticeConnectionString)
            cm.CommandType = CommandType.Text
            cm.CommandText = "SELECT ClaimServiceNumber, OwnerID FROM vw_OBTreeHeader WHERE OwnerID = @OwnerID ORDER BY ClaimServiceNumber"
            cm.Parameters.AddWithValue("@OwnerID", criteria.OwnerID)
            cm.Connection.Open()
            Using dr As New SafeDataReader(cm.ExecuteReader)
                While dr.Read
                    Add(HistoryHeader.GetHistoryHeader(dr))
                End While
            End Using
            cm.Connection.Close()
        End Using

        IsReadOnly = True
        RaiseListChangedEvents = True

    End Sub

#End Region

End Class

''' <summary>
''' Read-only child of HistoryHeaders: one vw_OBTreeHeader row of a claim.
''' </summary>
<Serializable()> _
Public Class HistoryHeader
    Inherits Csla.ReadOnlyBase(Of HistoryHeader)

#Region " Business Methods "

    Private mClaimServiceNumber As Integer
    Private mOwnerID As Integer

    Public ReadOnly Property ClaimServiceNumber() As Integer
        Get
            Return mClaimServiceNumber
        End Get
    End Property

    Public ReadOnly Property OwnerID() As Integer
        Get
            Return mOwnerID
        End Get
    End Property

    Protected Overrides Function GetIdValue() As Object
        Return mClaimServiceNumber
    End Function

#End Region

#Region " Factory Methods "

    Friend Shared Function GetHistoryHeader(ByVal dr As SafeDataReader) As HistoryHeader
        Return New HistoryHeader(dr)
    End Function

    Private Sub New(ByVal dr As SafeDataReader)
        Fetch(dr)
    End Sub

#End Region

#Region " Data Access "

    Private Sub Fetch(ByVal dr As SafeDataReader)
        mClaimServiceNumber = dr.GetInt32("ClaimServiceNumber")
        mOwnerID = dr.GetInt32("OwnerID")
    End Sub

#End Region

End Class
