Imports System.Globalization
Imports System.Text.RegularExpressions
Imports CMLibrary
Imports DevExpress.XtraEditors

''' <summary>
''' Builds the 270 eligibility interchange from a map data set. The data runner gets the data set
''' and the schema and fills its tables (AddTables, RunPreProcess, PrepareClaims, RunHeader). Then
''' ISA, GS and ST are written from the transaction set, the guide's loops follow (a loop tied to a
''' band once for each row the data runner moves to in it) and SE, GE and IEA close the envelopes.
''' The data runner reads its query parameters through GetParmValue, as the guide's templates do.
''' </summary>
Public Class EligibilityIGRunner
    Implements IAnsiRunner

    Private mDataRunner As IDataRunner
    Private mSchema As Schema
    Private mTxSet As TransactionSet
    Private mInterchangeNumber As Integer
    Private mGroupNumber As Integer
    Private mDataset As MapDataSet
    Private ReadOnly mValues As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
    Private Shared ReadOnly Placeholder As New Regex("\{([^{}:]+)(?::([^{}]*))?\}")

    ''' <summary>The data runner; by default the practice database's.</summary>
    Public Property DataRunner() As IDataRunner
        Get
            If mDataRunner Is Nothing Then Return db.PMSDataRunner
            Return mDataRunner
        End Get
        Set(ByVal value As IDataRunner)
            mDataRunner = value
        End Set
    End Property

    ''' <summary>The schema; by default the data runner's, else the PMS schema.</summary>
    Public Property Schema() As Schema
        Get
            If mSchema IsNot Nothing Then Return mSchema
            If DataRunner IsNot Nothing AndAlso DataRunner.schema IsNot Nothing Then Return DataRunner.schema
            Return db.PMSSchema
        End Get
        Set(ByVal value As Schema)
            mSchema = value
        End Set
    End Property

    ''' <summary>
    ''' The transaction set; by default the one added to the schema, else a temporary one for the
    ''' data set's ReceiverID.
    ''' </summary>
    Public Property TxSet() As TransactionSet
        Get
            Return mTxSet
        End Get
        Set(ByVal value As TransactionSet)
            mTxSet = value
        End Set
    End Property

    ''' <summary>ISA13; 0 takes the next number of the CM database list.</summary>
    Public Property InterchangeNumber() As Integer
        Get
            Return mInterchangeNumber
        End Get
        Set(ByVal value As Integer)
            mInterchangeNumber = value
        End Set
    End Property

    ''' <summary>GS06; 0 takes the next number of the CM database list.</summary>
    Public Property GroupNumber() As Integer
        Get
            Return mGroupNumber
        End Get
        Set(ByVal value As Integer)
            mGroupNumber = value
        End Set
    End Property

    ''' <summary>The interchange, or Nothing when it cannot be built (the reason is shown unless quiet).</summary>
    Public Function BuildXchg(ByVal ds As MapDataSet, ByVal quiet As Boolean) As Object Implements IAnsiRunner.BuildXchg
        Try
            Return Build(ds)
        Catch ex As Exception
            If Not quiet Then XtraMessageBox.Show(ex.Message, "X12 270")
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' The value of a name: the runner's own (InterchangeNumber, GroupNumber, Now), then a property
    ''' of an object table of the schema by its field alias, then the column of that name in the
    ''' data set, from the current row of a positioned table before the first row of any other.
    ''' Nothing when none has it.
    ''' </summary>
    Public Function GetParmValue(ByVal parmName As String) As Object Implements IAnsiRunner.GetParmValue
        If mValues.ContainsKey(parmName) Then Return mValues(parmName)
        If mSchema IsNot Nothing Then
            For Each table As SchemaItem In mSchema.Tables
                If table.IGObject Is Nothing Then Continue For
                For Each field As SchemaItem In mSchema.Fields(table.ID)
                    If String.Compare(field.ItemAlias, parmName, True) = 0 Then Return CallByName(table.IGObject, field.Name, CallType.Get)
                Next
            Next
        End If
        If mDataset IsNot Nothing Then
            For pass As Integer = 0 To 1
                For Each t As DataTable In mDataset.Tables
                    If Not t.Columns.Contains(parmName) OrElse t.DefaultView.Count = 0 Then Continue For
                    Dim index As Integer = If(TypeOf t Is MapDataTable, CType(t, MapDataTable).RowIndex, -1)
                    If pass = 1 Then index = 0
                    If index >= 0 AndAlso index < t.DefaultView.Count Then
                        Dim value As Object = t.DefaultView(index)(parmName)
                        If IsDBNull(value) Then Return Nothing
                        Return value
                    End If
                Next
            Next
        End If
        Return Nothing
    End Function

    Private Function Build(ByVal ds As MapDataSet) As AnsiXchg
        Dim runner As IDataRunner = DataRunner
        If runner Is Nothing Then Throw New InvalidOperationException("No data runner is set.")
        mSchema = Schema
        If mSchema Is Nothing Then Throw New InvalidOperationException("No schema is set.")
        mDataset = ds
        mValues.Clear()
        runner.dataset = ds
        runner.schema = mSchema
        runner.AddTables()
        runner.RunPreProcess()
        runner.PrepareClaims()
        runner.RunHeader()

        Dim txSet As TransactionSet = mTxSet
        If txSet Is Nothing Then
            For Each table As SchemaItem In mSchema.Tables
                If TypeOf table.IGObject Is TransactionSet Then txSet = CType(table.IGObject, TransactionSet)
            Next
        End If
        If txSet Is Nothing Then txSet = TransactionSet.TempTransactionSet(CStr(GetParmValue("ReceiverID")))
        Dim guide As IGuide = If(txSet.Guide, IGuide.Eligibility270)

        Dim interchange As Integer = If(mInterchangeNumber > 0, mInterchangeNumber, db.GetNextInterchange)
        Dim group As Integer = If(mGroupNumber > 0, mGroupNumber, db.GetNextGroup)
        If interchange < 0 OrElse group < 0 Then Throw New InvalidOperationException("No interchange or group number could be taken.")
        Dim now As Date = Date.Now
        mValues("InterchangeNumber") = interchange
        mValues("GroupNumber") = group
        mValues("Now") = now

        Dim xchg As New AnsiXchg
        xchg.TxSet = txSet
        Dim version As String = guide.Version
        Dim isa12 As String = If(version.Length >= 5, version.Substring(0, 5), "00501")
        xchg.Add("ISA", "00", Space(10), "00", Space(10), Fit(Fill(txSet.SenderQualifier), 2), Fit(Fill(txSet.SenderID), 15),
                 Fit(Fill(txSet.ReceiverQualifier), 2), Fit(Fill(txSet.ReceiverID), 15), now.ToString("yyMMdd"), now.ToString("HHmm"),
                 If(String.CompareOrdinal(isa12, "00501") >= 0, "^", "U"), isa12, interchange.ToString("000000000"), "0",
                 Fit(Fill(txSet.Usage), 1), CStr(xchg.SubElementSeparator))
        xchg.Add("GS", guide.FunctionalID, Fill(txSet.ApplicationSender), Fill(txSet.ApplicationReceiver), now.ToString("yyyyMMdd"),
                 now.ToString("HHmm"), group.ToString, "X", version)
        xchg.Add("ST", guide.TransactionSetID, "0001", version)

        Dim hl As New HLNumbers
        Dim requests As Integer = 0
        For Each lp As IGLoop In guide.Loops
            If lp.Band = "" Then
                AddLoop(xchg, lp, hl)
            Else
                While runner.MoveNext(lp.Band)
                    AddLoop(xchg, lp, hl)
                    requests += 1
                End While
            End If
        Next
        If requests = 0 Then Throw New InvalidOperationException("The data set holds no request.")
        xchg.Add("SE", "", "0001")
        xchg.Add("GE", "", group.ToString)
        xchg.Add("IEA", "", interchange.ToString("000000000"))
        Return xchg
    End Function

    ''' <summary>
    ''' Adds the loop's segments with their placeholders filled. A segment whose placeholders all
    ''' come out empty is left out, and empty elements at the end are dropped.
    ''' </summary>
    Private Sub AddLoop(ByVal xchg As AnsiXchg, ByVal lp As IGLoop, ByVal hl As HLNumbers)
        For Each template As String In lp.Segments
            Dim fields As New List(Of String)(template.Split("*"c))
            Dim placeholders As Integer = 0, filled As Integer = 0
            For i As Integer = 1 To fields.Count - 1
                If Placeholder.IsMatch(fields(i)) Then
                    placeholders += 1
                    fields(i) = Fill(fields(i))
                    If fields(i) <> "" Then filled += 1
                End If
            Next
            If placeholders > 0 AndAlso filled = 0 Then Continue For
            While fields.Count > 1 AndAlso fields(fields.Count - 1) = ""
                fields.RemoveAt(fields.Count - 1)
            End While
            Dim seg As AnsiSegment = xchg.Add(fields.ToArray)
            If seg.Name = "HL" Then hl.Number(seg)
        Next
    End Sub

    ''' <summary>The text with each {name} or {name:format} replaced by its value, separators removed.</summary>
    Private Function Fill(ByVal text As String) As String
        Return Placeholder.Replace(If(text, ""), Function(m) FormatValue(GetParmValue(m.Groups(1).Value), m.Groups(2).Value))
    End Function

    Private Shared Function FormatValue(ByVal value As Object, ByVal fmt As String) As String
        If value Is Nothing OrElse IsDBNull(value) Then Return ""
        Dim text As String
        If TypeOf value Is Date Then
            Dim d As Date = CDate(value)
            Select Case fmt
                Case "TM" : text = d.ToString("HHmm")
                Case "D6" : text = d.ToString("yyMMdd")
                Case Else : text = d.ToString("yyyyMMdd")
            End Select
        ElseIf fmt <> "" AndAlso TypeOf value Is IFormattable Then
            text = CType(value, IFormattable).ToString(fmt, CultureInfo.InvariantCulture)
        Else
            text = Convert.ToString(value, CultureInfo.InvariantCulture)
        End If
        Return Regex.Replace(text.Trim, "[*~:^\r\n]", "")
    End Function

    ''' <summary>The value cut or padded with spaces to the fixed width of an ISA element.</summary>
    Private Shared Function Fit(ByVal value As String, ByVal width As Integer) As String
        Return value.PadRight(width).Substring(0, width)
    End Function

    ''' <summary>
    ''' Numbers HL segments: HL01 counts up, HL02 is the HL of the level above (20 information
    ''' source, 21 information receiver, 22 subscriber, 23 dependent), HL04 is 1 once a child follows.
    ''' </summary>
    Private Class HLNumbers
        Private ReadOnly mOpen As New Stack(Of AnsiSegment)
        Private mCount As Integer

        Public Sub Number(ByVal seg As AnsiSegment)
            Dim level As Integer = LevelOf(seg.Element(3))
            While mOpen.Count > 0 AndAlso LevelOf(mOpen.Peek.Element(3)) >= level
                mOpen.Pop()
            End While
            mCount += 1
            seg.Element(1) = mCount.ToString
            seg.Element(2) = If(mOpen.Count > 0, mOpen.Peek.Element(1), "")
            seg.Element(4) = "0"
            If mOpen.Count > 0 Then mOpen.Peek.Element(4) = "1"
            mOpen.Push(seg)
        End Sub

        Private Shared Function LevelOf(ByVal code As String) As Integer
            Return Array.IndexOf(New String() {"20", "21", "22", "23"}, code)
        End Function
    End Class

End Class
