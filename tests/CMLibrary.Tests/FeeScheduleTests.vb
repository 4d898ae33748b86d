Imports System.Data.SqlClient
Imports CMLibrary
Imports Moq
Imports Xunit

' FeeScheduleSearch: the billing code of a transaction from the practice's fee schedule, read from
' the practice's SQL Server database: here the SQL Server stand-in that .ci/run starts on
' 127.0.0.1:14330, in a database of its own for each run.
<Collection("CM")>
Public Class FeeScheduleTests
    <Fact>
    Public Sub SearchFindsTheMostSpecificBillingCode()
        Declares.db.PracticeConnectionString = "Data Source=127.0.0.1,14330;Initial Catalog=CMFee" & Guid.NewGuid.ToString("N") & ";User ID=sa;Password=pw;Connect Timeout=5"
        Fill()

        Dim runner As New Mock(Of IAnsiRunner)
        For Each parm As String() In {New String() {"CODE", "99213"}, New String() {"cptPayersToUse", "13"}, New String() {"COBPlanID#", "INS123"},
                                       New String() {"COB", "2024-03-15"}, New String() {"PlaceOfService", "11"}, New String() {"AppointmentsCode", "LOC1"}}
            runner.Setup(Function(r) r.GetParmValue(parm(0))).Returns(parm(1))
        Next
        Dim search As New FeeScheduleSearch
        search.PopululateFromAnsiRunner(runner.Object)

        ' The appointment's location gives the locality and carrier.
        Assert.Equal("05", search.Locality)
        Assert.Equal("0520", search.Carrier)
        Assert.True(search.HasFeeSchedule())
        Assert.Equal("MEDICARE", search.FeeType)
        Assert.Equal("G0102", search.SearchForTransactionCode().CPTCode)

        ' Another place of service: the row for any place in this locality and carrier.
        search.PlaceOfService = "22"
        Assert.Equal("G0103", search.SearchForTransactionCode().CPTCode)

        ' No locality or carrier: the row for any place anywhere.
        search.Locality = ""
        search.Carrier = ""
        Assert.Equal("G0101", search.SearchForTransactionCode().CPTCode)

        ' A date outside the fee schedule, or an unknown insurance, has no fee schedule.
        search.StartDate = "2025-01-02"
        Assert.False(search.HasFeeSchedule())
        search.StartDate = "2024-03-15"
        search.InsuranceCode = "NONE"
        Assert.False(search.HasFeeSchedule())
        ' So has an insurance listed without a fee type.
        search.InsuranceCode = "INSNULL"
        Assert.False(search.HasFeeSchedule())

        ' An appointment location the practice does not list gives no locality or carrier.
        runner.Setup(Function(r) r.GetParmValue("AppointmentsCode")).Returns("LOC9")
        Dim elsewhere As New FeeScheduleSearch
        elsewhere.PopululateFromAnsiRunner(runner.Object)
        Assert.Equal("", elsewhere.Locality)
        Assert.Equal("", elsewhere.Carrier)
    End Sub

    Private Shared Sub Fill()
        Using cn As New SqlConnection(Declares.db.PracticeConnectionString)
            cn.Open()
            Insert(cn, "INSERT INTO Locations (Location_ID, Location_LocalityCode, Location_CarrierCode) VALUES (@p0, @p1, @p2)", "LOC1", "05", "0520")
            Insert(cn, "INSERT INTO InsuranceCrossReference (InsuranceCrossReference_InsuranceIDCode, InsuranceCrossReference_FeeTypeID) VALUES (@p0, @p1)", "INS123", "FT1")
            Insert(cn, "INSERT INTO InsuranceCrossReference (InsuranceCrossReference_InsuranceIDCode, InsuranceCrossReference_FeeTypeID) VALUES (@p0, @p1)", "INSNULL", DBNull.Value)
            Insert(cn, "INSERT INTO FeeScheduleType (FeeScheduleType_ID, FeeScheduleType_Type, FeeScheduleType_TypeOfFee, FeeScheduleType_StartDate, FeeScheduleType_EndDate) VALUES (@p0, @p1, @p2, @p3, @p4)",
                   "FT1", "MEDICARE", 0, New Date(2024, 1, 1), New Date(2024, 12, 31))
            For Each row As String() In {New String() {"G0101", "", "", ""}, New String() {"G0102", "11", "05", "0520"}, New String() {"G0103", "", "05", "0520"}, New String() {"G0104", "11", "07", "0999"}}
                Insert(cn, "INSERT INTO FeeScheduleDetail (FeeScheduleDetail_FeeScheduleTypeID, FeeScheduleDetail_TransactionCode, FeeScheduleDetail_BillingCode, FeeScheduleDetail_POSCode, " &
                       "FeeScheduleDetail_LocalityCode, FeeScheduleDetail_CarrierCode, FeeScheduleDetail_ModCode1, FeeScheduleDetail_ModCode2, FeeScheduleDetail_ModCode3, FeeScheduleDetail_ModCode4) " &
                       "VALUES (@p0, @p1, @p2, @p3, @p4, @p5, '', '', '', '')", "FT1", "99213", row(0), row(1), row(2), row(3))
            Next
        End Using
    End Sub

    Private Shared Sub Insert(ByVal cn As SqlConnection, ByVal sql As String, ParamArray values() As Object)
        Using cmd As New SqlCommand(sql, cn)
            For i As Integer = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, values(i))
            Next
            cmd.ExecuteNonQuery()
        End Using
    End Sub
End Class
