Imports Csla
Imports Csla.Data

''' <summary>
''' Editable list of Claim children. GetClaims runs the query it is given, which must return
''' tblBillings rows with the columns Claim reads; NewClaims starts an empty list that callers fill
''' with Claim.NewClaim. ToDataset hands the claims on as the "Payer" table the eligibility run
''' (EVHandler) and the edit run (ClaimEditRunner) start from.
''' </summary>
<Serializable()> _
Public Class Claims
    Inherits BusinessListBase(Of Claims, Claim)

#Region " Business Methods "

    ''' <summary>
    ''' The claim whose billing number is id, or Nothing when the list has none.
    ''' </summary>
    Public Function GetClaim(ByVal id As Integer) As Claim
        For Each item As Claim In Me
            If item.Billing = id Then
                Return item
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' One "Payer" row per claim, in list order. ClaimID and phid are the billing number (the
    ''' first column is the batch key EVHandler reads), PayerID and InsuranceCode the primary payer
    ''' code, ClaimPayer the receiver the claim goes to. PayerCode, Entity and PatientIDNumber are
    ''' left for the caller, which knows which payer and patient record the request is for.
    ''' </summary>
    Public Function ToDataset() As CMLibrary.MapDataSet
        Dim ds As New CMLibrary.MapDataSet("Claims")
        Dim dt As New CMLibrary.MapDataTable("Payer")
        dt.Columns.Add("ClaimID", GetType(Integer))
        dt.Columns.Add("phid", GetType(Integer))
        dt.Columns.Add("PayerID", GetType(String))
        dt.Columns.Add("ClaimPayer", GetType(String))
        dt.Columns.Add("PayerCode", GetType(String))
        dt.Columns.Add("Entity", GetType(String))
        dt.Columns.Add("InsuranceCode", GetType(String))
        dt.Columns.Add("PatientChartNumber", GetType(String))
        dt.Columns.Add("ProviderCode", GetType(String))
        dt.Columns.Add("PatientIDNumber", GetType(Integer))
        dt.Columns.Add("PatientLastName", GetType(String))
        dt.Columns.Add("PatientFirstName", GetType(String))

        For Each item As Claim In Me
            Dim row As DataRow = dt.NewRow
            row("ClaimID") = item.Billing
            row("phid") = item.Billing
            row("PayerID") = item.PrimaryCode
            row("ClaimPayer") = item.ActiveReceiver
            row("InsuranceCode") = item.PrimaryCode
            row("PatientChartNumber") = item.Chart
            row("ProviderCode") = item.Provider
            row("PatientLastName") = item.LastName
            row("PatientFirstName") = item.FirstName
            dt.Rows.Add(row)
        Next

        ds.AddTable(dt)
        Return ds
    End Function

#End Region

#Region " Factory Methods "

    Public Shared Function NewClaims() As Claims
        Return New Claims()
    End Function

    Public Shared Function GetClaims(ByVal sql As String) As Claims
        Return DataPortal.Fetch(Of Claims)(New Criteria(sql))
    End Function

    Private Sub New()
        ' require use of factory methods
    End Sub

#End Region

#Region " Data Access "

    <Serializable()> _
    Private Class Criteria

        Private mSQL As String
        Public ReadOnly Property SQL() As String
            Get
                Return mSQL
            End Get
        End Property

        Public Sub New(ByVal sql As String)
            mSQL = sql
        End Sub

    End Class

    ''' <summary>
    ''' The query is run as given; each row becomes a Claim through Claim.GetClaim.
    ''' </summary>
    Private Sub DataPortal_Fetch(ByVal criteria As Criteria)
        Me.RaiseListChangedEvents = False

        Using cm As New SqlClient.SqlCommand
            cm.Connection = New SqlClient.SqlConnection(CMLibrary.Declares.db.PracticeConnectionString)
            cm.CommandType = CommandType.Text
            cm.CommandText = criteria.SQL
            cm.Connection.Open()
            Using dr As New SafeDataReader(cm.ExecuteReader)
                While dr.Read
                    Me.Add(Claim.GetClaim(dr))
                End While
            End Using
            cm.Connection.Close()
        End Using

        Me.RaiseListChangedEvents = True
    End Sub

#End Region

End Class
