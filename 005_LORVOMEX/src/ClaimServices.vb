Imports CMLibrary

''' <summary>
''' Read-only CSLA list of ClaimService objects, loaded from vw_OBTreeDetails rows whose
''' ClaimServiceNumber appears in vw_OBTreeHeader for a condition on the header. The two GetList
''' overloads go through the CSLA data portal, passing either a Criteria (owner ID, sent as a
''' parameter) or a FilterCriteria (raw condition text). DataPortal_Fetch picks the query by
''' criteria type and appends one item per row, ordered by ClaimServiceNumber, then DetailNumber.
''' SQLFetch repeats the filter path.
''' </summary>
<Serializable()> _
Public Class ClaimServices
    Inherits Csla.ReadOnlyListBase(Of ClaimServices, ClaimService)

#Region " Business Methods "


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

    ''' <summary>
    ''' The filter text is spliced in after "vw_OBTreeHeader."; e.g. "OwnerID = 5" gives "...WHERE
    ''' vw_OBTreeHeader.OwnerID = 5 ) ORDER BY ...".
    ''' </summary>
    <Serializable()> _
    Private Class FilterCriteria

        Private mFilter As String
        Public ReadOnly Property Filter() As String
            Get
                Return mFilter
            End Get
        End Property

        Public Sub New(ByVal Filter As String)
            mFilter = Filter
        End Sub

    End Class

#Region " Factory Methods "

    ''' <summary>
    ''' Returns True unconditionally; no permission is checked.
    ''' </summary>
    Public Shared Function CanGetObject() As Boolean
        Return True
    End Function

    Public Shared Function GetList(ByVal ClaimNumber As Integer) As ClaimServices
        Return Csla.DataPortal.Fetch(Of ClaimServices)(New Criteria(ClaimNumber))
    End Function

    Public Shared Function GetList(ByVal SQLFilter As String) As ClaimServices
        Return Csla.DataPortal.Fetch(Of ClaimServices)(New FilterCriteria(SQLFilter))
    End Function

    ''' <summary>
    ''' Private, so instances come only from GetList through the data portal.
    ''' </summary>
    Private Sub New()
    End Sub

#End Region

#End Region

    ''' <summary>
    ''' Deliberately ends mid-condition; each caller adds a header column test and the closing
    ''' parenthesis.
    ''' </summary>
    Private mSQLString As String = "SELECT * FROM vw_OBTreeDetails WHERE vw_OBTreeDetails.ClaimServiceNumber IN (SELECT ClaimServiceNumber FROM vw_OBTreeHeader WHERE vw_OBTreeHeader."
    Private mSQLOrderBy As String = " ORDER BY ClaimServiceNumber ASC, DetailNumber ASC "

    'New criteria
    Protected Overrides Sub DataPortal_Fetch(ByVal criteria As Object)

        ' ReadOnlyListBase rejects Add while IsReadOnly is True, so the lock is lifted and change
        ' events silenced during loading.
        RaiseListChangedEvents = False
        IsReadOnly = False

        'Sql Command
        Dim sqlCmd As New SqlClient.SqlCommand

        'Sql Connection to Practice
        sqlCmd.Connection = New SqlClient.SqlConnection(db.PracticeConnectionString)

        'Sql Type Command
        sqlCmd.CommandType = CommandType.Text
        ' Allows 90 seconds instead of the default command timeout.
        sqlCmd.CommandTimeout = 90

        Dim sqlReader As Csla.Data.SafeDataReader

        ' Any other criteria type goes to the FilterCriteria cast.
        If TypeOf criteria Is Criteria Then

            Dim crit As Criteria = CType(criteria, Criteria)

            ' The header subquery sits inside IN, so every header row for the owner contributes
            ' its details.
            sqlCmd.CommandText = mSQLString & "OwnerID = @OWnerID )" & mSQLOrderBy

            'Sql Variables
            sqlCmd.Parameters.AddWithValue("@OWnerID", crit.ClaimNumber)

        Else

            Dim crit As FilterCriteria = CType(criteria, FilterCriteria)
            sqlCmd.CommandText = mSQLString & "" & crit.Filter & " )" & mSQLOrderBy

        End If

        ' The Finally block restores the read-only lock and change events and closes the
        ' connection even when the query throws; sqlReader is still Nothing if ExecuteReader
        ' failed, hence the check before closing it.
        Try
            'Open DB
            sqlCmd.Connection.Open()

            'Begin Reading Results
            sqlReader = New Csla.Data.SafeDataReader(sqlCmd.ExecuteReader)

            'Add All Results
            While sqlReader.Read
                Add(ClaimService.GetClaimService(sqlReader))
            End While

        Finally
            'Close DB
            sqlCmd.Connection.Close()

            'Close Reader
            If sqlReader IsNot Nothing Then sqlReader.Close()

            sqlCmd.Dispose()
            IsReadOnly = True
            RaiseListChangedEvents = True
        End Try

    End Sub

    'SQL Fetch
    Private Sub SQLFetch(ByVal SQLFilter As String)

        ' Same filter query as the FilterCriteria branch but with the default command timeout and
        ' no Finally block, so the lock and events are restored only when every step succeeds.
        RaiseListChangedEvents = False
        IsReadOnly = False

        'Sql Command
        Dim sqlCmd As New SqlClient.SqlCommand

        'Sql Connection to Practice
        sqlCmd.Connection = New SqlClient.SqlConnection(db.PracticeConnectionString)

        'Sql Type Command
        sqlCmd.CommandType = CommandType.Text
        sqlCmd.CommandText = mSQLString & "" & SQLFilter & " )" & mSQLOrderBy

        'Open DB
        sqlCmd.Connection.Open()

        'Begin Reading Results
        Dim sqlReader As New Csla.Data.SafeDataReader(sqlCmd.ExecuteReader)

        'Add All Results
        While sqlReader.Read
            Me.Add(ClaimService.GetClaimService(sqlReader))
        End While

        'Close DB
        sqlCmd.Connection.Close()

        'Close Reader
        sqlReader.Close()

        IsReadOnly = True
        RaiseListChangedEvents = True

    End Sub

End Class
