' Loads a MapDataSet for claim printing, using the tables and fields that a Schema defines, and
' serves it through the IDataRunner interface. AddTables creates empty band tables plus receiver
' and EOB tables. RunPreProcess and RunHeader fill fixed bands. PrepareClaims filters and enriches
' the "CL" rows, then puts "CLM" on its first row and runs the claim-related bands. MoveNext then
' steps through claims, charges and drugs, refetching dependent tables and rebuilding the
' dataset's Owner string. Every query issued here goes through one SqlCommand whose connection is
' opened and closed around each call. Most public members return at once when the dataset or
' schema is Nothing.
Imports CMLibrary
Imports Csla
Imports Csla.Data
Imports System.Data.SqlClient
Imports System.Text

''' <summary>
''' Row positions live in the dataset's RowIndex map, keyed by table name. The only cursor state the
''' runner keeps itself is the claim-run flag.
''' </summary>
Public Class EditDataRunner
    Implements CMLibrary.IDataRunner

    ''' <summary>
    ''' The one command reused by every query in this class and handed to the EOB helpers.
    ''' Parameters added with AddWithValue accumulate, so each step clears the collection before
    ''' building its own.
    ''' </summary>
    Private mCommand As SqlCommand = Nothing
    ''' <summary>
    ''' Reassigned for each claim row inside GetClaimReferences, and closed again at the end of that
    ''' row's pass.
    ''' </summary>
    Private mReader As SafeDataReader = Nothing
    Private mDataset As MapDataSet = Nothing
    Private mSchema As Schema = Nothing
    ''' <summary>
    ''' Set to True by MoveNextClaimBand once a claim position has been established. Later calls use
    ''' it to detect the last claim and to decide whether earlier bands need rerunning.
    ''' </summary>
    Private mClaimHasRun As Boolean = False

    Public Sub New()
        mCommand = New SqlCommand
        ' The connection string comes from db.PracticeConnectionString. The connection stays
        ' closed until each individual execution opens it.
        mCommand.Connection = New SqlConnection(db.PracticeConnectionString)
        mCommand.CommandType = CommandType.Text
        ' A CommandTimeout of 0 makes SqlCommand wait with no time limit, so long claim queries
        ' are never cut off.
        mCommand.CommandTimeout = 0
    End Sub
    ''' <summary>
    ''' This property and schema must both be assigned before any run method; those methods check
    ''' both and do nothing otherwise.
    ''' </summary>
    Public Property dataset() As MapDataSet Implements IDataRunner.dataset
        Get
            Return mDataset
        End Get
        Set(ByVal value As MapDataSet)
            mDataset = value
        End Set
    End Property
    Public Property schema() As Schema Implements IDataRunner.schema
        Get
            Return mSchema
        End Get
        Set(ByVal value As Schema)
            mSchema = value
        End Set
    End Property
    Public Sub AddTables() Implements IDataRunner.AddTables
        If mDataset Is Nothing OrElse mSchema Is Nothing Then Return
        '******add all the schema tables to the dataset
        For Each band As SchemaItem In mSchema.Bands
            ' Walks every table of every band, so the table set matches the schema exactly.
            For Each table As SchemaItem In mSchema.Tables(band.Band)
                ' Entries typed "Object" get no table here; ExecuteObject later looks up their
                ' tables by name and returns if none exists.
                If table.DataType <> "Object" Then
                    mDataset.AddTable(CreateDataTable(band, table, mSchema))
                End If
            Next
        Next

        '******we need to add the billing provider to the receiver table;
        Dim id As String = mDataset.Tables("RCV").Rows(mDataset.RowIndex("GC")).Item("ID").ToString
        ' The receiver ID is read from an "RCV" table at the row that RowIndex("GC") gives, so
        ' both must already be present in the dataset before this call.
        mDataset.AddTable(Receiver.ToDataTable(Receiver.GetReceiver(id)))
        ' Two EOB tables are added: one built from an EOB with ClaimEOB True, one with it False.
        ' Their table names come from EOB.ToDataTable.
        Dim eobItem As New EOB
        eobItem.ClaimEOB = True
        mDataset.AddTable(EOB.ToDataTable(eobItem))

        eobItem = New EOB
        eobItem.ClaimEOB = False
        mDataset.AddTable(EOB.ToDataTable(eobItem))
    End Sub
    ''' <summary>
    ''' Names the table "&lt;band alias&gt;_&lt;table alias&gt;", e.g. band alias "MA" and table
    ''' alias "CHG" give "MA_CHG". This is the same key that ExecuteItem, ExecuteObject and
    ''' GetDataParmValue rebuild to find the table. The "@" parameters found in the generated SQL
    ''' are stored on the table for filling at run time.
    ''' </summary>
    Private Shared Function CreateDataTable(ByVal band As SchemaItem, ByVal table As SchemaItem, ByVal schema As Schema) As MapDataTable
        Dim dt As New MapDataTable
        dt.TableName = band.ItemAlias & "_" & table.ItemAlias
        dt.SQL = SchemaItem.BuildSQL(table, schema)
        dt.Parms = Scripting.FindParms(dt.SQL, "@")

        Dim dc As DataColumn
        For Each field As SchemaItem In schema.Fields(table.ID)
            dc = New DataColumn
            dc.ColumnName = field.ItemAlias
            dc.DataType = Type.GetType(field.DataType)
            ' Only String columns receive a MaxLength, taken from the field's Size.
            If field.DataType = "String" Then dc.MaxLength = field.Size
            dt.Columns.Add(dc)
        Next
        Return dt
    End Function
    Public Sub RunPreProcess() Implements IDataRunner.RunPreProcess
        If mDataset Is Nothing OrElse mSchema Is Nothing Then Return

        '*****Fetch unlinked single row tables
        RunBand("A")
        ' Order matters: tables fetched later read their parameter values from the current rows of
        ' tables fetched earlier, through GetDataParmValue.
        RunBand("D")
        RunBand("H")
    End Sub
    Public Sub RunHeader() Implements IDataRunner.RunHeader
        If mDataset Is Nothing OrElse mSchema Is Nothing Then Return

        ' The header stage fetches only band "H2".
        RunBand("H2")
    End Sub
    Public Sub PrepareClaims() Implements IDataRunner.PrepareClaims
        If mDataset Is Nothing OrElse mSchema Is Nothing Then Return

        GetClaimReferences(mDataset, mSchema)

        '*****Fetch allowable billing provider
        Dim dr As DataRow = mDataset.Tables("CLM").Rows(mDataset.RowIndex("CLM"))
        ' This lookup runs before the row-count check below, so CLM's RowIndex must already point
        ' at an existing row when PrepareClaims is called.
        Dim rcv As Receiver = Receiver.GetReceiver(dr("ProviderID"))
        Dim dt As MapDataTable = Receiver.ToDataTable(rcv)

        '*****Fetch Claims
        mDataset.RowIndex("CL") = 0
        ' With claims present, CLM goes to row 0 and the Owner becomes "CLM" plus that row's ID.
        ' Band J's dependent tables are fetched next, then bands B through G.
        If mDataset.Tables("CLM").Rows.Count > 0 Then
            mDataset.RowIndex("CLM") = 0

            '*****set the owner after changing to clm table
            SetOwner()
            '*****Fetch claim child tables
            RunChildBand("J")

            '*****Fetch other parent tables
            Dim band As String = "B"
            ' Strings compare here, and Chr(Asc(band) + 1) steps one letter at a time, so the loop
            ' runs B, C, D, E, F, G and stops once band becomes "H".
            Do While band <= "G"
                RunBand(band)
                band = Chr(Asc(band) + 1)
            Loop
            ' Puts CLM back on its first row after the band runs, so claim iteration starts from
            ' row 0 whatever those runs did to the position.
            mDataset.RowIndex("CLM") = 0
        Else
            ' -1 marks "no claim rows". SetOwner and MoveNextClaimBand read this value.
            mDataset.RowIndex("CLM") = -1
        End If
    End Sub
    ''' <summary>
    ''' Works in place on table "CL". In order, it drops unusable claims and warns about them, fills
    ''' occurrence codes, collects up to eight other-occurrence codes, sets payment fields, and runs
    ''' the physician qualifier lookups. It ends by committing the edits. Later passes see only the
    ''' rows that survived the first pass.
    ''' </summary>
    Private Sub GetClaimReferences(ByVal ds As DataSet, ByVal schema As Schema)
        Dim dr As DataRow
        Dim dt As MapDataTable = CType(ds.Tables("CL"), MapDataTable)
        Dim errors As String = ""
        Dim clp As String = ""
        Dim strSQL As String = ""
        Dim intY As Integer = 0
        mCommand.Parameters.Clear()
        mCommand.Parameters.Add("@CLID", SqlDbType.Int)
        sysBusy.Message2 = "Checking for Errors in the Claims."
        ' Runs from the last row down, so removing row intX never shifts a row that has not yet
        ' been visited.
        For intX As Integer = dt.Rows.Count - 1 To 0 Step -1
            dr = dt.Rows(intX)
            ' Rows whose IsClaimMastered converts to zero or less are dropped without any query.
            ' Their CLN goes into the warning list, e.g. "1001, 1002, ".
            If CDbl(dr("IsClaimMastered")) <= 0 Then
                clp = clp & CStr(dr("CLN")) & ", "
                dt.Rows.Remove(dr)
            Else
                mCommand.CommandText = "SELECT CompoundParentRecord FROM CL WHERE ID=@CLID"
                mCommand.Parameters("@CLID").Value = dr("ID").ToString
                mCommand.Connection.Open()
                ' A missing CL row returns Nothing, which CInt turns into 0. It is therefore
                ' dropped the same way as a claim with no compound parent.
                If CInt(mCommand.ExecuteScalar()) = 0 Then
                    clp = clp & CStr(dr("CLN")) & ", "
                    dt.Rows.Remove(dr)
                End If
                mCommand.Connection.Close()
            End If
        Next intX
        If Not String.IsNullOrEmpty(clp) Then
            ' The busy indicator is paused around the modal warning and restarted after the user
            ' dismisses it.
            sysBusy.Pause()
            MessageBox.Show("Error, claim 'CP' is not assigned. These claims will not be printed: " & clp, "LORVOMEX Printing", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            sysBusy.Restart()
        End If

        '*******occurrence test 
        sysBusy.Message3 = "Checking for Occurrence Codes..."
        ' This command uses only @CLID, added again below after the clear.
        mCommand.Parameters.Clear()
        mCommand.CommandText = "SELECT COUNT(*) AS occ FROM CL a INNER JOIN CLCLAIMOCCURRENCE b ON a.ClaimOccurrence" & _
                "= b.ID WHERE a.ID =@CLID"
        mCommand.Parameters.Add("@CLID", SqlDbType.Int)
        ' Runs only over the rows that survived the removal pass above.
        For intX As Integer = dt.Rows.Count - 1 To 0 Step -1
            dr = dt.Rows(intX)
            mCommand.Parameters(0).Value = dr("ID")
            mCommand.Connection.Open()

            mReader = New Csla.Data.SafeDataReader(mCommand.ExecuteReader)
            If mReader.Read Then

                ' Claims that include services take the fallback values
                ' OccurrenceToUseIfServiceOcc and OccurrenceDateToUseIfServiceOcc when the count
                ' is 0. A count of 1 takes code and from-date. A count of 2 takes code and org
                ' name, with the date blank. Any other count leaves the fields as they were.
                If dr("IsClaimIncludingService") Then
                    If mReader.GetInt32("occ") = 0 Then
                        dr("ClaimOccurrenceCode") = dr("OccurrenceToUseIfServiceOcc")
                        dr("ClaimOccurrenceDate") = dr("OccurrenceDateToUseIfServiceOcc")
                        dr("ClaimOccurrenceOrgName") = ""
                    ElseIf mReader.GetInt32("occ") = 1 Then
                        dr("ClaimOccurrenceCode") = mReader.GetString("Code")
                        dr("ClaimOccurrenceDate") = mReader.GetString("FromDate")
                        dr("ClaimOccurrenceOrgName") = ""
                    ElseIf mReader.GetInt32("occ") = 2 Then
                        dr("ClaimOccurrenceCode") = mReader.GetString("Code")
                        dr("ClaimOccurrenceDate") = ""
                        dr("ClaimOccurrenceOrgName") = mReader.GetString("Address1")

                    End If

                    ' The span fields follow the same 0/1/2 scheme, keyed on the OCC2Z column.
                    If mReader.GetInt32("OCC2Z") = 0 Then
                        dr("OccurrenceSpanCode") = dr("OccurrenceToUseIfServiceOcc")
                        dr("OccurrenceSpanFromDate") = dr("OccurrenceDateToUseIfServiceOcc")
                        dr("ClaimOccurrenceOrgNameC") = ""
                    ElseIf mReader.GetInt32("OCC2Z") = 1 Then
                        dr("OccurrenceSpanCode") = mReader.GetString("Code")
                        dr("OccurrenceSpanFromDate") = mReader.GetString("FromDate")
                        dr("ClaimOccurrenceOrgNameC") = ""
                    ElseIf mReader.GetInt32("OCC2Z") = 2 Then
                        dr("OccurrenceSpanCode") = mReader.GetString("Code")
                        dr("OccurrenceSpanFromDate") = ""
                        dr("ClaimOccurrenceOrgNameC") = mReader.GetString("Address1")
                    End If

                ElseIf dr("IsClaimOnly") Then
                    ' Claim-only rows use the same 0/1/2 rules for the occurrence fields. Rows
                    ' with neither flag set are left unchanged.
                    If mReader.GetInt32("occ") = 0 Then
                        dr("ClaimOccurrenceCode") = dr("OccurrenceToUseIfServiceOcc")
                        dr("ClaimOccurrenceDate") = dr("OccurrenceDateToUseIfServiceOcc")
                        dr("ClaimOccurrenceOrgName") = ""

                    Else : If mReader.GetInt32("occ") = 1 Then
                            ' This If sits after "Else :" on the line above, so it is only
                            ' evaluated when the count is not 0.
                            dr("ClaimOccurrenceCode") = mReader.GetString("Code")
                            dr("ClaimOccurrenceDate") = mReader.GetString("FromDate")
                            dr("ClaimOccurrenceOrgName") = ""
                        ElseIf mReader.GetInt32("occ") = 2 Then
                            dr("ClaimOccurrenceCode") = mReader.GetString("Code")
                            dr("ClaimOccurrenceDate") = ""
                            dr("ClaimOccurrenceOrgName") = mReader.GetString("Address1")

                        End If
                    End If

                    ' For claim-only rows the span fields are keyed on OCC2X instead of OCC2Z.
                    If mReader.GetInt32("OCC2X") = 0 Then
                        dr("OccurrenceSpanCode") = dr("OccurrenceToUseIfServiceOcc")
                        dr("OccurrenceSpanFromDate") = dr("OccurrenceDateToUseIfServiceOcc")
                        dr("ClaimOccurrenceOrgNameC") = ""
                    ElseIf mReader.GetInt32("OCC2X") = 1 Then
                        dr("OccurrenceSpanCode") = mReader.GetString("Code")
                        dr("OccurrenceSpanFromDate") = mReader.GetString("FromDate")
                        dr("ClaimOccurrenceOrgNameC") = ""
                    ElseIf mReader.GetInt32("OCC2X") = 2 Then
                        dr("OccurrenceSpanCode") = mReader.GetString("Code")
                        dr("OccurrenceSpanFromDate") = ""
                        dr("ClaimOccurrenceOrgNameC") = mReader.GetString("Address1")
                    End If

                End If
            End If
            mCommand.Connection.Close()
            mReader.Close()
        Next intX


        '***********Filter the allowed Other occurrence
        sysBusy.Message3 = "Checking for Additional Occurrence Records..."
        mCommand.Parameters.Clear()

        ' Only other-occurrence numbers equal to one of the five parameters qualify, and they
        ' arrive in ascending order. @CLID is added last, so it is always addressed by name.
        strSQL = "SELECT c.OtherOccurrenceNumber FROM" & _
                 " CL a INNER JOIN CLCLAIMOCCURRENCE b" & _
                 " ON a.ID = b.RowID" & _
                 " INNER JOIN CLCLAIMOTHEROCCURRENCE c" & _
                 " ON c.RowID = b.ID" & _
                 " WHERE a.ID = @CLID" & _
                 " AND (c.OtherOccurrenceNumber = @OI1" & _
                 " OR c.OtherOccurrenceNumber = @OI2" & _
                 " OR c.OtherOccurrenceNumber = @OI3" & _
                 " OR c.OtherOccurrenceNumber = @OI4" & _
                 " OR c.OtherOccurrenceNumber = @OI5)" & _
                 " ORDER BY c.OtherOccurrenceNumber"

        mCommand.Parameters.AddWithValue("@OI1", "1")
        mCommand.Parameters.AddWithValue("@OI2", "2")
        mCommand.Parameters.AddWithValue("@OI3", "3")
        mCommand.Parameters.AddWithValue("@OI4", "4")
        mCommand.Parameters.AddWithValue("@OI5", "5")

        mCommand.CommandText = strSQL

        mCommand.Parameters.Add("@CLID", SqlDbType.Int)
        Dim code As String = ""

        ' This pass visits rows forward because no rows are removed here.
        For intX As Integer = 0 To dt.Rows.Count - 1
            dr = dt.Rows(intX)
            mCommand.Parameters("@CLID").Value = dr("ID")
            mCommand.Connection.Open()

            mReader = New Csla.Data.SafeDataReader(mCommand.ExecuteReader)
            ' The slot counter restarts at 1 for every claim, so each row fills ClaimOccurrence1
            ' upward. Slots beyond the codes found keep their earlier values.
            intY = 1
            Dim otherOCC As New List(Of String)
            While mReader.Read
                code = mReader.GetString(0).Substring(2)
                ' A code already placed for this claim is skipped, so each code occupies at most
                ' one slot.
                If Not otherOCC.Contains(code) Then
                    dr(String.Format("ClaimOccurrence{0}", intY)) = code
                    otherOCC.Add(code)
                    intY += 1
                    ' The loop stops once slot 8 is filled, capping the codes at eight per claim;
                    ' e.g. a ninth distinct code is ignored.
                    If intY = 9 Then
                        Exit While
                    End If
                End If
            End While
            mCommand.Connection.Close()
            mReader.Close()
        Next intX

        '**************Filter the AMOUNTS
        sysBusy.Message3 = "Checking for Amount Code..."
        mCommand.Parameters.Clear()

        ' Picks a single CLAMOUNTS row for the claim, the lowest AmountType, and skips claims
        ' whose amount is zero and whose amount date equals the sentinel date in the filter.
        mCommand.CommandText = "SELECT TOP 1 a.Amount,a.AmountDate,b.* FROM" & _
                            " CL a INNER JOIN  CLAMOUNTS b" & _
                            " ON a.ID = b.RowID" & _
                            " WHERE a.ID = @CLID AND (A.Amount <> 0 OR A.AmountDate<>'1899-12-30')" & _
                            " ORDER BY b.AmountType"

        mCommand.Parameters.Add("@CLID", SqlDbType.Int)
        mCommand.Parameters.Add("@CODE", SqlDbType.Int)
        mCommand.Parameters("@CODE").Value = 0
        For intX As Integer = 0 To dt.Rows.Count - 1
            dr = dt.Rows(intX)
            ' Parameters(0) is @CLID because it was added first.
            mCommand.Parameters(0).Value = dr("ID")
            mCommand.Connection.Open()

            mReader = New Csla.Data.SafeDataReader(mCommand.ExecuteReader)
            If mReader.Read Then
                dr("PayerPaymentAmount") = dr("ClaimLevelPaymentAmount")
                dr("PayerPaymentAmount") = dr("ClaimLevelPaymentDate")
                dr("PayerPaymentDate") = mReader.GetDateTime("AmountDate")
                ' The claim-level payment date receives the earlier of the two values read.
                If mReader.GetDateTime("Amount") < mReader.GetDateTime("AmountDate") Then
                    dr("ClaimLevelPaymentDate") = mReader.GetDateTime("Amount")
                Else
                    dr("ClaimLevelPaymentDate") = mReader.GetDateTime("AmountDate")
                End If
                dr("ClaimLevelPaymentAmount") = mReader.GetString("AmountType")
                dr("PayerPaymentAmount") = ""
                dr("PayerPaymentDate") = mReader.GetInt32("AmountQualifier")
            End If
            mReader.Close()
            mCommand.Connection.Close()
        Next intX

        '**************Attending Physician ID qualifier 
        Dim ap As Boolean = False
        ' These four flags are computed once, before any per-claim loop, and then apply to every
        ' claim row below.
        Dim OfPhy As Boolean = False
        Dim RefPhy As Boolean = False
        Dim sur As Boolean = False
        mCommand.Parameters.Clear()
        mCommand.Parameters.Add("@CLID", SqlDbType.VarChar, 10)

        '*****Attending Physician count
        mCommand.CommandText = "SELECT COUNT(b.AttendingProcedure) AS AdPhyaP FROM CL a INNER JOIN " & _
        "CLCLAIM b ON a.ID=b.RowID WHERE a.ID =@CLID"
        mCommand.Parameters("@CLID").Value = ""
        mCommand.Connection.Open()
        ' A count above zero sets the attending flag. The next three queries set their flags the
        ' same way.
        If CInt(mCommand.ExecuteScalar()) > 0 Then
            ap = True
        End If

        mCommand.Connection.Close()

        '*****Operating Physician count
        mCommand.CommandText = "SELECT COUNT(a.CLID) AS OfPhy FROM CL a INNER JOIN " & _
        "CL2PROCCARE b ON a.CLID=b.CL2PROCID WHERE a.CLID =@CLID"
        mCommand.Parameters("@CLID").Value = ""

        mCommand.Connection.Open()
        If CInt(mCommand.ExecuteScalar()) > 0 Then
            OfPhy = True
        End If

        mCommand.Connection.Close()

        '*****Referring Physician count
        mCommand.CommandText = "SELECT COUNT(a.CLID) AS RefPhy FROM CL a INNER JOIN " & _
        "CL2PROCCARE b ON a.CLID=b.CL2PROCID WHERE a.CLID =@CLID"
        mCommand.Parameters("@CLID").Value = ""
        mCommand.Connection.Open()
        If CInt(mCommand.ExecuteScalar()) > 0 Then
            RefPhy = True
        End If

        mCommand.Connection.Close()

        '*****Surgeon count
        mCommand.CommandText = "SELECT COUNT(b.Surgeon) AS Sur FROM CL a INNER JOIN " & _
        "CLCLAIM b ON a.ID=b.RowID WHERE a.ID =@CLID"
        mCommand.Parameters("@CLID").Value = ""
        mCommand.Connection.Open()
        If CInt(mCommand.ExecuteScalar()) > 0 Then
            sur = True
        End If

        mCommand.Connection.Close()

        ' When ap is False, any one of the other three flags jumps to the lookups. When all four
        ' are False, the jump to dis skips them. When ap is True, control simply falls through to
        ' dr1.
        If ap = False Then
            If OfPhy = True Then GoTo dr1
            If RefPhy = True Then GoTo dr1
            If sur = True Then GoTo dr1
        End If
        If ap = False Then GoTo dis

' The lookups below run only when at least one of the four flags is set.
dr1:
        sysBusy.Message3 = "Checking for Attending Physician ID..."
        mCommand.Parameters.Clear()
        ' @CLID comes first among the parameters added after this, and @CLF carries a date.
        mCommand.CommandText = "SELECT a.ClaimNumber, b.AttendingProcedure, c.ID AS ProcCare, d.MedicaidResubmitCode, " & _
                "d.OriginalReferenceNumber,c.CareProviderInfoID " & _
                "FROM CL a, CLCLAIM b, CL2PROCCARE c, CL2CPI d " & _
                "WHERE a.ID = @CLID AND b.AttendingProcedure ='AP' AND " & _
                "c.ID = d.RowID"

        mCommand.Parameters.Add("@CLID", SqlDbType.VarChar)
        mCommand.Parameters.Add("@CLN", SqlDbType.VarChar)
        mCommand.Parameters.Add("@MDCR", SqlDbType.VarChar)
        mCommand.Parameters.Add("@ORN", SqlDbType.VarChar)
        mCommand.Parameters.Add("@PCL", SqlDbType.VarChar)
        mCommand.Parameters.Add("@CLF", SqlDbType.DateTime)

        For intX As Integer = 0 To dt.Rows.Count - 1
            dr = dt.Rows(intX)
            mCommand.Parameters("@CLID").Value = CStr(dr("ID"))
            ' CDate requires OccurrenceDateToUseIfServiceOcc to hold a value convertible to a date
            ' on every remaining row; otherwise it throws.
            mCommand.Parameters("@CLF").Value = CDate(dr("OccurrenceDateToUseIfServiceOcc"))
            ' Each set flag fills its own column with the scalar result, using a fixed set of
            ' qualifier values: ap fills AttendacClonPhyCred, OfPhy fills OpPhyCred, RefPhy fills
            ' ReferringPhysNum, and sur fills SurgLocCode.
            If ap = True Then
                mCommand.Parameters("@CLN").Value = "AP"
                mCommand.Parameters("@MDCR").Value = "1A"
                mCommand.Parameters("@ORN").Value = "AP"
                mCommand.Parameters("@PCL").Value = "La1"
                mCommand.Connection.Open()
                dr("AttendacClonPhyCred") = mCommand.ExecuteScalar()
                mCommand.Connection.Close()
            End If
            If OfPhy = True Then
                mCommand.Parameters("@CLN").Value = "DQ"
                mCommand.Parameters("@MDCR").Value = "1B"
                mCommand.Parameters("@ORN").Value = "DQ"
                mCommand.Parameters("@PCL").Value = "Lb1"
                mCommand.Connection.Open()
                dr("OpPhyCred") = mCommand.ExecuteScalar()
                mCommand.Connection.Close()
            End If

            If RefPhy = True Then
                mCommand.Parameters("@CLN").Value = "P3"
                mCommand.Parameters("@MDCR").Value = "D"
                mCommand.Parameters("@ORN").Value = "P3"
                mCommand.Parameters("@PCL").Value = "Ld1"
                mCommand.Connection.Open()
                dr("ReferringPhysNum") = mCommand.ExecuteScalar()
                mCommand.Connection.Close()
            End If

            If sur = True Then
                mCommand.Parameters("@CLN").Value = "82"
                mCommand.Parameters("@MDCR").Value = "82"
                mCommand.Parameters("@ORN").Value = "82"
                mCommand.Parameters("@PCL").Value = "Lf1"
                mCommand.Connection.Open()
                dr("SurgLocCode") = mCommand.ExecuteScalar()
                mCommand.Connection.Close()
            End If
        Next
        '**************Attending Physician ID qualifier 
        sysBusy.Message3 = "Checking for Referring Physcian Verification..."
        mCommand.Parameters.Clear()
        ' A second lookup pass over the same rows, with @CLID now typed Int. It writes OpPhyCred,
        ' ReferringPhysNum and SurgLocCode again, replacing the first pass's values whenever their
        ' flags are set. AttendacClonPhyCred is not written again.
        mCommand.CommandText = "SELECT a.ClaimNumber, b.OperatingPhysician, c.ID AS ProcCare, d.MedicaidResubmitCode, " & _
                "d.OriginalReferenceNumber,c.CareProviderInfoID " & _
                "FROM CL a, CLCLAIM b, CL2PROCCARE c, CL2CPI d " & _
                "WHERE a.ID = @CLID AND b.OperatingPhysician ='DQ' AND " & _
                "c.ID = d.RowID"

        mCommand.Parameters.Add("@CLN", SqlDbType.VarChar)
        mCommand.Parameters.Add("@MDCR", SqlDbType.VarChar)
        mCommand.Parameters.Add("@ORN", SqlDbType.VarChar)
        mCommand.Parameters.Add("@PCL", SqlDbType.VarChar)
        mCommand.Parameters.Add("@CLID", SqlDbType.Int)

        For intX As Integer = 0 To dt.Rows.Count - 1
            dr = dt.Rows(intX)
            mCommand.Parameters("@CLID").Value = CInt(dr("ID"))
            ' When both ap and RefPhy are set, the RefPhy lookup runs later in the same row, so
            ' its result is the one left in ReferringPhysNum.
            If ap = True Then
                mCommand.Parameters("@CLN").Value = "DQ"
                mCommand.Parameters("@MDCR").Value = "1B"
                mCommand.Parameters("@ORN").Value = "DQ"
                mCommand.Parameters("@PCL").Value = "Lb1"
                mCommand.Connection.Open()
                dr("ReferringPhysNum") = mCommand.ExecuteScalar()
                mCommand.Connection.Close()
            End If
            If OfPhy = True Then
                mCommand.Parameters("@CLN").Value = "DQ"
                mCommand.Parameters("@MDCR").Value = "1B"
                mCommand.Parameters("@ORN").Value = "DQ"
                mCommand.Parameters("@PCL").Value = "Lb1"
                mCommand.Connection.Open()
                dr("OpPhyCred") = mCommand.ExecuteScalar()
                mCommand.Connection.Close()
            End If

            If RefPhy = True Then
                mCommand.Parameters("@CLN").Value = "P3"
                mCommand.Parameters("@MDCR").Value = "D"
                mCommand.Parameters("@ORN").Value = "P3"
                mCommand.Parameters("@PCL").Value = "Ld1"
                mCommand.Connection.Open()
                dr("ReferringPhysNum") = mCommand.ExecuteScalar()
                mCommand.Connection.Close()
            End If

            If sur = True Then
                mCommand.Parameters("@CLN").Value = "82"
                mCommand.Parameters("@MDCR").Value = "82"
                mCommand.Parameters("@ORN").Value = "82"
                mCommand.Parameters("@PCL").Value = "Lf1"
                mCommand.Connection.Open()
                dr("SurgLocCode") = mCommand.ExecuteScalar()
                mCommand.Connection.Close()
            End If
        Next

        '*END - Attending Physician ID qualifier 
dis:
        ' Both the skipping path and the full path end here, so the command leaves this method
        ' with no parameters.
        mCommand.Parameters.Clear()
        dt.DefaultView.RowFilter = ""
        ' Marks every field edit made above as unchanged, so the CL rows read as unmodified
        ' afterwards.
        dt.AcceptChanges()
    End Sub

    Public Sub MoveFirst(ByVal band As String) Implements IDataRunner.MoveFirst
        If mDataset Is Nothing OrElse mSchema Is Nothing OrElse String.IsNullOrEmpty(band) Then Return
        Dim run As Boolean = True
        ' Case "A" To "G" compares strings, so multi-letter names that sort inside the range also
        ' match; e.g. "H2" falls in "H" To "L". Only "MA" changes anything here: it rewinds RCV to
        ' -1. Every other band leaves the positions alone.
        Select Case band
            Case "A" To "G"
            Case "H" To "L"
            Case "M"
                Return
            Case "MA"
                mDataset.RowIndex("RCV") = -1
            Case "MB"
                Return
            Case "N"
            Case "NA"
            Case "NB"
            Case "NC"
            Case "ND"
            Case "NE"
        End Select
    End Sub
    Public Sub RunBand(ByVal band As String) Implements IDataRunner.RunBand
        If mDataset Is Nothing OrElse mSchema Is Nothing Then Return
        Dim item As SchemaItem
        ' Tables run in schema order, so each table can take parameters from the current rows of
        ' tables fetched before it in the same band.
        For intX As Integer = 0 To mSchema.Tables(band).Count - 1
            item = mSchema.Tables(band)(intX)
            ' Table and Query items are fetched from SQL, while Object items are built by
            ' ExecuteObject. Items of any other type are ignored.
            If item.DataType = "Table" OrElse item.DataType = "Query" Then
                ExecuteItem(item, mDataset, mSchema)
            ElseIf item.DataType = "Object" Then
                ExecuteObject(item, mDataset, mSchema)
            End If
        Next
    End Sub
    Private Sub RunUnlinkedSelectBands()

        If mDataset Is Nothing OrElse mSchema Is Nothing Then Return
        '*****Fetch unlinked select bands
        For Each band As String In "HA"
            ' The loop iterates the characters of "HA", checking band "H" and then band "A". Each
            ' runs only when its ControlLoop is Guid.Empty.
            If mSchema.Band(band).ControlLoop = Guid.Empty Then
                RunBand(band)
            End If
        Next
    End Sub
    Private Sub RunChildBand(ByVal band As String)
        If mDataset Is Nothing OrElse mSchema Is Nothing Then Return
        Dim item As SchemaItem
        ' Starts at index 1, skipping the band's first table. That first table is the one the
        ' MoveNext helpers advance through, so only the tables that depend on it are refetched.
        ' Object items are not run here.
        For intX As Integer = 1 To mSchema.Tables(band).Count - 1
            item = mSchema.Tables(band)(intX)
            If item.DataType = "Table" OrElse item.DataType = "Query" Then
                ExecuteItem(item, mDataset, mSchema)
            End If
        Next
    End Sub
    Public Function MoveNext(ByVal band As String) As Boolean Implements IDataRunner.MoveNext
        '******returns true if run
        If mDataset Is Nothing OrElse mSchema Is Nothing Then Return False
        ' An empty band name reports True, so callers treat it as a band that ran.
        If String.IsNullOrEmpty(band) Then Return True
        Dim run As Boolean = True
        ' Only "M", "MA" and "MB" move data. Every other name returns True without changing
        ' anything.
        Select Case band
            Case "A" To "G"
            Case "H" To "L"
            Case "M"
                Return MoveNextClaimBand(band)
            Case "MA"
                Return MoveNextChargeBand(band)
            Case "MB"
                Return MoveNextDrugBand(band)
            Case "N"
            Case "NA" To "NE"
        End Select
        Return run
    End Function
    Private Sub SetOwner()
        If mDataset.Tables("CLM").Rows.Count > 0 Then
            Dim dr As DataRow
            If mDataset.RowIndex("CLM") = -1 Then
                dr = mDataset.Tables("CLM").Rows(0)
            Else
                dr = mDataset.Tables("CLM").Rows(mDataset.RowIndex("CLM"))
            End If
            ' Builds the owner from the current CLM row, or from row 0 when the index is -1; e.g.
            ' a claim ID of 42 gives "CLM42".
            mDataset.Owner = "CLM" & dr("ID").ToString
        Else
            ' With no claim rows, the owner falls back to "CL".
            mDataset.Owner = "CL"
        End If
    End Sub
    ''' <summary>
    ''' Advances to the next claim, then refetches band M's dependent tables and only those earlier
    ''' bands whose inputs change for the next claim. It returns False once no claim remains.
    ''' </summary>
    Private Function MoveNextClaimBand(ByVal band As String) As Boolean
        '******single level move and single level run
        '******The sequence of events is different need to accoun for that

        mDataset.RowIndex(mSchema.Band("M").ItemAlias & "_" & mSchema.Tables("M")(0).ItemAlias) = -1
        '******add band owner for reference
        If Not mClaimHasRun AndAlso _
        mDataset.RowIndex(mSchema.Band("MA").ItemAlias & "_" & mSchema.Tables("MA")(0).ItemAlias) = 0 Then
            '******set owner claim when forced to sequentially move to clm beginning.
            mClaimHasRun = True
            ' The first call after the charge band's first table reaches row 0 only sets the flag.
            ' The claim already positioned is then used as-is.
            Return True
        End If
        ' At the start of the data, CLM is set to row 0 and reported as run. An empty CLM table
        ' returns False at once.
        If mDataset.RowIndex(mSchema.Band("M").ItemAlias & "_" & mSchema.Tables("M")(0).ItemAlias) = -1 Then
            '******this will run at beginning of data
            If mDataset.Tables("CLM").Rows.Count > 0 Then
                ' Nothing is refetched on this first step. The bands filled by PrepareClaims
                ' already match row 0.
                mDataset.RowIndex("CLM") = 0
                mClaimHasRun = True
                Return True
            Else
                Return False
            End If
        Else
            '******Return false if there is no more to run
            If mDataset.RowIndex("CLM") = mDataset.Tables("CLM").Rows.Count - 1 AndAlso mClaimHasRun Then Return False
        End If

        '******Find points to run others
        Dim arl As New ArrayList      '******arraylist to track unused bands
        ' Once a claim has run, each earlier band is tested against the next claim. A band is
        ' added to the rerun list only when CompareNextParms reports a difference or finds no next
        ' claim.
        If mClaimHasRun Then
            '******if we have moved forward we should have ran the claims..
            '******so we want to find out at what point we should not rerun
            '******skip duplicate service loops and reverse-loop and run on changed service indicator

            Dim band2 As String = Chr(Asc(band) - 1) 'start on preceeding band
            ' For band "M" this checks "L" down to "D": nine bands, the nearest first.
            Do While Asc(band2) >= Asc("D")
                If Not CompareNextParms(band2) Then arl.Add(band2)
                band2 = Chr(Asc(band2) - 1)
            Loop
        End If

        '******Move dataset claims
        If mDataset.MoveNext("MA") Then
            ' The owner is rebuilt from the new claim before any band runs, so fetches below see
            ' the new claim context.
            SetOwner()
            '******run charge band
            RunChildBand(band)

            '******run parent bands
            For Each b As String In arl
                ' Bands listed in the rerun list are refetched in the order they were added, from
                ' the nearest band back to "D".
                RunBand(b)
            Next
            Return True
        Else
            Return False
        End If
    End Function

    Private Function MoveNextChargeBand(ByVal band As String) As Boolean
        '******single level move and single level run
        mDataset.RowIndex(mSchema.Band("MA").ItemAlias & "_" & mSchema.Tables("MA")(0).ItemAlias) = -1
        ' The key of the band's first table, built the same way as in CreateDataTable; this is the
        ' table whose rows are stepped through.
        Dim tab As String = mSchema.Band(band).ItemAlias & "_" & mSchema.Tables(band)(0).ItemAlias
        Dim crlf As String = Environment.NewLine

        ' With the table at -1, the band is fetched fresh and the owner gains a charge suffix if
        ' rows came back. Otherwise the table moves to its next row and only dependent tables are
        ' refetched.
        If mDataset.RowIndex(tab) = -1 Then
            '******Run the band and if rows are present set the owner
            RunBand(band)
            If mDataset.RowIndex(tab) > -1 Then
                Dim dr As DataRow = mDataset.Tables(band).Rows(mDataset.RowIndex(band))
                ' The suffix is appended after a newline: the prekey alias for the band, the value
                ' of the column named by the band's second table alias, the prekey alias for "MA",
                ' and the row's Date as eight digits in month-day-year order.
                Dim item As String = mDataset.Owner & crlf & Scripting.PrekeyAlias(mSchema, band) & dr(mSchema.Tables(band)(1).ItemAlias).ToString
                item = item & Scripting.PrekeyAlias(mSchema, "MA") & Format(dr.Item("Date"), "MMddyyyy")
                mDataset.Owner = item
                Return True
            Else
                Return False
            End If
        Else
            '******Run the next row in the table
            If mDataset.MoveNext(tab) Then
                '******set owner by either chopping of crlf or adding 
                If mDataset.Owner.Contains(crlf) Then
                    ' Everything from the first newline onward is removed, so the owner goes back
                    ' to its claim-level part before the new suffix is added. This keeps one
                    ' suffix at a time.
                    mDataset.Owner = mDataset.Owner.Substring(0, mDataset.Owner.IndexOf(crlf))
                End If
                ' The row is read through the DefaultView, so any sort or filter on the view
                ' decides which row the index selects.
                Dim dv As DataView = mDataset.Tables(band).DefaultView
                Dim drv As DataRowView = Nothing
                drv = dv(mDataset.RowIndex(band))
                Dim item As String = mDataset.Owner & crlf & Scripting.PrekeyAlias(mSchema, band) & drv(mSchema.Tables(band)(1).ItemAlias).ToString
                item = item & Scripting.PrekeyAlias(mSchema, "MA") & Format(drv.Item("Date"), "MMddyyyy")
                mDataset.Owner = item
                ' Only the dependent tables are refetched. The first table has just been moved,
                ' not reloaded.
                RunChildBand(band)
                Return True
            Else
                '******Need to remove the last row of crlf
                If mDataset.Owner.Contains(crlf) Then
                    ' At the end of the charges, the suffix is dropped so the owner is claim-level
                    ' again for the next claim.
                    mDataset.Owner = mDataset.Owner.Substring(0, mDataset.Owner.IndexOf(crlf))
                End If
                Return False
            End If
        End If
    End Function

    Private Function MoveNextDrugBand(ByVal band As String) As Boolean
        '******single level move and single level run
        Dim tab As String = mSchema.Band(band).ItemAlias & "_" & mSchema.Tables(band)(0).ItemAlias
        ' Same stepping as the charge band, but the owner string is never touched.
        If mDataset.RowIndex(tab) = -1 Then
            '******Run the band and if rows are present set the owner
            RunBand(band)
            If mDataset.RowIndex(tab) > -1 Then
                Return True
            Else
                Return False
            End If
        Else
            '******Run the next row in the table
            If mDataset.MoveNext(tab) Then
                ' Only tables after the first are refetched when moving to the next drug row.
                RunChildBand(band)
                Return True
            Else
                Return False
            End If
        End If
    End Function
    ''' <summary>
    ''' Fetches one Table or Query item into its dataset table. Items listed as custom table names
    ''' are handed to ExecuteCustomItem instead.
    ''' </summary>
    Private Sub ExecuteItem(ByVal item As SchemaItem, ByVal ds As MapDataSet, ByVal schema As Schema)
        'Check for custom items inserted as table or query
        If Declares.db.CustomTableNames.Contains(item.ItemAlias) Then
            ' Custom items have their own field-by-field loader and never reach the SQL branches
            ' below.
            ExecuteCustomItem(item, ds, schema)
            Return
        End If

        ' Rebuilds the "<band alias>_<table alias>" key from CreateDataTable to find the target
        ' table.
        Dim table As MapDataTable = ds.Tables(schema.Band(item.Band).ItemAlias & "_" & item.ItemAlias)
        ' Tables not marked as used are skipped entirely, leaving their previous rows and RowIndex
        ' untouched.
        If Not table.IsUsed Then Return

        '******Get the parm values from the dataset fields
        If table.Parms.Count > 0 Then
            For Each parm As ScriptParm In table.Parms
                ' Each parameter value is read from the current row of another dataset table, or
                ' set to Nothing when it cannot be resolved.
                parm.Value = GetDataParmValue(parm.Name)
            Next
        End If

        ' Statements starting with SELECT, in any letter case, fill the table. Any other statement
        ' is executed for its side effect only, and the table is left unchanged.
        If table.SQL.StartsWith("SELECT", StringComparison.InvariantCultureIgnoreCase) Then
            '****** Fetch the data binding tables and run custom items
            table.Clear()
            ' Clearing first is needed because SqlDataAdapter.Fill appends rows to an existing
            ' table; without it, results would pile up across claims.
            table.AcceptChanges()
            mCommand.CommandText = table.SQL

            'set up parms
            For Each parm As ScriptParm In table.Parms
                mCommand.Parameters.AddWithValue(parm.Name, parm.Value)
            Next

            Try
                mCommand.Connection.Open()
                Dim adapater As New SqlDataAdapter(mCommand)

                ' Fill writes into the dataset table named after this table, matching rows to the
                ' columns built in CreateDataTable by name.
                adapater.Fill(mDataset, table.TableName)

                mCommand.Connection.Close()
            Catch ex As System.Data.SqlClient.SqlException
                ' The failing command text is written to the log together with the exception, and
                ' the exception is then passed on to the caller.
                CMLibrary.Utilities.WriteLog("SQL Exception: " & mCommand.CommandText & ex.ToString)
                Throw ex
            Finally
                ' Runs on success or failure, so the next SELECT starts with an empty parameter
                ' list.
                mCommand.Parameters.Clear()
            End Try

            ' The new rows start at position 0, and an empty result sets -1 so that
            ' GetDataParmValue returns Nothing for this table.
            If table.Rows.Count > 0 Then
                table.RowIndex = 0
            Else
                table.RowIndex = -1
            End If
        Else
            '******For each of the tables run the query against the database for each parm
            mCommand.CommandText = table.SQL

            'set up parms
            For Each parm As ScriptParm In table.Parms
                ' The command's result is discarded, and parameters are cleared once it has run.
                mCommand.Parameters.AddWithValue(parm.Name, parm.Value)
            Next

            mCommand.Connection.Open()
            mCommand.ExecuteNonQuery()
            mCommand.Connection.Close()

            mCommand.Parameters.Clear()
        End If
    End Sub
    ''' <summary>
    ''' Builds a single row for a custom item. The query returns FieldID/Value pairs, and each pair
    ''' is stored in the column of the schema field whose SQLString equals that FieldID.
    ''' </summary>
    Private Sub ExecuteCustomItem(ByVal item As SchemaItem, ByVal ds As MapDataSet, ByVal schema As Schema)
        'Check for custom items inserted as table or query

        Dim table As MapDataTable = ds.Tables(schema.Band(item.Band).ItemAlias & "_" & item.ItemAlias)
        If Not table.IsUsed Then Return

        '******Get the parm values from the dataset fields
        If table.Parms.Count > 0 Then
            For Each parm As ScriptParm In table.Parms
                parm.Value = GetDataParmValue(parm.Name)
            Next
        End If

        '****** Fetch the data binding tables and run custom items
        table.Clear()
        table.AcceptChanges()
        ' The single row is added before reading, so the table has one row even when the query
        ' returns nothing.
        Dim data As DataRow = table.NewRow
        table.Rows.Add(data)
        ' SQLString and Relation are joined with ", " to form the command text.
        mCommand.CommandText = item.SQLString & ", " & item.Relation
        mCommand.Parameters.Clear()
        For Each parm As ScriptParm In table.Parms
            mCommand.Parameters.AddWithValue(parm.Name, parm.Value)
        Next
        mCommand.Connection.Open()
        Dim ada As New SafeDataReader(mCommand.ExecuteReader)

        ' Every returned pair is matched against every field of the item, so a FieldID shared by
        ' two fields fills both columns.
        While ada.Read
            Dim intField As Integer = ada.GetInt32("FieldID")
            For Each field As SchemaItem In schema.Fields(item.ID)
                ' CInt runs outside the Try, so a field whose SQLString is not an integer throws
                ' here instead of being skipped.
                If CInt(field.SQLString) = intField Then
                    Try
                        Select Case field.DataType
                            Case "Currency"
                                ' Text converts according to the field type; e.g. "12.50" on a
                                ' Currency field becomes 12.50D. Text that fails to convert, such
                                ' as "abc", is caught and that column keeps its default value.
                                data(field.ItemAlias) = CDec(ada.GetString("Value"))
                            Case "Date"
                                data(field.ItemAlias) = CDate(ada.GetString("Value"))
                            Case "Integer"
                                data(field.ItemAlias) = CInt(ada.GetString("Value"))
                            Case "Double"
                                data(field.ItemAlias) = CDbl(ada.GetString("Value"))
                            Case "String"
                                data(field.ItemAlias) = ada.GetString("Value")
                        End Select
                    Catch
                        '***** Do nothing just don't add it to the schema item
                    End Try
                End If
            Next
        End While
        mCommand.Connection.Close()
        mCommand.Parameters.Clear()

        If table.Rows.Count > 0 Then
            table.RowIndex = 0
        Else
            table.RowIndex = -1
        End If
    End Sub

    Private Sub ExecuteObject(ByVal item As SchemaItem, ByVal ds As MapDataSet, ByVal schema As Schema)
        ' Object tables are not created by AddTables, so a missing table simply returns.
        Dim table As MapDataTable = ds.Tables(schema.Band(item.Band).ItemAlias & "_" & item.ItemAlias)
        If table Is Nothing Then Return

        If Not table.IsUsed Then Return

        ' Only the aliases "DE" and "R1" are handled; any other Object item does nothing.
        If item.ItemAlias = "DE" Then
            '******Fetch the EOB
            table.Clear()
            table.AcceptChanges()
            ' The EOB source depends on the band's alias: "MA" uses the claim EOB and "MB" the
            ' service EOB. The cleared table stays empty under any other band.
            Select Case schema.Band(item.Band).ItemAlias
                Case "MA"
                    EOB.ToDataTable(table, FetchClaimEOB)
                Case "MB"
                    EOB.ToDataTable(table, FetchServiceEOB)
            End Select
        ElseIf item.ItemAlias = "R1" Then
            '******Fetch the receiver information
            ds.Tables.Remove("RCV")
            ' DataTableCollection.Remove throws when no "RCV" table exists, so this step needs RCV
            ' in place. The new receiver comes from the ProviderID of the current CLM row.
            Dim dr As DataRow = ds.Tables("CLM").Rows(ds.RowIndex("CLM"))
            Dim rcv As Receiver = Receiver.GetReceiver(dr("ProviderID"))
            Dim dt As MapDataTable = Receiver.ToDataTable(rcv)
            dt.TableName = "RCV"
            ds.Tables.Add(dt)
            ' The replacement RCV table starts at its first row.
            mDataset.RowIndex("RCV") = 0
        End If
    End Sub

    Private Function CompareNextParms(ByVal band As String) As Boolean
        Dim itm As SchemaItem = mSchema.Tables(band)(0)
        Dim parm1 As ScriptParm
        Dim parms1 As New ArrayList
        Dim parm2 As ScriptParm
        Dim parms2 As ArrayList
        Dim value1 As String
        Dim value2 As String = ""


        ' The band's parameters are read from its first table's SQL and relation text.
        parms1 = Scripting.FindParms(itm.SQLString & itm.Relation, "@")
        If parms1.Count > 0 Then
            '******fill current variables
            For Each parm1 In parms1
                parm1.Value = GetDataParmValue(parm1.Name)
            Next
        Else
            ' A band with no parameters cannot differ between claims, so it is reported as
            ' unchanged and not rerun.
            Return True
        End If

        ' With no next claim the band counts as changed.
        If Not mDataset.MoveNext("CLM") Then Return False

        parms2 = Scripting.FindParms(itm.SQLString & itm.Relation, "@")
        If parms2.Count > 0 Then
            '******fill next variables to compare
            For Each parm2 In parms2
                parm2.Value = GetDataParmValue(parm2.Name)
            Next
        End If
        ' CLM goes back to the claim it started on, so the comparison leaves the position where it
        ' found it.
        mDataset.MovePrevious("CLM")
        For intX As Integer = 0 To parms1.Count - 1
            parm1 = CType(parms1(intX), ScriptParm)
            parm2 = CType(parms2(intX), ScriptParm)
            ' Values are compared as strings, with Nothing counting as "". For example, a current
            ' value of 5 and a next value of 5 match, while 5 against 6 returns False and the band
            ' is rerun.
            If parm1.Value Is Nothing Then
                value1 = ""
            Else
                value1 = parm1.Value.ToString
            End If
            If parm2.Value Is Nothing Then
                value2 = ""
            Else
                value2 = parm2.Value.ToString
            End If
            If value1 <> value2 Then
                Return False
            End If
        Next

        Return True
    End Function

    Private Function GetDataParmValue(ByVal name As String) As Object

        ' A leading "@" or "#" is stripped; e.g. "@MA_CHG_Date" becomes "MA_CHG_Date". An empty
        ' name throws at name(0).
        If name(0) = "@" OrElse name(0) = "#" Then name = name.Substring(1)
        ' The name must split into exactly three parts: band alias, table alias and column. A
        ' column name containing "_" gives more than three parts and yields Nothing.
        Dim args() As String = name.Split(CChar("_"))
        ' Every failed check along the way returns Nothing instead of throwing.
        If args.Length = 3 Then
            If mSchema.Bands.ContainsAlias(args(0)) Then
                If mSchema.Tables.ContainsAlias(args(1)) Then
                    Dim table As MapDataTable = mDataset.Tables.Item(args(0) & "_" & args(1))
                    If table IsNot Nothing Then
                        Dim row As Integer = table.RowIndex
                        If row > -1 Then
                            ' The value is read through the DefaultView at the table's RowIndex,
                            ' so a sort or filter on the view decides which row is used.
                            Dim drv As DataRowView = table.DefaultView.Item(row)
                            If drv IsNot Nothing Then
                                If table.Columns.Contains(args(2)) Then
                                    Return drv.Item(args(2))
                                Else
                                    Return Nothing
                                End If
                            Else
                                Return Nothing
                            End If
                        Else
                            Return Nothing
                        End If
                    Else
                        Return Nothing
                    End If
                Else
                    Return Nothing
                End If
            Else
                Return Nothing
            End If
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Unlike ExecuteItem, this does not check the dataset or schema and does not clear the table
    ''' first. The parameter values must already be set on the table.
    ''' </summary>
    Public Sub FetchTable(ByVal table As MapDataTable) Implements IDataRunner.FetchTable
        mCommand.CommandText = table.SQL
        For Each parm As ScriptParm In table.Parms
            mCommand.Parameters.AddWithValue(parm.Name, parm.Value)
        Next

        mCommand.Connection.Open()
        Dim dsa As New SqlDataAdapter(mCommand)
        ' Fill appends the rows into the dataset table that has this table's name.
        dsa.Fill(mDataset, table.TableName)
        mCommand.Connection.Close()
        dsa.Dispose()
        ' The parameters are cleared so the shared command starts empty for the next query.
        ' RowIndex is then set to 0 whether or not any rows came back.
        mCommand.Parameters.Clear()
        '****set row index to 0 
        mDataset.RowIndex(table.TableName) = 0
    End Sub

    ''' <summary>
    ''' Used by ExecuteObject for band alias "MA". It hands the shared command to
    ''' Utilities.FetchClaimEOB and returns that call's EOB.
    ''' </summary>
    Private Function FetchClaimEOB() As CMLibrary.EOB
        Return Utilities.FetchClaimEOB(mCommand)
    End Function
    ''' <summary>
    ''' Used by ExecuteObject for band alias "MB", in the same way with Utilities.FetchServiceEOB.
    ''' </summary>
    Private Function FetchServiceEOB() As CMLibrary.EOB
        Return Utilities.FetchServiceEOB(mCommand)
    End Function

End Class
