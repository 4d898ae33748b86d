#Region " Imports "

Imports CSLA
Imports Csla.Data

#End Region

''' <summary>
''' Read-only list of batch log rows, each joined to its practice, loaded newest first through the
''' CSLA data portal.
''' </summary>
<Serializable()> _
Public Class BatchLog

    Inherits ReadOnlyListBase(Of BatchLog, BatchLogItem)

#Region " Data Access Methods "

    ''' <summary>
    ''' The column names here must match the names that BatchLogItem.Fetch reads.
    ''' </summary>
    Private mSQLString As String = "Select Interchange_Number,Group_Number,Date_Created,User_Code,Receiver,PM_System_ID,Practice_Name,Practice_ID,CM_Datapath,PM_Datapath,IG_Name,IG_Type,Outbound " & _
                                             "FROM Batch_log INNER Join Practices ON Batch_Log.Practice_ID = Practices.Practice_Code "

    Private mSQLOrderBy As String = " ORDER BY Date_Created DESC"

    Public Shared Function CanGetObject() As Boolean

        Return True

    End Function

#End Region

#Region " Criteria "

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

#End Region

#Region " Factory Methods "

    ''' <summary>
    ''' SQLFilter is SQL condition text without the WHERE keyword. It is inserted verbatim between
    ''' the FROM/JOIN clause and the ORDER BY. Passing Nothing or "" returns every row.
    ''' </summary>
    Public Shared Function GetList(ByVal SQLFilter As String) As BatchLog
        Return DataPortal.Fetch(Of BatchLog)(New FilterCriteria(SQLFilter))

    End Function

    Private Sub New()
        ' Require use of factory methods
    End Sub

#End Region

#Region " Server-Side Code "

    ''' <summary>
    ''' Runs under the data portal with the FilterCriteria built by GetList. IsReadOnly must be
    ''' lifted so that Add is allowed while loading. ListChanged events are suppressed so that no
    ''' event fires for each row.
    ''' </summary>
    Protected Overrides Sub DataPortal_Fetch(ByVal criteria As Object)

        ' Inhibit update of ListChanged event
        Me.RaiseListChangedEvents = False
        Me.IsReadOnly = False

        ' The connection comes from shared state and is not closed here; only the command and
        ' reader are released.
        Dim cmd As IDbCommand = Declares.db.CMDBListConnection.CreateCommand

        cmd.CommandType = CommandType.Text

        Dim cldata As FilterCriteria = CType(criteria, FilterCriteria)
        Dim dr As SafeDataReader = Nothing

        If Not String.IsNullOrEmpty(cldata.Filter) Then
            cmd.CommandText = mSQLString & " WHERE " & cldata.Filter & " " & mSQLOrderBy
        Else
            cmd.CommandText = mSQLString & " " & mSQLOrderBy
        End If

        Try
            ' Execute the SQL.
            dr = New SafeDataReader(cmd.ExecuteReader)

            ' Loop through each record.
            Do While dr.Read

                Me.Add(BatchLogItem.GetItem(dr))

            Loop

        Finally
            ' Runs even if a read or a conversion in BatchLogItem throws, so the reader and
            ' command never outlive the fetch.
            If dr IsNot Nothing Then dr.Close()
            cmd.Dispose()
        End Try

        ' Restored after the try block, so an exception while loading leaves this instance
        ' unlocked and with events off.
        Me.IsReadOnly = True
        Me.RaiseListChangedEvents = True

    End Sub

#End Region

End Class
