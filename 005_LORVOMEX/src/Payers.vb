' Loads and saves the editable list of payers held in the practice database's Insurance table,
' together with its address and payer communication columns. DataPortal_Fetch picks one WHERE
' clause from the Criteria filter, binds the criteria value as a parameter, and adds one Payer per
' row, ordered by name. DataPortal_Update first lets deleted payers remove themselves. It then
' hands each new or dirty payer to that payer's own Insert or Update, passing along this list.
Imports Csla.Data
Imports CMLibrary.Hints

<Serializable()> Public Class Payers
    Inherits Csla.BusinessListBase(Of Payers, Payer)

#Region " Authorization Rules "

    ''' <summary>
    ''' Either the CLIN or the Clinicians role grants the right. The get and edit checks below use
    ''' the same two roles, and no one may delete.
    ''' </summary>
    Public Shared Function CanAddObject() As Boolean
        CanAddObject = False
        If Csla.ApplicationContext.User.IsInRole("CLIN") Then CanAddObject = True
        If Csla.ApplicationContext.User.IsInRole("Clinicians") Then CanAddObject = True
    End Function

    Public Shared Function CanGetObject() As Boolean
        CanGetObject = False
        If Csla.ApplicationContext.User.IsInRole("CLIN") Then CanGetObject = True
        If Csla.ApplicationContext.User.IsInRole("Clinicians") Then CanGetObject = True
    End Function

    Public Shared Function CanEditObject() As Boolean
        CanEditObject = False
        If Csla.ApplicationContext.User.IsInRole("CLIN") Then CanEditObject = True
        If Csla.ApplicationContext.User.IsInRole("Clinicians") Then CanEditObject = True
    End Function

    Public Shared Function CanDeleteObject() As Boolean
        Return False
    End Function

#End Region

#Region " Factory Methods "

    Public Shared Function NewPayers() As Payers
        Return New Payers()
    End Function

    Public Shared Function GetPayers(ByVal SQLFilter As String) As Payers
        Return Csla.DataPortal.Fetch(Of Payers)(New Criteria(SQLFilter))
    End Function

    ''' <summary>
    ''' SQLFilter picks the query shape and SQLValue supplies the value bound into it. The
    ''' one-argument overload leaves the value Nothing, and only the empty-filter query binds no
    ''' value.
    ''' </summary>
    Public Shared Function GetPayers(ByVal SQLFilter As String, ByVal SQLValue As String) As Payers
        Return Csla.DataPortal.Fetch(Of Payers)(New Criteria(SQLFilter, SQLValue))
    End Function

    Private Sub New()
    End Sub

#End Region

#Region " Data Access "

    ''' <summary>
    ''' The LEFT JOINs keep payers that have no InsuranceAddress or InsurancePayerCommunication row.
    ''' Their address and edit columns come back null.
    ''' </summary>
    Private mSQLString As String = "SELECT Insurance.InsuranceCode AS Code, " & _
                                        "Insurance.InsuranceName AS Name, " & _
                                        "Insurance.AddressName AS [Address Name], " & _
                                        "InsuranceAddress.AddressLine1 AS [Address Line 1], " & _
                                        "InsuranceAddress.AddressLine2 AS [Address Line 2], " & _
                                        "InsuranceAddress.City, " & _
                                        "InsuranceAddress.State, " & _
                                        "InsuranceAddress.Zip, " & _
                                        "InsuranceAddress.Phone, " & _
                                        "InsurancePayerCommunication.UsersRule AS [Users Rule], " & _
                                        "InsurancePayerCommunication.UseMCD, InsurancePayerCommunication.UseCCI, " & _
                                        "InsurancePayerCommunication.UseCommon, InsurancePayerCommunication.UseCustom, " & _
                                        "InsurancePayerCommunication.ValidateProcs, InsurancePayerCommunication.ValidateDiags, " & _
                                        "InsurancePayerCommunication.UseGlobals " & _
                                  "FROM Insurance " & _
                                  "LEFT JOIN InsuranceAddress ON Insurance.InsuranceCode = InsuranceAddress.InsuranceCode " & _
                                  "LEFT JOIN InsurancePayerCommunication ON Insurance.InsuranceCode = InsurancePayerCommunication.InsuranceCode "
    ''' <summary>
    ''' Appended last, after any WHERE clause, so every fetch returns payers sorted by
    ''' InsuranceName.
    ''' </summary>
    Private mSQLOrderBy As String = " ORDER BY Insurance.InsuranceName"

    ' used to define the criteria for retrieval
    <Serializable()> _
    Private Class Criteria
        ''' <summary>
        ''' Filter selects which WHERE clause the fetch builds, and FieldValue is the value bound
        ''' into it; neither is spliced into the SQL text.
        ''' </summary>
        Private mFilter As String
        Private mFieldValue As String
        Public ReadOnly Property Filter() As String
            Get
                Return mFilter
            End Get
        End Property
        Public ReadOnly Property FieldValue() As String
            Get
                Return mFieldValue
            End Get
        End Property
        Public Sub New(ByVal Filter As String)
            mFilter = Filter
        End Sub
        Public Sub New(ByVal Filter As String, ByVal value As String)
            mFilter = Filter
            mFieldValue = value
        End Sub
    End Class

    Private Overloads Sub DataPortal_Fetch(ByVal criteria As Criteria)
        ' List-changed events stay off while rows are added and are restored at the end.
        Me.RaiseListChangedEvents = False
        Dim cm As New SqlClient.SqlCommand
        cm.Connection = New SqlClient.SqlConnection(CMLibrary.Declares.db.PracticeConnectionString)
        cm.CommandType = CommandType.Text

        ' insert filters in subsequent cases
        With criteria
            ' The tests run in order and use Contains, so a filter holding '@Minimum' takes the
            ' lower-bound query even if it also holds '@Maximum'. For example, filter 'Name >=
            ' @Minimum' with value 'M' returns payers whose names sort at or after 'M'. Filter
            ' 'Value' matches one InsuranceCode exactly, and any filter no branch recognises
            ' throws with the filter appended to the message.
            If .Filter = "" Then
                cm.CommandText = String.Format("{0} {1}", mSQLString, mSQLOrderBy)
            ElseIf .Filter.Contains("@Minimum") Then
                cm.CommandText = String.Format("{0} WHERE Insurance.InsuranceName >= @Minimum {1}", mSQLString, mSQLOrderBy)
                cm.Parameters.AddWithValue("@Minimum", criteria.FieldValue)
            ElseIf .Filter.Contains("@Maximum") Then
                cm.CommandText = String.Format("{0} WHERE Insurance.InsuranceName <= @Maximum {1}", mSQLString, mSQLOrderBy)
                cm.Parameters.AddWithValue("@Maximum", criteria.FieldValue)
            ElseIf .Filter = "Both" Then
                cm.CommandText = String.Format("{0} WHERE Insurance.InsuranceName >= @Minimum AND Insurance.InsuranceName <= @Maximum {1}", mSQLString, mSQLOrderBy)
                cm.Parameters.AddWithValue("@Parameter", criteria.FieldValue)
            ElseIf .Filter = "Value" Then
                cm.CommandText = String.Format("{0} WHERE Insurance.InsuranceCode = @Parameter {1}", mSQLString, mSQLOrderBy)
                cm.Parameters.AddWithValue("@Parameter", criteria.FieldValue)
            Else
                Throw New Exception("Unexpected criteria in data portal fetch.  Report this to your owner. " & .Filter)
            End If
        End With
        ' Starts as Nothing so the Finally block closes the reader only if ExecuteReader got far
        ' enough to create it.
        Dim dr As SafeDataReader = Nothing
        Try
            Using w As New CMLibrary.ProgressWorking
                cm.Connection.Open()
                dr = New SafeDataReader(cm.ExecuteReader)
                ' The progress display ticks once after the query and once for each payer added.
                w.Tick()
                While dr.Read
                    Me.Add(Payer.GetPayer(dr))
                    w.Tick()
                End While
            End Using
        Finally
            ' Runs on success or failure, closing the reader before the connection it reads from.
            If dr IsNot Nothing Then dr.Close()
            cm.Connection.Close()
            cm.Connection.Dispose()
            cm.Dispose()
        End Try
        Me.RaiseListChangedEvents = True

    End Sub

    ''' <summary>
    ''' Deletes go first, and DeletedList is then cleared so they aren't repeated on a later save.
    ''' </summary>
    Protected Overrides Sub DataPortal_Update()
        Me.RaiseListChangedEvents = False
        Using w As New CMLibrary.ProgressWorking
            For Each item As Payer In Me.DeletedList
                item.DeleteSelf()
                w.Tick()
            Next
            DeletedList.Clear()
            w.Tick()
            For Each item As Payer In Me
                ' New items are inserted and other dirty items updated, while clean items are
                ' skipped. Each call receives this list, and the progress display ticks once per
                ' write.
                If item.IsNew Then
                    item.Insert(Me)
                    w.Tick()
                ElseIf item.IsDirty Then
                    item.Update(Me)
                    w.Tick()
                End If
            Next
        End Using
        Me.RaiseListChangedEvents = True
    End Sub

#End Region
End Class
