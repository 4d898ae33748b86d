Imports System.Data.SqlClient
Imports System.Linq
Imports Xunit

' SoltaLio against the practice database, here the SQL Server stand-in that .ci/run starts on
' 127.0.0.1:14330.
Public Class PracticeConnectionTests

    Private Const Practice As String = "Data Source=127.0.0.1,14330;Initial Catalog=SoltaLioTests;User ID=sa;Password=pw;Connect Timeout=5"

    <Fact>
    Public Sub PracticeLocationOpensOrThrows()
        Dim list As New SoltaLio.DBList()
        list.PracticeConnectionString = Practice
        Assert.True(list.SetPMSLocation(""))

        list.PracticeConnectionString = "Data Source=127.0.0.1,1;Initial Catalog=x;User ID=sa;Password=pw;Connect Timeout=2"
        Assert.Throws(Of SqlException)(Function() list.SetPMSLocation(""))
    End Sub

    ' The claim schema is the claim query's columns followed by the fixed BOL columns.
    <Fact>
    Public Sub ClaimSchemaHasTheQueryColumnsThenTheBOLColumns()
        Dim pr As New SoltaLio.Practice()
        pr.PracticeConnectionString = Practice
        Dim names = pr.ClaimSchemaTable().Rows.Cast(Of DataRow)().Select(Function(r) CStr(r("ColumnName"))).ToList()

        Assert.Equal("ClaimID", names(0))
        Dim firstBol = names.FindIndex(Function(n) n.StartsWith("BOL"))
        Assert.Equal(names.IndexOf("Processed") + 1, firstBol)
        Assert.Equal("BOLName", names(firstBol))
        Assert.Equal("BOLDateEnd7", names.Last())
        Assert.True(names.Skip(firstBol).All(Function(n) n.StartsWith("BOL")))
    End Sub

End Class
