Imports Xunit

<Collection("CM")>
Public Class PostingCodePickListTests

    Public Sub New(ByVal env As CMEnvironment)
        PracticeData.Execute("DELETE FROM post_text",
            "INSERT INTO post_text (code, short, text) VALUES ('P1', '8', 'LORVOMEX Comm 4010 payment')",
            "INSERT INTO post_text (code, short, text) VALUES ('A1', '13', 'LORVOMEX Comm 4010 adjustment')",
            "INSERT INTO post_text (code, short, text) VALUES ('Z9', '1', 'Patient check')")
    End Sub

    ' The codes whose text holds the filter, by code, after a blank entry.
    <Fact>
    Public Sub FetchReadsTheMatchingCodesAfterABlankEntry()
        Dim list As New PostingCodePickList
        list.Fetch("Comm 4010")
        Assert.Equal({"", "A1", "P1"}, list.Select(Function(i) i.Code).ToArray)
        Assert.Equal("13", list.ItemByCode("A1").Type)
        Assert.Equal("LORVOMEX Comm 4010 payment", list.ItemByCode("P1").Text)
        Assert.Same(list(0), list.ItemByCode(""))
        Assert.Null(list.ItemByCode("Z9"))

        list.Fetch("it's")
        Assert.Equal(1, list.Count)
    End Sub

End Class
