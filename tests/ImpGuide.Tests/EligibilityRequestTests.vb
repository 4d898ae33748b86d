Imports System.Linq
Imports CMLibrary
Imports ImpGuide
Imports Xunit

' EligibilityIGRunner builds a 270 from a schema and a data set through a data runner, as EVHandler
' does with db.AnsiRunner; the text is then read back into an AnsiXchg.
Public Class EligibilityRequestTests

    ' A data runner over rows given per table: AddTables makes a table for each table of the
    ' schema, RunHeader puts the header band on its first row, MoveNext steps through a band.
    Private Class TableRunner
        Implements IDataRunner

        Private ReadOnly mRows As Dictionary(Of String, Object()())

        Public Sub New(ByVal rows As Dictionary(Of String, Object()()))
            mRows = rows
        End Sub

        Public Property dataset As MapDataSet Implements IDataRunner.dataset
        Public Property schema As Schema Implements IDataRunner.schema

        Public Sub AddTables() Implements IDataRunner.AddTables
            For Each table As SchemaItem In schema.Tables
                If table.DataType = "O" Then Continue For
                Dim t As New MapDataTable(table.ItemAlias)
                For Each field As SchemaItem In schema.Fields(table.ID)
                    t.Columns.Add(field.ItemAlias, Type.GetType(field.DataType))
                Next
                For Each row As Object() In mRows(table.ItemAlias)
                    t.Rows.Add(row)
                Next
                dataset.AddTable(t)
            Next
        End Sub

        Public Sub RunHeader() Implements IDataRunner.RunHeader
            dataset.RowIndex("Practice") = 0
        End Sub

        Public Function MoveNext(ByVal band As String) As Boolean Implements IDataRunner.MoveNext
            Return dataset.MoveNext(schema.Tables(band)(0).ItemAlias)
        End Function

        Public Sub RunPreProcess() Implements IDataRunner.RunPreProcess
        End Sub
        Public Sub PrepareClaims() Implements IDataRunner.PrepareClaims
        End Sub
        Public Sub MoveFirst(ByVal band As String) Implements IDataRunner.MoveFirst
        End Sub
        Public Sub RunBand(ByVal band As String) Implements IDataRunner.RunBand
        End Sub
        Public Sub FetchTable(ByVal table As MapDataTable) Implements IDataRunner.FetchTable
        End Sub
    End Class

    Private Shared Sub AddTable(ByVal schema As Schema, ByVal bandCode As String, ByVal name As String, ByVal ParamArray fields() As String)
        Dim band As SchemaItem = schema.Band(bandCode)
        If band Is Nothing Then
            band = New SchemaItem
            band.MakeBand(schema.ID, bandCode, 10, True, name)
            band.ItemAlias = bandCode
            schema.Add(band)
        End If
        Dim table As New SchemaItem
        table.MakeTable(Guid.NewGuid, band.ID, bandCode, 10, True, name, "SELECT")
        table.DataType = "S"
        table.ItemAlias = name
        schema.Add(table)
        For i As Integer = 0 To fields.Length - 1
            Dim field As New SchemaItem
            Dim dateField As Boolean = fields(i).EndsWith("Date")
            field.MakeField(Guid.NewGuid, table.ID, bandCode, (i + 1) * 10, True, fields(i), If(dateField, "System.DateTime", "System.String"))
            field.ItemAlias = fields(i)
            schema.Add(field)
        Next
    End Sub

    <Fact>
    Public Sub BuildsA270ForEachClaimRowAndReadsItBack()
        Dim schema As New Schema
        schema.ID = Guid.NewGuid
        AddTable(schema, "1", "Practice", "PayerName", "PayerID", "ProviderName", "ProviderNPI", "SubmitterID")
        AddTable(schema, "3010", "Claim", "ClaimID", "PatientLastName", "PatientFirstName", "InsuredID", "PatientBirthDate", "ServiceDate")
        Dim txSet As New TransactionSet
        txSet.Receiver = "ACME"
        txSet.SenderID = "{SubmitterID}"
        txSet.ApplicationSender = "{SubmitterID}"
        txSet.ReceiverID = "ACMEHEALTH"
        txSet.ApplicationReceiver = "ACMEHEALTH"
        txSet.Usage = "T"
        txSet.Guide = IGuide.Eligibility270
        TransactionSet.AddToSchema(schema, txSet)

        Dim rows As New Dictionary(Of String, Object()())
        rows("Practice") = {New Object() {"ACME HEALTH", "60054", "NORTH CLINIC", "1234567893", "1234567890"}}
        rows("Claim") = {New Object() {"C1", "DOE", "JANE", "W100", #1/2/1980#, #3/4/2024#},
                         New Object() {"C2", "ROE", "RICHARD", "W200", DBNull.Value, #3/5/2024#}}
        Dim runner As New EligibilityIGRunner
        runner.DataRunner = New TableRunner(rows)
        runner.Schema = schema
        runner.InterchangeNumber = 42
        runner.GroupNumber = 7

        Dim ax As AnsiXchg = CType(runner.BuildXchg(New MapDataSet("Eligibility"), True), AnsiXchg)
        Assert.NotNull(ax)
        Assert.Same(txSet, ax.TxSet)
        Dim text As String = ax.BuildText()
        Assert.Equal(0, ax.MarkErrors())
        Assert.Equal(105, text.IndexOf("~"c))

        Dim back As New AnsiXchg
        back.Load(text)
        Dim isa As AnsiSegment = back.Segments("ISA")(0)
        Assert.Equal("1234567890     ", isa.Element(6))
        Assert.Equal("ACMEHEALTH     ", isa.Element(8))
        Assert.Equal("T", isa.Element(15))
        Assert.Equal(42, back.InterchangeNumber)
        Dim gs As AnsiSegment = back.Segments("GS")(0)
        Assert.Equal({"GS", "HS", "1234567890", "ACMEHEALTH"}, gs.Elements.Take(4).ToArray())
        Assert.Equal("7", gs.Element(6))
        Assert.Equal("005010X279A1", gs.Element(8))

        Dim tx As AnsiSegments = back.Segments("ST")
        Assert.Equal("ST*270*0001*005010X279A1", tx(0).ToString)
        Assert.Equal("SE*" & tx.Count & "*0001", tx(tx.Count - 1).ToString)
        Assert.Equal("BHT*0022*13*42", String.Join("*", tx(1).Elements.Take(4)))
        Assert.Equal({"HL*1**20*1", "HL*2*1*21*1", "HL*3*2*22*0", "HL*4*2*22*0"}, back.Segments("HL").Select(Function(s) s.ToString).ToArray())
        Assert.Equal({"NM1*PR*2*ACME HEALTH*****PI*60054", "NM1*1P*2*NORTH CLINIC*****XX*1234567893",
                      "NM1*IL*1*DOE*JANE****MI*W100", "NM1*IL*1*ROE*RICHARD****MI*W200"},
                     back.Segments("NM1").Select(Function(s) s.ToString).ToArray())
        Assert.Equal({"TRN*1*C1*1234567890", "TRN*1*C2*1234567890"}, back.Segments("TRN").Select(Function(s) s.ToString).ToArray())
        ' The second patient has no birth date, so only the first gets a DMG.
        Assert.Equal({"DMG*D8*19800102"}, back.Segments("DMG").Select(Function(s) s.ToString).ToArray())
        Assert.Equal({"DTP*291*D8*20240304", "DTP*291*D8*20240305"}, back.Segments("DTP").Select(Function(s) s.ToString).ToArray())
        Assert.Equal(2, back.Segments("EQ").Count)
        Assert.Equal("IEA*1*000000042", back.Segments("IEA")(0).ToString)
    End Sub

End Class
