Imports System
Imports Csla
Imports Csla.Data

<Serializable()> _
Public Class MessageTypeList
  Inherits NameValueListBase(Of String, String)
#Region " Business Methods "

  Private Shared mList As MessageTypeList

#End Region

#Region " Factory Methods "

  ''' <summary>
  ''' Fetched once, then the same shared instance is returned on every call.
  ''' </summary>
  Public Shared Function GetList() As MessageTypeList
    If mList Is Nothing Then
      mList = DataPortal.Fetch(Of MessageTypeList)(New Criteria(GetType(MessageTypeList)))
    End If
    Return mList
  End Function

  Private Sub New()
    'require use of factory methods
  End Sub

#End Region

#Region " Data Access "

  'called by Csla to load data into the collection
  Protected Overrides Sub DataPortal_Fetch(ByVal criteria As Object)

    ' Events stay off and the list is unlocked only while the fixed values load. It is locked
    ' again afterwards so callers cannot change it.
    Me.RaiseListChangedEvents = False
    Me.IsReadOnly = False

    ' load our static list of values
    Me.Add(New NameValuePair("I", "INFO"))
    Me.Add(New NameValuePair("W", "WARNING"))
    Me.Add(New NameValuePair("E", "ERROR"))

    Me.IsReadOnly = True
    Me.RaiseListChangedEvents = True
  End Sub

#End Region

End Class
