' Produces the band-by-band data for a claim status run over a MapDataSet that is described by a
' Schema. The public methods return without doing anything until both the dataset and schema
' properties are set. AddTables builds one empty table for each schema table, plus the receiver
' and EOB tables. RunPreProcess, RunHeader and PrepareClaims then fill those tables, and MoveNext
' steps through the bands one row at a time. Every SQL statement runs on one shared SqlCommand:
' its parameters are cleared, and its connection is opened and closed around each statement. Each
' table's current row is tracked by a row index kept on the dataset, and mClaimHasRun together
' with CompareNextParms decides when the CLAIMS cursor moves on.
Imports CMLibrary
Imports Csla.Data
Imports System.Text
Imports System.Data.SqlClient

Public Class ClaimStatusRunner
    Implements IDataRunner

    ''' <summary>
    ''' Shared by every query in the class, so each caller replaces its CommandText and clears its
    ''' Parameters before adding its own.
    ''' </summary>
    Private mCommand As SqlCommand = Nothing
    ''' <summary>
    ''' Holds the reader for whichever per-claim query is running in GetClaimReferences; it is
    ''' closed after each claim.
    ''' </summary>
    Private mReader As Csla.Data.SafeDataReader = Nothing
    Private mDataset As MapDataSet = Nothing
    Private mSchema As Schema = Nothing

    ''' <summary>
    ''' True once MoveNextClaimBand has handed out the current claim row; MoveNextSelectBand clears
    ''' it after moving CLAIMS to the next row.
    ''' </summary>
    Private mClaimHasRun As Boolean = False

    Public Sub New()
        MyBase.New()

        mCommand = New SqlCommand
        mCommand.CommandType = CommandType.Text
        ' A CommandTimeout of zero lets a command wait without limit, which matters for the long
        ' per-claim loops.
        mCommand.CommandTimeout = 0

    End Sub

    Public Property dataset() As MapDataSet Implements IDataRunner.dataset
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
    ''' The schema decides the table names: each table is called "bandAlias_tableAlias", and
    ''' ExecuteItem, ExecuteObject and the MoveNext methods rebuild names the same way to find them.
    ''' </summary>
    Public Sub AddTables() Implements IDataRunner.AddTables
        If mDataset Is Nothing Then Return
        If mSchema Is Nothing Then Return

        For Each band As SchemaItem In mSchema.Bands
            For Each tbl As SchemaItem In mSchema.Tables(band.Band)
                ' DATASOURCE items get no table, and RunBand ignores them.
                If tbl.DataType = "DATASOURCE" Then Continue For
                mDataset.AddTable(CreateDataTable(band, tbl, mSchema))
            Next
        Next

        ' The receiver is looked up by the provider ID on the SELECTDOCCLAIM100 row at the current
        ' CLAIMS row index, so that table must already hold that row when AddTables runs.
        Dim providerID As String = mDataset.Tables("SELECTDOCCLAIM100").Rows(mDataset.RowIndex("CLAIMS")).Item("C100ProviderID").ToString
        mDataset.AddTable(Receiver.ToDataTable(Receiver.GetReceiver(providerID)))

        ' Two EOB tables are added, one built with ClaimEOB set to True and one with it set to
        ' False.
        Dim e As EOB
        e = New EOB
        e.ClaimEOB = True
        mDataset.AddTable(EOB.ToDataTable(e))

        e = New EOB
        e.ClaimEOB = False
        mDataset.AddTable(EOB.ToDataTable(e))
    End Sub

    ''' <summary>
    ''' Builds an empty table whose SQL and "@" parameter list come from the schema item, and adds
    ''' one column for each schema field of that table.
    ''' </summary>
    Private Shared Function CreateDataTable(ByVal band As SchemaItem, ByVal table As SchemaItem, ByVal schema As Schema) As MapDataTable
        Dim x As New MapDataTable
        Dim c As DataColumn
        Dim fld As SchemaItem

        x.TableName = band.ItemAlias & "_" & table.ItemAlias
        x.SQL = SchemaItem.BuildSQL(table, schema)
        x.Parms = Scripting.FindParms(x.SQL, "@")

        For Each fld In schema.Fields(table.ID)
            c = New DataColumn()
            c.ColumnName = fld.ItemAlias
            ' The field's DataType text is passed straight to Type.GetType to set the column type.
            c.DataType = Type.GetType(fld.DataType)
            ' Only fields whose DataType is "SYSTEM.STRING" get a MaxLength, taken from the
            ' field's Size.
            If fld.DataType = "SYSTEM.STRING" Then c.MaxLength = fld.Size
            x.Columns.Add(c)
        Next

        Return x
    End Function

    ''' <summary>
    ''' Runs the preprocessing bands A, B and C in that order.
    ''' </summary>
    Public Sub RunPreProcess() Implements IDataRunner.RunPreProcess
        If mDataset Is Nothing Then Return
        If mSchema Is Nothing Then Return

        RunBand("A")
        RunBand("B")
        RunBand("C")
    End Sub

    ''' <summary>
    ''' Band D holds the header data.
    ''' </summary>
    Public Sub RunHeader() Implements IDataRunner.RunHeader
        If mDataset Is Nothing Then Return
        If mSchema Is Nothing Then Return

        RunBand("D")
    End Sub

    ''' <summary>
    ''' First filters and enriches the CLAIMS table, then resets the receiver and claim cursors and
    ''' runs bands D through J, so that the MoveNext calls start from a known position.
    ''' </summary>
    Public Sub PrepareClaims() Implements IDataRunner.PrepareClaims
        If mDataset Is Nothing Then Return
        If mSchema Is Nothing Then Return

        GetClaimReferences(mDataset, mSchema)


        Dim rcvDT As MapDataTable
        Dim rcvCO As Receiver
        Dim rcvDR As DataRow

        ' This bounds check keeps the Rows lookup from throwing when the row index is -1 or past
        ' the last claim.
        If mDataset.RowIndex("SELECTCLAIMINFO400") >= 0 AndAlso _
           mDataset.RowIndex("SELECTCLAIMINFO400") < mDataset.Tables("CLAIMS").Rows.Count Then
            rcvDR = mDataset.Tables("CLAIMS").Rows(mDataset.RowIndex("SELECTCLAIMINFO400"))
            rcvCO = Receiver.GetReceiver(rcvDR("C400ProvID"))
            rcvDT = Receiver.ToDataTable(rcvCO)
        End If

        'Set indexes for printing
        mDataset.RowIndex("RECEIVER") = 0
        ' The cursors and the Owner text are set before the bands run, so the first page of output
        ' shows the first receiver.
        mDataset.RowIndex("CLAIM") = 0
        SetOwner()


        ' Only band D's items after the first one run here, because band D's own first table was
        ' already filled by RunHeader.
        RunChildBand("D")
        Dim b As String = "E"
        ' The band letters are stepped through by character code: E, F, G, H, I, J.
        While b <= "J"
            Me.RunBand(b)
            ' For a band with a control loop, its first table's row index is reset to -1, so the
            ' next MoveNext on that band treats it as not yet started and goes to row 0.
            If mSchema.Band(b).ControlLoop <> Guid.Empty Then
                mDataset.RowIndex(mSchema.Band(b).ItemAlias & "_" & mSchema.Tables(b).Item(0).ItemAlias) = -1
            End If
            b = Chr(Asc(b) + 1)
        End While

        ' With no claims left after filtering, RECEIVER is set to -1, and SetOwner then reports
        ' "No Claims Found" if the receiver table is also empty.
        If mDataset.Tables("CLAIMS").Rows.Count > 0 Then
            mDataset.RowIndex("RECEIVER") = 0
        Else
            mDataset.RowIndex("RECEIVER") = -1
        End If

    End Sub

    ''' <summary>
    ''' Works only on the CLAIMS table. It makes four passes in order: it removes incomplete claims,
    ''' fills the remittance columns, fills the reason codes, fills the claim status, and finally
    ''' applies the schema sort order.
    ''' </summary>
    Private Sub GetClaimReferences(ByVal ds As DataSet, ByVal schema As Schema)
        Dim dt As MapDataTable
        Dim fldAr() As String
        Dim fld As String
        Dim ndx As Integer
        Dim row As DataRow

        Dim sort As String
        Dim orderBy As String
        Dim missingClaims As String
        Dim sqlString As String

        dt = ds.Tables("CLAIMS")

        sort = ""
        missingClaims = ""
        orderBy = ""
        ndx = 0
        mCommand.Parameters.Clear()

        sysBusy.Message2 = "Checking for mandatory data ..."
        ' This loop walks backwards so that removing a row does not shift the rows still to be
        ' visited. For example, if accounts 1001 and 1005 fail, the message lists "1005, 1001, ".
        For i As Integer = dt.Rows.Count - 1 To 0 Step -1
            row = dt.Rows(i)

            ' A claim control number of zero or less counts as missing data, and the claim is
            ' removed without querying its service lines.
            If CDbl(row("C400CtrlNum")) <= 0 Then
                missingClaims = missingClaims & row("C400PatAcct") & ", "
                dt.Rows.Remove(row)
            Else
                'Remove claim lines with no units or charges.
                mCommand.Parameters.Clear()
                ' A claim is kept only if at least one of its service lines has both a charge and
                ' a unit count above zero.
                mCommand.CommandText = "SELECT COUNT(*) FROM SERVICELINES400 WHERE C400PatNum = @C400PatNum AND " & _
                    "C400Charge > @C400Charge AND C400Units > @C400Units"
                mCommand.Parameters.Add("@C400PatNum", SqlDbType.Int)
                mCommand.Parameters.Add("@C400Charge", SqlDbType.Int)
                mCommand.Parameters.Add("@C400Units", SqlDbType.Int)
                mCommand.Parameters("@C400PatNum").Value = row("C400PatNum").ToString
                mCommand.Parameters("@C400Charge").Value = 0
                mCommand.Parameters("@C400Units").Value = 0
                mCommand.Connection.Open()

                If CInt(mCommand.ExecuteScalar) = 0 Then
                    missingClaims = missingClaims & row("C400PatAcct") & ", "
                    dt.Rows.Remove(row)
                End If

                mCommand.Connection.Close()
            End If
        Next

        ' The busy indicator is paused while the warning is on screen and restarted afterwards,
        ' and the warning appears only if at least one claim was removed.
        If Not String.IsNullOrEmpty(missingClaims) Then
            sysBusy.Pause()
            MessageBox.Show("The following claims are missing mandatory data" & _
                            " and have been excluded from the EDI submission file." & _
                            vbCrLf & vbCrLf & missingClaims, _
                            "Excluded Claims", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            sysBusy.Restart()
        End If

        sysBusy.Message3 = "Populating remittance advice ..."

        'Get remittance advice
        mCommand.Parameters.Clear()
        ' Only the first TIERCHKPYT700 row for each patient is read.
        mCommand.CommandText = "SELECT * FROM TIERCHKPYT700 WHERE Y700PatNum = @Y700PatNum"
        mCommand.Parameters.Add("@Y700PatNum", SqlDbType.Int)

        For i As Integer = dt.Rows.Count - 1 To 0 Step -1
            row = dt.Rows(i)

            mCommand.Parameters("@Y700PatNum").Value = row("C400PatNum")
            mCommand.Connection.Open()

            mReader = New SafeDataReader(mCommand.ExecuteReader)

            ' When no remittance row exists, the claim's Y100 distribution columns are left
            ' unchanged.
            If mReader.Read Then
                ' For adjustment group PR, a patient responsibility of 0 copies the Y500Total into
                ' the amount and post columns, and 1 or 2 copies the payer status and tier
                ' deductible instead. Any other value leaves the columns as they were.
                If row("Y100AdjGrup").ToString = "PR" Then
                    If mReader.GetInt32("Y700PatResp") = 0 Then
                        row("Y100DstAmount") = row("Y500Total")
                        row("Y100DstPost") = row("Y500Total")
                        row("Y100Reason") = ""
                    ElseIf mReader.GetInt32("Y700PatResp") = 1 Then
                        row("Y100DstAmount") = mReader.GetString("Y700PayerStatus")
                        row("Y100DstPost") = mReader.GetString("Y700TierDed")
                        row("Y100Reason") = ""
                    ElseIf mReader.GetInt32("Y700PatResp") = 2 Then
                        row("Y100DstAmount") = mReader.GetString("Y700PayerStatus")
                        row("Y100Reason") = ""
                        row("Y100DstPost") = mReader.GetString("Y700TierDed")
                    End If

                    ' The second tier follows the same rules, using the columns whose names end in
                    ' 2.
                    If mReader.GetInt32("Y700PatResp2") = 0 Then
                        row("Y100DstAmount2") = row("Y500Total")
                        row("Y100DstPost2") = row("Y500Total")
                        row("Y100Reason2") = ""
                    ElseIf mReader.GetInt32("Y700PatResp2") = 1 Then
                        row("Y100DstAmount2") = mReader.GetString("Y700PayerStatus2")
                        row("Y100DstPost2") = mReader.GetString("Y700TierDed2")
                        row("Y100Reason2") = ""
                    ElseIf mReader.GetInt32("Y700PatResp2") = 2 Then
                        row("Y100DstAmount2") = mReader.GetString("Y700PayerStatus2")
                        row("Y100Reason2") = ""
                        row("Y100DstPost2") = mReader.GetString("Y700TierDed2")
                    End If
                ElseIf row("Y100AdjGrup").ToString = "CO" Then
                    ' For group CO, the zero test reads Y700DateTime rather than Y700PatResp,
                    ' while the 1 and 2 cases still read Y700PatResp. Groups other than PR and CO
                    ' are not touched.
                    If mReader.GetInt32("Y700DateTime") = 0 Then
                        row("Y100DstAmount") = row("Y500Total")
                        row("Y100DstPost") = row("Y500Total")
                        row("Y100Reason") = ""
                    ElseIf mReader.GetInt32("Y700PatResp") = 1 Then
                        row("Y100DstAmount") = mReader.GetString("Y700PayerStatus")
                        row("Y100DstPost") = mReader.GetString("Y700TierDed")
                        row("Y100Reason") = ""
                    ElseIf mReader.GetInt32("Y700PatResp") = 2 Then
                        row("Y100DstAmount") = mReader.GetString("Y700PayerStatus")
                        row("Y100Reason") = ""
                        row("Y100DstPost") = mReader.GetString("Y700TierDed")
                    End If

                    If mReader.GetInt32("Y700DateTime2") = 0 Then
                        row("Y100DstAmount2") = row("Y500Total")
                        row("Y100DstPost2") = row("Y500Total")
                        row("Y100Reason2") = ""
                    ElseIf mReader.GetInt32("Y700PatResp2") = 1 Then
                        row("Y100DstAmount2") = mReader.GetString("Y700PayerStatus2")
                        row("Y100DstPost2") = mReader.GetString("Y700TierDed2")
                        row("Y100Reason2") = ""
                    ElseIf mReader.GetInt32("Y700PatResp2") = 2 Then
                        row("Y100DstAmount2") = mReader.GetString("Y700PayerStatus2")
                        row("Y100Reason2") = ""
                        row("Y100DstPost2") = mReader.GetString("Y700TierDed2")
                    End If
                End If
            End If

            ' The connection is closed for each claim, so the next iteration can open it again.
            mCommand.Connection.Close()
            mReader.Close()
        Next

        sysBusy.Message3 = "Populating reason codes ..."

        'Get reason codes
        mCommand.Parameters.Clear()
        orderBy = "SELECT Y600Code FROM TIERCHKRSN600 WHERE Y600PatNum = @Y600PatNum ORDER BY Y600Seq"
        mCommand.CommandText = orderBy
        mCommand.Parameters.Add("@Y600PatNum", SqlDbType.Int)

        ' This loop runs forward, because no rows are removed from here on.
        For i As Integer = 0 To dt.Rows.Count - 1
            row = dt.Rows(i)

            mCommand.Parameters(0).Value = row("C400PatNum")
            mCommand.Connection.Open()

            mReader = New SafeDataReader(mCommand.ExecuteReader)

            ' Codes fill Y100RsnCode1 through Y100RsnCode8 in Y600Seq order, and the loop stops
            ' after the eighth. With ten codes, the last two are dropped; with three, columns 4 to
            ' 8 keep their old values.
            ndx = 1
            Do While mReader.Read
                row(String.Format("Y100RsnCode{0}", ndx)) = mReader.GetString("Y600Code")
                ndx += 1
                If ndx = 9 Then Exit Do
            Loop

            mCommand.Connection.Close()
            mReader.Close()
        Next

        sysBusy.Message3 = "Populating claim status ..."

        'Get claim status
        mCommand.Parameters.Clear()
        ' Only status rows whose C800Void is 0 are read, and only the first one found is used for
        ' each claim.
        mCommand.CommandText = "SELECT * FROM CLAIMSTATUS800 WHERE C800PatNum = @C800PatNum AND C800Void = @C800Void"
        mCommand.Parameters.Add("@C800PatNum", SqlDbType.Int)
        mCommand.Parameters.Add("@C800Void", SqlDbType.Int)
        mCommand.Parameters("@C800Void").Value = 0

        For i As Integer = 0 To dt.Rows.Count - 1
            row = dt.Rows(i)

            mCommand.Parameters("@C800PatNum").Value = row("C400PatNum")
            mCommand.Connection.Open()

            mReader = New SafeDataReader(mCommand.ExecuteReader)

            If mReader.Read Then
                row("Y100ClaimNum") = row("C400CtrlNum")
                row("Y100PatAcct") = row("C400PatAcct")
                row("Y100StatusDate") = mReader.GetDateTime("C800StatusDate")
                ' The service date is the earlier of the from and to dates; when the two are
                ' equal, the to date is used.
                If mReader.GetDateTime("C800FromDate") < mReader.GetDateTime("C800ToDate") Then
                    row("Y100SvcDate") = mReader.GetDateTime("C800FromDate")
                Else
                    row("Y100SvcDate") = mReader.GetDateTime("C800ToDate")
                End If
                row("Y100StatusCode") = mReader.GetString("C800StatusCode")
                row("Y100Message") = ""
                row("Y100Paid") = mReader.GetInt32("C800Paid")
            End If

            mCommand.Connection.Close()
            mReader.Close()
        Next

        'sorting
        mCommand.Parameters.Clear()
        ' SortString is a comma-separated list of tokens, each mapped to one column. Tokens are
        ' not trimmed, and unknown tokens add nothing. For example, "stat,date" gives
        ' "Y100StatusCode,Y100StatusDate".
        sqlString = schema.SortString

        ' The schema's SortString is split on commas to build the sort expression.
        fldAr = sqlString.Split(CChar(","))
        sort = ""

        For Each fld In fldAr
            ' The tokens pro, adj, eob, reas and rem sort descending, while stat and date sort
            ' ascending.
            Select Case fld
                Case "pro"
                    sort = sort & "Y100DstPost Desc,"
                Case "adj"
                    sort = sort & "Y100AdjCode Desc,"
                Case "eob"
                    sort = sort & "Y500EOBStr Desc,"
                Case "reas"
                    sort = sort & "Y100Reason Desc,"
                Case "rem"
                    sort = sort & "Y100DstAmount Desc,"
                Case "stat"
                    sort = sort & "Y100StatusCode,"
                Case "date"
                    sort = sort & "Y100StatusDate,"
            End Select
        Next

        ' The trailing comma is removed from the end. An empty or unrecognised SortString leaves
        ' the sort as "", which applies no ordering.
        sort = sort.TrimEnd(","c)
        ' The sort and filter are set on DefaultView, so code that reads the table through its
        ' view, as SetOwner does for RECEIVER, sees the sorted order.
        dt.DefaultView.Sort = sort
        dt.DefaultView.RowFilter = ""
        ' AcceptChanges commits the row removals and column edits made above, so the table holds
        ' no pending changes.
        dt.AcceptChanges()

    End Sub

    Public Sub MoveFirst(ByVal band As String) Implements IDataRunner.MoveFirst

    End Sub

    ''' <summary>
    ''' Runs every item of the band in schema order: SELECT and INSERT items go to ExecuteItem,
    ''' OBJECT items go to ExecuteObject, and any other type is skipped.
    ''' </summary>
    Public Sub RunBand(ByVal band As String) Implements IDataRunner.RunBand
        If mDataset Is Nothing Then Return
        If mSchema Is Nothing Then Return

        Dim item As SchemaItem

        For i As Integer = 0 To (mSchema.Tables(band).Count - 1)
            item = mSchema.Tables(band).Item(i)
            If item.DataType = "SELECT" OrElse item.DataType = "INSERT" Then
                ExecuteItem(item, mDataset, mSchema)
            ElseIf item.DataType = "OBJECT" Then
                ExecuteObject(item, mDataset, mSchema)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Refreshes bands E through H that have no control loop; this is used after the claim cursor
    ''' moves, so their data follows the new claim.
    ''' </summary>
    Private Sub RunUnlinkedSelectBands()
        If mDataset Is Nothing Then Return
        If mSchema Is Nothing Then Return

        Dim band As String = "E"
        While band <= "H"
            If mSchema.Band(band).ControlLoop = Guid.Empty Then
                Me.RunBand(band)
            End If
            band = Chr(Asc(band) + 1)
        End While
    End Sub

    ''Run any child bands nested inside the main band
    Private Sub RunChildBand(ByVal band As String)
        If mDataset Is Nothing Then Return
        If mSchema Is Nothing Then Return

        Dim item As SchemaItem

        ' The loop starts at index 1, skipping the band's first table, whose row index the
        ' MoveNext methods step through themselves.
        For i As Integer = 1 To (mSchema.Tables(band).Count - 1)
            item = mSchema.Tables(band).Item(i)
            If item.DataType = "SELECT" OrElse item.DataType = "INSERT" Then
                ExecuteItem(item, mDataset, mSchema)
            ElseIf item.DataType = "OBJECT" Then
                ExecuteObject(item, mDataset, mSchema)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns True when the caller should print the band again, and False when the band is
    ''' finished.
    ''' </summary>
    Public Function MoveNext(ByVal band As String) As Boolean Implements IDataRunner.MoveNext
        If mDataset Is Nothing Then Return False
        If mSchema Is Nothing Then Return False
        ' An empty band name returns True without doing any work.
        If String.IsNullOrEmpty(band) Then Return True

        ' Bands A to C, K and T to X, and any letter not listed, return this default True without
        ' doing any work.
        MoveNext = True
        Select Case band
            Case "A" To "C" 'do not do execute anything
            Case "D" To "G"
                Return MoveNextSelectBand(band)
            Case "H"
                Return MoveNextClaimBand(band)
            Case "I"
                Return MoveNextChargeBand(band)
            Case "J"
                Return MoveNextDrugBand(band)
            Case "K"
            Case "T" To "X" 'do not do execute anything
        End Select

    End Function

    ''' <summary>
    ''' Handles bands D to G, whose first table is named "bandAlias_firstTableAlias".
    ''' </summary>
    Private Function MoveNextSelectBand(ByVal band As String) As Boolean
        Dim bnd As String = mSchema.Band(band).ItemAlias & "_" & mSchema.Tables(band).Item(0).ItemAlias

        ' A row index of -1 means the band has not started: it moves to row 0 if the table has
        ' rows, and otherwise the band ends.
        If mDataset.RowIndex(bnd) = -1 Then
            If mDataset.Tables(bnd).Rows.Count > 0 Then
                mDataset.RowIndex(bnd) = 0
                Return True
            Else
                Return False
            End If
        Else
            ' Once the current claim has been handed out, every lower band with a control loop is
            ' checked, from this band's letter minus one down to D. For band G that means F, E,
            ' then D. Any mismatch on the next claim ends this band.
            If mClaimHasRun Then
                Dim b As String = Chr(Asc(band) - 1)
                While b >= "D"
                    If mSchema.Band(b).ControlLoop <> Guid.Empty Then
                        If Not CompareNextParms(b) Then Return False
                    End If
                    b = Chr(Asc(b) - 1)
                End While

                ' Moving to the next claim clears mClaimHasRun, refreshes band D's child items and
                ' the unlinked bands, and resets band D's loop to -1 before the band is run again.
                If mDataset.MoveNext("CLAIMS") Then
                    mClaimHasRun = False
                    RunChildBand("D") 'get the loops in band D
                    RunUnlinkedSelectBands()
                    mDataset.RowIndex(mSchema.Band("D").ItemAlias & "_" & mSchema.Tables("D").Item(0).ItemAlias) = -1
                    SetOwner()
                Else
                    Return False
                End If
            End If

            ' The band is run again for the current claim, and it continues only if its first
            ' table ended up with a current row.
            RunBand(band)
            SetOwner()

            If mDataset.RowIndex(bnd) > -1 Then
                Return True
            Else
                Return False
            End If
        End If

    End Function

    ''' <summary>
    ''' Sets the dataset's Owner text from the RECNAME of the current receiver row, read through the
    ''' sorted DefaultView. An index of -1 falls back to the first row.
    ''' </summary>
    Private Sub SetOwner()
        If mDataset.Tables("RECEIVER").Rows.Count > 0 Then
            Dim row As DataRowView
            If mDataset.RowIndex("RECEIVER") = -1 Then
                row = mDataset.Tables("RECEIVER").DefaultView(0)
            Else
                row = mDataset.Tables("RECEIVER").DefaultView(mDataset.RowIndex("RECEIVER"))
            End If
            ' This text is the base that MoveNextChargeBand adds procedure lines to and later cuts
            ' back to.
            mDataset.Owner = "Claims for provider: " & row("RECNAME").ToString
        Else
            mDataset.Owner = "No Claims Found"
        End If

    End Sub


    ''' <summary>
    ''' Steps the CLAIMS cursor for band H, using mClaimHasRun so that each claim is handed out once
    ''' before the cursor moves.
    ''' </summary>
    Private Function MoveNextClaimBand(ByVal band As String) As Boolean
        ' Band D's loop is reset on each call, so its rows start again for each claim.
        mDataset.RowIndex(mSchema.Band("D").ItemAlias & "_" & mSchema.Tables("D").Item(0).ItemAlias) = -1

        ' The first call, with CLAIMS already at row 0, hands out that claim without running child
        ' items.
        If Not mClaimHasRun AndAlso mDataset.RowIndex("CLAIMS") = 0 Then
            mClaimHasRun = True
            Return True
        End If

        ' A CLAIMS index of -1 starts at row 0 if there is one, and otherwise the band ends.
        If mDataset.RowIndex("CLAIMS") = -1 Then
            If mDataset.Tables("CLAIMS").Rows.Count > 0 Then
                mDataset.RowIndex("CLAIMS") = 0
                mClaimHasRun = True
                Return True
            Else
                Return False
            End If
        Else
            ' Being at the last claim after it has already been handed out ends the band.
            If mDataset.RowIndex("CLAIMS") = mDataset.Tables("CLAIMS").Rows.Count - 1 AndAlso mClaimHasRun Then
                Return False
            Else
                ' Before moving on, the control-loop bands from G down to D must match on the next
                ' claim. CompareNextParms puts CLAIMS back where it was.
                If mClaimHasRun Then
                    Dim b As String = Chr(Asc(band) - 1)
                    While b >= "D"
                        If mSchema.Band(b).ControlLoop <> Guid.Empty Then
                            If Not CompareNextParms(b) Then Return False
                        End If
                        b = Chr(Asc(b) - 1)
                    End While

                    ' This advances the RECEIVER cursor, then refreshes the Owner text, band H's
                    ' child items and the unlinked bands.
                    If mDataset.MoveNext("RECEIVER") Then
                        SetOwner()

                        RunChildBand(band)
                        RunUnlinkedSelectBands()

                        Return True
                    Else
                        Return False
                    End If
                End If
            End If
        End If

        ' This is reached when the current claim has not yet been handed out: its child items run,
        ' and the claim is marked as handed out.
        RunChildBand(band)

        mClaimHasRun = True
        Return True

    End Function


    ''' <summary>
    ''' Steps band I's rows and shows the current procedure as a second line of the Owner text,
    ''' under the provider line.
    ''' </summary>
    Private Function MoveNextChargeBand(ByVal band As String) As Boolean
        ' Band H's first table is reset to -1 on each call.
        mDataset.RowIndex(mSchema.Band("H").ItemAlias & "_" & mSchema.Tables("H").Item(0).ItemAlias) = -1
        Dim bnd As String = mSchema.Band(band).ItemAlias & "_" & mSchema.Tables(band).Item(0).ItemAlias
        Dim nl As String = Environment.NewLine

        ' On the first call, the band is run and the first procedure line is added. For example,
        ' the Owner becomes "Claims for provider: …" followed by a newline and "Procedure Code:
        ' X", two tabs and the charge in the current culture's currency format.
        If mDataset.RowIndex(bnd) = -1 Then
            RunBand(band)
            If mDataset.RowIndex(bnd) > -1 Then
                'set owner
                Dim r As DataRow = mDataset.Tables("PROCEDURES").Rows(mDataset.RowIndex("PROCEDURES"))
                Dim ower As String = mDataset.Owner & nl & "Procedure Code: " & r("Procedure").ToString
                ower = ower & vbTab & vbTab & Format(r("ChargeAmount"), "Currency")
                mDataset.Owner = ower
                Return True
            End If
            Return False
        End If

        ' On each later step, everything from the first newline onward is cut off before the new
        ' procedure line is added, so only one procedure line is ever shown.
        If mDataset.MoveNext(bnd) Then
            'remove old procedure
            If mDataset.Owner.Contains(nl) Then
                mDataset.Owner = mDataset.Owner.Substring(0, mDataset.Owner.IndexOf(nl))
            End If
            'add in new one
            Dim r As DataRow = mDataset.Tables("PROCEDURES").Rows(mDataset.RowIndex("PROCEDURES"))
            Dim ower As String = mDataset.Owner & nl & "Procedure Code: " & r("Procedure").ToString
            ower = ower & vbTab & vbTab & Format(r("ChargeAmount"), "Currency")
            mDataset.Owner = ower

            RunChildBand(band)
            Return True
        Else
            ' When the band ends, the procedure line is removed, leaving only the provider line.
            If mDataset.Owner.Contains(nl) Then
                mDataset.Owner = mDataset.Owner.Substring(0, mDataset.Owner.IndexOf(nl))
            End If
            Return False
        End If

    End Function

    ''' <summary>
    ''' Band J has a single cursor: a row index of -1 starts it by running the band, and otherwise
    ''' the cursor advances and the band's child items run.
    ''' </summary>
    Private Function MoveNextDrugBand(ByVal band As String) As Boolean
        Dim bnd As String = mSchema.Band(band).ItemAlias & "_" & mSchema.Tables(band).Item(0).ItemAlias
        If mDataset.RowIndex(bnd) = -1 Then
            RunBand(band)
            If mDataset.RowIndex(bnd) > -1 Then
                Return True
            Else
                Return False
            End If
        Else
            If mDataset.MoveNext(bnd) Then
                RunChildBand(band)
                Return True
            Else
                Return False
            End If
        End If

    End Function

    ''Execute Objects
    Private Sub ExecuteItem(ByVal item As SchemaItem, ByVal ds As MapDataSet, _
                            ByVal schema As Schema)
        ' These three aliases are not filled row by row; they go to ExecuteCustomItem, which
        ' builds a single row from index/value pairs.
        Select Case item.ItemAlias
            Case "CLAIMCHARGE_SUM", "SELECTCLAIMINFO400_SUM", "CLAIMS_INSERT"
                ExecuteCustomItem(item, ds, schema)
            Case Else
                ' The table name is built as band alias plus item alias, the same way AddTables
                ' named it.
                Dim dt As MapDataTable = CType(ds.Tables(schema.Band(item.Band).ItemAlias & "_" & item.ItemAlias), MapDataTable)

                ' Tables not marked IsUsed are skipped, so they keep whatever rows they already
                ' had.
                If dt.IsUsed Then
                    ' Parameter values are refreshed from db.AnsiRunner on each run, so they
                    ' follow the rows currently selected elsewhere.
                    If dt.Parms.Count > 0 Then
                        Dim parm As ScriptParm
                        For Each parm In dt.Parms
                            parm.Value = db.AnsiRunner.GetParmValue(parm.Name)
                        Next
                    End If

                    ' Statements beginning with SELECT, in any letter case, replace the table's
                    ' rows; anything else runs as a non-query.
                    If dt.SQL.StartsWith("SELECT", StringComparison.InvariantCultureIgnoreCase) Then
                        ' The table is cleared and its changes accepted first, so the Fill that
                        ' follows does not add to the rows from the previous run.
                        dt.Clear()
                        dt.AcceptChanges()

                        mCommand.CommandText = dt.SQL

                        Dim parm As ScriptParm
                        For Each parm In dt.Parms
                            mCommand.Parameters.AddWithValue(parm.Name, parm.Value)
                        Next

                        mCommand.Connection.Open()
                        Dim da As SqlDataAdapter = New SqlDataAdapter(mCommand)
                        da.Fill(mDataset, dt.TableName)
                        mCommand.Connection.Close()
                        da.Dispose()
                        ' Clearing the parameters afterwards keeps them from carrying over to the
                        ' next statement on the shared command.
                        mCommand.Parameters.Clear()

                        ' The cursor is left on row 0 when rows came back, and at -1 when none
                        ' did.
                        If dt.Rows.Count > 0 Then
                            dt.RowIndex = 0
                        Else
                            dt.RowIndex = -1
                        End If
                    Else
                        mCommand.CommandText = dt.SQL
                        Dim parm As ScriptParm
                        For Each parm In dt.Parms
                            mCommand.Parameters.AddWithValue(parm.Name, parm.Value)
                        Next

                        mCommand.Connection.Open()
                        mCommand.ExecuteNonQuery()
                        mCommand.Connection.Close()
                        mCommand.Parameters.Clear()
                    End If
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Builds a single row from a query whose rows carry an "index" and a "value" column. Each
    ''' index is matched to the schema field whose SQLString holds that number.
    ''' </summary>
    Private Sub ExecuteCustomItem(ByVal item As SchemaItem, ByVal ds As MapDataSet, _
                                  ByVal schema As Schema)
        Dim dt As MapDataTable = CType(ds.Tables(schema.Band(item.Band).ItemAlias & "_" & item.ItemAlias), MapDataTable)

        If dt.IsUsed Then
            If dt.Parms.Count > 0 Then
                Dim parm As ScriptParm
                For Each parm In dt.Parms
                    parm.Value = db.AnsiRunner.GetParmValue(parm.Name)
                Next
            End If

            ' The table is reset to exactly one new row, which every index/value pair writes into,
            ' so the row index ends at 0.
            dt.Clear()
            dt.AcceptChanges()
            Dim row As DataRow = dt.NewRow
            dt.Rows.Add(row)

            mCommand.CommandText = dt.SQL
            mCommand.Parameters.Clear()

            Dim parm2 As ScriptParm
            For Each parm2 In dt.Parms
                mCommand.Parameters.AddWithValue(parm2.Name, parm2.Value)
            Next

            mCommand.Connection.Open()
            Using reader As New SafeDataReader(mCommand.ExecuteReader)

                Do While reader.Read
                    Dim fldnum As Integer = reader.GetInt32("index")
                    Dim fld As SchemaItem

                    For Each fld In schema.Fields(item.ID)
                        ' The first field whose SQLString equals the index receives the value, and
                        ' no other field is checked. For example, index 3 with value "12.50" and a
                        ' SYSTEM.DECIMAL field numbered "3" stores 12.5.
                        If CInt(fld.SQLString) = fldnum Then
                            ' A value that fails to convert is ignored and the column keeps its
                            ' previous content, as does a DataType not listed below.
                            Try
                                Select Case fld.DataType
                                    Case "SYSTEM.DECIMAL"
                                        row(fld.ItemAlias) = CDec(reader.GetString("value"))
                                    Case "SYSTEM.DATETIME"
                                        row(fld.ItemAlias) = CDate(reader.GetString("value"))
                                    Case "SYSTEM.INTEGER"
                                        row(fld.ItemAlias) = CInt(reader.GetString("value"))
                                    Case "SYSTEM.DOUBLE"
                                        row(fld.ItemAlias) = CDbl(reader.GetString("value"))
                                    Case "SYSTEM.STRING"
                                        row(fld.ItemAlias) = reader.GetString("value")
                                End Select
                            Catch ex As Exception
                            End Try
                            Exit For
                        End If
                    Next
                Loop

            End Using
            mCommand.Connection.Close()
            mCommand.Parameters.Clear()

            If dt.Rows.Count > 0 Then
                dt.RowIndex = 0
            Else
                dt.RowIndex = -1
            End If
        End If
    End Sub

    ''Run linked data tables
    Private Sub ExecuteObject(ByVal item As SchemaItem, ByVal ds As MapDataSet, _
                              ByVal schema As Schema)
        ' Fills only the item aliased CLAIM. The band's alias chooses the claim-level or the
        ' service-line EOB.
        Dim dt As MapDataTable = CType(ds.Tables(schema.Band(item.Band).ItemAlias & "_" & item.ItemAlias), MapDataTable)

        ' Returns quietly when the table does not exist in the dataset or is not marked IsUsed.
        If dt Is Nothing OrElse Not dt.IsUsed Then Exit Sub

        If item.ItemAlias = "CLAIM" Then
            dt.Clear()
            dt.AcceptChanges()

            ' Under a band alias other than these two, the CLAIM table is left cleared and empty.
            Select Case schema.Band(item.Band).ItemAlias
                Case "CLAIMEOB"
                    EOB.ToDataTable(dt, FetchClaimEOB())
                Case "SERVICELINEEOB"
                    EOB.ToDataTable(dt, FetchServiceEOB())
            End Select

        End If
    End Sub

    ''' <summary>
    ''' Reports whether the next claim gives the same relation parameter values as the current one
    ''' for the band's first table. For example, "17" followed by "17" gives True, and "17" followed
    ''' by "22" gives False.
    ''' </summary>
    Private Function CompareNextParms(ByVal band As String) As Boolean
        Dim cls As SchemaItem = mSchema.Tables(band).Item(0)
        Dim pm1, pm2 As ScriptParm
        Dim parms1 As ArrayList
        Dim parms2 As ArrayList
        Dim oldkey As String = ""

        ' The parameters come from the table's Relation text, and are read here while the current
        ' claim is selected.
        parms1 = Scripting.FindParms(cls.Relation, "@")
        If parms1.Count > 0 Then
            For Each p As ScriptParm In parms1
                Dim v As Object = db.AnsiRunner.GetParmValue(p.Name)
                p.Value = v
            Next
        Else
            ' A band with no relation parameters is treated as matching.
            Return True
        End If

        ' With no next claim, this returns False without a move to undo.
        If mDataset.MoveNext("CLAIMS") = False Then
            Return False
        End If

        parms2 = Scripting.FindParms(cls.Relation, "@")
        If parms2.Count > 0 Then
            For Each p As ScriptParm In parms2
                Dim v As Object = db.AnsiRunner.GetParmValue(p.Name)
                p.Value = v
            Next
        End If

        ' Values are compared pairwise as strings, so 17 and "17" count as equal.
        For i As Integer = 0 To parms1.Count - 1
            pm1 = CType(parms1(i), ScriptParm)
            pm2 = CType(parms2(i), ScriptParm)
            If pm1.Value.ToString <> pm2.Value.ToString Then
                mDataset.MovePrevious("CLAIMS")
                Return False
            End If
        Next

        ' CLAIMS is moved back in both the match and mismatch cases, so its position is unchanged
        ' when the method returns.
        mDataset.MovePrevious("CLAIMS")
        Return True

    End Function

    ''' <summary>
    ''' Runs the table's SQL using its Parms values exactly as they are, without refreshing them,
    ''' and sets the table's row index to 0 even when no rows come back.
    ''' </summary>
    Public Sub FetchTable(ByVal table As MapDataTable) Implements IDataRunner.FetchTable
        mCommand.CommandText = table.SQL
        For Each parm As ScriptParm In table.Parms
            mCommand.Parameters.AddWithValue(parm.Name, parm.Value)
        Next

        mCommand.Connection.Open()
        Dim da As SqlDataAdapter = New SqlDataAdapter(mCommand)
        ' The table is not cleared here first, so Fill adds to the rows it already holds.
        da.Fill(mDataset, table.TableName)
        mCommand.Connection.Close()
        da.Dispose()
        mCommand.Parameters.Clear()

        mDataset.RowIndex(table.TableName) = 0
    End Sub

    ''' <summary>
    ''' Passes the shared command to Utilities to get the claim-level EOB.
    ''' </summary>
    Private Function FetchClaimEOB() As EOB
        Return Utilities.FetchClaimEOB(mCommand)
    End Function

    ''' <summary>
    ''' Passes the shared command to Utilities to get the service-line EOB.
    ''' </summary>
    Private Function FetchServiceEOB() As EOB
        Return Utilities.FetchServiceEOB(mCommand)
    End Function

End Class
