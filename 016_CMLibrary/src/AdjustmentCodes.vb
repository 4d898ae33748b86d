Imports Csla.Data

''' <summary>
''' The X12 claim adjustment reason codes (CAS segments of an 835), from the AdjustmentCodes table
''' of the CM database list (seeded by Schemas\DBList_Data.sql; 005 Posting).
''' </summary>
Public Class AdjustmentCodes
    Inherits CodeList

    Public Shared Function GetList() As AdjustmentCodes
        Dim list As New AdjustmentCodes
        list.Fetch("AdjustmentCodes")
        Return list
    End Function
End Class

''' <summary>
''' The X12 remittance advice remark codes (LQ segments of an 835), from the RemarkCodes table of
''' the CM database list (seeded by Schemas\DBList_Data.sql; 005 Posting).
''' </summary>
Public Class RemarkCodes
    Inherits CodeList

    Public Shared Function GetList() As RemarkCodes
        Dim list As New RemarkCodes
        list.Fetch("RemarkCodes")
        Return list
    End Function
End Class

''' <summary>Codes and their descriptions, in code order.</summary>
Public MustInherit Class CodeList
    Inherits List(Of CodeItem)

    ''' <summary>The index of the code (blanks and case ignored), or -1.</summary>
    Public Function IndexOfCode(ByVal code As String) As Integer
        Dim key As String = If(code, "").Trim
        Return FindIndex(Function(c) String.Compare(c.Code, key, True) = 0)
    End Function

    ''' <summary>Reads the Code and Description columns of a table of the CM database list.</summary>
    Protected Sub Fetch(ByVal tableName As String)
        Using cmd As IDbCommand = db.CMDBListConnection.CreateCommand
            cmd.CommandText = "SELECT Code, Description FROM " & tableName & " ORDER BY Code"
            Using dr As New SafeDataReader(cmd.ExecuteReader)
                While dr.Read
                    Add(New CodeItem(dr.GetString("Code").Trim, dr.GetString("Description").Trim))
                End While
            End Using
        End Using
    End Sub
End Class

''' <summary>A code and its description.</summary>
Public Class CodeItem
    Public Sub New(ByVal code As String, ByVal description As String)
        Me.Code = code
        Me.Description = description
    End Sub

    Public ReadOnly Property Code As String
    Public ReadOnly Property Description As String
End Class
