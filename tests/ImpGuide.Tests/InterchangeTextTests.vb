Imports System.Linq
Imports ImpGuide
Imports Xunit

' An 837 interchange read from text: the separators come from the ISA, Segments finds envelopes and
' segments, ImportFileClass the claims, MarkErrors the broken trailers.
Public Class InterchangeTextTests

    ' Element separator "|", sub-element separator ">" (ISA16), terminator "~" followed by CR LF.
    Private Shared Function Claims837(ByVal se01 As Integer) As String
        Dim lines As String() = {
            "ISA|00|" & Space(10) & "|00|" & Space(10) & "|ZZ|" & "SUBMITTER".PadRight(15) & "|ZZ|" & "RECEIVER".PadRight(15) & "|240105|1200|^|00501|000000123|0|P|>",
            "GS|HC|SUBMITTER|RECEIVER|20240105|1200|55|X|005010X222A1",
            "ST|837|0001|005010X222A1",
            "BHT|0019|00|B1|20240105|1200|CH",
            "NM1|41|2|CLINIC|||||46|SUBMITTER",
            "HL|1||20|1",
            "NM1|85|2|CLINIC|||||XX|1234567893",
            "HL|2|1|22|0",
            "SBR|P|18|||||||CI",
            "NM1|IL|1|DOE|JANE||||MI|W100",
            "CLM|A100|150.00|||11>B>1|Y|A|Y|Y",
            "HI|ABK>J449|ABF>R05",
            "HI|BH>11>D8>20240101",
            "LX|1",
            "SV1|HC>99213>25|100.00|UN|1|||1",
            "DTP|472|D8|20240103",
            "LX|2",
            "SV1|HC>94640|50.00|UN|2|||1",
            "DTP|472|D8|20240103",
            "HL|3|1|22|0",
            "SBR|P|18|||||||CI",
            "NM1|IL|1|ROE|RICHARD||||MI|W200",
            "CLM|A101|80.00|||11>B>1|Y|A|Y|Y",
            "HI|ABK>E119",
            "LX|1",
            "SV1|HC>99212|80.00|UN|1|||1",
            "DTP|472|D8|20240104",
            "SE|" & se01 & "|0001",
            "GE|1|55",
            "IEA|1|000000123"}
        Return String.Join("~" & vbCrLf, lines) & "~" & vbCrLf
    End Function

    <Fact>
    Public Sub LoadsSegmentsAndClaimsOfAn837()
        Dim x As New AnsiXchg
        x.Load(Claims837(26))

        Assert.Equal("|"c, x.ElementSeparator)
        Assert.Equal(">"c, x.SubElementSeparator)
        Assert.Equal("~"c, x.SegmentTerminator)
        Assert.Equal(123, x.InterchangeNumber)
        Assert.Equal(30, x.Segments("").Count)
        Dim tx As AnsiSegments = x.Segments("ST")
        Assert.Equal(26, tx.Count)
        Assert.Equal("SE", tx(25).Element1)
        Assert.Equal({"A100", "A101"}, x.Segments("CLM").Select(Function(s) s.Element2).ToArray())
        Assert.Equal({"A100@55", "A101@55"}, x.ClaimList.Select(Function(c) c.ClaimID & "@" & c.GroupNumber).ToArray())
        Assert.Equal(0, x.MarkErrors())

        ' Taking segments out of a found list leaves the interchange whole.
        tx.RemoveAll(Function(s) s.Element1 <> "CLM")
        Assert.Equal(2, tx.Count)
        Assert.Equal(26, x.Segments("ST").Count)

        Dim sets As AnsiClaimSets = New ImportFileClass(x).ClaimSets
        Assert.Equal(1, sets.Count)
        Assert.Equal("0001", sets(0).ControlNumber)
        Dim first As ImportFileClass.AnsiClaim = sets(0).Claims(0)
        Dim second As ImportFileClass.AnsiClaim = sets(0).Claims(1)
        Assert.Equal(2, sets(0).Claims.Count)
        Assert.Equal("A100", first.ClaimID)
        Assert.Equal(150D, first.Amount)
        Assert.Equal("DOE, JANE", first.PatientName)
        Assert.Equal({"J449", "R05"}, first.Diags.Select(Function(h) h.Code).ToArray())
        Assert.Equal("20240101", first.Occurrences(0).Date)
        Assert.Equal({"99213", "94640"}, first.Services.Select(Function(s) s.Procedure).ToArray())
        Assert.Equal(2D, first.Services(1).Units)
        Assert.Equal("20240103", first.Services(1).ServiceDate)
        Assert.Equal("ROE, RICHARD", second.PatientName)
        Assert.Equal({"E119"}, second.Diags.Select(Function(h) h.Code).ToArray())
        Assert.Equal(80D, second.Services.Single().Amount)
        Assert.Equal("CLM|A101|80.00|||11>B>1|Y|A|Y|Y", second.Segments(0).ToText("|"c))
    End Sub

    <Fact>
    Public Sub MarksATrailerWhoseCountIsWrong()
        Dim x As New AnsiXchg
        x.Load(Claims837(25))

        Assert.Equal(1, x.MarkErrors())
        Dim se As AnsiSegment = x.Segments("SE")(0)
        Assert.Contains("SE01", se.Error)
        Assert.Equal(se.Error, x.ViewItems().Single(Function(v) v.Error <> "").Error)

        ' BuildText writes the count the transaction set really has.
        x.Load(x.BuildText())
        Assert.Equal(0, x.MarkErrors())
    End Sub

End Class
