' Describes a reporting schema: named bands, the tables each band offers, and the output columns
' of a chosen table. GetTables takes each table's SQL and WHERE text from the project's resources.
' GetColumns is the entry point for columns. It checks CustomTableNames and sends the six custom
' tables to GetCustomColumns, which reads their field list from a column_definition table. Any
' other table's SQL is parsed by Active Query Builder and also run schema-only over OLE DB, and
' the two results are paired by position. No state is kept between calls, and each call builds its
' own connections from the connection string it is given.
Imports System.Data.OleDb
Imports System.Text.RegularExpressions
Imports ActiveDatabaseSoftware.ActiveQueryBuilder

''' <summary>
''' Declares no fields, and every member rebuilds its result on each call, so a caller can change a
''' returned dictionary, list or table without affecting later calls.
''' </summary>
Public Class dbSchema
    Implements PMSData.IdbSchema

    ''' <summary>
    ''' Maps each band's display name to a short code. Dictionary.Add throws ArgumentException on a
    ''' repeated key, so every name added here must stay unique.
    ''' </summary>
    Public Function GetBands() As System.Collections.Generic.Dictionary(Of String, String) Implements PMSData.IdbSchema.GetBands
        Dim Bands As New Dictionary(Of String, String)

        Bands.Add("General", "CHRIS")
        Bands.Add("Claim", "5010")
        Bands.Add("Setup", "Admin")
        Bands.Add("Report", "Rpt")
        Bands.Add("Internal Quality Report", "MP")
        Bands.Add("Patient Reports", "Pt")
        Bands.Add("Report Tracking", "RptSum")
        Bands.Add("Referring Data", "Ref")
        Bands.Add("Production Tracking", "PrdTrck")

        Bands.Add("Patient Track", "EOB")
        Bands.Add("Prov. Track", "ProvEOB")
        Bands.Add("Bill Track", "PrvTrck")

        Return Bands
    End Function

    ''' <summary>
    ''' Returns the tables offered for one band, keyed by table name. Each value is a four-element
    ''' array: index 0 is the table's SQL text, 1 and 2 are label strings, and 3 is its WHERE text,
    ''' both texts taken from resources. A bandName with no matching case returns an empty
    ''' dictionary, not Nothing.
    ''' </summary>
    Public Function GetTables(ByVal bandName As String) As System.Collections.Generic.Dictionary(Of String, String()) Implements PMSData.IdbSchema.GetTables
        Dim tables As New Dictionary(Of String, String())


        ' VB Select Case does not fall through. "Claim", "Admin" and "5010" match cases with no
        ' statements and return an empty dictionary, and only "Setup" builds the seven setup
        ' tables below.
        Select Case bandName
            Case "Claim"
            Case "Admin"
            Case "5010"
            Case "Setup"

                ' Every entry follows the same shape: the SQL resource and the WHERE resource for
                ' one table, with the table name in between.
                Dim practice() As String = {My.Resources.SQLPractice, "Practice", "Practice", My.Resources.WHEREPractice}
                tables.Add("Practice", practice)
                Dim BillingService() As String = {My.Resources.SQLBillingService, "Billing Service", "Billing Service", My.Resources.WHEREBillingService}
                tables.Add("Billing Service", BillingService)
                Dim receiver() As String = {My.Resources.SQLReceiver, "Receiver", "Receiver", My.Resources.WHEREReceiver}
                tables.Add("Receiver", receiver)
                Dim TS() As String = {My.Resources.SQLTransactionSet, "Transaction Set", "Transaction Set", My.Resources.WHERETransactionSet}
                tables.Add("Transaction Set", TS)
                Dim practiceID() As String = {My.Resources.SQLPracticeID, "Practice ID", "Practice ID", My.Resources.WHEREPracticeID}
                tables.Add("Practice ID", practiceID)
                Dim misc() As String = {My.Resources.SQLMiscellaneous, "Misc", "Misc", My.Resources.WHEREMiscellaneous}
                tables.Add("Misc", misc)
                Dim OH() As String = {My.Resources.SQLOHOptions, "OH", "OH", My.Resources.WHEREOHOptions}
                tables.Add("OH", OH)

            Case "Group"

                Dim group() As String = {My.Resources.SQLGroup, "Group", "Group", My.Resources.WHEREGroup}
                tables.Add("Group", group)
                Dim groupID() As String = {My.Resources.SQLGroupID, "Group ID", "Group ID", My.Resources.WHEREGroupID}
                tables.Add("Group ID", groupID)
            Case "Facility"

                Dim facility() As String = {My.Resources.SQLFacility, "Facility", "Facility", My.Resources.WHEREFacility}
                tables.Add("Facility", facility)
                ' The key "Facility Custom" is also in CustomTableNames. When that exact string
                ' reaches GetColumns as tableName, the column list comes from GetCustomColumns
                ' instead of from this SQL, so a spelling change must be made in all three places.
                Dim facilityCustom() As String = {My.Resources.SQLFacilityCustom, "Facility Custom", "Facility Custom", My.Resources.WHEREFacilityCustom}
                tables.Add("Facility Custom", facilityCustom)
                Dim facilityID() As String = {My.Resources.SQLFacilityID, "Facility ID", "Facility ID", My.Resources.WHEREFacilityID}
                tables.Add("Facility ID", facilityID)
                ' A new dictionary is built for each call, so "Group ID" can appear under Group,
                ' Facility and Insurance without a duplicate-key error. Within one case every key
                ' must still be distinct.
                Dim groupID() As String = {My.Resources.SQLGroupID, "Group ID", "Group ID", My.Resources.WHEREGroupID}
                tables.Add("Group ID", groupID)
            Case "Insurance"

                Dim Insurance() As String = {My.Resources.SQLInsurance, "Insurance", "Insurance", My.Resources.WHEREInsurance}
                tables.Add("Insurance", Insurance)
                ' Here the key and third element read "Insurance Custom", the spelling
                ' CustomTableNames checks, while the second element is shortened to "Insurance
                ' Cust".
                Dim InsuranceCustom() As String = {My.Resources.SQLInsuranceCustom, "Insurance Cust", "Insurance Custom", My.Resources.WHEREInsuranceCustom}
                tables.Add("Insurance Custom", InsuranceCustom)
                Dim groupId() As String = {My.Resources.SQLGroupID, "Group ID", "Group ID", My.Resources.WHEREGroupID}
                tables.Add("Group ID", groupId)
            Case "Provider"

                Dim Provider() As String = {My.Resources.SQLProvider, "Provider", "Provider", My.Resources.WHEREProvider}
                tables.Add("Provider", Provider)
                ' "Provider Cust" is the exact spelling CustomTableNames and GetCustomColumns test
                ' for, unlike the other custom tables, which use "Custom".
                Dim ProviderCustom() As String = {My.Resources.SQLProviderCustom, "Provider Cust", "Provider Cust", My.Resources.WHEREProviderCustom}
                tables.Add("Provider Cust", ProviderCustom)
                Dim ProviderID() As String = {My.Resources.SQLProviderID, "Provider ID", "Provider ID", My.Resources.WHEREProviderID}
                tables.Add("Provider ID", ProviderID)
            Case "Insured"

                Dim Insured() As String = {My.Resources.SQLInsured, "Insured", "Insured", My.Resources.WHEREInsured}
                tables.Add("Insured", Insured)
            Case "Patient"

                Dim Patient() As String = {My.Resources.SQLPatient, "Patient", "Patient", My.Resources.WHEREPatient}
                tables.Add("Patient", Patient)
                Dim PatientCust() As String = {My.Resources.SQLPatientCustom, "Patient Cust", "Patient Custom", My.Resources.WHEREPatientCustom}
                tables.Add("Patient Custom", PatientCust)
                ' The Appointment and OH Reason resources are spelled with "Where" rather than
                ' "WHERE". The names must match the resource entries as they are defined.
                Dim Appointment() As String = {My.Resources.SQLAppointment, "Appointment", "Appointment", My.Resources.WhereAppointment}
                tables.Add("Appointment", Appointment)
                Dim OHReason() As String = {My.Resources.SQLOHReason, "OH Reason", "OH Reason", My.Resources.WhereOHReason}
                tables.Add("OH Reason", OHReason)
            Case "Billing"

                Dim Billing() As String = {My.Resources.SQLBilling, "Billing", "Billing", My.Resources.WHEREBilling}
                tables.Add("Billing", Billing)
                Dim OtherInsured() As String = {My.Resources.SQLOtherInsured, "Other Insured", "Other Insured", My.Resources.WHEREOtherInsured}
                tables.Add("Other Insured", OtherInsured)
                Dim OtherInsurance() As String = {My.Resources.SQLOtherInsurance, "Other Insurance", "Other Insurance", My.Resources.WHEREOtherInsurance}
                tables.Add("Other Insurance", OtherInsurance)
                Dim ReferringProvider() As String = {My.Resources.SQLReferringProvider, "Ref Prov", "Ref Prov", My.Resources.WHEREReferringProvider}
                tables.Add("Ref Prov", ReferringProvider)
                Dim SupervisingProvider() As String = {My.Resources.SQLSupervisingProvider, "Super Prov", "Super Prov", My.Resources.WHERESupervisingProvider}
                tables.Add("Super Prov", SupervisingProvider)
                Dim BillingCustom() As String = {My.Resources.SQLBillingCustom, "Billing Cust", "Billing Cust", My.Resources.WHEREBillingCustom}
                ' The array labels read "Billing Cust", but the key is "Billing Custom", the
                ' spelling that routes to GetCustomColumns with qualifier 1.
                tables.Add("Billing Custom", BillingCustom)
                Dim ClaimEOB() As String = {My.Resources.SQLClaimEOB, "EOB Claim", "EOB Claim", My.Resources.WHEREClaimEOB}
                tables.Add("EOB Claim", ClaimEOB)


                Dim Lab() As String = {My.Resources.SQLLab, "Lab", "Lab", My.Resources.WHERELab}
                tables.Add("Lab", Lab)
                Dim Referring() As String = {My.Resources.SQLReferringID, "Referring Id", "Referring Id", My.Resources.WHEREReferringID}
                tables.Add("Referring Id", Referring)
                Dim Supervising() As String = {My.Resources.SQLSupervisingID, "Supervising Id", "Supervising Id", My.Resources.WHERESupervisingID}
                tables.Add("Supervising Id", Supervising)


                ' Claim PWK 1 to 10 each pair a numbered SQL resource with the matching Where
                ' resource. Adding another number needs both resources and a distinct key.
                Dim PWK1() As String = {My.Resources.SQLClaimPWK1, "Claim PWK 1", "Claim PWK 1", My.Resources.WhereClaimPWK1}
                tables.Add("Claim PWK 1", PWK1)
                Dim PWK2() As String = {My.Resources.SQLClaimPWK2, "Claim PWK 2", "Claim PWK 2", My.Resources.WhereClaimPWK2}
                tables.Add("Claim PWK 2", PWK2)
                Dim PWK3() As String = {My.Resources.SQLClaimPWK3, "Claim PWK 3", "Claim PWK 3", My.Resources.WhereClaimPWK3}
                tables.Add("Claim PWK 3", PWK3)
                Dim PWK4() As String = {My.Resources.SQLClaimPWK4, "Claim PWK 4", "Claim PWK 4", My.Resources.WhereClaimPWK4}
                tables.Add("Claim PWK 4", PWK4)
                Dim PWK5() As String = {My.Resources.SQLClaimPWK5, "Claim PWK 5", "Claim PWK 5", My.Resources.WhereClaimPWK5}
                tables.Add("Claim PWK 5", PWK5)
                Dim PWK6() As String = {My.Resources.SQLClaimPWK6, "Claim PWK 6", "Claim PWK 6", My.Resources.WhereClaimPWK6}
                tables.Add("Claim PWK 6", PWK6)
                Dim PWK7() As String = {My.Resources.SQLClaimPWK7, "Claim PWK 7", "Claim PWK 7", My.Resources.WhereClaimPWK7}
                tables.Add("Claim PWK 7", PWK7)
                Dim PWK8() As String = {My.Resources.SQLClaimPWK8, "Claim PWK 8", "Claim PWK 8", My.Resources.WhereClaimPWK8}
                tables.Add("Claim PWK 8", PWK8)
                Dim PWK9() As String = {My.Resources.SQLClaimPWK9, "Claim PWK 9", "Claim PWK 9", My.Resources.WhereClaimPWK9}
                tables.Add("Claim PWK 9", PWK9)
                Dim PWK10() As String = {My.Resources.SQLClaimPWK10, "Claim PWK 10", "Claim PWK 10", My.Resources.WhereClaimPWK10}
                tables.Add("Claim PWK 10", PWK10)
                Dim CN1() As String = {My.Resources.SQLClaimCN1, "Claim CN1", "Claim CN1", My.Resources.WhereClaimCN1}
                tables.Add("Claim CN1", CN1)
                Dim NTE() As String = {My.Resources.SQLClaimNTE, "Claim NTE", "Claim NTE", My.Resources.WhereClaimNTE}
                tables.Add("Claim NTE", NTE)
                ' These arrays are named CL but load the ClaimDiagnosis resources 1 to 12, one key
                ' per number.
                Dim CL1() As String = {My.Resources.SQLClaimDiagnosis1, "Claim Diagnosis 1", "Claim Diagnosis 1", My.Resources.WHEREClaimDiagnosis1}
                tables.Add("Claim Diagnosis 1", CL1)
                Dim CL2() As String = {My.Resources.SQLClaimDiagnosis2, "Claim Diagnosis 2", "Claim Diagnosis 2", My.Resources.WHEREClaimDiagnosis2}
                tables.Add("Claim Diagnosis 2", CL2)
                Dim CL3() As String = {My.Resources.SQLClaimDiagnosis3, "Claim Diagnosis 3", "Claim Diagnosis 3", My.Resources.WHEREClaimDiagnosis3}
                tables.Add("Claim Diagnosis 3", CL3)
                Dim CL4() As String = {My.Resources.SQLClaimDiagnosis4, "Claim Diagnosis 4", "Claim Diagnosis 4", My.Resources.WHEREClaimDiagnosis4}
                tables.Add("Claim Diagnosis 4", CL4)
                Dim CL5() As String = {My.Resources.SQLClaimDiagnosis5, "Claim Diagnosis 5", "Claim Diagnosis 5", My.Resources.WHEREClaimDiagnosis5}
                tables.Add("Claim Diagnosis 5", CL5)
                Dim CL6() As String = {My.Resources.SQLClaimDiagnosis6, "Claim Diagnosis 6", "Claim Diagnosis 6", My.Resources.WHEREClaimDiagnosis6}
                tables.Add("Claim Diagnosis 6", CL6)
                Dim CL7() As String = {My.Resources.SQLClaimDiagnosis7, "Claim Diagnosis 7", "Claim Diagnosis 7", My.Resources.WHEREClaimDiagnosis7}
                tables.Add("Claim Diagnosis 7", CL7)
                Dim CL8() As String = {My.Resources.SQLClaimDiagnosis8, "Claim Diagnosis 8", "Claim Diagnosis 8", My.Resources.WHEREClaimDiagnosis8}
                tables.Add("Claim Diagnosis 8", CL8)
                Dim CL9() As String = {My.Resources.SQLClaimDiagnosis9, "Claim Diagnosis 9", "Claim Diagnosis 9", My.Resources.WHEREClaimDiagnosis9}
                tables.Add("Claim Diagnosis 9", CL9)
                Dim CL10() As String = {My.Resources.SQLClaimDiagnosis10, "Claim Diagnosis 10", "Claim Diagnosis 10", My.Resources.WHEREClaimDiagnosis10}
                tables.Add("Claim Diagnosis 10", CL10)
                Dim CL11() As String = {My.Resources.SQLClaimDiagnosis11, "Claim Diagnosis 11", "Claim Diagnosis 11", My.Resources.WHEREClaimDiagnosis11}
                tables.Add("Claim Diagnosis 11", CL11)
                Dim CL12() As String = {My.Resources.SQLClaimDiagnosis12, "Claim Diagnosis 12", "Claim Diagnosis 12", My.Resources.WHEREClaimDiagnosis12}
                tables.Add("Claim Diagnosis 12", CL12)
            ' Procedure builds the charge-level tables. Its PWK, CN1 and NTE entries use "Detail"
            ' keys and the Detail resources, not the Claim ones used under Billing.
            Case "Procedure"
                Dim Charge() As String = {My.Resources.SQLCharge, "Charge", "Charge", My.Resources.WHERECharge}
                tables.Add("Charge", Charge)
                Dim Procedure() As String = {My.Resources.SQLProcedure, "Procedure", "Procedure", My.Resources.WHEREProcedure}
                tables.Add("Procedure", Procedure)

                Dim ServiceEOB() As String = {My.Resources.SQLServiceEOB, "Service EOB", "Service EOB", My.Resources.WHEREServiceEOB}
                tables.Add("Service EOB", ServiceEOB)

                Dim serviceProvider() As String = {My.Resources.SQLServiceProvider, "Service Provider", "Service Provider", My.Resources.WHEREServiceProvider}
                tables.Add("Service Provider", serviceProvider)
                Dim serviceProviderID() As String = {My.Resources.SQLServiceProviderID, "Service Provider Id", "Service Provider Id", My.Resources.WHEREServiceProviderID}
                tables.Add("Service Provider Id", serviceProviderID)


                ' "Charge Custom" is in CustomTableNames and maps to qualifier 5 in
                ' GetCustomColumns.
                Dim chargeCust() As String = {My.Resources.SQLChargeCustom, "Charge Custom", "Charge Custom", My.Resources.WHEREChargeCustom}
                tables.Add("Charge Custom", chargeCust)

                Dim PWK1() As String = {My.Resources.SQLDetailPWK1, "Detail PWK 1", "Detail PWK 1", My.Resources.WhereDetailPWK1}
                tables.Add("Detail PWK 1", PWK1)
                Dim PWK2() As String = {My.Resources.SQLDetailPWK2, "Detail PWK 2", "Detail PWK 2", My.Resources.WhereDetailPWK2}
                tables.Add("Detail PWK 2", PWK2)
                Dim PWK3() As String = {My.Resources.SQLDetailPWK3, "Detail PWK 3", "Detail PWK 3", My.Resources.WhereDetailPWK3}
                tables.Add("Detail PWK 3", PWK3)
                Dim PWK4() As String = {My.Resources.SQLDetailPWK4, "Detail PWK 4", "Detail PWK 4", My.Resources.WhereDetailPWK4}
                tables.Add("Detail PWK 4", PWK4)
                Dim PWK5() As String = {My.Resources.SQLDetailPWK5, "Detail PWK 5", "Detail PWK 5", My.Resources.WhereDetailPWK5}
                tables.Add("Detail PWK 5", PWK5)
                Dim PWK6() As String = {My.Resources.SQLDetailPWK6, "Detail PWK 6", "Detail PWK 6", My.Resources.WhereDetailPWK6}
                tables.Add("Detail PWK 6", PWK6)
                Dim PWK7() As String = {My.Resources.SQLDetailPWK7, "Detail PWK 7", "Detail PWK 7", My.Resources.WhereDetailPWK7}
                tables.Add("Detail PWK 7", PWK7)
                Dim PWK8() As String = {My.Resources.SQLDetailPWK8, "Detail PWK 8", "Detail PWK 8", My.Resources.WhereDetailPWK8}
                tables.Add("Detail PWK 8", PWK8)
                Dim PWK9() As String = {My.Resources.SQLDetailPWK9, "Detail PWK 9", "Detail PWK 9", My.Resources.WhereDetailPWK9}
                tables.Add("Detail PWK 9", PWK9)
                Dim PWK10() As String = {My.Resources.SQLDetailPWK10, "Detail PWK 10", "Detail PWK 10", My.Resources.WhereDetailPWK10}
                tables.Add("Detail PWK 10", PWK10)
                Dim CN1() As String = {My.Resources.SQLDetailCN1, "Detail CN1", "Detail CN1", My.Resources.WhereDetailCN1}
                tables.Add("Detail CN1", CN1)
                Dim NTE() As String = {My.Resources.SQLDetailNTE, "Detail NTE", "Detail NTE", My.Resources.WhereDetailNTE}
                tables.Add("Detail NTE", NTE)


                ' MEA 1 to 5 follow the same numbered pattern as the PWK entries, each with its
                ' own SQL and Where resource.
                Dim MEA1() As String = {My.Resources.SQLMEA1, "MEA 1", "MEA 1", My.Resources.WhereMEA1}
                tables.Add("MEA 1", MEA1)
                Dim MEA2() As String = {My.Resources.SQLMEA2, "MEA 2", "MEA 2", My.Resources.WhereMEA2}
                tables.Add("MEA 2", MEA2)
                Dim MEA3() As String = {My.Resources.SQLMEA3, "MEA 3", "MEA 3", My.Resources.WhereMEA3}
                tables.Add("MEA 3", MEA3)
                Dim MEA4() As String = {My.Resources.SQLMEA4, "MEA 4", "MEA 4", My.Resources.WhereMEA4}
                tables.Add("MEA 4", MEA4)
                Dim MEA5() As String = {My.Resources.SQLMEA5, "MEA 5", "MEA 5", My.Resources.WhereMEA5}
                tables.Add("MEA 5", MEA5)

            Case "Drug"
                ' Drug and Drug Administration are the only two tables this band offers.
                Dim drug() As String = {My.Resources.SQLDrug, "Drug", "Drug", My.Resources.WHEREDrug}
                tables.Add("Drug", drug)

                Dim drugAdmin() As String = {My.Resources.SQLDrugProcedure, "Drug Administration", "Drug Administration", My.Resources.WHEREDrugProcedure}
                tables.Add("Drug Administration", drugAdmin)

            ' These three band names have cases with no statements, so they return an empty
            ' dictionary.
            Case "EOB Summary"
            Case "Provider EOB"
            Case "Insurance EOB"
        End Select
        Return tables
    End Function

    ''' <summary>
    ''' Returns one row per output column of a table's query. Custom tables go to GetCustomColumns.
    ''' Any other table's SQL is parsed by the query builder for its output expressions and executed
    ''' schema-only for column metadata, and the two are joined by position. A failure to open or
    ''' read returns an empty DataTable with no columns.
    ''' </summary>
    Public Function GetColumns(ByVal tableName As String, ByVal sqlString As String, ByVal connString As String) As System.Data.DataTable Implements PMSData.IdbSchema.GetColumns
        ' List.Contains compares case-sensitively, so tableName must equal one of the six names
        ' exactly to take the custom path.
        If CustomTableNames.Contains(tableName) Then
            Return GetCustomColumns(tableName, sqlString, connString)
        End If

        Dim columnName As DataColumn
        Dim cmd As OleDbCommand
        Dim i As Integer
        Dim colName As String

        ' The metadata provider gets its own connection from connString, separate from the
        ' command's connection created below.
        Dim md As OLEDBMetadataProvider = New OLEDBMetadataProvider()
        md.Connection = New OleDbConnection(connString)

        Dim aqb As QueryBuilder
        aqb = New QueryBuilder()
        aqb.MetadataProvider = md
        aqb.SyntaxProvider = New MSSQLSyntaxProvider()
        ' RefreshMetadata runs before SyncSQL is assigned, so the parse happens against loaded
        ' metadata. QueryStatistics is read from this parse later.
        aqb.RefreshMetadata()

        ' The builder parses the original sqlString, not the DummyParms output. Both texts must
        ' yield the same output columns in the same order for the positional pairing below.
        aqb.SyncSQL = sqlString

        cmd = New OleDbCommand()
        cmd.Connection = New OleDbConnection(connString)
        cmd.CommandType = CommandType.Text

        ' The executed text is the DummyParms result, so quoted literals that match its pattern
        ' run as '20080101'.
        cmd.CommandText = Me.DummyParms(sqlString)

        Dim r As System.Data.IDataReader = Nothing

        Dim schemaTable As DataTable
        Try
            cmd.Connection.Open()
            ' SchemaOnly returns column metadata without reading rows. GetSchemaTable gives one
            ' row per result column, in result order.
            r = cmd.ExecuteReader(CommandBehavior.SchemaOnly)
            schemaTable = r.GetSchemaTable()

            r.Close()
            cmd.Connection.Close()
        Catch ex As Exception
            If r IsNot Nothing Then r.Close()
            cmd.Connection.Close()
            cmd.Dispose()
            aqb.Dispose()
            Return New DataTable()
        End Try

        ' OutputColumns lists the parsed SELECT output in order. Index i below is taken to be the
        ' same column as the i-th schema row.
        Dim qs As QueryStatistics = aqb.QueryStatistics
        Dim columnOrdinal As Integer = 0
        i = 0

        ' These three columns are appended to the schema table and filled per row by the loop.
        ' GetCustomColumns also returns Display1 and Display2, typed the same way.
        Dim isIdentityColumn As DataColumn = New DataColumn("Display1")
        isIdentityColumn.DataType = System.Type.GetType("System.String")
        Dim display2 As DataColumn = New DataColumn("Display2")
        display2.DataType = System.Type.GetType("System.Int32")
        columnName = New DataColumn("ColumnName")
        columnName.DataType = System.Type.GetType("System.String")

        schemaTable.Columns.AddRange(New DataColumn() {isIdentityColumn, display2, columnName})

        ' columnOrdinal steps by 10, and i is derived back from it. The first row gives 10 and i =
        ' 0, the second 20 and i = 1. The VB "/" is floating-point, and the result is converted to
        ' Integer on assignment.
        For Each row As DataRow In schemaTable.Rows
            columnOrdinal += 10
            i = ((columnOrdinal / 10) - 1)

            row.Item("Display2") = columnOrdinal

            ' The regex keeps only the last bracketed name of a qualified expression:
            ' "[Patient].[LastName]" becomes "LastName". Because the first .* is greedy,
            ' "[dbo].[Patient].[LastName]" also becomes "LastName". An expression not in that
            ' bracket form is stored unchanged.
            colName = System.Text.RegularExpressions.Regex.Replace(qs.OutputColumns(i).Expression, "\[.*]\.\[(.*)\]", "$1")
            row.Item("ColumnName") = colName
            ' Display1 is always empty on this path, whereas GetCustomColumns stores the raw field
            ' name there.
            row.Item("Display1") = ""

        Next

        ' The command and builder are disposed here on success. The catch above disposes them on
        ' the failure path.
        cmd.Dispose()
        aqb.Dispose()

        Return schemaTable
    End Function


    ''' <summary>
    ''' Builds the column list for one custom table from the column_definition rows of its
    ''' qualifier. The table's own SQL plays no part, and sqlString is never read. Each distinct
    ''' stripped field name becomes one row with a type label, a width and a Display2 ordinal.
    ''' </summary>
    Private Function GetCustomColumns(ByVal tableName As String, ByVal sqlString As String, ByVal connString As String) As System.Data.DataTable
        Dim columnName As DataColumn
        Dim cmd As OleDbCommand
        Dim colName As String
        Dim list As List(Of String)
        Dim isIdColumn As DataColumn
        Dim displayColumn As DataColumn
        Dim row As DataRow
        Dim columnOrdinal As Integer
        Dim CustomView As DataTable
        ' Selects fields for the two record_id values. It excludes rows whose merge_order_sequence
        ' is 0 and rows whose column_meta_data1 equals the Chr(1)-joined marker, and it keeps rows
        ' where that column is null. String.Format fills {0}, so any literal brace added to this
        ' text must be doubled. The ORDER BY on merge_order_sequence sets the Display2 order.
        Dim getColumnQuery As String = "SELECT column_name as ColumnName, " & _
                                     "column_data_type as DataType, " & _
                                                                            "qualifier_name as FileCode, " & _
                                     "record_id as FileId, " & _
                                                              "column_meta_data2 as DefaultWidth " & _
                                     "From column_definition " & _
                                     "WHERE (record_id = 1120005000 OR record_id = 1120004000) " & _
                                     "AND merge_order_sequence <> 0 " & _
                                         "AND (column_meta_data1 <> 'Default" & Chr(1) & "MethodName' OR column_meta_data1 is null) and (qualifier_name='{0}') " & _
                                     "order by merge_order_sequence "

        ' Maps the six custom table names to qualifier values 0 to 5, so "Charge Custom" yields
        ' qualifier_name='5'. A name not listed keeps 0 and so reads the "Patient Custom" fields.
        Dim fileCodeNumber As Integer = 0
        Select Case tableName
            Case "Patient Custom"
                fileCodeNumber = 0
            Case "Billing Custom"
                fileCodeNumber = 1
            Case "Facility Custom"
                fileCodeNumber = 2
            Case "Insurance Custom"
                fileCodeNumber = 3
            Case "Provider Cust"
                fileCodeNumber = 4
            Case "Charge Custom"
                fileCodeNumber = 5
        End Select


        cmd = New OleDbCommand()
        cmd.Connection = New OleDbConnection(connString)
        cmd.CommandType = CommandType.Text

        ' The only value formatted into the SQL is the Integer chosen by the Select above.
        cmd.CommandText = String.Format(getColumnQuery, fileCodeNumber)

        Dim r As System.Data.IDataReader = Nothing

        ' The result table gets its columns before the query runs. A failed ExecuteReader
        ' therefore still returns a table with the full column set and no rows.
        CustomView = New DataTable

        columnName = New DataColumn("Column_name")
        columnName.DataType = System.Type.GetType("System.String")
        Dim DataType As DataColumn = New DataColumn("Data_type")
        DataType.DataType = System.Type.GetType("System.Int32")
        Dim FileCode As DataColumn = New DataColumn("FileCode")
        FileCode.DataType = System.Type.GetType("System.String")
        Dim DefaultWidth As DataColumn = New DataColumn("DefaultWidth")
        DefaultWidth.DataType = System.Type.GetType("System.Int32")

        isIdColumn = New DataColumn("Display1")
        isIdColumn.DataType = System.Type.GetType("System.String")
        displayColumn = New DataColumn("Display2")
        displayColumn.DataType = System.Type.GetType("System.Int32")

        ' Display1 and Display2 come first in the same order as in GetColumns, followed by
        ' FileCode, Data_type, DefaultWidth and Column_name.
        CustomView.Columns.AddRange(New DataColumn() {isIdColumn, displayColumn, FileCode, DataType, DefaultWidth, columnName})
        ' Open is called outside the Try, so a connection failure propagates to the caller instead
        ' of returning an empty table as in GetColumns.
        cmd.Connection.Open()
        Try
            r = cmd.ExecuteReader()
        Catch ex As Exception
            cmd.Connection.Close()
            Return CustomView
        End Try

        columnOrdinal = 0
        colName = ""
        list = New List(Of String)
        While (r.Read())


            ' Strips either of two fixed prefixes from the field name, so
            ' "sn_usr_cst_sys_f_Weight" becomes "Weight". Neither prefix occurs inside the other,
            ' so the order of the two Replace calls does not matter. Two raw names that differ
            ' only by prefix collapse to one stripped name, and only the first in merge order is
            ' kept.
            colName = r.Item("ColumnName").ToString.Replace("sn_usr_cst_pm_sys_f_", "").Replace("sn_usr_cst_sys_f_", "")
            ' Duplicates are skipped before columnOrdinal advances, so Display2 values run 10, 20,
            ' 30 with no gaps.
            If Not list.Contains(colName) Then
                row = CustomView.NewRow()
                columnOrdinal += 10
                ' Display1 keeps the unstripped database name, while Column_name below gets the
                ' stripped one.
                row.Item("Display1") = r.Item("ColumnName").ToString()
                ' The numeric type code picks the label stored in FileCode and the width. For
                ' example, type 5 gives "Check Box" with width 4, and any unlisted code gives
                ' "Unknown" with width 100. The FileCode and DefaultWidth values selected by the
                ' query are never read.
                Select Case CInt(r.Item("DataType"))

                    Case 1
                        row.Item("FileCode") = "Text"
                        row.Item("DefaultWidth") = 8

                    Case 2
                        row.Item("FileCode") = "Number"
                        row.Item("DefaultWidth") = 8
                    Case 5
                        row.Item("FileCode") = "Check Box"

                        row.Item("DefaultWidth") = 4
                    Case 12
                        row.Item("FileCode") = "Date"
                        row.Item("DefaultWidth") = 8


                    Case Else
                        row.Item("FileCode") = "Unknown"
                        row.Item("DefaultWidth") = 100
                End Select
                row.Item("Display2") = columnOrdinal
                ' No column is named exactly "Data_Type". DataTable falls back to a
                ' case-insensitive name match and finds Data_type, and the string is converted to
                ' Int32 on assignment.
                row.Item("Data_Type") = r.Item("DataType").ToString
                row.Item("Column_name") = colName

                CustomView.Rows.Add(row)
                list.Add(colName)
            End If
        End While
        ' The reader and command are closed and disposed only on the path where reading completes.
        cmd.Connection.Close()
        r.Close()
        r.Dispose()
        cmd.Dispose()
        Return CustomView
    End Function

    ''' <summary>
    ''' Replaces every single-quoted literal that matches dateOpt with '20080101', so the text can
    ''' be executed schema-only. Text with no match is returned unchanged. The query builder still
    ''' parses the original sqlString.
    ''' </summary>
    Private Function DummyParms(ByVal sqlString As String) As String
        Dim dateOpt = "'[01]?[1-9]?[1-9][0-9]([0]?[1-9]|[1][1-2])[0][1-9][0-36-9]'"
        Return System.Text.RegularExpressions.Regex.Replace(sqlString, dateOpt, "'20080101'")
    End Function

    ''' <summary>
    ''' Returns a new list on each call. These six names must match, character for character, the
    ''' keys GetTables adds and the cases in GetCustomColumns.
    ''' </summary>
    ReadOnly Property CustomTableNames() As System.Collections.Generic.List(Of String) Implements PMSData.IdbSchema.CustomTableNames
        Get
            Dim Result As New List(Of String)

            Result.Add("Patient Custom")
            Result.Add("Billing Custom")
            Result.Add("Facility Custom")
            Result.Add("Insurance Custom")
            Result.Add("Provider Cust")
            Result.Add("Charge Custom")

            Return Result
        End Get
    End Property
End Class
