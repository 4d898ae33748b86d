''' <summary>
''' Typed AnsiClaimSet collection over CollectionBase's inner list, with an indexer that tolerates
''' bad indexes.
''' </summary>
Public Class AnsiClaimSets : Inherits CollectionBase

    Default Public Property Item(ByVal index As Integer) As AnsiClaimSet
        Get
            ' Out-of-range reads return Nothing rather than throwing, e.g. index 2 on a two-item
            ' list.
            If List.Count <= index OrElse index < 0 Then Return Nothing
            Return CType(List.Item(index), AnsiClaimSet)
        End Get
        Set(ByVal value As AnsiClaimSet)
            ' Writes at or past the end are dropped, never appended.
            If List.Count > index Then
                List.Item(index) = value
            End If
        End Set
    End Property

    Public Sub Add(ByVal item As AnsiClaimSet)
        List.Add(item)
    End Sub

    Public Sub Remove(ByVal item As AnsiClaimSet)
        List.Remove(item)
    End Sub

End Class
