Imports System.Data.SqlClient
Imports CMLibrary

''' <summary>
''' The practice database of the PMS back ends' tests (MS17, LORVOMEX), a catalog of the SQL Server
''' stand-in that .ci/run starts on 127.0.0.1:14330, one per test assembly ("MS17Tests").
''' </summary>
Friend Module PracticeData

    Public ReadOnly Practice As String = "Data Source=127.0.0.1,14330;Initial Catalog=" &
        GetType(PracticeData).Assembly.GetName.Name.Replace(".", "") & ";User ID=sa;Password=pw;Connect Timeout=5"

    ''' <summary>Points Declares.db at the catalog and runs the statements on it.</summary>
    Public Sub Execute(ByVal ParamArray sql() As String)
        Declares.db.PracticeConnectionString = Practice
        Using cn As New SqlConnection(Practice)
            cn.Open()
            For Each statement As String In sql
                Using cmd As New SqlCommand(statement, cn)
                    cmd.ExecuteNonQuery()
                End Using
            Next
        End Using
    End Sub

    Public Function Scalar(ByVal sql As String) As Object
        Using cn As New SqlConnection(Practice)
            cn.Open()
            Using cmd As New SqlCommand(sql, cn)
                Return cmd.ExecuteScalar
            End Using
        End Using
    End Function

End Module
