Imports CMLibrary

''' <summary>
''' Holds ClaimServiceDetail items in a plain collection and fills it from vw_OBTreeDetails rows
''' whose ClaimServiceNumber equals the one found in vw_OBTreeHeader for a given owner ID. Both
''' GetList and the claim-number constructor call DataPortal_Fetch directly, with a Criteria
''' wrapping that number, and rows arrive ordered by ClaimServiceNumber, then DetailNumber. Fetching
''' only appends, so a second GetList call adds to existing items unless ClearItems runs first.
''' </summary>
<Serializable()> _
Public Class ClaimServiceDetails
    Inherits CollectionBase

#Region " Business Methods "

    ''' <summary>
    ''' Base query; DataPortal_Fetch puts the WHERE clause between this text and mSQLOrderBy.
    ''' </summary>
    Private mSQLString As String = "SELECT * FROM vw_OBTreeDetails "
    Private mSQLOrderBy As String = " ORDER BY ClaimServiceNumber ASC, DetailNumber ASC "

    Public Sub Add(ByVal item As ClaimServiceDetail)
        List.Add(item)
    End Sub

    Default Public Property Item(ByVal index As Integer) As ClaimServiceDetail
        Get
            Return CType(List(index), ClaimServiceDetail)
        End Get
        Set(ByVal value As ClaimServiceDetail)
            List(index) = value
        End Set
    End Property

    Public Sub ClearItems()
        List.Clear()
    End Sub

    ''' <summary>
    ''' Appends to the items already held rather than replacing them.
    ''' </summary>
    Public Sub GetList(ByVal ClaimNumber As Integer)
        DataPortal_Fetch(New Criteria(ClaimNumber))
    End Sub

#End Region

#Region " Data Access "

    ' Note that criteria objects are defined as 
    ' nested classes
    <Serializable()> _
        Private Class Criteria

        Private mClaimNumber As Integer
        Public ReadOnly Property ClaimNumber() As Integer
            Get
                Return mClaimNumber
            End Get
        End Property

        Public Sub New(ByVal ClaimNumber As Integer)
            mClaimNumber = ClaimNumber
        End Sub

    End Class

#Region " Factory Methods "

    Public Sub New()
    End Sub

    Public Sub New(ByVal ClaimNumber As Integer)
        DataPortal_Fetch(New Criteria(ClaimNumber))
    End Sub

#End Region

#End Region

    ''' <summary>
    ''' The subquery is compared with "=", so SQL Server raises an error if the header view returns
    ''' more than one row for the owner; no header row yields an empty collection.
    ''' </summary>
    Private Sub DataPortal_Fetch(ByVal criteria As Object)

        Using sqlCmd As New SqlClient.SqlCommand

            'Sql Connection to Practice
            sqlCmd.Connection = New SqlClient.SqlConnection(db.PracticeConnectionString)

            'Sql Type Command
            sqlCmd.CommandType = CommandType.Text

            ' Any object other than a Criteria fails this cast.
            Dim crit As Criteria = CType(criteria, Criteria)
            'Text Sql
            sqlCmd.CommandText = mSQLString & " WHERE ClaimServiceNumber = " & "(SELECT ClaimServiceNumber FROM vw_OBTreeHeader WHERE vw_OBTreeHeader.OWnerID = @OWnerID )" & mSQLOrderBy

            'Sql Variables
            sqlCmd.Parameters.AddWithValue("@OWnerID", crit.ClaimNumber)

            'Open DB
            sqlCmd.Connection.Open()
            'Begin Reading Results
            Using sqlReader As New Csla.Data.SafeDataReader(sqlCmd.ExecuteReader)

                'Add All Results
                While sqlReader.Read
                    ' One item per row, built from the reader's current row.
                    Add(ClaimServiceDetail.GetClaimServiceDetail(sqlReader))
                End While

            End Using

            'Close DB
            sqlCmd.Connection.Close()
        End Using

    End Sub

End Class
