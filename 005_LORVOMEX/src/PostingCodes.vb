Imports Csla.Data
Imports CMLibrary.Declares

''' <summary>
''' The ERA posting codes of a receiver: which PMS posting code (and its type) an inbound
''' adjustment, remark or payment code posts as. Kept in the practice's CM database
''' (ERAPostingCodes). Posting looks codes up through the Shared IndexOfERACode, which searches
''' the list that GetList returned last, and reads and changes that same list by index.
''' </summary>
Public Class PostingCodes
    Inherits List(Of PostingCode)

    Private Shared mCurrent As New PostingCodes

    Private Sub New()
    End Sub

    Public Shared Function GetList(ByVal receiverCode As String) As PostingCodes
        Dim list As New PostingCodes
        Using cm As Advantage.Data.Provider.AdsCommand = db.CMConnection.CreateCommand
            cm.CommandText = "SELECT ERACode, PMSCode, PMSCodeType FROM ERAPostingCodes WHERE Receiver = ? ORDER BY ERACode"
            Dim p As IDataParameter = cm.CreateParameter
            p.Value = receiverCode
            cm.Parameters.Add(p)
            Using dr As New SafeDataReader(cm.ExecuteReader)
                While dr.Read
                    Dim code As New PostingCode
                    code.ERACode = dr.GetString("ERACode").Trim
                    code.PMSCode = dr.GetString("PMSCode").Trim
                    code.PMSCodeType = dr.GetInt32("PMSCodeType")
                    list.Add(code)
                End While
            End Using
        End Using
        mCurrent = list
        Return list
    End Function

    ''' <summary>Replaces the receiver's ERA posting codes in ERAPostingCodes with these.</summary>
    Public Shared Sub Save(ByVal receiverCode As String, ByVal codes As IEnumerable(Of PostingCode))
        Using cm As Advantage.Data.Provider.AdsCommand = db.CMConnection.CreateCommand
            cm.CommandText = "DELETE FROM ERAPostingCodes WHERE Receiver = ?"
            cm.Parameters.Add(New Advantage.Data.Provider.AdsParameter With {.Value = receiverCode})
            cm.ExecuteNonQuery()
            cm.CommandText = "INSERT INTO ERAPostingCodes (Receiver, ERACode, PMSCode, PMSCodeType) VALUES (?, ?, ?, ?)"
            For Each code As PostingCode In codes
                cm.Parameters.Clear()
                For Each value As Object In New Object() {receiverCode, If(code.ERACode, ""), If(code.PMSCode, ""), code.PMSCodeType}
                    cm.Parameters.Add(New Advantage.Data.Provider.AdsParameter With {.Value = value})
                Next
                cm.ExecuteNonQuery()
            Next
        End Using
    End Sub

    ''' <summary>The index of the first code with that ERA code in the current list, or -1.</summary>
    Public Shared Function IndexOfERACode(ByVal eraCode As String) As Integer
        Return mCurrent.FindIndex(Function(c) String.Compare(c.ERACode, eraCode, True) = 0)
    End Function

End Class

Public Class PostingCode
    Public Property ERACode() As String = ""
    Public Property PMSCode() As String = ""
    Public Property PMSCodeType() As Integer
End Class
