' Posting callbacks: run a write command with an interactive retry on database errors, forward
' receiver field updates, and record status history once an exchange has been sent.
' UpdateStatusSent filters the sent exchange's ST segments down to X32 ones and collects their
' claim numbers. It passes these, with the exchange's receiver, to UpdateStatusHistory. That
' method inserts one history row per matching claim on the shared db.CMConnection, looking up each
' serial number through GetClaimSerialNo.
Imports CMLibrary.DataSource
Imports System.Data.SqlClient
Imports ReportLib
Imports Csla
Imports CMLibrary
Imports System.ComponentModel
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraEditors
Imports PMS
Imports DevExpress.XtraVerticalGrid
Imports ImpGuide
Imports Advantage.Data.Provider
Imports CMLibrary.Terminal

Partial Public Class Posting
    Implements IPosting

    ''' <summary>
    ''' Retries until the command succeeds or the user cancels. Each pass closes any open
    ''' connection, reopens it, runs the command, closes again and returns OK. An Advantage or SQL
    ''' Server exception shows the error dialog with the exception and command text. Cancel closes
    ''' the connection and returns Cancel, while any other choice loops for another attempt. Other
    ''' exception types are not caught here.
    ''' </summary>
    Public Function ExecuteSQL(ByVal cm As System.Data.IDbCommand, ByVal desc As String, ByVal conflict As String) As System.Windows.Forms.DialogResult Implements PMS.IPosting.ExecuteSQL
        Dim result As New DialogResult
        Do
            Try
                ' Closing first gives every attempt a freshly opened connection instead of one
                ' left open by a failed pass.
                If cm.Connection.State = ConnectionState.Open Then cm.Connection.Close()
                cm.Connection.Open()
                cm.ExecuteNonQuery()
                cm.Connection.Close()
                result = DialogResult.OK
                Exit Do
            Catch ex As AdsException
                ' The busy indicator is paused while the modal dialog is shown and restarted
                ' before the next attempt.
                sysBusy.Pause()
                Dim d As New dbErrDialog
                d.Description = "无法执行" + desc + "的操作，发生了一个数据库查询错误。"
                d.Process = "尝试将" + conflict + "写入" + mylicense.PMSName + "数据库。"
                d.Details = ex.ToString + ENTER + cm.CommandText
                d.ShowDialog()
                sysBusy.Restart()
                If d.Result = DialogResult.Cancel Then
                    cm.Connection.Close()
                    Return DialogResult.Cancel
                End If
            Catch ex2 As SqlException
                sysBusy.Pause()
                Dim d As New dbErrDialog
                d.Description = "无法执行" + desc + "的操作，发生了一个数据库查询错误。"
                d.Process = "尝试将" + conflict + "写入" + mylicense.PMSName + "数据库。"
                d.Details = ex2.ToString + ENTER + cm.CommandText
                d.ShowDialog()
                sysBusy.Restart()
                If d.Result = DialogResult.Cancel Then
                    cm.Connection.Close()
                    Return DialogResult.Cancel
                End If
            End Try
        Loop
        Return result
    End Function

    Public Sub UpdateReceiver(ByVal code As String, ByVal fieldName As String, ByVal value As String) Implements IPosting.UpdateReceiver
        CMLibrary.Utilities.UpdateCMReceiver(code, fieldName, value)
    End Sub

    Public Sub UpdateStatusSent(ByVal sentXChg As Object) Implements IPosting.UpdateStatusSent
        ' DirectCast throws if the object is another type, so only Nothing reaches the message
        ' below.
        Dim sxchg As AnsiXchg = DirectCast(sentXChg, AnsiXchg)
        If sxchg Is Nothing Then
            XtraMessageBox.Show("传入的数据集不合法，操作失败！")
            Exit Sub
        End If
        Dim sgs As AnsiSegments = sxchg.Segments("ST")
        Dim claimlist As New List(Of String)
        If sgs.Count = 0 Then Exit Sub
        Dim removelist As New List(Of ImpGuide.AnsiSegment)
        ' Segments whose first element is X32 contribute their second element as a claim number;
        ' all others are queued and removed after the loop, so the enumerated collection is not
        ' modified during iteration.
        For Each sg As AnsiSegment In sgs
            If sg.Element1 <> "X32" Then
                removelist.Add(sg)
            Else
                claimlist.Add(sg.Element2)
            End If
        Next
        For Each r As AnsiSegment In removelist
            sgs.Remove(r)
        Next
        removelist.Clear()
        ' With no X32 segment left there is nothing to record.
        If sgs.Count = 0 Then Exit Sub
        UpdateStatusHistory(claimlist, sxchg.TxSet.Receiver)
    End Sub

    '更新相关的状态历史
    Private Sub UpdateStatusHistory(ByVal claimList As List(Of String), ByVal receiver As String)
        If claimList.Count = 0 Then Exit Sub
        Using cmSelect As AdsCommand = db.CMConnection.CreateCommand
            cmSelect.CommandType = CommandType.Text
            ' A timeout of 0 means the insert waits without a time limit.
            cmSelect.CommandTimeout = 0
            ' INSERT ... SELECT adds a row only when a Claim matches both serial and claim number
            ' and an InsuranceType row has the given name; otherwise nothing is inserted and no
            ' error is raised. Time is cast to SQL_DATE, so only the date part of Now is stored.
            cmSelect.CommandText = "INSERT INTO StatusHistory(UploadTime,StatusType,ObjectType,ObjectSerialNumber,InsuranceType,ClaimSerialNumber,Description,Subcontractor,User,ActivityObject,Operator,BatchSerial)" + _
                "SELECT CAST(:Time AS SQL_DATE) as UploadTime,:StatusType as StatusType,:ObjectType as ObjectType,c.Receiver,1 as InsuranceType,c.ClaimSerialNo,CAST((c.Name + 'ClaimNo:' + c.ClaimNO + ',发生' + :StatusType + '状态跳转') AS SQL_CHAR(50)) as Description,:Subcontractor as Subcontractor,:User as user,:ActivityObject as ActivityObject,:User as Operator,:BatchSerial as BatchSerial" + _
                " FROM InsuranceType,Claim as c WHERE c.ClaimSerialNo=:ClaimSerialNo AND c.ClaimNo=:ClaimNo AND InsuranceType.Name=:Desc"
            ' Only ClaimNo, Desc and ClaimSerialNo change per claim; the other parameters are set
            ' once and shared by every execution.
            cmSelect.Parameters.Add("Time", Now)
            cmSelect.Parameters.Add("StatusType", HistoryActivityType.StatusSent)
            cmSelect.Parameters.Add("ClaimSerialNo", DbType.String)
            cmSelect.Parameters.Add("Subcontractor", receiver)
            cmSelect.Parameters.Add("ObjectType", "2")
            cmSelect.Parameters.Add("ActivityObject", 0)
            cmSelect.Parameters.Add("BatchSerial", "")
            cmSelect.Parameters.Add("User", ApplicationContext.User.Identity.Name)
            cmSelect.Parameters.Add("ClaimNo", DbType.String)
            cmSelect.Parameters.Add("Desc", DbType.String)
            For i As Integer = 0 To claimList.Count - 1
                cmSelect.Parameters("ClaimNo").Value = claimList(i)
                ' Desc receives the same claim number string, so an InsuranceType name must equal
                ' it for a row to be inserted.
                cmSelect.Parameters("Desc").Value = claimList(i)
                ' If the lookup yields DBNull, the comparison with NULL matches no row, so that
                ' claim is skipped.
                cmSelect.Parameters("ClaimSerialNo").Value = GetClaimSerialNo(claimList(i))
                cmSelect.ExecuteNonQuery()
            Next
        End Using
    End Sub

    Private Function GetClaimSerialNo(ByVal claimNo As String) As Object
        Using cm As AdsCommand = db.CMConnection.CreateCommand
            cm.CommandType = CommandType.Text
            cm.CommandText = "SELECT ClaimSerialNo FROM Claim WHERE ClaimNo=:ClaimNo"
            cm.Parameters.Add("ClaimNo", claimNo)
            ' ExecuteScalar returns the first row's value, or Nothing when no claim matches;
            ' Nothing becomes DBNull so it can serve as a parameter value.
            Return If(cm.ExecuteScalar(), DBNull.Value)
        End Using
    End Function

    Private Class ServiceRates
        Inherits List(Of ServiceRate)
    End Class

    ''' <summary>
    ''' Holds one ClaimService with its rate, charge, payment and adjustment, all starting at zero,
    ''' plus related ANSI segments in CASs.
    ''' </summary>
    Private Class ServiceRate
        Public Service As ClaimService
        Public Rate As Double = 0
        Public Charge As Decimal = 0D
        Public Payment As Decimal = 0D
        Public Adjustment As Decimal = 0D
        Public CASs As New List(Of ReportLib.AnsiIBSegment)
    End Class
End Class
