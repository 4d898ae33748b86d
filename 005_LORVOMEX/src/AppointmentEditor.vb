Imports CMLibrary

''' <summary>
''' The practice's appointments (the Appt table) and an eligibility request for the chosen one,
''' sent to its first insurance carrier by EVHandler.RunRequest; the request's answer is shown in
''' the status line. Nothing here is edited, so there is nothing to save.
''' </summary>
Public Class AppointmentEditor
    Inherits EditorPart
    Implements PMS.IAppointmentEditor

    Public Sub New()
        MyBase.New("Appointments")
        Grid.ReadOnly = True
        Grid.AllowUserToAddRows = False
        Grid.AllowUserToDeleteRows = False
        Grid.MultiSelect = False
        Grid.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        ' Appointment does not show its ApptID as a property; its ToString (CSLA's ReadOnlyBase)
        ' gives it, so an unbound first column shows it.
        Grid.Columns.Add("ApptID", "Appointment")
        AddHandler Grid.CellFormatting, Sub(s, e)
                                            If e.ColumnIndex = 0 AndAlso e.RowIndex >= 0 Then e.Value = Grid.Rows(e.RowIndex).DataBoundItem.ToString
                                        End Sub
        AddButton("Check Eligibility", Sub(s, e) CheckEligibility())
        Try
            Dim list As Appointments = Appointments.GetAppointments("Select * From [Appt] Order By ApptID")
            Grid.DataSource = list
            Status.Text = list.Count & " appointments"
        Catch ex As Exception
            Status.Text = "The appointments could not be read: " & ex.Message
        End Try
    End Sub

    Protected Overrides Function HasChanges() As Boolean
        Return False
    End Function

    Protected Overrides Sub SaveChanges()
    End Sub

    ''' <summary>Requests the eligibility of the chosen appointment's primary payer and shows the answer.</summary>
    Private Sub CheckEligibility()
        If Grid.CurrentRow Is Nothing Then
            Status.Text = "Choose an appointment."
            Return
        End If
        Dim apptID As Integer = CInt(Grid.CurrentRow.DataBoundItem.ToString)
        Status.Text = "Requesting eligibility for appointment " & apptID & "..."
        Status.Refresh()
        Try
            Status.Text = New EVHandler().RunRequest(New EVRequest With {.ApptID = apptID, .PayerToUse = 1}, False)
        Catch ex As Exception
            Status.Text = "The eligibility request failed: " & ex.Message
        Finally
            ' RunRequest leaves its busy window up when the request cannot be built.
            Declares.sysBusy.Hide()
        End Try
    End Sub

#Region " IAppointmentEditor "

    Private ReadOnly Property Changed() As Boolean Implements PMS.IAppointmentEditor.IsDirty
        Get
            Return IsDirty
        End Get
    End Property

    Private Sub SaveAll() Implements PMS.IAppointmentEditor.Save
        Save()
    End Sub

    Private Function KeepOpen() As Boolean Implements PMS.IAppointmentEditor.CancelClose
        Return CancelClose()
    End Function

    Private Sub CloseAll() Implements PMS.IAppointmentEditor.CloseMe
        CloseMe()
    End Sub

    Private Sub HideClose() Implements PMS.IAppointmentEditor.HideCloseButton
        HideCloseButton()
    End Sub

#End Region

End Class
