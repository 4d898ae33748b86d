''' <summary>
''' Claims editor with dirty flag, save and close members, plus GetList taking a receiver code.
''' </summary>
Public Interface IClaimsEditor
   ReadOnly Property IsDirty As Boolean
   Function CancelClose() As Boolean
   Sub CloseMe()
   Sub Save()
   Sub GetList(receiverCode As String)
End Interface
