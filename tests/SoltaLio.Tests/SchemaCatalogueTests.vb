Imports System.Linq
Imports Xunit

' SoltaLio's schema catalogue, as CMLibrary walks it (Database.GeneratePMSSchema/AddTables): the
' bands, then the tables of a band with their query and filter from the resources.
Public Class SchemaCatalogueTests

    <Fact>
    Public Sub BandsAreListedInOrderWithTheirCodes()
        Dim bands = New SoltaLio.dbSchema().GetBands()

        Assert.Equal(New String() {"General", "Claim", "Setup", "Report", "Internal Quality Report", "Patient Reports",
                                   "Report Tracking", "Referring Data", "Production Tracking", "Patient Track", "Prov. Track", "Bill Track"},
                     bands.Keys.ToArray())
        Assert.Equal("Admin", bands("Setup"))
        Assert.Equal("5010", bands("Claim"))
    End Sub

    ' Each table is { query, data type, description, filter }; the query and the filter come from
    ' the embedded resources.
    <Fact>
    Public Sub SetupBandListsItsTablesWithQueryAndFilter()
        Dim tables = New SoltaLio.dbSchema().GetTables("Setup")

        Assert.Equal(New String() {"Practice", "Billing Service", "Receiver", "Transaction Set", "Practice ID", "Misc", "OH"},
                     tables.Keys.ToArray())
        For Each table In tables
            Assert.Equal(4, table.Value.Length)
            Assert.StartsWith("SELECT * FROM [", table.Value(0))
            Assert.Equal(table.Key, table.Value(1))
            Assert.Equal(table.Key, table.Value(2))
            Assert.StartsWith("WHERE [", table.Value(3))
        Next
        Assert.Equal("SELECT * FROM [Receiver]", tables("Receiver")(0))
        Assert.Empty(New SoltaLio.dbSchema().GetTables("No such band"))
    End Sub

End Class
