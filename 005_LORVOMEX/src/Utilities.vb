' Shared helpers over the practice database. GenerateKey finds the lowest unused numbered key
' under a prefix in Claim or Account, BuildComSchema assembles a Schema from a band item plus
' receiver, transaction-set and session items, and GetDefaultCPTCode looks up one code by
' transaction code. FetchClaimEOB and FetchServiceEOB fill an EOB for one batch and claim payment,
' taking BatchKey, CPGUID, SVCCPNO and Charge from CMLibrary.Declares.db.AnsiRunner. Both run
' several queries in turn on one caller-supplied command, opening and closing its connection
' around each, so the command must arrive with its connection set and closed.
Imports System.Data.SqlClient
Imports Csla.Data
Imports CMLibrary
Imports ImpGuide
Imports BelriBex.Common

Public Module Utilities


#Region " GenerateKey "

    ''' <summary>
    ''' Scans the existing keys that start with AlphaPortion, in key order, and returns AlphaPortion
    ''' plus the first gap in the run 0, 1, 2, and so on, zero-padded to NumericDigits. For example,
    ''' with prefix CL, 3 digits and keys CL000, CL001 and CL003, number goes from 0 to 1 to 2; then
    ''' 3 is greater than 2, which stops the scan and returns CL002. With no matching keys the
    ''' result is CL000. The scan relies on all suffixes having the same width, because ORDER BY
    ''' compares strings and CL10 would sort before CL2.
    ''' </summary>
    Public Function GenerateKey(ByVal TableName As String, ByVal ColumnName As String, ByVal AlphaPortion As String, ByVal NumericDigits As Integer) As String

        Dim returnValue As String = ""
        Dim number As Integer = 0
        Dim tempNumber As Integer = 0
        Dim tempKey As String = ""
        Dim maxNumber As Integer = 0
        ' This is the largest number that fits in NumericDigits digits; for example, 3 digits
        ' gives 10^3 - 1 = 999. At 10 digits or more the value exceeds the Integer range and CInt
        ' throws an OverflowException.
        maxNumber = CInt(10 ^ NumericDigits - 1)

        ' An empty or Nothing table, column or prefix returns an empty string before the database
        ' is touched. The column actually searched follows from TableName below.
        If Not String.IsNullOrEmpty(TableName) Then
            If Not String.IsNullOrEmpty(ColumnName) Then
                If Not String.IsNullOrEmpty(AlphaPortion) Then
                Else
                    Return returnValue
                End If
            Else
                Return returnValue
            End If
        Else
            Return returnValue
        End If

        Dim mCommand As New SqlClient.SqlCommand
        mCommand.Connection = New SqlClient.SqlConnection(CMLibrary.Declares.db.PracticeConnectionString)
        mCommand.CommandType = CommandType.Text
        ' Only Claim (ClaimTranNo) and Account (InvoiceNumber) are handled. Any other name throws
        ' before the connection is opened, so that path leaves no open connection behind.
        If TableName = "Claim" Then
            mCommand.CommandText = "SELECT ClaimTranNo FROM Claim WHERE (ClaimTranNo LIKE @AlphaVal) ORDER BY ClaimTranNo"
        ElseIf TableName = "Account" Then
            mCommand.CommandText = "SELECT InvoiceNumber FROM Account WHERE (InvoiceNumber LIKE @AlphaVal) ORDER BY InvoiceNumber"
        Else
            Throw New Exception("generateKey does not recognize the following table: " & TableName)
        End If
        ' AlphaPortion followed by a wildcard is bound as the LIKE pattern.
        mCommand.Parameters.AddWithValue("AlphaVal", AlphaPortion & "%")
        ' The connection must open before ExecuteReader, and it stays open until the scan below
        ' finishes.
        mCommand.Connection.Open()

        ' Rows arrive sorted by key. The Using block closes the reader before the connection is
        ' closed further down.
        Using dr As New SafeDataReader(mCommand.ExecuteReader)
            While dr.Read
                tempKey = dr.GetString(0)
                ' Digits are read from just after AlphaPortion. A key equal to AlphaPortion
                ' reads as non-numeric and ends the scan.
                Dim numberString As String = tempKey.Substring(AlphaPortion.Length)
                ' IsNumeric also accepts forms with a sign, spaces or a decimal point, which CInt
                ' then converts with rounding. Any other suffix ends the scan with number
                ' unchanged; for example, under prefix C the key CL005 leaves the suffix L005.
                If IsNumeric(numberString) Then
                    tempNumber = CInt(numberString)
                    ' A suffix above the running number marks the first gap, so number already
                    ' holds the lowest free value. An equal suffix moves number up by one, and a
                    ' smaller one, such as a repeated key, is passed over.
                    If tempNumber > number Then
                        Exit While
                    ElseIf tempNumber = number Then
                        number += 1
                    End If
                Else
                    Exit While
                End If

            End While
        End Using

        ' The connection is closed before any recursive retry, so each level of the retry holds
        ' only its own connection.
        mCommand.Connection.Close()
        ' When every value from 0 through maxNumber is taken, one prefix character is traded for
        ' one more digit and the search runs again with the same key length. For example, AB with
        ' 2 digits, once AB00 through AB99 exist (number 100 > 99), retries as A with 3 digits. In
        ' that retry, keys such as AB00 also match A% but their non-numeric suffix B00 stops the
        ' scan. A one-character prefix cannot shrink further, so that case throws.
        If number > maxNumber Then
            Dim IncreasedAlphas As String
            If AlphaPortion.Length > 1 Then
                IncreasedAlphas = GenerateKey(TableName, ColumnName, AlphaPortion.Substring(0, Len(AlphaPortion) - 1), NumericDigits + 1)
                Return IncreasedAlphas
            Else
                Throw New Exception("Key is too long to generate on table: " & TableName)
            End If
        End If

        ' Left takes NumericDigits zeros as the format pattern. For example, number 7 with 4
        ' digits formats as 0007, giving CL0007 for the prefix CL.
        returnValue = AlphaPortion & Format(number, Left("00000000000000000000000000000000", NumericDigits))
        Return returnValue

    End Function

#End Region

#Region " BuildComSchema "

    ''' <summary>
    ''' Builds a fresh Schema with a new Guid and adds a band item first. Receiver, TransactionSet
    ''' and Session then each add their own items from the objects passed in. comTxSet may be
    ''' Nothing, in which case its items are left out, while comReceiver and comSession are passed
    ''' on unchecked. List-changed events stay off while items are added and are turned back on just
    ''' before the schema is returned.
    ''' </summary>
    Public Function BuildComSchema(ByVal comReceiver As Object, ByVal comTxSet As Object, ByVal comSession As Object) As Schema

        Dim mSchema As New Schema
        With mSchema
            .RaiseListChangedEvents = False
            .SchemaName = "SchemaName"
            .ID = System.Guid.NewGuid
            Dim bandItem As New SchemaItem
            ' MakeBand receives the schema ID, so that ID must be assigned before this call. The
            ' band item then gets its own new Guid.
            bandItem.MakeBand(mSchema.ID, "Guide", 10, True, "")
            bandItem.ID = System.Guid.NewGuid
            bandItem.ItemAlias = "Band Item"
            bandItem.IGObject = Nothing
            mSchema.Add(bandItem)

            Receiver.AddToSchema(mSchema, comReceiver)
            If comTxSet IsNot Nothing Then ImpGuide.TransactionSet.AddToSchema(mSchema, comTxSet)
            CMLibrary.Session.AddToSchema(mSchema, comSession)
            .RaiseListChangedEvents = True
            Return mSchema
        End With

    End Function

#End Region

#Region "Hash Key"
    ''' <summary>
    ''' Joins ClaimLoop, ClaimType, TransactionLoop and CPTCode with no separator; for example, 2,
    ''' P, 1 and A10 give 2P1A10. SafeDataReader turns nulls into 0 or an empty string, so only a
    ''' missing column or one of the wrong type raises an error, and that error makes the result
    ''' Nothing.
    ''' </summary>
    Private Function GetTransactionHashKey(ByVal dr As Csla.Data.SafeDataReader) As String
        Dim returnValue As String = ""
        Try
            returnValue = String.Format("{0}{1}{2}{3}", _
                                        dr.GetInt32("ClaimLoop"), _
                                        dr.GetString("ClaimType"), _
                                        dr.GetInt32("TransactionLoop"), _
                                        dr.GetString("CPTCode") _
                                        )
        Catch ex As Exception
            returnValue = Nothing
        End Try
        Return returnValue
    End Function
    ''' <summary>
    ''' Works like the transaction key but uses only ClaimLoop and ClaimType; for example, 3 and A
    ''' give 3A. FetchClaimEOB uses it to keep one row per claim, and a failure returns Nothing,
    ''' which that caller treats as a row to skip.
    ''' </summary>
    Private Function GetClaimHashKey(ByVal dr As Csla.Data.SafeDataReader) As String
        Dim returnValue As String = ""
        Try
            returnValue = String.Format("{0}{1}", _
                                          dr.GetInt32("ClaimLoop"), _
                                          dr.GetString("ClaimType") _
                                          )
        Catch ex As Exception
            returnValue = Nothing
        End Try
        Return returnValue
    End Function
#End Region

#Region " Fetch 835 Data "

    ''' <summary>
    ''' Fills a claim-level EOB (ClaimEOB True) for the claim payment identified by the AnsiRunner
    ''' values BatchKey and CPGUID. The main query reads reasons and amounts for transaction loop 1
    ''' of each claim. When that query returns no rows at all, three summary queries fill the paid,
    ''' adjusted, coverage and patient amounts instead.
    ''' </summary>
    Public Function FetchClaimEOB(ByVal cmd As SqlClient.SqlCommand) As EOB

        Dim eob As New EOB
        eob.ClaimEOB = True
        Dim gotData As Boolean = False
        ' A CommandTimeout of 0 lets this long query run with no time limit.
        cmd.CommandTimeout = 0
        ' The result columns start with SELECT * over all three joined tables, followed by the
        ' correlated subqueries and then c.* again. The numeric ordinals used below therefore
        ' count from the first column of that SELECT * and depend on the column layout of the
        ' three tables. Each ReasonN, ReasonNAmount and ReasonNCharge subquery must match at most
        ' one era_Transaction row or SQL Server rejects the query, and no match gives NULL.
        cmd.CommandText = "SELECT *, " & _
                            "(select sum(TransactionAmount) from era_Transaction where (ClaimLoop = a.ClaimLoop) and (ClaimType = a.ClaimType) and (TransactionLoop = a.TransactionLoop)) as ChargeAmount," & _
                            "(select b.GroupCode from era_Transaction b where (b.ClaimLoop = a.ClaimLoop) and (b.ClaimType = a.ClaimType) and (b.TransactionLoop = a.TransactionLoop) and ((b.Loop1Qualifier = 'CA') or (b.Loop1Qualifier = 'CR')) and ((b.rp1_1 = '45') or (b.rp1_1 = '242') or (b.rp1_1 = '253')) and ((b.rp1_2 > 1000) or (b.rp1_2 < -1000))) as Reason1," & _
                            "(select c.GroupCode from era_Transaction c where (c.ClaimLoop = a.ClaimLoop) and (c.ClaimType = a.ClaimType) and (c.TransactionLoop = a.TransactionLoop) and ((c.Loop1Qualifier = 'CA') or (c.Loop1Qualifier = 'CR')) and ((c.rp2_1 = '45') or (c.rp2_1 = '242') or (c.rp2_1 = '253')) and ((c.rp2_2 > 1000) or (c.rp2_2 < -1000))) as Reason2," & _
                            "(select d.GroupCode from era_Transaction d where (d.ClaimLoop = a.ClaimLoop) and (d.ClaimType = a.ClaimType) and (d.TransactionLoop = a.TransactionLoop) and ((d.Loop1Qualifier = 'CA') or (d.Loop1Qualifier = 'CR')) and ((d.rp3_1 = '45') or (d.rp3_1 = '242') or (d.rp3_1 = '253')) and ((d.rp3_2 > 1000) or (d.rp3_2 < -1000))) as Reason3," & _
                            "(select e.GroupCode from era_Transaction e where (e.ClaimLoop = a.ClaimLoop) and (e.ClaimType = a.ClaimType) and (e.TransactionLoop = a.TransactionLoop) and ((e.Loop1Qualifier = 'CA') or (e.Loop1Qualifier = 'CR')) and ((e.rp4_1 = '45') or (e.rp4_1 = '242') or (e.rp4_1 = '253')) and ((e.rp4_2 > 1000) or (e.rp4_2 < -1000))) as Reason4," & _
                            "(select f.GroupCode from era_Transaction f where (f.ClaimLoop = a.ClaimLoop) and (f.ClaimType = a.ClaimType) and (f.TransactionLoop = a.TransactionLoop) and ((f.Loop1Qualifier = 'CA') or (f.Loop1Qualifier = 'CR')) and ((f.rp5_1 = '45') or (f.rp5_1 = '242') or (f.rp5_1 = '253')) and ((f.rp5_2 > 1000) or (f.rp5_2 < -1000))) as Reason5," & _
                            "(select g.GroupCode from era_Transaction g where (g.ClaimLoop = a.ClaimLoop) and (g.ClaimType = a.ClaimType) and (g.TransactionLoop = a.TransactionLoop) and ((g.Loop1Qualifier = 'CA') or (g.Loop1Qualifier = 'CR')) and ((g.rp6_1 = '45') or (g.rp6_1 = '242') or (g.rp6_1 = '253')) and ((g.rp6_2 > 1000) or (g.rp6_2 < -1000))) as Reason6," & _
                            "(select h.GroupCode from era_Transaction h where (h.ClaimLoop = a.ClaimLoop) and (h.ClaimType = a.ClaimType) and (h.TransactionLoop = a.TransactionLoop) and ((h.Loop1Qualifier = 'CA') or (h.Loop1Qualifier = 'CR')) and ((h.rp7_1 = '45') or (h.rp7_1 = '242') or (h.rp7_1 = '253')) and ((h.rp7_2 > 1000) or (h.rp7_2 < -1000))) as Reason7," & _
                            "(select i.GroupCode from era_Transaction i where (i.ClaimLoop = a.ClaimLoop) and (i.ClaimType = a.ClaimType) and (i.TransactionLoop = a.TransactionLoop) and ((i.Loop1Qualifier = 'CA') or (i.Loop1Qualifier = 'CR')) and ((i.rp8_1 = '45') or (i.rp8_1 = '242') or (i.rp8_1 = '253')) and ((i.rp8_2 > 1000) or (i.rp8_2 < -1000))) as Reason8," & _
                            "(select j.TransactionCode1 from era_Transaction j where (j.ClaimLoop = a.ClaimLoop) and (j.ClaimType = a.ClaimType) and (j.TransactionLoop = a.TransactionLoop) and ((j.Loop1Qualifier = 'CA') or (j.Loop1Qualifier = 'CR')) and ((j.rp1_1 = '45') or (j.rp1_1 = '242') or (j.rp1_1 = '253')) and ((j.rp1_2 > 1000) or (j.rp1_2 < -1000))) as Reason1Amount," & _
                            "(select k.TransactionCode1 from era_Transaction k where (k.ClaimLoop = a.ClaimLoop) and (k.ClaimType = a.ClaimType) and (k.TransactionLoop = a.TransactionLoop) and ((k.Loop1Qualifier = 'CA') or (k.Loop1Qualifier = 'CR')) and ((k.rp2_1 = '45') or (k.rp2_1 = '242') or (k.rp2_1 = '253')) and ((k.rp2_2 > 1000) or (k.rp2_2 < -1000))) as Reason2Amount," & _
                            "(select l.TransactionCode1 from era_Transaction l where (l.ClaimLoop = a.ClaimLoop) and (l.ClaimType = a.ClaimType) and (l.TransactionLoop = a.TransactionLoop) and ((l.Loop1Qualifier = 'CA') or (l.Loop1Qualifier = 'CR')) and ((l.rp3_1 = '45') or (l.rp3_1 = '242') or (l.rp3_1 = '253')) and ((l.rp3_2 > 1000) or (l.rp3_2 < -1000))) as Reason3Amount," & _
                            "(select m.TransactionCode1 from era_Transaction m where (m.ClaimLoop = a.ClaimLoop) and (m.ClaimType = a.ClaimType) and (m.TransactionLoop = a.TransactionLoop) and ((m.Loop1Qualifier = 'CA') or (m.Loop1Qualifier = 'CR')) and ((m.rp4_1 = '45') or (m.rp4_1 = '242') or (m.rp4_1 = '253')) and ((m.rp4_2 > 1000) or (m.rp4_2 < -1000))) as Reason4Amount," & _
                            "(select n.TransactionCode1 from era_Transaction n where (n.ClaimLoop = a.ClaimLoop) and (n.ClaimType = a.ClaimType) and (n.TransactionLoop = a.TransactionLoop) and ((n.Loop1Qualifier = 'CA') or (n.Loop1Qualifier = 'CR')) and ((n.rp5_1 = '45') or (n.rp5_1 = '242') or (n.rp5_1 = '253')) and ((n.rp5_2 > 1000) or (n.rp5_2 < -1000))) as Reason5Amount," & _
                            "(select o.TransactionCode1 from era_Transaction o where (o.ClaimLoop = a.ClaimLoop) and (o.ClaimType = a.ClaimType) and (o.TransactionLoop = a.TransactionLoop) and ((o.Loop1Qualifier = 'CA') or (o.Loop1Qualifier = 'CR')) and ((o.rp6_1 = '45') or (o.rp6_1 = '242') or (o.rp6_1 = '253')) and ((o.rp6_2 > 1000) or (o.rp6_2 < -1000))) as Reason6Amount," & _
                            "(select p.TransactionCode1 from era_Transaction p where (p.ClaimLoop = a.ClaimLoop) and (p.ClaimType = a.ClaimType) and (p.TransactionLoop = a.TransactionLoop) and ((p.Loop1Qualifier = 'CA') or (p.Loop1Qualifier = 'CR')) and ((p.rp7_1 = '45') or (p.rp7_1 = '242') or (p.rp7_1 = '253')) and ((p.rp7_2 > 1000) or (p.rp7_2 < -1000))) as Reason7Amount," & _
                            "(select q.TransactionCode1 from era_Transaction q where (q.ClaimLoop = a.ClaimLoop) and (q.ClaimType = a.ClaimType) and (q.TransactionLoop = a.TransactionLoop) and ((q.Loop1Qualifier = 'CA') or (q.Loop1Qualifier = 'CR')) and ((q.rp8_1 = '45') or (q.rp8_1 = '242') or (q.rp8_1 = '253')) and ((q.rp8_2 > 1000) or (q.rp8_2 < -1000))) as Reason8Amount," & _
                            "(select r.TransactionAmount from era_Transaction r where (r.ClaimLoop = a.ClaimLoop) and (r.ClaimType = a.ClaimType) and (r.TransactionLoop = a.TransactionLoop) and ((r.Loop1Qualifier = 'CA') or (r.Loop1Qualifier = 'CR')) and ((r.rp1_1 = '45') or (r.rp1_1 = '242') or (r.rp1_1 = '253')) and ((r.rp1_2 > 1000) or (r.rp1_2 < -1000))) as Reason1Charge," & _
                            "(select s.TransactionAmount from era_Transaction s where (s.ClaimLoop = a.ClaimLoop) and (s.ClaimType = a.ClaimType) and (s.TransactionLoop = a.TransactionLoop) and ((s.Loop1Qualifier = 'CA') or (s.Loop1Qualifier = 'CR')) and ((s.rp2_1 = '45') or (s.rp2_1 = '242') or (s.rp2_1 = '253')) and ((s.rp2_2 > 1000) or (s.rp2_2 < -1000))) as Reason2Charge," & _
                            "(select t.TransactionAmount from era_Transaction t where (t.ClaimLoop = a.ClaimLoop) and (t.ClaimType = a.ClaimType) and (t.TransactionLoop = a.TransactionLoop) and ((t.Loop1Qualifier = 'CA') or (t.Loop1Qualifier = 'CR')) and ((t.rp3_1 = '45') or (t.rp3_1 = '242') or (t.rp3_1 = '253')) and ((t.rp3_2 > 1000) or (t.rp3_2 < -1000))) as Reason3Charge," & _
                            "(select u.TransactionAmount from era_Transaction u where (u.ClaimLoop = a.ClaimLoop) and (u.ClaimType = a.ClaimType) and (u.TransactionLoop = a.TransactionLoop) and ((u.Loop1Qualifier = 'CA') or (u.Loop1Qualifier = 'CR')) and ((u.rp4_1 = '45') or (u.rp4_1 = '242') or (u.rp4_1 = '253')) and ((u.rp4_2 > 1000) or (u.rp4_2 < -1000))) as Reason4Charge," & _
                            "(select v.TransactionAmount from era_Transaction v where (v.ClaimLoop = a.ClaimLoop) and (v.ClaimType = a.ClaimType) and (v.TransactionLoop = a.TransactionLoop) and ((v.Loop1Qualifier = 'CA') or (v.Loop1Qualifier = 'CR')) and ((v.rp5_1 = '45') or (v.rp5_1 = '242') or (v.rp5_1 = '253')) and ((v.rp5_2 > 1000) or (v.rp5_2 < -1000))) as Reason5Charge," & _
                            "(select w.TransactionAmount from era_Transaction w where (w.ClaimLoop = a.ClaimLoop) and (w.ClaimType = a.ClaimType) and (w.TransactionLoop = a.TransactionLoop) and ((w.Loop1Qualifier = 'CA') or (w.Loop1Qualifier = 'CR')) and ((w.rp6_1 = '45') or (w.rp6_1 = '242') or (w.rp6_1 = '253')) and ((w.rp6_2 > 1000) or (w.rp6_2 < -1000))) as Reason6Charge," & _
                            "(select x.TransactionAmount from era_Transaction x where (x.ClaimLoop = a.ClaimLoop) and (x.ClaimType = a.ClaimType) and (x.TransactionLoop = a.TransactionLoop) and ((x.Loop1Qualifier = 'CA') or (x.Loop1Qualifier = 'CR')) and ((x.rp7_1 = '45') or (x.rp7_1 = '242') or (x.rp7_1 = '253')) and ((x.rp7_2 > 1000) or (x.rp7_2 < -1000))) as Reason7Charge," & _
                            "(select y.TransactionAmount from era_Transaction y where (y.ClaimLoop = a.ClaimLoop) and (y.ClaimType = a.ClaimType) and (y.TransactionLoop = a.TransactionLoop) and ((y.Loop1Qualifier = 'CA') or (y.Loop1Qualifier = 'CR')) and ((y.rp8_1 = '45') or (y.rp8_1 = '242') or (y.rp8_1 = '253')) and ((y.rp8_2 > 1000) or (y.rp8_2 < -1000))) as Reason8Charge," & _
                            "(select SUM(x.TransactionAmount) from era_Transaction x where (x.ClaimLoop = a.ClaimLoop) and (x.ClaimType = a.ClaimType) and (x.TransactionLoop = a.TransactionLoop) and ((x.Loop1Qualifier = 'CA') or (x.Loop1Qualifier = 'CR'))) as SumAdjust," & _
                            "(select SUM(u.TransactionAmount) from era_Transaction u where (u.ClaimLoop = a.ClaimLoop) and (u.ClaimType = a.ClaimType) and (u.TransactionLoop = a.TransactionLoop) and ((u.Loop1Qualifier = 'CR'))) as SumCopay," & _
                            "(select SUM(u.TransactionAmount) from era_Transaction u where (u.ClaimLoop = a.ClaimLoop) and (u.ClaimType = a.ClaimType) and (u.TransactionLoop = a.TransactionLoop) and ((u.Loop1Qualifier = 'CA'))) as SumCrossover," & _
                            "b.PaymentAmount as PayClaim, b.AdjustmentAmount as PayTransaction," & _
                            "c.* " & _
                            "From era_Transaction a, era_ClaimPayment b, era_ServicePayment c " & _
                            "WHERE (a.ClaimPaymentGUID = b.ClaimPaymentGUID) and " & _
                            "(b.ClaimLoop = c.ClaimLoop) and " & _
                            "(b.ClaimType = c.ClaimType) and " & _
                            "(b.TransactionLoop = 1) and " & _
                            "(c.TransactionLoop = 1) and " & _
                            "(b.BatchKey = @BatchKey) and " & _
                            "(b.ClaimPaymentGUID = @PaymentGUID)" & _
                            "ORDER BY a.ClaimLoop"
        cmd.Parameters.AddWithValue("BatchKey", CMLibrary.Declares.db.AnsiRunner.GetParmValue("BatchKey"))
        cmd.Parameters.AddWithValue("PaymentGUID", CMLibrary.Declares.db.AnsiRunner.GetParmValue("CPGUID"))
        cmd.Connection.Open()

        ' Records each ClaimLoop/ClaimType key already read, so only the first row of each claim
        ' is used.
        Dim claimKeys As New Hashtable

        Using dr As New SafeDataReader(cmd.ExecuteReader)
            While dr.Read
                gotData = True

                Dim key As String = GetClaimHashKey(dr)
                ' A row whose key could not be built is skipped entirely.
                If Not String.IsNullOrEmpty(key) Then
                    Try
                        ' Hashtable.Add throws ArgumentException for a key already present, and
                        ' catching it skips repeat rows of the same claim.
                        claimKeys.Add(key, "")
                    Catch aex As ArgumentException
                        Continue While
                    End Try

                    ' Reasons are read by position. i takes 2, 21, 40, 59 and 78, and for each i,
                    ' j takes i+1, i+4, i+7, i+10, i+13 and i+16. Each row therefore makes 30
                    ' AddReason calls, passing the code at i and the values at j, j+1 and j+2. The
                    ' highest ordinal read is 78 + 16 + 2 = 96.
                    For i As Integer = 2 To 78 Step 19
                        For j As Integer = i + 1 To i + 16 Step 3
                            eob.AddReason(dr.GetString(i), dr.GetString(j), dr.GetValue(j + 1), dr.GetValue(j + 2))
                        Next j
                    Next i


                    ' These fields are assigned rather than added to, so when the result holds
                    ' several distinct claims, the last one read supplies them. PayClaim and
                    ' Patient_Responsibility are sign-flipped, so -80 becomes 80.
                    eob.InsurancePaid = CDbl(dr.GetValue("PayClaim")) * -1
                    eob.PatientResponsibility = CDbl(dr.GetValue("Patient_Responsibility") * -1)
                    eob.DatePaid = dr.GetDateTime("DateSeviceDateEnded")
                    eob.ReimbursementRate = CDbl(dr.GetValue("Reimbursement_Rate"))
                    eob.RemarkCode1 = dr.GetString("Remark_Code_1_2")
                    eob.RemarkCode2 = dr.GetString("Remark_Code_3")
                    eob.RemarkCode3 = dr.GetString("Remark_Code_4")
                    eob.RemarkCode4 = dr.GetString("Remark_Code_5")
                    eob.RemarkCode5 = dr.GetString("Remark_Code_6")
                    eob.DiscountAmount = CDbl(dr.GetValue("DiscountAmount"))
                    eob.PerDayLimit = CDbl(dr.GetValue("PerDayLimit"))
                    eob.Tax = CDbl(dr.GetValue("tax"))
                    eob.PreTaxTotal = CDbl(dr.GetValue("TI_01"))
                    eob.HCPCSPayable = CDbl(dr.GetValue("TCIN"))
                    eob.ESRDPaid = CDbl(dr.GetValue("AYL"))
                    eob.ProfessionalComponentBilled = CDbl(dr.GetValue("AU6"))
                    eob.CoverageAmount = CDbl(dr.GetValue("EAAMT"))
                    eob.PatientAmountPaid = CDbl(dr.GetValue("EACPA"))

                End If
            End While
        End Using

        ' The connection is closed here so the fallback queries can reopen it on the same command.
        cmd.Connection.Close()

        ' This fallback runs only when the main query produced no rows. The parameters are cleared
        ' first so each name is bound once for the new text.
        If Not gotData Then
            cmd.Parameters.Clear()
            ' Totals AdjustmentAmount over the service payments of this claim payment whose claim
            ' GroupCode is 45, 242 or 253, giving one group per DateServiceEnded. Only the first
            ' group is read, and its sum becomes InsurancePaid without a sign change.
            cmd.CommandText = "SELECT Sum (Era_ServicePayment.AdjustmentAmount) as ClaimAdjustments, " & _
            "Era_ClaimPayment.DateServiceEnded " & _
            "FROM Era_ServicePayment " & _
            "INNER JOIN Era_ClaimPayment ON Era_ServicePayment.ClaimPaymentGUID = Era_ClaimPayment.ClaimPaymentGUID " & _
            "WHERE (Era_ClaimPayment.GroupCode = '45' OR Era_ClaimPayment.GroupCode = '242' OR Era_ClaimPayment.GroupCode = '253') " & _
            "AND (Era_ClaimPayment.BatchKey = @BatchKey) AND (Era_ClaimPayment.ClaimPaymentGUID = @PaymentGUID) " & _
            "group by Era_ClaimPayment.DateServiceEnded"
            cmd.Parameters.AddWithValue("BatchKey", CMLibrary.Declares.db.AnsiRunner.GetParmValue("BatchKey"))
            cmd.Parameters.AddWithValue("PaymentGUID", CMLibrary.Declares.db.AnsiRunner.GetParmValue("CPGUID"))
            cmd.Connection.Open()
            Using er As New SafeDataReader(cmd.ExecuteReader)
                ' No group means nothing matched, so paid is set to 0 and the date to
                ' Date.MinValue.
                If er.Read Then
                    eob.InsurancePaid = CDbl(er.GetDecimal(0))
                    eob.DatePaid = CDate(er.GetDateTime(1))
                Else
                    eob.InsurancePaid = 0
                    eob.DatePaid = Date.MinValue
                End If
            End Using

            cmd.Connection.Close()

            Dim result As Object
            ' No parameters are cleared before this query, so it reuses the BatchKey and
            ' PaymentGUID values still bound from the previous one. ExecuteScalar returns only
            ' InsuranceAdj, the first column of the first group.
            cmd.CommandText = "Select Sum (Era_ServicePayment.AdjustmentAmount) as InsuranceAdj, Sum (Era_ServicePayment.paymentamount) as totalBilled, Era_ClaimPayment.DateServiceEnded " & _
            "FROM Era_ServicePayment " & _
            "INNER JOIN Era_ClaimPayment ON Era_ServicePayment.ClaimPaymentGUID = Era_ClaimPayment.ClaimPaymentGUID " & _
            "WHERE GroupCode = '45' " & _
            "AND (Era_ClaimPayment.BatchKey = @BatchKey) AND (Era_ClaimPayment.ClaimPaymentGUID = @PaymentGUID) " & _
            "group by Era_ClaimPayment.DateServiceEnded"
            cmd.Connection.Open()
            result = cmd.ExecuteScalar
            cmd.Connection.Close()
            ' No row gives Nothing and a NULL sum gives DBNull; neither is numeric, so both yield
            ' 0. Otherwise the sum is negated and rounded to cents, so -35.456 becomes 35.46.
            If IsNumeric(result) Then
                eob.InsuranceAdjust = Math.Round(CDbl(result) * -1, 2)
            Else
                eob.InsuranceAdjust = 0
            End If

            Dim InsuranceTotal As Double = 0
            ' Totals PaymentAmount over every service payment in the batch, not just this claim
            ' payment. The PaymentGUID parameter stays bound, but this text does not refer to it.
            cmd.CommandText = "SELECT SUM (PaymentAmount) FROM Era_ServicePayment WHERE (BatchKey = @BatchKey)"
            cmd.Connection.Open()
            result = cmd.ExecuteScalar
            cmd.Connection.Close()
            If IsNumeric(result) Then
                InsuranceTotal = Math.Round(CDbl(result), 2)
            Else
                InsuranceTotal = 0
            End If
            cmd.Parameters.Clear()
            ' With InsuranceTotal 200, InsuranceAdjust 50 and InsurancePaid 120, CoverageAmount is
            ' 150 and PatientResponsibility is 200 - 170 = 30.
            eob.CoverageAmount = Math.Round(InsuranceTotal - eob.InsuranceAdjust, 2)
            eob.PatientResponsibility = Math.Round(InsuranceTotal - (eob.InsurancePaid + eob.InsuranceAdjust), 2)

        End If

        Return eob

    End Function

    ''' <summary>
    ''' Fills a service-line EOB (ClaimEOB False) for the line whose TransactionLoop equals the
    ''' AnsiRunner value SVCCPNO, within the claim payment given by BatchKey and CPGUID. Reasons
    ''' come from the main query. InsurancePaid and DatePaid always come from a later GroupCode 45
    ''' summary, and the patient and coverage amounts are derived from the Charge value.
    ''' </summary>
    Public Function FetchServiceEOB(ByVal cmd As SqlClient.SqlCommand) As EOB

        Dim eob As New EOB
        eob.ClaimEOB = False
        Dim gotData As Boolean = False

        Dim EOBno As Integer = -1

        Dim v As Object = CMLibrary.Declares.db.AnsiRunner.GetParmValue("SVCCPNO")
        If v Is Nothing OrElse Not IsNumeric(v) Then
            EOBNo = 0
        Else
            EOBNo = CInt(v)
        End If

        cmd.CommandTimeout = 0
        ' As in FetchClaimEOB, SELECT * over the three joined tables comes first, so the ordinals
        ' below count from its first column. Rows are limited to claim loop 1 of the claim payment
        ' and to service line @EOBNo, and they are ordered by transaction loop.
        cmd.CommandText = "SELECT *, " & _
                            "(select sum(TransactionAmount) from era_Transaction where (ClaimLoop = a.ClaimLoop) and (ClaimType = a.ClaimType) and (TransactionLoop = a.TransactionLoop)) as ChargeAmount, " & _
                            "(select Era_Transaction.GroupCode from era_Transaction where (Era_Transaction.ClaimLoop = a.ClaimLoop) and (Era_Transaction.ClaimType = a.ClaimType) and (TransactionLoop = a.TransactionLoop) and ((Era_Transaction.Loop1Qualifier = 'CA') or (Era_Transaction.Loop1Qualifier = 'CR')) and ((Era_Transaction.rp1_1 = '45') or (Era_Transaction.rp1_1 = '242') or (Era_Transaction.rp1_1 = '253')) and ((Era_Transaction.rp1_2 > 1000) or (Era_Transaction.rp1_2 < -1000))) as Reason1," & _
                            "(select Era_Transaction.GroupCode from era_Transaction where (Era_Transaction.ClaimLoop = a.ClaimLoop) and (Era_Transaction.ClaimType = a.ClaimType) and (TransactionLoop = a.TransactionLoop) and ((Era_Transaction.Loop1Qualifier = 'CA') or (Era_Transaction.Loop1Qualifier = 'CR')) and ((Era_Transaction.rp2_1 = '45') or (Era_Transaction.rp2_1 = '242') or (Era_Transaction.rp2_1 = '253')) and ((Era_Transaction.rp2_2 > 1000) or (Era_Transaction.rp2_2 < -1000))) as Reason2," & _
                            "(select Era_Transaction.GroupCode from era_Transaction where (Era_Transaction.ClaimLoop = a.ClaimLoop) and (Era_Transaction.ClaimType = a.ClaimType) and (TransactionLoop = a.TransactionLoop) and ((Era_Transaction.Loop1Qualifier = 'CA') or (Era_Transaction.Loop1Qualifier = 'CR')) and ((Era_Transaction.rp3_1 = '45') or (Era_Transaction.rp3_1 = '242') or (Era_Transaction.rp3_1 = '253')) and ((Era_Transaction.rp3_2 > 1000) or (Era_Transaction.rp3_2 < -1000))) as Reason3," & _
                            "(select Era_Transaction.GroupCode from era_Transaction where (Era_Transaction.ClaimLoop = a.ClaimLoop) and (Era_Transaction.ClaimType = a.ClaimType) and (TransactionLoop = a.TransactionLoop) and ((Era_Transaction.Loop1Qualifier = 'CA') or (Era_Transaction.Loop1Qualifier = 'CR')) and ((Era_Transaction.rp4_1 = '45') or (Era_Transaction.rp4_1 = '242') or (Era_Transaction.rp4_1 = '253')) and ((Era_Transaction.rp4_2 > 1000) or (Era_Transaction.rp4_2 < -1000))) as Reason4," & _
                            "(select Era_Transaction.GroupCode from era_Transaction where (Era_Transaction.ClaimLoop = a.ClaimLoop) and (Era_Transaction.ClaimType = a.ClaimType) and (TransactionLoop = a.TransactionLoop) and ((Era_Transaction.Loop1Qualifier = 'CA') or (Era_Transaction.Loop1Qualifier = 'CR')) and ((Era_Transaction.rp5_1 = '45') or (Era_Transaction.rp5_1 = '242') or (Era_Transaction.rp5_1 = '253')) and ((Era_Transaction.rp5_2 > 1000) or (Era_Transaction.rp5_2 < -1000))) as Reason5," & _
                            "(select Era_Transaction.GroupCode from era_Transaction where (Era_Transaction.ClaimLoop = a.ClaimLoop) and (Era_Transaction.ClaimType = a.ClaimType) and (TransactionLoop = a.TransactionLoop) and ((Era_Transaction.Loop1Qualifier = 'CA') or (Era_Transaction.Loop1Qualifier = 'CR')) and ((Era_Transaction.rp6_1 = '45') or (Era_Transaction.rp6_1 = '242') or (Era_Transaction.rp6_1 = '253')) and ((Era_Transaction.rp6_2 > 1000) or (Era_Transaction.rp6_2 < -1000))) as Reason6," & _
                            "(select Era_Transaction.GroupCode from era_Transaction where (Era_Transaction.ClaimLoop = a.ClaimLoop) and (Era_Transaction.ClaimType = a.ClaimType) and (TransactionLoop = a.TransactionLoop) and ((Era_Transaction.Loop1Qualifier = 'CA') or (Era_Transaction.Loop1Qualifier = 'CR')) and ((Era_Transaction.rp7_1 = '45') or (Era_Transaction.rp7_1 = '242') or (Era_Transaction.rp7_1 = '253')) and ((Era_Transaction.rp7_2 > 1000) or (Era_Transaction.rp7_2 < -1000))) as Reason7," & _
                            "(select Era_Transaction.GroupCode from era_Transaction where (Era_Transaction.ClaimLoop = a.ClaimLoop) and (Era_Transaction.ClaimType = a.ClaimType) and (TransactionLoop = a.TransactionLoop) and ((Era_Transaction.Loop1Qualifier = 'CA') or (Era_Transaction.Loop1Qualifier = 'CR')) and ((Era_Transaction.rp8_1 = '45') or (Era_Transaction.rp8_1 = '242') or (Era_Transaction.rp8_1 = '253')) and ((Era_Transaction.rp8_2 > 1000) or (Era_Transaction.rp8_2 < -1000))) as Reason8," & _
                            "(select Era_Transaction.TransactionCode1 from era_Transaction where (Era_Transaction.ClaimLoop = a.ClaimLoop) and (Era_Transaction.ClaimType = a.ClaimType) and (TransactionLoop = a.TransactionLoop) and ((Era_Transaction.Loop1Qualifier = 'CA') or (Era_Transaction.Loop1Qualifier = 'CR')) and ((Era_Transaction.rp1_1 = '45') or (Era_Transaction.rp1_1 = '242') or (Era_Transaction.rp1_1 = '253')) and ((Era_Transaction.rp1_2 > 1000) or (Era_Transaction.rp1_2 < -1000))) as Reason1Amount," & _
                            "(select Era_Transaction.TransactionCode1 from era_Transaction where (Era_Transaction.ClaimLoop = a.ClaimLoop) and (Era_Transaction.ClaimType = a.ClaimType) and (TransactionLoop = a.TransactionLoop) and ((Era_Transaction.Loop1Qualifier = 'CA') or (Era_Transaction.Loop1Qualifier = 'CR')) and ((Era_Transaction.rp2_1 = '45') or (Era_Transaction.rp2_1 = '242') or (Era_Transaction.rp2_1 = '253')) and ((Era_Transaction.rp2_2 > 1000) or (Era_Transaction.rp2_2 < -1000))) as Reason2Amount," & _
                            "(select Era_Transaction.TransactionCode1 from era_Transaction where (Era_Transaction.ClaimLoop = a.ClaimLoop) and (Era_Transaction.ClaimType = a.ClaimType) and (TransactionLoop = a.TransactionLoop) and ((Era_Transaction.Loop1Qualifier = 'CA') or (Era_Transaction.Loop1Qualifier = 'CR')) and ((Era_Transaction.rp3_1 = '45') or (Era_Transaction.rp3_1 = '242') or (Era_Transaction.rp3_1 = '253')) and ((Era_Transaction.rp3_2 > 1000) or (Era_Transaction.rp3_2 < -1000))) as Reason3Amount," & _
                            "(select Era_Transaction.TransactionCode1 from era_Transaction where (Era_Transaction.ClaimLoop = a.ClaimLoop) and (Era_Transaction.ClaimType = a.ClaimType) and (TransactionLoop = a.TransactionLoop) and ((Era_Transaction.Loop1Qualifier = 'CA') or (Era_Transaction.Loop1Qualifier = 'CR')) and ((Era_Transaction.rp4_1 = '45') or (Era_Transaction.rp4_1 = '242') or (Era_Transaction.rp4_1 = '253')) and ((Era_Transaction.rp4_2 > 1000) or (Era_Transaction.rp4_2 < -1000))) as Reason4Amount," & _
                            "(select Era_Transaction.TransactionCode1 from era_Transaction where (Era_Transaction.ClaimLoop = a.ClaimLoop) and (Era_Transaction.ClaimType = a.ClaimType) and (TransactionLoop = a.TransactionLoop) and ((Era_Transaction.Loop1Qualifier = 'CA') or (Era_Transaction.Loop1Qualifier = 'CR')) and ((Era_Transaction.rp5_1 = '45') or (Era_Transaction.rp5_1 = '242') or (Era_Transaction.rp5_1 = '253')) and ((Era_Transaction.rp5_2 > 1000) or (Era_Transaction.rp5_2 < -1000))) as Reason5Amount," & _
                            "(select Era_Transaction.TransactionCode1 from era_Transaction where (Era_Transaction.ClaimLoop = a.ClaimLoop) and (Era_Transaction.ClaimType = a.ClaimType) and (TransactionLoop = a.TransactionLoop) and ((Era_Transaction.Loop1Qualifier = 'CA') or (Era_Transaction.Loop1Qualifier = 'CR')) and ((Era_Transaction.rp6_1 = '45') or (Era_Transaction.rp6_1 = '242') or (Era_Transaction.rp6_1 = '253')) and ((Era_Transaction.rp6_2 > 1000) or (Era_Transaction.rp6_2 < -1000))) as Reason6Amount," & _
                            "(select Era_Transaction.TransactionCode1 from era_Transaction where (Era_Transaction.ClaimLoop = a.ClaimLoop) and (Era_Transaction.ClaimType = a.ClaimType) and (TransactionLoop = a.TransactionLoop) and ((Era_Transaction.Loop1Qualifier = 'CA') or (Era_Transaction.Loop1Qualifier = 'CR')) and ((Era_Transaction.rp7_1 = '45') or (Era_Transaction.rp7_1 = '242') or (Era_Transaction.rp7_1 = '253')) and ((Era_Transaction.rp7_2 > 1000) or (Era_Transaction.rp7_2 < -1000))) as Reason7Amount," & _
                            "(select Era_Transaction.TransactionCode1 from era_Transaction where (Era_Transaction.ClaimLoop = a.ClaimLoop) and (Era_Transaction.ClaimType = a.ClaimType) and (TransactionLoop = a.TransactionLoop) and ((Era_Transaction.Loop1Qualifier = 'CA') or (Era_Transaction.Loop1Qualifier = 'CR')) and ((Era_Transaction.rp8_1 = '45') or (Era_Transaction.rp8_1 = '242') or (Era_Transaction.rp8_1 = '253')) and ((Era_Transaction.rp8_2 > 1000) or (Era_Transaction.rp8_2 < -1000))) as Reason8Amount," & _
                            "(select Era_Transaction.TransactionAmount from era_Transaction where (Era_Transaction.ClaimLoop = a.ClaimLoop) and (Era_Transaction.ClaimType = a.ClaimType) and (TransactionLoop = a.TransactionLoop) and ((Era_Transaction.Loop1Qualifier = 'CA') or (Era_Transaction.Loop1Qualifier = 'CR')) and ((Era_Transaction.rp1_1 = '45') or (Era_Transaction.rp1_1 = '242') or (Era_Transaction.rp1_1 = '253')) and ((Era_Transaction.rp1_2 > 1000) or (Era_Transaction.rp1_2 < -1000))) as Reason1Charge," & _
                            "(select Era_Transaction.TransactionAmount from era_Transaction where (Era_Transaction.ClaimLoop = a.ClaimLoop) and (Era_Transaction.ClaimType = a.ClaimType) and (TransactionLoop = a.TransactionLoop) and ((Era_Transaction.Loop1Qualifier = 'CA') or (Era_Transaction.Loop1Qualifier = 'CR')) and ((Era_Transaction.rp2_1 = '45') or (Era_Transaction.rp2_1 = '242') or (Era_Transaction.rp2_1 = '253')) and ((Era_Transaction.rp2_2 > 1000) or (Era_Transaction.rp2_2 < -1000))) as ReaSon2Charge," & _
                            "(select Era_Transaction.TransactionAmount from era_Transaction where (Era_Transaction.ClaimLoop = a.ClaimLoop) and (Era_Transaction.ClaimType = a.ClaimType) and (TransactionLoop = a.TransactionLoop) and ((Era_Transaction.Loop1Qualifier = 'CA') or (Era_Transaction.Loop1Qualifier = 'CR')) and ((Era_Transaction.rp3_1 = '45') or (Era_Transaction.rp3_1 = '242') or (Era_Transaction.rp3_1 = '253')) and ((Era_Transaction.rp3_2 > 1000) or (Era_Transaction.rp3_2 < -1000))) as Reason3Charge," & _
                            "(select Era_Transaction.TransactionAmount from era_Transaction where (Era_Transaction.ClaimLoop = a.ClaimLoop) and (Era_Transaction.ClaimType = a.ClaimType) and (TransactionLoop = a.TransactionLoop) and ((Era_Transaction.Loop1Qualifier = 'CA') or (Era_Transaction.Loop1Qualifier = 'CR')) and ((Era_Transaction.rp4_1 = '45') or (Era_Transaction.rp4_1 = '242') or (Era_Transaction.rp4_1 = '253')) and ((Era_Transaction.rp4_2 > 1000) or (Era_Transaction.rp4_2 < -1000))) as Reason4Charge," & _
                            "(select Era_Transaction.TransactionAmount from era_Transaction where (Era_Transaction.ClaimLoop = a.ClaimLoop) and (Era_Transaction.ClaimType = a.ClaimType) and (TransactionLoop = a.TransactionLoop) and ((Era_Transaction.Loop1Qualifier = 'CA') or (Era_Transaction.Loop1Qualifier = 'CR')) and ((Era_Transaction.rp5_1 = '45') or (Era_Transaction.rp5_1 = '242') or (Era_Transaction.rp5_1 = '253')) and ((Era_Transaction.rp5_2 > 1000) or (Era_Transaction.rp5_2 < -1000))) as Reason5Charge," & _
                            "(select Era_Transaction.TransactionAmount from era_Transaction where (Era_Transaction.ClaimLoop = a.ClaimLoop) and (Era_Transaction.ClaimType = a.ClaimType) and (TransactionLoop = a.TransactionLoop) and ((Era_Transaction.Loop1Qualifier = 'CA') or (Era_Transaction.Loop1Qualifier = 'CR')) and ((Era_Transaction.rp6_1 = '45') or (Era_Transaction.rp6_1 = '242') or (Era_Transaction.rp6_1 = '253')) and ((Era_Transaction.rp6_2 > 1000) or (Era_Transaction.rp6_2 < -1000))) as Reason6Charge," & _
                            "(select Era_Transaction.TransactionAmount from era_Transaction where (Era_Transaction.ClaimLoop = a.ClaimLoop) and (Era_Transaction.ClaimType = a.ClaimType) and (TransactionLoop = a.TransactionLoop) and ((Era_Transaction.Loop1Qualifier = 'CA') or (Era_Transaction.Loop1Qualifier = 'CR')) and ((Era_Transaction.rp7_1 = '45') or (Era_Transaction.rp7_1 = '242') or (Era_Transaction.rp7_1 = '253')) and ((Era_Transaction.rp7_2 > 1000) or (Era_Transaction.rp7_2 < -1000))) as Reason7Charge," & _
                            "(select Era_Transaction.TransactionAmount from era_Transaction where (Era_Transaction.ClaimLoop = a.ClaimLoop) and (Era_Transaction.ClaimType = a.ClaimType) and (TransactionLoop = a.TransactionLoop) and ((Era_Transaction.Loop1Qualifier = 'CA') or (Era_Transaction.Loop1Qualifier = 'CR')) and ((Era_Transaction.rp8_1 = '45') or (Era_Transaction.rp8_1 = '242') or (Era_Transaction.rp8_1 = '253')) and ((Era_Transaction.rp8_2 > 1000) or (Era_Transaction.rp8_2 < -1000))) as Reason8Charge, " & _
                            "d.* " & _
                            "From era_Transaction a, era_ClaimPayment b, era_ServicePayment d " & _
                            "WHERE (a.ClaimPaymentGUID = b.ClaimPaymentGUID) and " & _
                            "(a.ClaimLoop = d.ClaimLoop) and " & _
                            "(a.TransactionLoop = d.TransactionLoop) and " & _
                            "(b.ClaimLoop = 1) and " & _
                            "(d.TransactionLoop = @EOBNo) and " & _
                            "(b.ClaimType = d.ClaimType) and " & _
                            "(b.BatchKey = @BatchKey) and " & _
                            "(b.ClaimPaymentGUID = @PaymentGUID)" & _
                            "ORDER BY a.TransactionLoop"
        cmd.Parameters.AddWithValue("BatchKey", CMLibrary.Declares.db.AnsiRunner.GetParmValue("BatchKey"))
        cmd.Parameters.AddWithValue("EOBNo", EOBNo)
        cmd.Parameters.AddWithValue("PaymentGUID", CMLibrary.Declares.db.AnsiRunner.GetParmValue("CPGUID"))

        cmd.Connection.Open()

        Using dr As New SafeDataReader(cmd.ExecuteReader)
            While dr.Read
                gotData = True

                ' Only one group is read here: i stays 4 and j takes 5, 8, 11, 14, 17 and 20. That
                ' gives six AddReason calls per row over ordinals 4 to 22. The amount at j+1 is
                ' negated, so 12.5 is passed as -12.5. Every row adds reasons, because rows are
                ' not deduplicated.
                Dim i As Integer = 4
                For j As Integer = i + 1 To i + 16 Step 3
                    eob.AddReason(dr.GetString(i), dr.GetString(j), CDbl(dr.GetValue(j + 1)) * -1, dr.GetValue(j + 2))
                Next j

            End While
        End Using
        cmd.Connection.Close()

        ' The parameters are cleared so the next query can bind its own set.
        cmd.Parameters.Clear()

        ' When no service-line rows came back, InsuranceAdjust is taken from the first matching
        ' service payment's adjustmentAmount, rounded to cents and not negated, or set to 0 when
        ' nothing matches. EOBNo here is bound from the SVCCPNO value as read, without the default
        ' of 0 applied above.
        If Not gotData Then
            cmd.CommandText = "select " & _
                                "Era_ServicePayment.adjustmentAmount AS COPAY, " & _
                                "Era_ServicePayment.DateServiceEnded " & _
                                "FROM Era_ServicePayment, era_ClaimPayment " & _
                                "WHERE (Era_ClaimPayment.ClaimLoop = 1) AND (Era_ServicePayment.ClaimLoop = 1) AND (Era_ClaimPayment.ClaimType = Era_ServicePayment.ClaimType) " & _
                                "AND (Era_ClaimPayment.GroupCode = '45' OR Era_ClaimPayment.GroupCode = '242' OR Era_ClaimPayment.GroupCode = '253') AND (Era_ClaimPayment.BatchKey = @BatchKey) AND (Era_ServicePayment.TransactionLoop = @EOBNo) AND (Era_ClaimPayment.ClaimPaymentGUID = @PaymentGUID)"
            cmd.Parameters.AddWithValue("BatchKey", CMLibrary.Declares.db.AnsiRunner.GetParmValue("BatchKey"))
            cmd.Parameters.AddWithValue("EOBNo", CMLibrary.Declares.db.AnsiRunner.GetParmValue("SVCCPNO"))
            cmd.Parameters.AddWithValue("PaymentGUID", CMLibrary.Declares.db.AnsiRunner.GetParmValue("CPGUID"))
            cmd.Connection.Open()

            Using er As New SafeDataReader(cmd.ExecuteReader)
                If er.Read Then
                    eob.InsuranceAdjust = Math.Round(CDbl(er.GetValue(0)), 2)
                    eob.DatePaid = CDate(er.GetDateTime(1))
                Else
                    eob.InsuranceAdjust = 0
                End If
            End Using

            cmd.Connection.Close()
            cmd.Parameters.Clear()
        End If
        Dim InsuranceTotal As Double

        ' This query runs whatever the main query returned. When the main query did return rows,
        ' InsuranceAdjust is not assigned anywhere in this method and keeps the value the EOB
        ' starts with. Only column 0, the PaymentAmount sum, and column 2, the date, of the first
        ' group are read.
        cmd.CommandText = "Select SUM (paymentamount) as totalBilled, SUM (AdjustmentAmount) as InsuranceAdjust, DateServiceEnded " & _
                          "FROM Era_ServicePayment " & _
                          "WHERE GroupCode = '45' AND (Era_ServicePayment.BatchKey = @BatchKey) AND (TransactionLoop = @EOBNo)  AND (Era_ServicePayment.ClaimPaymentGUID = @PaymentGUID) group by DateServiceEnded"
        cmd.Parameters.AddWithValue("BatchKey", CMLibrary.Declares.db.AnsiRunner.GetParmValue("BatchKey"))
        cmd.Parameters.AddWithValue("EOBNo", CMLibrary.Declares.db.AnsiRunner.GetParmValue("SVCCPNO"))
        cmd.Parameters.AddWithValue("PaymentGUID", CMLibrary.Declares.db.AnsiRunner.GetParmValue("CPGUID"))
        cmd.Connection.Open()

        Using er As New SafeDataReader(cmd.ExecuteReader)
            ' With no group, paid becomes 0 and the date becomes Date.MinValue, replacing any date
            ' set by the fallback above.
            If er.Read Then
                eob.InsurancePaid = Math.Round(CDbl(er.GetValue(0)), 2)
                eob.DatePaid = CDate(er.GetDateTime(2))
            Else
                eob.InsurancePaid = 0
                eob.DatePaid = Date.MinValue
            End If
        End Using

        cmd.Connection.Close()
        cmd.Parameters.Clear()
        ' The charge comes from the AnsiRunner value Charge. CDbl turns Nothing into 0 and throws
        ' InvalidCastException on text that is not a number.
        InsuranceTotal = CDbl(CMLibrary.Declares.db.AnsiRunner.GetParmValue("Charge"))
        ' PatientResponsibility is left unrounded while CoverageAmount is rounded. For example,
        ' Charge 100, InsuranceAdjust 20 and InsurancePaid 60 give 20 and 80.
        eob.PatientResponsibility = InsuranceTotal - (eob.InsuranceAdjust + eob.InsurancePaid)
        eob.CoverageAmount = Math.Round(InsuranceTotal - eob.InsuranceAdjust, 2)
        Return eob

    End Function

#End Region

#Region " OpenDBConnection "

    ''' <summary>
    ''' An already open connection is closed and reopened, because calling Open on an open
    ''' SqlConnection throws InvalidOperationException. Any other state goes straight to Open. The
    ''' caller's variable is passed ByRef but is never replaced.
    ''' </summary>
    Public Sub OpenDBConnection(ByRef mConnection As SqlClient.SqlConnection)

        If mConnection.State = ConnectionState.Open Then mConnection.Close()
        mConnection.Open()

    End Sub

    ''' <summary>
    ''' Returns the default CPT code used by CM for a given transaction code
    ''' </summary>
    Public Function GetDefaultCPTCode(ByVal transCode As String) As String

        ' Using disposes the command. Its connection is closed when the reader closes, because
        ' CommandBehavior.CloseConnection ties the two together.
        Using cmd As New SqlCommand
            cmd.Connection = New SqlConnection(CMLibrary.Declares.db.PracticeConnectionString)
            ' The LEFT JOIN keeps charges that have no matching CPT_DCS row. Their CPT is NULL,
            ' which SafeDataReader.GetString returns as an empty string.
            cmd.CommandText = "SELECT Charge.Transcode, CPT_DCS.CPT FROM Charge LEFT JOIN CPT_DCS ON Charge.HCPCS = CPT_DCS.HCPCS WHERE Charge.TransCode = @transCode"
            cmd.CommandType = CommandType.Text
            cmd.Connection.Open()
            cmd.Parameters.AddWithValue("transCode", transCode)
            Using dr As New SafeDataReader(cmd.ExecuteReader(CommandBehavior.CloseConnection))
                While dr.Read
                    Dim cpt As String = dr.GetString("CPT")
                    ' Only the first row counts. Returning here disposes the reader, which also
                    ' closes the connection.
                    Return cpt
                End While
            End Using
            ' This is reached only when no Charge row matched. By then the connection is already
            ' closed, and a second Close has no effect.
            cmd.Connection.Close()
        End Using
        Return String.Empty

    End Function

#End Region

End Module
