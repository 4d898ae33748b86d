''' <summary>
''' Posting contract that takes loosely typed exchange objects through PostRemit, Post277, Post271,
''' Post271_NoResponse and PostResponse. PostAck takes a claim list, rejection flag, file name,
''' group number and type. Most of these return Booleans. It also updates claims-sent and sent
''' status, claim status by primary and secondary batch, and single receiver fields. It holds an
''' eligibility IMapDataSet, and ExecuteSQL runs an IDbCommand and returns a DialogResult.
''' </summary>
Public Interface IPosting
    Property EligibilityDataSet As IMapDataSet
    Sub PostRemit(objXchg As Object)
    Function PostAck(claimList As List(Of String), rejected As Boolean, fileName As String, groupNumber As Integer, ackType As String) As Boolean
    Function Post277(objXchg As Object) As Boolean
    Function PostResponse(objXchg As Object) As Boolean
    Sub UpdateClaimsSent(xChg As Object)
    Function UpdateClaimStatus(claimList As List(Of String), priBatch As Integer, secBatch As Integer) As List(Of String)
    Function ExecuteSQL(cm As IDbCommand, desc As String, conflict As String) As System.Windows.Forms.DialogResult
    Sub UpdateReceiver(code As String, fieldName As String, value As String)
    Sub UpdateStatusSent(xChg As Object)
    Function Post271(objXchg As Object, receiver As String, contents As String) As Boolean
    Function Post271_NoResponse(objResponse As Object, contents As String) As Boolean
End Interface
