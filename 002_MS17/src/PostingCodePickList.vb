' Holds posting-code choices for a picker, loaded from the post_text table by a text search and
' looked up by exact code. Fetch empties the list, adds one blank entry, then adds the matching
' rows in code order.
#Region "Usings"

Imports Csla.Data
Imports CMLibrary

#End Region

Public Class PostingCodePickList : Inherits List(Of PostingCodePickListItem)

#Region "Methods"

        ''' <summary>
        ''' Returns the first item whose Code equals code, or Nothing when none matches. Because the
        ''' blank entry is added first, an empty code returns that blank entry.
        ''' </summary>
        Public Function ItemByCode(ByVal code As String) As PostingCodePickListItem

            For Each item As PostingCodePickListItem In Me
                If item.Code = code Then
                    Return item
                End If
            Next

            Return Nothing

        End Function

        Public Sub Fetch(ByVal filter As String)
            Me.Clear()
            Dim sql As String = "SELECT " & _
            "post_text.code, " & _
            "post_text.short, " & _
            "post_text.text " & _
            "FROM post_text " & _
            "WHERE post_text.text LIKE "
            ' Quotes are doubled so the filter stays inside the literal, e.g. O'Neil becomes
            ' '%O''Neil%'. An empty filter gives '%%'.
            sql = sql & "'%" & Replace(filter, "'", "''") & "%' "
            sql &= "ORDER BY post_text.code"

            Dim cmd As IDbCommand = PracticeDatabase.Open().CreateCommand
            cmd.CommandType = CommandType.Text
            cmd.CommandText = sql
            Me.Clear()
            ' The blank entry always comes first so a picker can show "no selection".
            Me.Add(New PostingCodePickListItem(String.Empty, String.Empty, String.Empty))

            Using dr As SafeDataReader = New SafeDataReader(cmd.ExecuteReader)
                Do While dr.Read
                    Me.Add(New PostingCodePickListItem(dr.GetString(0), dr.GetString(1), dr.GetString(2)))
                Loop
            End Using

            cmd.Connection.Close()

        End Sub

#End Region

    End Class
