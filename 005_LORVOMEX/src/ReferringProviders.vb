''' <summary>
''' Loads referring providers from the referring_provider table into a bindable list and saves their
''' changes back through the CSLA data portal. Callers check the role-based Can functions, then call
''' NewReferringProviders or GetReferringProviders. GetReferringProviders wraps a filter in a
''' Criteria, and DataPortal_Fetch uses it to build the SELECT and add one child per row.
''' DataPortal_Update deletes removed children first, then inserts new children and updates dirty
''' ones, passing the list to each. Both data methods switch list-changed events off while they
''' work.
''' </summary>
<Serializable()> _
Public Class ReferringProviders
    Inherits Csla.BusinessListBase(Of ReferringProviders, ReferringProvider)

#Region " Business Methods "

#End Region

#Region " Authorization Rules "

    ''' <summary>
    ''' The specific role and Admin are checked separately, so either one alone returns True.
    ''' </summary>
    Public Shared Function CanAddObject() As Boolean

        Dim result As Boolean = False
        If Csla.ApplicationContext.User.IsInRole("ReferringProviderAdd") Then
            result = True
        End If
        If Csla.ApplicationContext.User.IsInRole("Admin") Then
            result = True
        End If

        Return result

    End Function

    Public Shared Function CanGetObject() As Boolean

        Dim result As Boolean = False
        If Csla.ApplicationContext.User.IsInRole("ReferringProviderView") Then
            result = True
        End If
        If Csla.ApplicationContext.User.IsInRole("Admin") Then
            result = True
        End If

        Return result

    End Function

    Public Shared Function CanEditObject() As Boolean

        Dim result As Boolean = False
        If Csla.ApplicationContext.User.IsInRole("ReferringProviderEdit") Then
            result = True
        End If
        If Csla.ApplicationContext.User.IsInRole("Admin") Then
            result = True
        End If

        Return result

    End Function

    ''' <summary>
    ''' Returns False for every user, Admin included.
    ''' </summary>
    Public Shared Function CanDeleteObject() As Boolean

        Return False

    End Function

#End Region

#Region " Factory Methods "

    Public Shared Function NewReferringProviders() As ReferringProviders
        Return New ReferringProviders()
    End Function

    Public Shared Function GetReferringProviders(ByVal SQLFilter As String) As ReferringProviders
        ' The data portal builds the list through the private constructor and runs
        ' DataPortal_Fetch with this Criteria.
        Return Csla.DataPortal.Fetch(Of ReferringProviders)(New Criteria(SQLFilter))
    End Function

    ''' <summary>
    ''' Marked Serializable so the criteria can travel through the data portal with the fetch
    ''' request.
    ''' </summary>
    <Serializable()> _
    Private Class Criteria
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

    ''' <summary>
    ''' Holds only the column list and FROM clause. DataPortal_Fetch appends the WHERE and ORDER BY.
    ''' The uid1 column comes back as text under the name uidstring.
    ''' </summary>
    Private mSQLString As String = "SELECT rp.rp_id, rp.name, rp.last_name, rp.first_name, rp.middle_name, rp.suffix, rp.title, rp.degree, rp.address1, rp.address2, rp.city, rp.state, rp.zip, rp.phone, rp.phone2, rp.fax, rp.notes, rp.group_id, rp.referralsource_id, rp.number_to_fax, rp.number_to_print, rp.NPI, rp.insurercode, rp.PIN, rp.GroupPIN, rp.ID, rp.taxonomy, rp.taxonomy1, rp.taxonomy2, rp.username, rp.license_state, rp.effective_date, rp.isinsurer, rp.sex, rp.role, CONVERT(CHAR(20), rp.uid1, 1) AS uidstring, rp.enteredby, rp.status, rp.email, rp.developer  FROM referring_provider rp "
    Private mSQLOrderBy As String = " ORDER BY rp.last_name, rp.first_name"

    Private Sub New()
        ' Lets a bound grid create rows, which goes through AddNewCore.
        AllowNew = True
    End Sub

    ''' <summary>A new row of the grid: a new referring provider, added to the list.</summary>
    Protected Overrides Function AddNewCore() As Object
        Dim item As ReferringProvider = ReferringProvider.NewReferringProvider()
        Add(item)
        Return item
    End Function

#End Region

#Region " Data Access Portal"

    Private Overloads Sub DataPortal_Fetch(ByVal criteria As Criteria)
        ' Stops a ListChanged notification from firing for every row added below.
        RaiseListChangedEvents = False

        Dim sql As New System.Data.SqlClient.SqlCommand
        sql.Connection = New System.Data.SqlClient.SqlConnection(CMLibrary.Declares.db.PracticeConnectionString)
        sql.CommandType = CommandType.Text
        With criteria
            ' In VB, a Nothing filter also equals "", so it too gets only ACTIVE rows. Any other
            ' filter is inserted as written and must be a condition on alias rp. For example,
            ' "rp.state = 'NY'" returns NY rows of every status, sorted by last name and then
            ' first name.
            If .Filter = "" Then
                sql.CommandText = mSQLString & " WHERE rp.status = 'ACTIVE'" & mSQLOrderBy
            Else
                sql.CommandText = mSQLString & " WHERE " & .Filter & " " & mSQLOrderBy
            End If
        End With

        ' The Finally disposes the connection and command even when opening or reading fails.
        Try
            Using ProgressWorking As New CMLibrary.ProgressWorking
                sql.Connection.Open()

                ' Each row is read through SafeDataReader, which returns default values in place
                ' of database nulls.
                Using dr As New Csla.Data.SafeDataReader(sql.ExecuteReader)
                    ' Ticks the progress display once before the loop and once per row.
                    ProgressWorking.Tick()
                    Do While dr.Read
                        Add(ReferringProvider.GetReferringProvider(dr))
                        ProgressWorking.Tick()
                    Loop
                End Using
                sql.Connection.Close()
            End Using
        Finally
            sql.Connection.Dispose()
            sql.Dispose()
        End Try

        RaiseListChangedEvents = True
    End Sub

    Protected Overrides Sub DataPortal_Update()
        RaiseListChangedEvents = False
        Using ProgessWorking As New CMLibrary.ProgressWorking
            'Do any deletes 
            For Each childDeleted As ReferringProvider In DeletedList
                childDeleted.DeleteSelf()
                ProgessWorking.Tick()
            Next
            ' Clears the deleted items so that a later save doesn't delete them again.
            DeletedList.Clear()

            ProgessWorking.Tick()

            ' New children are inserted and changed children are updated, with the list passed as
            ' parent. Unchanged children are skipped.
            For Each child As ReferringProvider In Me
                If child.IsNew Then
                    child.Insert(Me)
                    ProgessWorking.Tick()
                ElseIf child.IsDirty Then
                    child.Update(Me)
                    ProgessWorking.Tick()
                End If
            Next
        End Using
        RaiseListChangedEvents = True
    End Sub

#End Region

End Class
