Imports Csla
Imports Csla.Data
Imports CMLibrary.Declares

''' <summary>
''' Read-only list of receiver code and session ID pairs, one for each communication session kept
''' in the practice's CM database (tblSession), by receiver. A receiver with several sessions
''' appears once for each.
''' </summary>
<Serializable()> _
Public Class ReceiverSessionList
    Inherits NameValueListBase(Of String, Guid)
    Implements PMS.IReceiverSessionList

    Public Shared Function GetList() As ReceiverSessionList
        Return DataPortal.Fetch(Of ReceiverSessionList)(New Criteria(GetType(ReceiverSessionList)))
    End Function

    Private Sub New()
    End Sub

    Public ReadOnly Property MyList() As NameValueListBase(Of String, Guid) Implements PMS.IReceiverSessionList.MyList
        Get
            Return Me
        End Get
    End Property

    ''' <summary>Whether the receiver (its code) has the session.</summary>
    Public Function ContainsPair(ByVal rcvr As String, ByVal sess As Guid) As Boolean Implements PMS.IReceiverSessionList.ContainsPair
        Return Me.Any(Function(p) p.Key = rcvr AndAlso p.Value = sess)
    End Function

    Protected Overrides Sub DataPortal_Fetch(ByVal criteria As Object)
        RaiseListChangedEvents = False
        IsReadOnly = False
        Using cm As Advantage.Data.Provider.AdsCommand = db.CMConnection.CreateCommand
            cm.CommandText = "SELECT Receiver, ID FROM tblSession ORDER BY Receiver, Name"
            Using dr As New SafeDataReader(cm.ExecuteReader)
                While dr.Read
                    Add(New NameValuePair(dr.GetString("Receiver").Trim, New Guid(dr.GetString("ID").Trim)))
                End While
            End Using
        End Using
        IsReadOnly = True
        RaiseListChangedEvents = True
    End Sub

End Class
