' Typed collection of AnsiClaimSet items kept in CollectionBase's inner list.
#Region " AnsiClaimSets "

Public Class AnsiClaimSets
    Inherits System.Collections.CollectionBase

  Default Public Property Item(ByVal index As Integer) As AnsiClaimSet
    Get
      ' Out-of-range reads, such as index 3 of a three-item list, return Nothing instead of
      ' throwing.
      If List.Count <= index OrElse index < 0 Then
        Return Nothing
      End If
      Return CType(List.Item(index), AnsiClaimSet)
    End Get
    Set(ByVal value As AnsiClaimSet)
      ' Writes at or past Count are ignored, not appended.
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

#End Region
