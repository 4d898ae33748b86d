Imports System.Data.SqlClient

''' <summary>
''' The practice database MS17's lists read, at Declares.db.PracticeConnectionString: an Advantage
''' database (a data path), or, when the practice database is a SQL Server catalog (the LORVOMEX
''' back end's), that SQL Server database.
''' </summary>
Friend Module PracticeDatabase

    ''' <summary>An open connection to the practice database.</summary>
    Public Function Open() As IDbConnection
        Dim cs As String = CMLibrary.Declares.db.PracticeConnectionString
        Dim cn As IDbConnection
        If cs.IndexOf("Initial Catalog", StringComparison.OrdinalIgnoreCase) >= 0 Then
            cn = New SqlConnection(cs)
        Else
            cn = New Advantage.Data.Provider.AdsConnection(cs)
        End If
        cn.Open()
        Return cn
    End Function

    ''' <summary>A text command on the connection with one parameter.</summary>
    Public Function Command(ByVal cn As IDbConnection, ByVal sql As String, ByVal name As String, ByVal value As Object) As IDbCommand
        Dim cmd As IDbCommand = cn.CreateCommand
        cmd.CommandType = CommandType.Text
        cmd.CommandText = sql
        Dim p As IDbDataParameter = cmd.CreateParameter
        p.ParameterName = name
        p.Value = value
        cmd.Parameters.Add(p)
        Return cmd
    End Function

End Module
