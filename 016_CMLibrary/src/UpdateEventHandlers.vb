''' <summary>
''' Delegates for Updated and Updating events, each taking its own event-args type.
''' </summary>
Public Delegate Sub UpdatedEventHandler(ByVal sender As Object, ByVal e As UpdatedEventArgs)

Public Delegate Sub UpdatingEventHandler(ByVal sender As Object, ByVal e As UpdatingEventArgs)
