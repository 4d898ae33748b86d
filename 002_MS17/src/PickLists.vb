''' <summary>
''' A pick list of the claims editor: the rows of MS17PickList with the list's name, as items with a
''' PickListID and a PickListName.
''' </summary>
Public MustInherit Class PickList
    Inherits List(Of CMLibrary.PoSPickList)

    Protected Sub Fetch(ByVal listName As String)
        Clear()
        Using cn As IDbConnection = PracticeDatabase.Open()
            Using cmd As IDbCommand = PracticeDatabase.Command(cn, "SELECT PickListID, PickListName FROM MS17PickList WHERE ListName = @list ORDER BY PickListName", "@list", listName)
                Using dr As IDataReader = cmd.ExecuteReader
                    Do While dr.Read
                        Add(New CMLibrary.PoSPickList With {.PickListID = dr.GetString(0), .PickListName = dr.GetString(1)})
                    Loop
                End Using
            End Using
        End Using
    End Sub

End Class

Public Class ReceiverPickList
    Inherits PickList

    Public Shared Function GetList() As ReceiverPickList
        Dim list As New ReceiverPickList
        list.Fetch("Receiver")
        Return list
    End Function
End Class

Public Class ProviderPickList
    Inherits PickList

    Public Shared Function GetList() As ProviderPickList
        Dim list As New ProviderPickList
        list.Fetch("Provider")
        Return list
    End Function
End Class

Public Class ClaimStatusPickList
    Inherits PickList

    Public Shared Function GetList() As ClaimStatusPickList
        Dim list As New ClaimStatusPickList
        list.Fetch("ClaimStatus")
        Return list
    End Function
End Class

Public Class BillingMethodPickList
    Inherits PickList

    Public Shared Function GetList() As BillingMethodPickList
        Dim list As New BillingMethodPickList
        list.Fetch("BillingMethod")
        Return list
    End Function
End Class

Public Class FacilityPickList
    Inherits PickList

    Public Shared Function GetList() As FacilityPickList
        Dim list As New FacilityPickList
        list.Fetch("Facility")
        Return list
    End Function
End Class
