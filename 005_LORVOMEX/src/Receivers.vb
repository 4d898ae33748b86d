Imports Csla
Imports Csla.Data
Imports CMLibrary.Declares

''' <summary>
''' Editable list of the receivers kept in the practice's CM database (tblReceiver), by code. A
''' new receiver added to the list is a child Receiver; Save writes the removed, new and changed ones.
''' </summary>
<Serializable()> _
Public Class Receivers
    Inherits BusinessListBase(Of Receivers, Receiver)

#Region " Factory Methods "

    Public Shared Function GetReceivers() As Receivers
        Return DataPortal.Fetch(Of Receivers)(New Criteria)
    End Function

    Private Sub New()
        AllowNew = True
    End Sub

    Protected Overrides Function AddNewCore() As Object
        Dim rcvr As Receiver = Receiver.NewReceiver()
        Add(rcvr)
        Return rcvr
    End Function

#End Region

#Region " Data Access "

    <Serializable()> _
    Private Class Criteria
    End Class

    Private Overloads Sub DataPortal_Fetch(ByVal criteria As Criteria)
        RaiseListChangedEvents = False
        Using cm As Advantage.Data.Provider.AdsCommand = db.CMConnection.CreateCommand
            cm.CommandText = "SELECT Code, Name, ClaimNumberFormat FROM tblReceiver ORDER BY Code"
            Using dr As New SafeDataReader(cm.ExecuteReader)
                While dr.Read
                    Add(Receiver.GetReceiver(dr))
                End While
            End Using
        End Using
        RaiseListChangedEvents = True
    End Sub

    Protected Overrides Sub DataPortal_Update()
        RaiseListChangedEvents = False
        Try
            For Each child As Receiver In DeletedList
                child.DeleteSelf()
            Next
            DeletedList.Clear()
            For Each child As Receiver In Me
                If child.IsNew Then
                    child.Insert()
                ElseIf child.IsDirty Then
                    child.Update()
                End If
            Next
        Finally
            RaiseListChangedEvents = True
        End Try
    End Sub

#End Region

End Class
