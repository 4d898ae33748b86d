''' <summary>
''' What a payer's explanation of benefits says about a claim (ClaimEOB) or about one service line
''' (missing from the tree; written from its users in 016 Database.Connections and 005). Its values are laid
''' out as one table row, so the claim runners and the schema catalogue see them like PMS data.
''' </summary>
<Serializable()> Public Class EOB
    Public Const MaxReasons As Integer = 30

    Public ClaimEOB As Boolean
    Public InsurancePaid As Double
    Public InsuranceAdjust As Double
    Public PatientResponsibility As Double
    Public DatePaid As Date
    Public CoverageAmount As Double
    Public PatientAmountPaid As Double
    Public ReimbursementRate As Double
    Public DiscountAmount As Double
    Public PerDayLimit As Double
    Public Tax As Double
    Public PreTaxTotal As Double
    Public HCPCSPayable As Double
    Public ESRDPaid As Double
    Public ProfessionalComponentBilled As Double
    Public RemarkCode1 As String = ""
    Public RemarkCode2 As String = ""
    Public RemarkCode3 As String = ""
    Public RemarkCode4 As String = ""
    Public RemarkCode5 As String = ""

    Private ReadOnly mReasons As New List(Of Object())

    ''' <summary>The table of a claim's EOB is ClaimEOB, that of a service line ServiceEOB.</summary>
    Public ReadOnly Property TableName() As String
        Get
            Return If(ClaimEOB, "ClaimEOB", "ServiceEOB")
        End Get
    End Property

    ''' <summary>Adds an adjustment reason; a reason with no code is skipped, and reasons past
    ''' MaxReasons are dropped.</summary>
    Public Sub AddReason(ByVal groupCode As String, ByVal reasonCode As String, ByVal amount As Object, ByVal quantity As Object)
        If String.IsNullOrEmpty(reasonCode) OrElse mReasons.Count >= MaxReasons Then Return
        mReasons.Add(New Object() {groupCode, reasonCode, amount, quantity})
    End Sub

    ''' <summary>The columns: name, .NET type, size and description.</summary>
    Private Shared Function Columns() As List(Of Object())
        Dim list As New List(Of Object())
        For Each name As String In New String() {"InsurancePaid", "InsuranceAdjust", "PatientResponsibility", "CoverageAmount", "PatientAmountPaid", _
                "ReimbursementRate", "DiscountAmount", "PerDayLimit", "Tax", "PreTaxTotal", "HCPCSPayable", "ESRDPaid", "ProfessionalComponentBilled"}
            list.Add(New Object() {name, GetType(Double), 12, name})
        Next
        list.Add(New Object() {"DatePaid", GetType(Date), 10, "DatePaid"})
        For i As Integer = 1 To 5
            list.Add(New Object() {"RemarkCode" & i, GetType(String), 5, "Remark code " & i})
        Next
        For i As Integer = 1 To MaxReasons
            list.Add(New Object() {"Reason" & i & "Group", GetType(String), 2, "Reason " & i & " group"})
            list.Add(New Object() {"Reason" & i & "Code", GetType(String), 5, "Reason " & i & " code"})
            list.Add(New Object() {"Reason" & i & "Amount", GetType(Double), 12, "Reason " & i & " amount"})
            list.Add(New Object() {"Reason" & i & "Quantity", GetType(Double), 12, "Reason " & i & " quantity"})
        Next
        Return list
    End Function

    ''' <summary>The field list of the table, as the schema catalogue reads it (FieldName,
    ''' FieldDescription, Length, BaseColumnName).</summary>
    Public Shared Function SchemaTable(ByVal eob As EOB) As DataTable
        Dim dt As New DataTable(eob.TableName)
        dt.Columns.Add("FieldName", GetType(String))
        dt.Columns.Add("FieldDescription", GetType(String))
        dt.Columns.Add("Length", GetType(Integer))
        dt.Columns.Add("BaseColumnName", GetType(String))
        For Each c As Object() In Columns()
            dt.Rows.Add(c(0), c(3), c(2), c(0))
        Next
        Return dt
    End Function

    ''' <summary>An empty table for EOBs of this kind.</summary>
    Public Shared Function ToDataTable(ByVal eob As EOB) As MapDataTable
        Dim dt As New MapDataTable(eob.TableName)
        For Each c As Object() In Columns()
            dt.Columns.Add(CStr(c(0)), CType(c(1), Type))
        Next
        Return dt
    End Function

    ''' <summary>Adds the EOB's values to dt as a row.</summary>
    Public Shared Sub ToDataTable(ByVal dt As DataTable, ByVal eob As EOB)
        Dim row As DataRow = dt.NewRow
        For Each name As String In New String() {"InsurancePaid", "InsuranceAdjust", "PatientResponsibility", "CoverageAmount", "PatientAmountPaid", _
                "ReimbursementRate", "DiscountAmount", "PerDayLimit", "Tax", "PreTaxTotal", "HCPCSPayable", "ESRDPaid", "ProfessionalComponentBilled", _
                "DatePaid", "RemarkCode1", "RemarkCode2", "RemarkCode3", "RemarkCode4", "RemarkCode5"}
            row(name) = GetType(EOB).GetField(name).GetValue(eob)
        Next
        For i As Integer = 0 To eob.mReasons.Count - 1
            Dim r As Object() = eob.mReasons(i)
            row("Reason" & (i + 1) & "Group") = r(0)
            row("Reason" & (i + 1) & "Code") = r(1)
            row("Reason" & (i + 1) & "Amount") = If(IsDBNull(r(2)) OrElse r(2) Is Nothing, CObj(DBNull.Value), CDbl(r(2)))
            row("Reason" & (i + 1) & "Quantity") = If(IsDBNull(r(3)) OrElse r(3) Is Nothing, CObj(DBNull.Value), CDbl(r(3)))
        Next
        dt.Rows.Add(row)
    End Sub
End Class
