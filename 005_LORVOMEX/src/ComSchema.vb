' Builds an in-memory CMLibrary.Schema for a receiver. It starts the schema with one band item,
' then lets the receiver, a transaction set and the manager session each add their own items.
' List-changed events stay off while all of these are added and are switched back on before the
' schema is returned.
Imports PMS
Public Class ComSchema
  Implements IComSchema

  Public Function BuildComSchema(ByVal receiverCode As String, ByVal txSet As Object, ByVal mySession As Object) As Object Implements PMS.IComSchema.BuildComSchema
    Dim mgrSession As CMLibrary.Session = CType(mySession, CMLibrary.Session)
    Dim rcvr As Receiver = Receiver.GetReceiver(receiverCode)
    Dim bogusSchema As New CMLibrary.Schema
    ' Notifications are suppressed during the bulk additions below and restored at the end, so
    ' listeners see only the finished schema.
    bogusSchema.RaiseListChangedEvents = False
    bogusSchema.SchemaName = "BogusCMClaimSchema"
    bogusSchema.ID = Guid.NewGuid
    Dim bandItem As New CMLibrary.SchemaItem
    ' The band is keyed to the schema's ID, so it has to be made after that ID is assigned.
    bandItem.MakeBand(bogusSchema.ID, "Worked In Process Recipe", 10, True, "PMS")
    bandItem.ID = System.Guid.NewGuid
    bandItem.ItemAlias = "Fuck"
    bandItem.IGObject = Nothing
    bogusSchema.Add(bandItem)
    Receiver.AddToSchema(bogusSchema, rcvr)
    ' When the caller passes no transaction set, a temporary one built from receiverCode still
    ' supplies transaction-set items.
    If txSet IsNot Nothing Then
      ImpGuide.TransactionSet.AddToSchema(bogusSchema, CType(txSet, ImpGuide.TransactionSet))
    Else
      Dim temp As ImpGuide.TransactionSet = ImpGuide.TransactionSet.TempTransactionSet(receiverCode)
      ImpGuide.TransactionSet.AddToSchema(bogusSchema, temp)
    End If
    CMLibrary.Session.AddToSchema(bogusSchema, mgrSession)


    bogusSchema.RaiseListChangedEvents = True
    Return bogusSchema
  End Function
End Class
