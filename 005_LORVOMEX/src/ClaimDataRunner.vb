' Prepares claim rows and then steps through them band by band for a schema-driven claim map.
' AddTables creates an empty typed table for each schema table. PrepareClaims filters, enriches
' and sorts the Claim table, then primes band C and bands E through J. The MoveNext helpers then
' advance the Claim, Encounter, Charge and select-band positions and rerun each band's dependent
' tables. Every query goes through one shared SqlCommand and its connection, opened and closed
' around each call, so calls must run one at a time. mClaimHasRun is shared between the claim and
' select-band movers, and per-claim extras are collected in a string dictionary that is published
' to db.InternalVariables.
#Region " Imports "
Imports System.Data.SqlClient
Imports System.Math
Imports System.Windows.Forms
Imports CMLibrary

#End Region

''' <summary>
''' Implements IDataRunner. The dataset and schema must both be assigned before any run or move
''' call. Without them, those calls return at once, and MoveNext returns False.
''' </summary>
Public Class ClaimDataRunner
    Implements IDataRunner

#Region " Declarations "

    ''' <summary>
    ''' The one command and connection used by every query in the class. Its Parameters collection
    ''' is cleared and rebuilt for each query, so no query can rely on parameters left by another.
    ''' </summary>
    Private mCommand As SqlCommand = Nothing
    ''' <summary>
    ''' Reused by the lookup loops in GetClaimReferences. Each loop creates a new reader per claim
    ''' and closes it along with the connection.
    ''' </summary>
    Private mReader As Csla.Data.SafeDataReader = Nothing
    Private mDataset As MapDataSet = Nothing
    Private mSchema As Schema = Nothing

    ''' <summary>
    ''' Set once the current claim's band C has been handed out by MoveNextClaimBand.
    ''' MoveNextSelectBand reads it to know that it must first move to the next Encounter, and
    ''' clears it when that move succeeds.
    ''' </summary>
    Private mClaimHasRun As Boolean = False
    ''' <summary>
    ''' Keys are the claim's TransactionDate plus a suffix such as -P, -REN or -NOTE. Values are
    ''' written through the indexer, so a repeated key overwrites the earlier value instead of
    ''' throwing.
    ''' </summary>
    Private mInternalSQLVars As Dictionary(Of String, String) = New Dictionary(Of String, String)

#End Region

    ''' <summary>
    ''' Creates the shared command on a new connection to the practice database. The connection
    ''' stays closed until a query opens it.
    ''' </summary>
    Public Sub New()
        MyBase.new()

        mCommand = New SqlCommand
        mCommand.Connection = New SqlConnection(db.PracticeConnectionString)
        mCommand.CommandType = CommandType.Text
        ' A timeout of 0 makes ADO.NET wait indefinitely for every query issued through this
        ' command.
        mCommand.CommandTimeout = 0

    End Sub

#Region " Public Properties "

    Public Property [dataset]() As MapDataSet Implements IDataRunner.dataset
        Get
            Return mDataset
        End Get
        Set(ByVal Value As MapDataSet)
            mDataset = Value
        End Set
    End Property
    Public Property schema() As Schema Implements IDataRunner.schema
        Get
            Return mSchema
        End Get
        Set(ByVal Value As Schema)
            mSchema = Value
        End Set
    End Property
    ''' <summary>
    ''' Exposes the dictionary that GetClaimReferences fills. Replacing it before PrepareClaims
    ''' changes which dictionary collects the values and is later assigned to db.InternalVariables.
    ''' </summary>
    Public Property InternalVariables() As Dictionary(Of String, String)
        Get
            Return mInternalSQLVars
        End Get
        Set(ByVal Value As Dictionary(Of String, String))
            mInternalSQLVars = Value
        End Set
    End Property

#End Region

#Region " Add Tables "

    ''' <summary>
    ''' Registers an empty typed table for every non-function schema table, plus a receiver table
    ''' and two EOB tables. The dataset must already hold a Claim table with a row at
    ''' RowIndex("Claim"), because the receiver lookup reads that row's Ins1Payer.
    ''' </summary>
    Public Sub AddTables() Implements IDataRunner.AddTables
        If mDataset Is Nothing OrElse mSchema Is Nothing Then Exit Sub

        ' Account for pre-processing bands
        For Each band As SchemaItem In mSchema.Bands
            ' Tables are grouped by band, and the band's ItemAlias becomes the prefix of each
            ' table name.
            For Each table As SchemaItem In mSchema.Tables(band.Band)
                ' Map_Function items get no table here.
                If table.DataType = "Map_Function" Then Continue For
                mDataset.AddTable(CreateDataTable(band, table, mSchema))
            Next
        Next

        ' Add Receiver Table
        Dim receiverName As String = mDataset.Tables("Claim").Rows(mDataset.RowIndex("Claim"))("Ins1Payer").ToString
        ' The receiver table is built for the payer of the currently selected claim row.
        mDataset.AddTable(Receiver.ToDataTable(Receiver.GetReceiver(receiverName)))

        ' Both tables use the EOB type. ClaimEOB True gives the claim-level table and False,
        ' below, gives the service-level one. Each is renamed to its CustomTableNames entry so
        ' later lookups can find it by that name.
        Dim eobAll As New EOB
        eobAll.ClaimEOB = True

        Dim tblAllEOB As DataTable = CType(EOB.ToDataTable(eobAll), DataTable)
        tblAllEOB.TableName = CustomTableNames.ClaimEOB
        mDataset.AddTable(tblAllEOB)


        Dim eobClaim As New EOB
        eobClaim.ClaimEOB = False
        Dim tblServiceEOB As DataTable = CType(EOB.ToDataTable(eobClaim), DataTable)
        tblServiceEOB.TableName = CustomTableNames.ServiceEOB
        mDataset.AddTable(tblServiceEOB)

    End Sub
    ''' <summary>
    ''' Builds an empty MapDataTable for one schema table, setting its name, SQL, parameter list and
    ''' one typed column per schema field.
    ''' </summary>
    Private Shared Function CreateDataTable(ByVal band As SchemaItem, ByVal table As SchemaItem, ByVal schema As Schema) As MapDataTable
        Dim dt As New MapDataTable
        ' Names take the form bandAlias#tableAlias; for example, band alias Claim and table alias
        ' x1 give Claim#x1. ExecuteItem, ExecuteObject and the MoveNext helpers rebuild this same
        ' key to find the table.
        dt.TableName = band.ItemAlias & "#" & table.ItemAlias
        dt.SQL = SchemaItem.BuildSQL(table, schema)
        ' Parameters are found here with an empty prefix, whereas CompareNextParms searches the
        ' same kind of SQL with "@".
        dt.Parms = Scripting.FindParms(dt.SQL, "")

        Dim column As DataColumn
        For Each field As SchemaItem In schema.Fields(table.ID)
            column = New DataColumn
            column.ColumnName = field.ItemAlias
            ' The field's DataType holds a full .NET type name such as System.String, which
            ' Type.GetType resolves to the column type.
            column.DataType = System.Type.GetType(field.DataType)

            ' Only string columns get a length limit, taken from the field's Size.
            If field.DataType = "System.String" Then
                column.MaxLength = field.Size
            End If

            dt.Columns.Add(column)
        Next

        Return dt
    End Function

#End Region

#Region " RunBand "

    ''' <summary>
    ''' Runs the pre-processing bands A, D and F in that order, each through RunBand.
    ''' </summary>
    Public Sub RunPreProcess() Implements IDataRunner.RunPreProcess
        If mDataset Is Nothing OrElse mSchema Is Nothing Then Exit Sub

        RunBand("A")
        RunBand("D")
        RunBand("F")

    End Sub
    ''' <summary>
    ''' Runs the header band B.
    ''' </summary>
    Public Sub RunHeader() Implements IDataRunner.RunHeader
        If mDataset Is Nothing OrElse mSchema Is Nothing Then Exit Sub

        RunBand("B")

    End Sub
    ''' <summary>
    ''' Readies the claim loop. It filters, enriches and sorts the claims, then prepares the first
    ''' claim and bands E through J, so the first MoveNext calls only need to position rows.
    ''' </summary>
    Public Sub PrepareClaims() Implements IDataRunner.PrepareClaims
        If mDataset Is Nothing OrElse mSchema Is Nothing Then Exit Sub

        ' This must run first, because it removes invalid claims and sorts the rest; every count
        ' and index below refers to the filtered table.
        GetClaimReferences(mDataset, mSchema)

        If mDataset.Tables("Claim").Rows.Count > 0 Then
            Dim rcv As Receiver = Receiver.GetReceiver(mDataset.Tables("Claim").Rows(mDataset.RowIndex("Claim"))("Ins1Payer").ToString)
            Dim rcvTable As CMLibrary.MapDataTable = Receiver.ToDataTable(rcv)
        End If

        ' Encounter starts at 0. MoveNextClaimBand treats Encounter 0 with mClaimHasRun False as
        ' the first claim, which is already prepared here.
        mDataset.RowIndex("Encounter") = 0

        If mDataset.Tables("Claim").Rows.Count > 0 Then
            mDataset.RowIndex("Claim") = 0
            SetOwner()
            ' Runs only band C's child tables. Its first table is left alone, so the claim
            ' position is kept.
            RunChildBand("C")
            Dim item As String = "E"
            While item <= "J"
                RunBand(item)
                ' For control-loop bands, the first table's index is parked at -1. The first
                ' MoveNextSelectBand call then moves it to row 0 without rerunning the band.
                If mSchema.Band(item).ControlLoop <> Guid.Empty Then
                    mDataset.RowIndex(mSchema.Band(item).ItemAlias & "#" & mSchema.Tables(item)(0).ItemAlias) = -1
                End If
                item = Chr(Asc(item) + 1)
            End While
            mDataset.RowIndex("Encounter") = 0
        Else
            ' With no claims left, Encounter -1 marks that there is nothing to run.
            mDataset.RowIndex("Encounter") = -1
        End If

    End Sub

    ''' <summary>
    ''' Filters the claims, then fills extra columns and internal variables from a series of
    ''' per-claim lookups, and finally sorts the Claim view by the schema's sort letters. Each step
    ''' sets its own busy message and clears the shared command's parameters. It then sets its SQL
    ''' and opens and closes the connection once per claim.
    ''' </summary>
    Private Sub GetClaimReferences(ByVal ds As DataSet, ByVal schema As Schema)
        Dim arrConf() As String
        Dim transid As Integer
        Dim claimRow As DataRow
        Dim claimTbl As MapDataTable = CType(ds.Tables("Claim"), MapDataTable)
        Dim confNum As String = ""
        Dim ProviderNoBlankMessage As String = ""
        Dim hasAsb1, hasAsb2, hasAsb3, hasAsb4 As Boolean
        Dim n As Integer
        Dim dxCodes As List(Of String)
        Dim sortText As String
        Dim dateCharSQLCmd As String = ""
        Dim dxIndex As Integer = 0
        Dim dxCode As String
        Dim colText As String

        ' These are the parameters for the provider check. @Rendering and @ClaimNo are fixed at 0
        ' and 1 for every claim.
        mCommand.Parameters.Clear()
        mCommand.Parameters.Add("@CaseID", SqlDbType.Int)
        mCommand.Parameters.Add("@Rendering", SqlDbType.Int)
        mCommand.Parameters.Add("@ClaimNo", SqlDbType.Int)


        'VALIDATE PROVIDER SETTINGS - THIS SHOULD NOT REALLY HAPPEN, BUT JUST IN CASE, SINCE PROV NAME OR NPI OR SOMETHING ELSE MAY BE MISSING
        Declares.sysBusy.Message2 = CMLibrary.BusyStatusvb.MessageType.UNSTR_01
        ' Walks the rows backwards because rows are removed inside the loop. A forward walk would
        ' skip the row that follows each removal.
        For n = claimTbl.Rows.Count - 1 To 0 Step -1
            claimRow = claimTbl.Rows(n)
            ' Claims with a zero or negative amount are dropped, and their case numbers are added
            ' to the warning list.
            If CDbl(claimRow("ClaimAmount")) <= 0 Then
                ProviderNoBlankMessage += CStr(claimRow("CaseNumber")) & ", "
                claimTbl.Rows.Remove(claimRow)
                Continue For
            End If
            mCommand.CommandText = CustomSelect.GetUnstructuredStringValue.SQLCMD
            mCommand.Parameters("@CaseID").Value = claimRow("CaseCode").ToString
            mCommand.Parameters(1).Value = 0
            mCommand.Parameters(2).Value = 1

            mCommand.Connection.Open()
            ' A scalar result of 0 also drops the claim. The connection is closed in either case.
            If CType(mCommand.ExecuteScalar, Integer) = 0 Then
                ProviderNoBlankMessage += CStr(claimRow("CaseNumber")) & ", "
                claimTbl.Rows.Remove(claimRow)
            End If
            mCommand.Connection.Close()
        Next
        ' The busy display is paused while the modal warning is shown. The list keeps its trailing
        ' comma and runs in reverse table order; for example, cases 101 then 105 in the table
        ' appear as "105, 101, ".
        If Not String.IsNullOrEmpty(ProviderNoBlankMessage) Then
            Declares.sysBusy.Pause()
            MessageBox.Show(CMLibrary.VbCommon.PcHelper.ClaimsWithoutProviderDetails & "-" & ProviderNoBlankMessage, "Validating Provider Information", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Declares.sysBusy.Restart()

        End If
        ' One lookup row per claim. Integer status columns 9 and 16 apply to assigned claims, and
        ' 29 and 36 to unassigned claims with PhysicianSigDefault set. A status of 0 keeps the
        ' row's own dates; 1 and 2 copy dates from reader columns that differ for each status.
        Declares.sysBusy.Message3 = CMLibrary.BusyStatusvb.MessageType.INS3_SIG
        mCommand.Parameters.Clear()
        mCommand.CommandText = CustomSelect.GetSignatureOK.SQLCMD
        mCommand.Parameters.Add("@CaseID", SqlDbType.Int)

        For n = claimTbl.Rows.Count - 1 To 0 Step -1
            claimRow = claimTbl.Rows(n)
            mCommand.Parameters(0).Value = claimRow("CaseCode")
            mCommand.Connection.Open()
            mReader = New Csla.Data.SafeDataReader(mCommand.ExecuteReader)
            If mReader.Read Then
                ' Assigned claims use the first pair of status columns. Unassigned claims without
                ' PhysicianSigDefault are left unchanged, as are claims with no lookup row.
                If CBool(claimRow("ClaimAssigned")) Then
                    If mReader.GetInt32(9) = 0 Then
                        ' A Signature IS on file, Don't Change anything...
                        claimRow("CurrentDate") = claimRow("PatientSigDate")
                        claimRow("PatientSigDate") = claimRow("PatientSigDate")
                        claimRow("AssignSignature") = ""

                    ElseIf mReader.GetInt32(9) = 1 Then
                        ' NO Signature is on file, but a Usable one is...
                        claimRow("currentDate") = mReader.GetString(7)
                        claimRow("PatientSigDate") = mReader.GetString(12)
                        claimRow("AssignSignature") = ""

                    ElseIf mReader.GetInt32(9) = 2 Then
                        ' NO Signature is on file OR is Usable
                        claimRow("currentDate") = mReader.GetString(7)
                        claimRow("AssignSignature") = ""
                        claimRow("PatientSigDate") = mReader.GetString(14)
                    End If

                    ' Now do the same for the Releases...
                    If mReader.GetInt32(16) = 0 Then
                        ' A Signature IS on file, Don't Change anything...
                        claimRow("CurrentDate2") = claimRow("ReleaseSigDate")
                        claimRow("ReleaseSigDate") = claimRow("ReleaseSigDate")
                        claimRow("ReleaseInformation") = ""

                    ElseIf mReader.GetInt32(16) = 1 Then
                        ' NO Signature is on file, but a Usable one is...
                        claimRow("CurrentDate2") = mReader.GetString(14)
                        claimRow("ReleaseSigDate") = mReader.GetString(19)
                        claimRow("ReleaseInformation") = ""

                    ElseIf mReader.GetInt32(16) = 2 Then
                        ' NO Signature is on file OR is Usable
                        claimRow("CurrentDate2") = mReader.GetString(14)
                        claimRow("ReleaseInformation") = ""
                        claimRow("ReleaseSigDate") = mReader.GetString(21)
                    End If
                Else
                    ' If the Claim is NOT ASSIGNED and has a Default Physician Signature on File
                    If CBool(claimRow("PhysicianSigDefault")) Then
                        If mReader.GetInt32(29) = 0 Then
                            ' A Signature IS on file, Don't Change anything...
                            claimRow("CurrentDate2") = claimRow("PatientSigDate")
                            claimRow("PatientSigDate") = claimRow("PatientSigDate")
                            claimRow("AssignSignature") = ""

                        ElseIf mReader.GetInt32(29) = 1 Then
                            ' NO Signature is on file, but a Usable one is...
                            claimRow("CurrentDate2") = mReader.GetString(26)
                            claimRow("PatientSigDate") = mReader.GetString(31)
                            claimRow("AssignSignature") = ""

                        ElseIf mReader.GetInt32(29) = 2 Then
                            ' NO Signature is on file OR is Usable
                            claimRow("CurrentDate2") = mReader.GetString(28)
                            claimRow("AssignSignature") = ""
                            claimRow("PatientSigDate") = mReader.GetString(33)

                        End If

                        ' Now do the same for the Releases...
                        If mReader.GetInt32(36) = 0 Then
                            ' A Signature IS on file, Don't Change anything...
                            claimRow("CurrentDate3") = claimRow("ReleaseSigDate")
                            claimRow("ReleaseSigDate") = claimRow("ReleaseSigDate")
                            claimRow("ReleaseInformation") = ""

                        ElseIf mReader.GetInt32(36) = 1 Then
                            ' NO Signature is on file, but a Usable one is...
                            claimRow("CurrentDate3") = mReader.GetString(34)
                            claimRow("ReleaseSigDate") = mReader.GetString(38)
                            claimRow("ReleaseInformation") = ""

                        ElseIf mReader.GetInt32(36) = 2 Then
                            ' NO Signature is on file OR is Usable
                            claimRow("CurrentDate3") = mReader.GetString(35)
                            claimRow("ReleaseInformation") = ""
                            claimRow("ReleaseSigDate") = mReader.GetString(40)
                        End If
                    End If
                End If

            End If
            mCommand.Connection.Close()
            mReader.Close()
        Next

        Declares.sysBusy.Message3 = CMLibrary.BusyStatusvb.MessageType.DTE_01
        mCommand.Parameters.Clear()

        ' Diagnosis rows are ordered by the history creation date by default, or by the voucher
        ' date when gRMVersion is "1".
        colText = "h.DateTimeCreated"
        If Declares.gRMVersion = "1" Then colText = "v.VoucherDate"

        ' Diagnosis codes of the case, each prefixed with its 3 character slot number
        dateCharSQLCmd = "SELECT d.Code FROM (SELECT '01-' + v.Diagnosis1 AS Code, " & colText & _
            " AS SortDate FROM [Visit] v INNER JOIN [Case] c ON c.CaseId = v.CaseId LEFT JOIN [History] h ON h.VisitId = v.VisitId WHERE c.CaseCode = @CaseID AND ISNULL(v.Diagnosis1, '') <> '' UNION ALL SELECT '02-' + v.Diagnosis2 AS Code, " & colText & _
            " AS SortDate FROM [Visit] v INNER JOIN [Case] c ON c.CaseId = v.CaseId LEFT JOIN [History] h ON h.VisitId = v.VisitId WHERE c.CaseCode = @CaseID AND ISNULL(v.Diagnosis2, '') <> '' UNION ALL SELECT '03-' + v.Diagnosis3 AS Code, " & colText & _
            " AS SortDate FROM [Visit] v INNER JOIN [Case] c ON c.CaseId = v.CaseId LEFT JOIN [History] h ON h.VisitId = v.VisitId WHERE c.CaseCode = @CaseID AND ISNULL(v.Diagnosis3, '') <> '' UNION ALL SELECT '04-' + v.Diagnosis4 AS Code, " & colText & _
            " AS SortDate FROM [Visit] v INNER JOIN [Case] c ON c.CaseId = v.CaseId LEFT JOIN [History] h ON h.VisitId = v.VisitId WHERE c.CaseCode = @CaseID AND ISNULL(v.Diagnosis4, '') <> '' UNION ALL SELECT '05-' + v.Diagnosis5 AS Code, " & colText & _
            " AS SortDate FROM [Visit] v INNER JOIN [Case] c ON c.CaseId = v.CaseId LEFT JOIN [History] h ON h.VisitId = v.VisitId WHERE c.CaseCode = @CaseID AND ISNULL(v.Diagnosis5, '') <> '' UNION ALL SELECT '06-' + v.Diagnosis6 AS Code, " & colText & _
            " AS SortDate FROM [Visit] v INNER JOIN [Case] c ON c.CaseId = v.CaseId LEFT JOIN [History] h ON h.VisitId = v.VisitId WHERE c.CaseCode = @CaseID AND ISNULL(v.Diagnosis6, '') <> '' UNION ALL SELECT '07-' + v.Diagnosis7 AS Code, " & colText & _
            " AS SortDate FROM [Visit] v INNER JOIN [Case] c ON c.CaseId = v.CaseId LEFT JOIN [History] h ON h.VisitId = v.VisitId WHERE c.CaseCode = @CaseID AND ISNULL(v.Diagnosis7, '') <> '' UNION ALL SELECT '08-' + v.Diagnosis8 AS Code, " & colText & _
            " AS SortDate FROM [Visit] v INNER JOIN [Case] c ON c.CaseId = v.CaseId LEFT JOIN [History] h ON h.VisitId = v.VisitId WHERE c.CaseCode = @CaseID AND ISNULL(v.Diagnosis8, '') <> '' UNION ALL SELECT '09-' + v.Diagnosis9 AS Code, " & colText & _
            " AS SortDate FROM [Visit] v INNER JOIN [Case] c ON c.CaseId = v.CaseId LEFT JOIN [History] h ON h.VisitId = v.VisitId WHERE c.CaseCode = @CaseID AND ISNULL(v.Diagnosis9, '') <> '' UNION ALL SELECT '10-' + v.Diagnosis10 AS Code, " & colText & _
            " AS SortDate FROM [Visit] v INNER JOIN [Case] c ON c.CaseId = v.CaseId LEFT JOIN [History] h ON h.VisitId = v.VisitId WHERE c.CaseCode = @CaseID AND ISNULL(v.Diagnosis10, '') <> '' UNION ALL SELECT '11-' + v.Diagnosis11 AS Code, " & colText & _
            " AS SortDate FROM [Visit] v INNER JOIN [Case] c ON c.CaseId = v.CaseId LEFT JOIN [History] h ON h.VisitId = v.VisitId WHERE c.CaseCode = @CaseID AND ISNULL(v.Diagnosis11, '') <> '' UNION ALL SELECT '12-' + v.Diagnosis12 AS Code, " & colText & _
            " AS SortDate FROM [Visit] v INNER JOIN [Case] c ON c.CaseId = v.CaseId LEFT JOIN [History] h ON h.VisitId = v.VisitId WHERE c.CaseCode = @CaseID AND ISNULL(v.Diagnosis12, '') <> '') d ORDER BY d.SortDate, d.Code"
        ' Rows come back ordered by SortDate, then by Code. The two-digit slot prefix makes text
        ' order match slot order, so '09-' sorts before '10-' within the same date.
        mCommand.CommandText = dateCharSQLCmd
        mCommand.Parameters.Add("@CaseID", SqlDbType.Int)

        dxCode = ""
        For n = 0 To claimTbl.Rows.Count - 1
            claimRow = claimTbl.Rows(n)
            mCommand.Parameters(0).Value = claimRow("CaseCode")
            mCommand.Connection.Open()
            mReader = New Csla.Data.SafeDataReader(mCommand.ExecuteReader)
            ' The slots DiagnosisCode1 to DiagnosisCode12 are filled in order for each claim,
            ' starting again at 1.
            dxIndex = 1
            dxCodes = New List(Of String)
            While mReader.Read
                ' Substring(3) strips the 'NN-' prefix and leaves the bare code.
                dxCode = mReader.GetString(0).Substring(3)
                ' A code already placed for this claim is skipped. For example, rows 01-A, 02-B,
                ' 01-A give DiagnosisCode1 = A and DiagnosisCode2 = B, and no third slot is
                ' written.
                If Not dxCodes.Contains(dxCode) Then
                    claimRow(String.Format("DiagnosisCode{0}", dxIndex)) = dxCode
                    dxCodes.Add(dxCode)
                    dxIndex += 1
                    ' After the twelfth distinct code the index reaches 13 and reading stops, so
                    ' at most twelve slots are written.
                    If dxIndex = 13 Then Exit While
                End If
            End While
            mCommand.Connection.Close()
            mReader.Close()
        Next

        Declares.sysBusy.Message3 = CMLibrary.BusyStatusvb.MessageType.OPR_GPN
        mCommand.Parameters.Clear()
        mCommand.CommandText = CustomSelect.GetPolicyGroupPrimaryNumber.SQLCMD
        mCommand.Parameters.Add("@CaseID", SqlDbType.Int)
        mCommand.Parameters.Add("@Rendering", SqlDbType.Int)
        mCommand.Parameters.Add("@ClaimNo", SqlDbType.Int)
        mCommand.Parameters(1).Value = 0
        mCommand.Parameters(2).Value = 1

        ' Runs the policy lookup once per claim. Claims with no result row keep their previous
        ' values.
        For n = 0 To claimTbl.Rows.Count - 1
            claimRow = claimTbl.Rows(n)
            mCommand.Parameters(0).Value = claimRow("CaseCode")
            mCommand.Connection.Open()
            mReader = New Csla.Data.SafeDataReader(mCommand.ExecuteReader)

            If mReader.Read Then
                claimRow("GroupNumber") = mReader.GetDecimal(1)
                claimRow("OPINSGRPNO") = mReader.GetDecimal(2)
                claimRow("NameOfInsur") = claimRow("InsuredName")
                claimRow("EmploymentDate") = mReader.GetDateTime(3)
                ' OrthoDate takes the earlier of columns 4 and 5; on a tie, column 5 is used.
                If mReader.GetDateTime(4) < mReader.GetDateTime(5) Then
                    claimRow("OrthoDate") = mReader.GetDateTime(4)
                Else
                    claimRow("OrthoDate") = mReader.GetDateTime(5)
                End If
                claimRow("OrthoworkEmp") = mReader.GetString(6)
                claimRow("w7") = ""
                claimRow("EncounterCountW") = mReader.GetInt32(7)
            End If
            mCommand.Connection.Close()
            mReader.Close()
        Next

        ' Stores the decimal from column 0 of each claim's first row in the w(a) column.
        Declares.sysBusy.Message3 = CMLibrary.BusyStatusvb.MessageType.TNI_STR
        mCommand.Parameters.Clear()
        mCommand.CommandText = CustomSelect.GetTypeOfStructureNumber.SQLCMD
        mCommand.Parameters.Add("@CaseID", SqlDbType.Int)

        For n = 0 To claimTbl.Rows.Count - 1
            claimRow = claimTbl.Rows(n)
            mCommand.Parameters(0).Value = claimRow("CaseCode")
            mCommand.Connection.Open()
            mReader = New Csla.Data.SafeDataReader(mCommand.ExecuteReader)
            If mReader.Read Then
                claimRow("w(a)") = CDec(mReader.GetDecimal(0))
            End If
            mReader.Close()
            mCommand.Connection.Close()
        Next


        ' Per-claim lookup with @Rendering 0, @ClaimNum 1 and @Y 0 fixed for every claim. The
        ' first row's decimal goes to AccidentInsuranceState.
        Declares.sysBusy.Message3 = CMLibrary.BusyStatusvb.MessageType.AGE_AGP
        mCommand.Parameters.Clear()
        mCommand.CommandText = CustomSelect.getParticipationAgreedState.SQLCMD
        mCommand.Parameters.Add("@CaseID", SqlDbType.Int)
        mCommand.Parameters.Add("@Rendering", SqlDbType.Int)
        mCommand.Parameters.Add("@ClaimNum", SqlDbType.Int)
        mCommand.Parameters.Add("@Y", SqlDbType.Int)
        mCommand.Parameters("@Rendering").Value = 0
        mCommand.Parameters("@ClaimNum").Value = 1
        mCommand.Parameters("@Y").Value = 0

        For n = 0 To claimTbl.Rows.Count - 1
            claimRow = claimTbl.Rows(n)

            ' Only Process Claims that have/had an Accident Insurance provider
            If Not claimRow("AccidentCode").ToString = "3-5" Then
                ' Code 3-1 is skipped too, so only AccidentCode values other than 3-5 and 3-1
                ' reach the query.
                If claimRow("AccidentCode") = "3-1" Then Continue For

                mCommand.Parameters(0).Value = claimRow("CaseCode")

                mCommand.Connection.Open()
                mReader = New Csla.Data.SafeDataReader(mCommand.ExecuteReader)

                If mReader.Read Then
                    claimRow("AccidentInsuranceState") = mReader.GetDecimal(0)
                End If

                mCommand.Connection.Close()
                mReader.Close()
            End If
        Next

        '***** PLAN IDENTIFIER PREREQUISITE for ASB01 - 04  ********
        hasAsb1 = False
        hasAsb2 = False
        hasAsb3 = False
        hasAsb4 = False
        ' The same COUNT statement runs four times, once for each code from ASB01 to ASB04. Each
        ' flag is set when at least one active PlanIdentifier row has that code.
        mCommand.Parameters.Clear()
        mCommand.Parameters.Add("@Code", SqlDbType.VarChar, 10)
        mCommand.Parameters("@Code").Value = "ASB01"
        mCommand.CommandText = "SELECT COUNT(*) FROM PlanIdentifier WHERE IdentifierCode = @Code AND Active = 1"
        mCommand.Connection.Open()
        If CInt(mCommand.ExecuteScalar) > 0 Then
            hasAsb1 = True
        End If
        mCommand.Connection.Close()
        mCommand.CommandText = "SELECT COUNT(*) FROM PlanIdentifier WHERE IdentifierCode = @Code AND Active = 1"
        mCommand.Parameters("@Code").Value = "ASB02"
        mCommand.Connection.Open()
        If CInt(mCommand.ExecuteScalar) > 0 Then
            hasAsb2 = True
        End If
        mCommand.Connection.Close()
        mCommand.CommandText = "SELECT COUNT(*) FROM PlanIdentifier WHERE IdentifierCode = @Code AND Active = 1"
        mCommand.Parameters("@Code").Value = "ASB03"
        mCommand.Connection.Open()
        If CInt(mCommand.ExecuteScalar) > 0 Then
            hasAsb3 = True
        End If
        mCommand.Connection.Close()
        mCommand.CommandText = "SELECT COUNT(*) FROM PlanIdentifier WHERE IdentifierCode = @Code AND Active = 1"
        mCommand.Parameters("@Code").Value = "ASB04"
        mCommand.Connection.Open()
        If CInt(mCommand.ExecuteScalar) > 0 Then
            hasAsb4 = True
        End If
        mCommand.Connection.Close()

        ' The per-claim lookups below run only when at least one of these codes is active;
        ' otherwise no ASB column is touched.
        If hasAsb1 OrElse hasAsb2 OrElse hasAsb3 OrElse hasAsb4 Then
            Declares.sysBusy.Message3 = CMLibrary.BusyStatusvb.MessageType.ASB_YYY
            mCommand.Parameters.Clear()
            mCommand.CommandText = CustomSelect.GetPolicyGroupSecondNumber.SQLCMD
            mCommand.Parameters.Add("@Qual1", SqlDbType.VarChar)
            mCommand.Parameters.Add("@Qual2", SqlDbType.VarChar)
            mCommand.Parameters.Add("@Qual3", SqlDbType.VarChar)
            mCommand.Parameters.Add("@Qual4", SqlDbType.VarChar)
            mCommand.Parameters.Add("@PatientNo", SqlDbType.VarChar)
            mCommand.Parameters.Add("@SvcDate", SqlDbType.DateTime)
            mCommand.Parameters.Add("@Rendering", SqlDbType.Int)
            mCommand.Parameters.Add("@ClaimNo", SqlDbType.Int)
            mCommand.Parameters("@Rendering").Value = 0
            mCommand.Parameters("@ClaimNo").Value = 1

            ' Patient number and service date pick the claim. For each active code, the four
            ' qualifiers are set and the scalar goes to the matching ASBnn column: 01 and 02 use
            ' PI with P1/P2, and 03 and 04 use XV with X1/X2.
            For n = 0 To claimTbl.Rows.Count - 1
                claimRow = claimTbl.Rows(n)
                mCommand.Parameters("@PatientNo").Value = CStr(claimRow("PatientNumber"))
                mCommand.Parameters("@SvcDate").Value = CDate(claimRow("ServiceDate"))
                If hasAsb1 Then
                    mCommand.Parameters("@Qual1").Value = "ASB"
                    mCommand.Parameters("@Qual2").Value = "01"
                    mCommand.Parameters("@Qual3").Value = "PI"
                    mCommand.Parameters("@Qual4").Value = "P1"
                    mCommand.Connection.Open()
                    claimRow("ASB01") = mCommand.ExecuteScalar
                    mCommand.Connection.Close()
                End If
                If hasAsb2 Then
                    mCommand.Parameters("@Qual1").Value = "ASB"
                    mCommand.Parameters("@Qual2").Value = "02"
                    mCommand.Parameters("@Qual3").Value = "PI"
                    mCommand.Parameters("@Qual4").Value = "P2"
                    mCommand.Connection.Open()
                    claimRow("ASB02") = mCommand.ExecuteScalar
                    mCommand.Connection.Close()
                End If
                If hasAsb3 Then
                    mCommand.Parameters("@Qual1").Value = "ASB"
                    mCommand.Parameters("@Qual2").Value = "03"
                    mCommand.Parameters("@Qual3").Value = "XV"
                    mCommand.Parameters("@Qual4").Value = "X1"
                    mCommand.Connection.Open()
                    claimRow("ASB03") = mCommand.ExecuteScalar
                    mCommand.Connection.Close()
                End If
                If hasAsb4 Then
                    mCommand.Parameters("@Qual1").Value = "ASB"
                    mCommand.Parameters("@Qual2").Value = "04"
                    mCommand.Parameters("@Qual3").Value = "XV"
                    mCommand.Parameters("@Qual4").Value = "X2"
                    mCommand.Connection.Open()
                    claimRow("ASB04") = mCommand.ExecuteScalar
                    mCommand.Connection.Close()
                End If
            Next

            ' Uses the same qualifier sets against a second query keyed by case code, filling the
            ' ASBnnSec columns.
            Declares.sysBusy.Message3 = CMLibrary.BusyStatusvb.MessageType.ASB_GPN
            mCommand.Parameters.Clear()
            mCommand.CommandText = CustomSelect.GetSignature2OK.SQLCMD
            mCommand.Parameters.Add("@Qual1", SqlDbType.VarChar)
            mCommand.Parameters.Add("@Qual2", SqlDbType.VarChar)
            mCommand.Parameters.Add("@Qual3", SqlDbType.VarChar)
            mCommand.Parameters.Add("@Qual4", SqlDbType.VarChar)
            mCommand.Parameters.Add("@CaseID", SqlDbType.Int)
            mCommand.Parameters.Add("@Rendering", SqlDbType.Int)
            mCommand.Parameters.Add("@ClaimNo", SqlDbType.Int)
            mCommand.Parameters("@Rendering").Value = 0
            mCommand.Parameters("@ClaimNo").Value = 1

            For n = 0 To claimTbl.Rows.Count - 1
                claimRow = claimTbl.Rows(n)
                mCommand.Parameters("@CaseID").Value = CInt(claimRow("CaseCode"))
                If hasAsb1 Then
                    mCommand.Parameters("@Qual1").Value = "ASB"
                    mCommand.Parameters("@Qual2").Value = "01"
                    mCommand.Parameters("@Qual3").Value = "PI"
                    mCommand.Parameters("@Qual4").Value = "P1"
                    mCommand.Connection.Open()
                    claimRow("ASB01Sec") = mCommand.ExecuteScalar
                    mCommand.Connection.Close()
                End If
                If hasAsb2 Then
                    mCommand.Parameters("@Qual1").Value = "ASB"
                    mCommand.Parameters("@Qual2").Value = "02"
                    mCommand.Parameters("@Qual3").Value = "PI"
                    mCommand.Parameters("@Qual4").Value = "P2"
                    mCommand.Connection.Open()
                    claimRow("ASB02Sec") = mCommand.ExecuteScalar
                    mCommand.Connection.Close()
                End If
                If hasAsb3 Then
                    mCommand.Parameters("@Qual1").Value = "ASB"
                    mCommand.Parameters("@Qual2").Value = "03"
                    mCommand.Parameters("@Qual3").Value = "XV"
                    mCommand.Parameters("@Qual4").Value = "X1"
                    mCommand.Connection.Open()
                    claimRow("ASB03Sec") = mCommand.ExecuteScalar
                    mCommand.Connection.Close()
                End If
                If hasAsb4 Then
                    mCommand.Parameters("@Qual1").Value = "ASB"
                    mCommand.Parameters("@Qual2").Value = "04"
                    mCommand.Parameters("@Qual3").Value = "XV"
                    mCommand.Parameters("@Qual4").Value = "X2"
                    mCommand.Connection.Open()
                    claimRow("ASB04Sec") = mCommand.ExecuteScalar
                    mCommand.Connection.Close()
                End If
            Next
        End If

        '****** END ******

        mCommand.Parameters.Clear()
        Declares.sysBusy.Message3 = CMLibrary.BusyStatusvb.MessageType.LNE_SQN
        mCommand.Parameters.Clear()
        mCommand.CommandText = CustomSelect.GetAccommType.SQLCMD
        mCommand.Parameters.Add("@CaseID", SqlDbType.Int)

        Dim index As Integer
        Dim x As Integer
        Dim a As Integer
        Dim b As Integer
        Dim preSeq As Integer
        Dim seq As Integer
        Dim qualifier As String
        Dim firstFlag As String

        ' Each row carries a flag in column 0, a sequence in column 1 and a value in column 2.
        ' Within each sequence, only the first flag-0 row, the first flag-1 row, the first five
        ' flag-2 rows and the first ten flag-3 rows are kept.
        For n = 0 To claimTbl.Rows.Count - 1
            claimRow = claimTbl.Rows(n)
            mCommand.Parameters(0).Value = claimRow("CaseCode")
            mCommand.Connection.Open()
            mReader = New Csla.Data.SafeDataReader(mCommand.ExecuteReader)
            index = 0
            x = 0
            b = 0
            a = 0
            preSeq = 0
            seq = 0
            While mReader.Read
                qualifier = ""
                firstFlag = ""
                seq = mReader.GetInt32(1)
                ' A preSeq of 0 marks the start, so the first sequence seen is adopted without a
                ' reset. Any later change of sequence resets all four counters.
                If preSeq = 0 Then
                    preSeq = seq
                ElseIf preSeq <> seq Then
                    index = 0
                    x = 0
                    b = 0
                    a = 0
                    preSeq = seq
                End If
                firstFlag = mReader.GetString(0)
                ' For example, a TransactionDate T with sequence 2 gives the keys T2-P, T2-S,
                ' T2-A1 to T2-A5 and T2-D1 to T2-D10. Claims that share a TransactionDate write to
                ' the same keys.
                If firstFlag = "0" Then
                    index = index + 1
                    If index = 1 Then
                        qualifier = String.Format("{0}{1}-P", claimRow("TransactionDate"), seq)
                        mInternalSQLVars(qualifier) = CStr(mReader.GetInt32(2))
                    End If

                ElseIf firstFlag = "1" Then
                    x = x + 1
                    If x = 1 Then
                        qualifier = String.Format("{0}{1}-S", claimRow("TransactionDate"), seq)
                        mInternalSQLVars(qualifier) = CStr(mReader.GetInt32(2))
                    End If

                ElseIf firstFlag = "2" Then
                    a = a + 1
                    If a <= 5 Then
                        qualifier = String.Format("{0}{1}-A{2}", claimRow("TransactionDate"), seq, a)
                        mInternalSQLVars(qualifier) = CStr(mReader.GetInt32(2))
                    End If

                ElseIf firstFlag = "3" Then
                    b = b + 1
                    If b <= 10 Then
                        qualifier = String.Format("{0}{1}-D{2}", claimRow("TransactionDate"), seq, b)
                        mInternalSQLVars(qualifier) = CStr(mReader.GetInt32(2))
                    End If
                End If

            End While
            mReader.Close()
            mCommand.Connection.Close()
        Next

        mCommand.Parameters.Clear()
        Declares.sysBusy.Message3 = CMLibrary.BusyStatusvb.MessageType.SOF_CDE
        mCommand.Parameters.Clear()
        mCommand.CommandText = CustomSelect.GetLicenseToPracticeNumber.SQLCMD
        mCommand.Parameters.Add("@CaseID", SqlDbType.Int)

        Dim countRen As Integer
        Dim countSup As Integer
        Dim countOrd As Integer
        Dim varName As String
        Dim typeCode As String

        ' For each claim, REN and SUP keep only their first value, while ORD keeps up to ten,
        ' under the keys TransactionDate-REN, -SUP and -ORD1 to -ORD10. Counters restart per
        ' claim, but claims with the same TransactionDate overwrite each other's keys.
        For n = 0 To claimTbl.Rows.Count - 1
            claimRow = claimTbl.Rows(n)
            mCommand.Parameters(0).Value = claimRow("CaseCode")
            mCommand.Connection.Open()
            mReader = New Csla.Data.SafeDataReader(mCommand.ExecuteReader)
            countRen = 0
            countSup = 0
            countOrd = 0
            While mReader.Read
                varName = ""
                typeCode = ""
                typeCode = mReader.GetString(0)
                If typeCode = "REN" Then
                    countRen = countRen + 1
                    If countRen = 1 Then
                        varName = String.Format("{0}-REN", claimRow("TransactionDate"))
                        mInternalSQLVars(varName) = CStr(mReader.GetInt32(1))
                    End If
                ElseIf typeCode = "SUP" Then
                    countSup = countSup + 1
                    If countSup = 1 Then
                        varName = String.Format("{0}-SUP", claimRow("TransactionDate"))
                        mInternalSQLVars(varName) = CStr(mReader.GetInt32(1))
                    End If
                ElseIf typeCode = "ORD" Then
                    countOrd = countOrd + 1
                    If countOrd <= 10 Then
                        varName = String.Format("{0}-ORD{1}", claimRow("TransactionDate"), countOrd)
                        mInternalSQLVars(varName) = CStr(mReader.GetInt32(1))
                    End If
                End If
            End While
            mReader.Close()
            mCommand.Connection.Close()
        Next

        Declares.sysBusy.Message3 = CMLibrary.BusyStatusvb.MessageType.ATD_LCP
        mCommand.Parameters.Clear()
        mCommand.CommandText = CustomSelect.GetAttendantLicensePracticeNumber.SQLCMD
        mCommand.Parameters.Add("@CaseID", SqlDbType.Int)
        transid = 0

        Dim varKey As String

        For n = 0 To claimTbl.Rows.Count - 1
            claimRow = claimTbl.Rows(n)
            mCommand.Parameters(0).Value = claimRow("CaseCode")
            mCommand.Connection.Open()
            mReader = New Csla.Data.SafeDataReader(mCommand.ExecuteReader)
            While mReader.Read
                varKey = ""
                transid = mReader.GetInt32(0)
                ' One key per transaction id. A repeated id for the same TransactionDate keeps the
                ' last note.
                varKey = String.Format("{0}-NOTE{1}", claimRow("TransactionDate"), transid)
                mInternalSQLVars(varKey) = mReader.GetString(1)
            End While
            mCommand.Connection.Close()
            mReader.Close()
        Next

        ' Publishes the collected variables to db once every lookup has run.
        db.InternalVariables = mInternalSQLVars

        ' Sort the claims in the order the schema asks for
        arrConf = schema.SortString.Split(","c)
        ' Each sort letter maps to one bracketed column. For example, SortString "D,N" gives
        ' "[Case.ServiceDate],[Case.CaseNumber]" once the trailing comma is trimmed. Unknown
        ' letters add nothing, and an empty SortString gives no sort.
        sortText = ""
        For Each sortItem As String In arrConf
            Select Case sortItem
                Case "N"
                    sortText &= "[Case.CaseNumber],"
                Case "P"
                    sortText &= "[Case.PatientName],"
                Case "D"
                    sortText &= "[Case.ServiceDate],"
                Case "I"
                    sortText &= "[Case.Ins1Payer],"
                Case "R"
                    sortText &= "[Case.ProviderName],"
                Case "C"
                    sortText &= "[Case.Ins1Code],"
                Case "A"
                    sortText &= "[ClaimAmount],"
            End Select
        Next
        sortText = sortText.TrimEnd(","c)
        ' Only the DefaultView is sorted. SetOwner reads claims through this view, while the Rows
        ' collection keeps table order.
        claimTbl.DefaultView.Sort = sortText
        claimTbl.DefaultView.RowFilter = ""
        ' Commits the row removals and every edited column, so the table has no pending changes.
        claimTbl.AcceptChanges()

    End Sub

    ''' <summary>
    ''' Returns an empty result unless db and its AnsiRunner exist and the search finds a fee
    ''' schedule for the runner's current values.
    ''' </summary>
    Private Function SearchFeeScheduleCPTCode() As FeeScheduleSearchResults
        Dim search As FeeScheduleSearch = New FeeScheduleSearch
        Dim feeResults As New FeeScheduleSearchResults
        If db IsNot Nothing AndAlso db.AnsiRunner IsNot Nothing Then
            search.PopululateFromAnsiRunner(db.AnsiRunner)
            If search.HasFeeSchedule Then
                feeResults = search.SearchForTransactionCode
            End If
        End If
        Return feeResults
    End Function

    ''' <summary>
    ''' Writes the fee schedule's CPT code into ProcedureCode1 on dt's first row. It then copies the
    ''' four modifiers onto the first matching Encounter#EncounterCmnt row. Nothing changes when no
    ''' CPT code is found; otherwise dt must have at least one row.
    ''' </summary>
    Private Sub ExecuteItem_PostProcessing_SQLProcedure(ByRef dt As CMLibrary.MapDataTable, ByVal ds As CMLibrary.MapDataSet)
        Dim feeResults As FeeScheduleSearchResults = SearchFeeScheduleCPTCode()
        If (Not String.IsNullOrEmpty(feeResults.CPTCode)) Then
            Dim proc1Row As DataRow = dt.Rows(0)
            proc1Row("ProcedureCode1") = feeResults.CPTCode


            Dim childRow As DataRow
            Dim tblEncounterCmnt As CMLibrary.MapDataTable = CType(ds.Tables("Encounter#EncounterCmnt"), CMLibrary.MapDataTable)
            For i As Integer = 0 To tblEncounterCmnt.Rows.Count - 1

                childRow = tblEncounterCmnt.Rows(i)
                ' A row matches when its TransactionCode is non-empty and its DateTransaction
                ' equals the result's TransactionCode. Only the first match is updated.
                If Not String.IsNullOrEmpty(CStr(childRow("TransactionCode"))) And _
                    childRow("DateTransaction") = feeResults.TransactionCode Then
                    childRow("Mod1") = feeResults.Mod1
                    childRow("Mod2") = feeResults.Mod2
                    childRow("Mod3") = feeResults.Mod3
                    childRow("Mod4") = feeResults.Mod4
                    Exit For
                End If
            Next
        End If

    End Sub

    Public Sub MoveFirst(ByVal band As String) Implements IDataRunner.MoveFirst

    End Sub
    ''' <summary>
    ''' Runs every table of the band in schema order: SQL tables and control loops through
    ''' ExecuteItem, and function items through ExecuteObject. Running the first table resets the
    ''' band's position to its row 0, or to -1 if it is empty.
    ''' </summary>
    Public Sub RunBand(ByVal band As String) Implements IDataRunner.RunBand
        If mDataset Is Nothing OrElse mSchema Is Nothing Then Exit Sub

        Dim table As SchemaItem
        For index As Integer = 0 To mSchema.Tables(band).Count - 1
            table = mSchema.Tables(band)(index)
            If table.DataType = "Schema_Table" OrElse table.DataType = "Schema_ControlLoop" Then
                ExecuteItem(table, mDataset, mSchema)
            ElseIf table.DataType = "Map_Function" Then
                ExecuteObject(table, mDataset, mSchema)
            End If

        Next
    End Sub

    ''' <summary>
    ''' Reruns whichever of bands E and F has no control loop. It is called after the claim or
    ''' encounter changes.
    ''' </summary>
    Private Sub RunUnlinkedSelectBands()
        If mDataset Is Nothing OrElse mSchema Is Nothing Then Exit Sub
        Dim band As String = "E"
        While band <= "F"
            If mSchema.Band(band).ControlLoop = Guid.Empty Then
                RunBand(band)
            End If
            band = Chr(Asc(band) + 1)
        End While
    End Sub
    ''' <summary>
    ''' Works like RunBand but starts at table index 1. The band's first table, and so its current
    ''' row, stays untouched while its dependent tables are fetched again.
    ''' </summary>
    Private Sub RunChildBand(ByVal band As String)
        If mDataset Is Nothing OrElse mSchema Is Nothing Then Exit Sub
        Dim table As SchemaItem
        For index As Integer = 1 To mSchema.Tables(band).Count - 1
            table = mSchema.Tables(band)(index)
            If table.DataType = "Schema_Table" OrElse table.DataType = "Schema_ControlLoop" Then
                ExecuteItem(table, mDataset, mSchema)
            ElseIf table.DataType = "Map_Function" Then
                ExecuteObject(table, mDataset, mSchema)
            End If
        Next
    End Sub
#End Region

#Region " MoveNext "

    ''' <summary>
    ''' Advances the given band and reports whether a row is available. Letters E to I, C, D and J
    ''' have their own movers. A, B, K, L to O, any other letter and an empty band name simply
    ''' return True.
    ''' </summary>
    Public Function MoveNext(ByVal band As String) As Boolean Implements IDataRunner.MoveNext
        If mDataset Is Nothing OrElse mSchema Is Nothing Then Return False
        If String.IsNullOrEmpty(band) Then Return True

        Dim bShiftDataset As Boolean = True

        Select Case band
            Case "A" To "B"

            Case "E" To "I"
                Return MoveNextSelectBand(band)

            Case "C"
                Return MoveNextClaimBand(band)

            Case "D"
                Return MoveNextChargeBand(band)

            Case "J"
                Return MoveNextDrugBand(band)

            Case "K"

            Case "L" To "O"

        End Select

        Return bShiftDataset
    End Function

    ''' <summary>
    ''' Moves a select band (E to I). An index parked at -1 becomes row 0 when the band has rows,
    ''' and no query runs in that case.
    ''' </summary>
    Private Function MoveNextSelectBand(ByVal band As String) As Boolean
        Dim key As String = mSchema.Band(band).ItemAlias & "#" & mSchema.Tables(band)(0).ItemAlias

        If mDataset.RowIndex(key) = -1 Then
            If mDataset.Tables(key).Rows.Count > 0 Then
                mDataset.RowIndex(key) = 0
                Return True
            Else
                Return False
            End If
        End If

        ' Once the claim has run, b walks from the letter before this band down to A. Any
        ' control-loop band whose parameters would change on the next encounter stops the move
        ' with False.
        If mClaimHasRun Then
            Dim b As String = Chr(Asc(band) - 1)
            While b >= "A"
                If mSchema.Band(b).ControlLoop <> Guid.Empty AndAlso Not CompareNextParms(b) Then Return False
                b = Chr(Asc(b) - 1)
            End While

            ' Moving to the next encounter clears mClaimHasRun, refreshes the claim-level and
            ' unlinked tables, and parks band D at -1 so charges start over.
            If mDataset.MoveNext("Encounter") Then
                mClaimHasRun = False
                RunChildBand("C")
                RunUnlinkedSelectBands()
                mDataset.RowIndex(mSchema.Band("D").ItemAlias & "#" & mSchema.Tables("D")(0).ItemAlias) = -1
                SetOwner()
            Else
                Return False
            End If
        End If

        ' Rerunning the band sets its first table to row 0 or -1, and the return value reports
        ' which.
        RunBand(band)
        SetOwner()
        Return mDataset.RowIndex(key) > -1
    End Function
    ''' <summary>
    ''' Sets the dataset's Owner label from the current claim in the sorted view; for example,
    ''' CaseNumber 1234 gives "CLAIM # 1234". A RowIndex of -1 falls back to the first row of the
    ''' view.
    ''' </summary>
    Private Sub SetOwner()
        If mDataset.Tables("Claim").Rows.Count > 0 Then
            Dim claimRow As DataRowView
            If mDataset.RowIndex("Claim") = -1 Then
                claimRow = mDataset.Tables("Claim").DefaultView.Item(0)
            Else
                claimRow = mDataset.Tables("Claim").DefaultView.Item(mDataset.RowIndex("Claim"))
            End If
            mDataset.Owner = "CLAIM # " & claimRow("Case.CaseNumber").ToString
        Else
            mDataset.Owner = "No Claim Selected"
        End If
    End Sub
    ''' <summary>
    ''' Advances the Claim band. The first call after PrepareClaims only marks the already-prepared
    ''' claim as run. Later calls check earlier control-loop bands, move to the next claim and
    ''' refresh its dependent tables.
    ''' </summary>
    Private Function MoveNextClaimBand(ByVal band As String) As Boolean
        ' Band D's first table is parked at -1 on every call, so charges restart for whichever
        ' claim is current.
        mDataset.RowIndex(mSchema.Band("D").ItemAlias & "#" & mSchema.Tables("D")(0).ItemAlias) = -1
        If Not mClaimHasRun AndAlso mDataset.RowIndex("Encounter") = 0 Then
            mClaimHasRun = True
            Return True
        End If

        If mDataset.RowIndex("Claim") = -1 Then
            If mDataset.Tables("Claim").Rows.Count > 0 Then
                mDataset.RowIndex("Claim") = 0
                mClaimHasRun = True
                Return True
            Else
                Return False
            End If
        ElseIf mDataset.RowIndex("Claim") = mDataset.Tables("Claim").Rows.Count - 1 AndAlso mClaimHasRun Then
            Return False
        Else
            If mClaimHasRun Then
                Dim b As String = Chr(Asc(band) - 1)
                While b >= "A"
                    If mSchema.Band(b).ControlLoop <> Guid.Empty AndAlso Not CompareNextParms(b) Then Return False
                    b = Chr(Asc(b) - 1)
                End While

                ' If MoveNext fails, control reaches the end of the function, which returns the
                ' Boolean default of False.
                If mDataset.MoveNext("Claim") Then
                    SetOwner()
                    RunChildBand(band)
                    RunUnlinkedSelectBands()
                    Return True
                End If
            Else
                ' A claim whose band C has not yet run gets its child tables run here without
                ' moving.
                RunChildBand(band)
                mClaimHasRun = True
                Return True
            End If
        End If
    End Function

    ''' <summary>
    ''' Advances charge band D and appends the current charge to Owner. For example, ChargeCode A100
    ''' with DetailNumber 3 gives "CLAIM # 1234", a newline, then "CPT CODE A100 LINE# 03". Band E
    ''' is parked at -1 first, so select bands restart under each charge.
    ''' </summary>
    Private Function MoveNextChargeBand(ByVal band As String) As Boolean
        mDataset.RowIndex(mSchema.Band("E").ItemAlias & "#" & mSchema.Tables("E")(0).ItemAlias) = -1

        Dim key As String = mSchema.Band(band).ItemAlias & "#" & mSchema.Tables(band)(0).ItemAlias
        ' The newline separates the claim label from the charge suffix, so the suffix can be cut
        ' off at its first position.
        Dim keyStr As String = Environment.NewLine
        ' An index of -1 means the band has not run for this claim. Running it loads the charges
        ' and moves to row 0 when there are any.
        If mDataset.RowIndex(key) = -1 Then
            RunBand(band)
            If mDataset.RowIndex(key) > -1 Then

                Dim claimCharge As DataRow = mDataset.Tables("Charge").Rows(mDataset.RowIndex("Charge"))
                Dim cptCode As String = mDataset.Owner & keyStr & "CPT CODE " & claimCharge("ChargeCode").ToString
                cptCode &= " LINE# " & Format(claimCharge("DetailNumber"), "00")
                mDataset.Owner = cptCode

                Return True
            End If
            Return False
        ElseIf mDataset.MoveNext(key) Then
            If mDataset.Owner.Contains(keyStr) Then
                mDataset.Owner = mDataset.Owner.Substring(0, mDataset.Owner.IndexOf(keyStr))
            End If
            Dim claimCharge As DataRow = mDataset.Tables("Charge").Rows(mDataset.RowIndex("Charge"))
            Dim cptCode As String = mDataset.Owner & keyStr & "CPT CODE " & claimCharge("ChargeCode").ToString
            cptCode &= " LINE# " & Format(claimCharge("DetailNumber"), "00")
            mDataset.Owner = cptCode
            RunChildBand(band)
            Return True
        End If

        ' Once the charges are used up, the suffix is removed and only the claim label is left.
        If mDataset.Owner.Contains(keyStr) Then
            mDataset.Owner = mDataset.Owner.Substring(0, mDataset.Owner.IndexOf(keyStr))
        End If

        Return False

    End Function
    ''' <summary>
    ''' Drug band J. The first call runs the band and reports whether it has rows; later calls move
    ''' to the next row and refresh the band's child tables.
    ''' </summary>
    Private Function MoveNextDrugBand(ByVal band As String) As Boolean
        Dim key As String = mSchema.Band(band).ItemAlias & "#" & mSchema.Tables(band)(0).ItemAlias
        If mDataset.RowIndex(key) = -1 Then
            RunBand(band)
            If mDataset.RowIndex(key) > -1 Then
                Return True
            End If
            Return False
        ElseIf mDataset.MoveNext(key) Then
            RunChildBand(band)
            Return True
        Else
            Return False
        End If
    End Function

#End Region

#Region " ExecuteItem "

    ''' <summary>
    ''' Loads one schema table. Names listed in db.CustomTableNames go to ExecuteCustomItem; others
    ''' run their own SQL with parameter values read from db.AnsiRunner.
    ''' </summary>
    Private Sub ExecuteItem(ByVal item As SchemaItem, ByVal ds As MapDataSet, ByVal schema As Schema)
        If db.CustomTableNames.Contains(item.Name) Then
            ExecuteCustomItem(item, ds, schema)
        Else
            Dim dt As MapDataTable = CType(ds.Tables(schema.Band(item.Band).ItemAlias & "#" & item.ItemAlias), MapDataTable)
            ' Tables not marked as used are not queried and keep their rows and index.
            If Not dt.IsUsed Then Exit Sub

            If dt.Parms.Count > 0 Then
                Dim parm As ScriptParm
                For Each parm In dt.Parms
                    parm.Value = db.AnsiRunner.GetParmValue(parm.Name)
                Next
            End If

            ' SQL starting with SELECT or CREATE PROCEDURE, in any case, is filled into the table.
            ' Any other SQL runs without a result set and leaves the rows and RowIndex as they
            ' were.
            If dt.SQL.StartsWith("SELECT", StringComparison.InvariantCultureIgnoreCase) OrElse _
                dt.SQL.StartsWith("CREATE PROCEDURE", StringComparison.InvariantCultureIgnoreCase) Then

                ' Old rows are cleared and accepted before filling, so the table holds only this
                ' query's result.
                dt.Clear()
                dt.AcceptChanges()

                mCommand.CommandText = dt.SQL

                mCommand.Parameters.Clear()

                Dim parm As ScriptParm
                For Each parm In dt.Parms
                    mCommand.Parameters.AddWithValue(parm.Name, parm.Value)
                Next

                Try
                    mCommand.Connection.Open()
                    Using adapter As New SqlDataAdapter(mCommand)
                        ' Fill writes into the table in mDataset named dt.TableName.
                        adapter.Fill(mDataset, dt.TableName)
                    End Using
                    mCommand.Connection.Close()

                Catch ex As SqlClient.SqlException
                    ' SQL errors are logged together with the statement text and then thrown
                    ' again.
                    CMLibrary.Utilities.WriteLog("ExecuteItem -" & mCommand.CommandText & vbCrLf & ex.ToString)
                    Throw ex

                Finally
                    mCommand.Connection.Close()
                    mCommand.Parameters.Clear()

                End Try

                ' Fee schedule post-processing applies only to the table aliased c114, and only
                ' when the practice's UseFeeSchedule option is on.
                If item.ItemAlias = "c114" AndAlso Declares.practice.Options.UseFeeSchedule Then
                    ExecuteItem_PostProcessing_SQLProcedure(dt, ds)
                End If

                ' Move - Fix the RowIndex
                If dt.Rows.Count > 0 Then
                    ' The position goes back to row 0 after every load, or to -1 when the result
                    ' is empty.
                    dt.RowIndex = 0
                Else
                    dt.RowIndex = -1
                End If

            Else
                mCommand.CommandText = dt.SQL

                mCommand.Parameters.Clear()

                Dim parm As ScriptParm
                For Each parm In dt.Parms
                    mCommand.Parameters.AddWithValue(parm.Name, parm.Value)
                Next

                mCommand.Connection.Open()
                Try
                    mCommand.ExecuteNonQuery()
                Finally
                    mCommand.Connection.Close()
                    mCommand.Parameters.Clear()
                End Try

            End If


        End If
    End Sub
    ''' <summary>
    ''' Loads a custom table as a single row built from a two-column result. Column 0 is an integer
    ''' matched against each field's SQLString, and column 1 is the value as text, converted to the
    ''' field's DataType. The SQL is item.SQLString followed by item.Relation.
    ''' </summary>
    Private Sub ExecuteCustomItem(ByVal item As SchemaItem, ByVal ds As MapDataSet, ByVal schema As Schema)
        Dim dt As MapDataTable = CType(ds.Tables(schema.Band(item.Band).ItemAlias & "#" & item.ItemAlias), MapDataTable)
        If Not dt.IsUsed Then Exit Sub

        If dt.Parms.Count > 0 Then
            Dim parm As ScriptParm, value As String
            For Each parm In dt.Parms
                value = CType(db.AnsiRunner.GetParmValue(parm.Name), String)
                parm.Value = value
            Next
        End If
        dt.Clear()
        dt.AcceptChanges()

        ' Exactly one row is added after clearing, so RowIndex below always ends at 0.
        Dim row As DataRow = dt.NewRow
        dt.Rows.Add(row)

        mCommand.CommandText = item.SQLString & " " & item.Relation
        mCommand.Parameters.Clear()

        Dim scriptParm As ScriptParm
        For Each scriptParm In dt.Parms
            mCommand.Parameters.AddWithValue(scriptParm.Name, scriptParm.Value)
        Next

        mCommand.Connection.Open()
        Dim index As Integer
        Try
        Using reader As New Csla.Data.SafeDataReader(mCommand.ExecuteReader)
            While reader.Read
                index = reader.GetInt32(0)
                For Each field As SchemaItem In schema.Fields(item.ID)
                    ' For example, result row (3, "12.50") with a System.Decimal field whose
                    ' SQLString is "3" stores 12.50. Only the first field with a matching number
                    ' is set.
                    If CType(field.SQLString, Integer) = index Then
                        ' Conversion errors are swallowed and leave that column DBNull. Data types
                        ' other than the five listed are not written.
                        Try
                            Select Case field.DataType

                                Case "System.Decimal"
                                    row(field.ItemAlias) = CType(reader.GetString(1), Decimal)
                                Case "System.DateTime"
                                    row(field.ItemAlias) = CType(reader.GetString(1), Date)
                                Case "System.Int32"
                                    row(field.ItemAlias) = CType(reader.GetString(1), Integer)
                                Case "System.Double"
                                    row(field.ItemAlias) = CType(reader.GetString(1), Double)
                                Case "System.String"
                                    row(field.ItemAlias) = reader.GetString(1)
                            End Select
                        Catch ex As Exception

                        End Try
                        Exit For
                    End If
                Next
            End While
        End Using
        Finally
            mCommand.Connection.Close()
            mCommand.Parameters.Clear()
        End Try

        ' Move - Fix the RowIndex
        If dt.Rows.Count > 0 Then
            dt.RowIndex = 0
        Else
            dt.RowIndex = -1
        End If

    End Sub

#End Region

#Region " ExecuteObject "

    ''' <summary>
    ''' Handles function items, but only the alias eob does any work. It refills the table from the
    ''' claim-level EOB under band alias Claim, or from the service-level EOB under band alias
    ''' Charge. Aliases ast, osh, tfl and all others leave the table as it is.
    ''' </summary>
    Private Sub ExecuteObject(ByVal item As SchemaItem, ByVal ds As MapDataSet, ByVal schema As Schema)
        Dim dt As MapDataTable = CType(ds.Tables(schema.Band(item.Band).ItemAlias & "#" & item.ItemAlias), MapDataTable)
        If Not item.ItemAlias = "ast" And _
           Not item.ItemAlias = "osh" And _
           Not item.ItemAlias = "tfl" Then
            If dt.IsUsed Then
                Select Case item.ItemAlias
                    Case "eob"
                        dt.Clear()
                        dt.AcceptChanges()
                        Select Case schema.Band(item.Band).ItemAlias
                            Case "Claim"
                                EOB.ToDataTable(dt, FetchClaimEOB())
                            Case "Charge"
                                EOB.ToDataTable(dt, FetchServiceEOB())
                        End Select
                End Select
            End If
        End If

    End Sub

#End Region

#Region " Compare Next Parms "

    ''' <summary>
    ''' Checks whether the band's first table would get the same parameter values on the next
    ''' encounter. It returns True when the SQL has no @ parameters and False when there is no next
    ''' encounter. Otherwise it compares the values pairwise as text.
    ''' </summary>
    Private Function CompareNextParms(ByVal band As String) As Boolean
        ' Load the Parameters and assign the values of the CHILD BANDS Query's Parms
        Dim schemaItem As SchemaItem = mSchema.Tables(band)(0)
        Dim parm As ScriptParm
        Dim parms As ArrayList
        Dim type As String = ""

        ' Load the Previous Parameters
        parms = Scripting.FindParms(schemaItem.SQLString & schemaItem.Relation, "@")
        ' Current values are read before moving. After MoveNext("Encounter"), the same parameters
        ' are read again to get the next encounter's values.
        If parms.Count > 0 Then
            For Each parm In parms
                parm.Value = db.AnsiRunner.GetParmValue(parm.Name)
            Next
        Else
            Return True
        End If

        ' Load the Next Parameters
        If Not mDataset.MoveNext("Encounter") Then Return False

        Dim nextParms As ArrayList = Scripting.FindParms(schemaItem.SQLString & schemaItem.Relation, "@")
        Dim nextParm As ScriptParm
        If nextParms.Count > 0 Then
            For Each nextParm In nextParms
                nextParm.Value = db.AnsiRunner.GetParmValue(nextParm.Name)
            Next
        End If

        ' Both lists come from the same SQL, so they line up by index. Encounter is moved back in
        ' both outcomes, which restores the caller's position.
        For i As Integer = 0 To parms.Count - 1
            parm = CType(parms(i), ScriptParm)
            nextParm = CType(nextParms(i), ScriptParm)
            If Not parm.Value.ToString = nextParm.Value.ToString Then
                mDataset.MovePrevious("Encounter")
                Return False
            End If
        Next

        mDataset.MovePrevious("Encounter")
        Return True
    End Function

#End Region

#Region " Fetch Table "

    ''' <summary>
    ''' Fills a table from its SQL and the parameter values already stored on it. Parameters are
    ''' added to whatever the shared command already holds, so it must be empty beforehand; they are
    ''' cleared afterwards.
    ''' </summary>
    Public Sub FetchTable(ByVal table As MapDataTable) Implements IDataRunner.FetchTable
        mCommand.CommandText = table.SQL
        Dim parm As ScriptParm
        For Each parm In table.Parms
            mCommand.Parameters.AddWithValue(parm.Name, parm.Value)
        Next
        mCommand.Connection.Open()
        Dim sqlDA As New SqlDataAdapter(mCommand)
        Try
            sqlDA.Fill(mDataset, table.TableName)
        Finally
            mCommand.Connection.Close()
            sqlDA.Dispose()
            mCommand.Parameters.Clear()
        End Try

        ' RowIndex is set to 0 even when the result is empty.
        mDataset.RowIndex(table.TableName) = 0

    End Sub


    ''' <summary>
    ''' Both EOB fetches hand the shared command to Utilities, so they must not overlap with another
    ''' query on it.
    ''' </summary>
    Private Function FetchClaimEOB() As EOB
        Return Utilities.FetchClaimEOB(mCommand)
    End Function

    Private Function FetchServiceEOB() As EOB
        Return Utilities.FetchServiceEOB(mCommand)
    End Function

#End Region

End Class
