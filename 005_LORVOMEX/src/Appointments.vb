Imports Csla.Data

''' <summary>
''' Read-only list of appointments read by a query on [Appt] (EVHandler.GetEVPayer passes
''' "Select * From [Appt] Where ApptID = n"). The query is run as given.
''' </summary>
<Serializable()> _
Public Class Appointments
    Inherits Csla.ReadOnlyListBase(Of Appointments, Appointment)

#Region " Factory Methods "

    Public Shared Function GetAppointments(ByVal sql As String) As Appointments
        Return Csla.DataPortal.Fetch(Of Appointments)(New Criteria(sql))
    End Function

    Private Sub New()
    End Sub

#End Region

#Region " Data Access "

    <Serializable()> _
    Private Class Criteria

        Private mSQL As String
        Public ReadOnly Property SQL() As String
            Get
                Return mSQL
            End Get
        End Property

        Public Sub New(ByVal sql As String)
            mSQL = sql
        End Sub

    End Class

    Private Overloads Sub DataPortal_Fetch(ByVal criteria As Criteria)

        RaiseListChangedEvents = False
        IsReadOnly = False

        Using cm As New SqlClient.SqlCommand
            cm.Connection = New SqlClient.SqlConnection(CMLibrary.Declares.db.PracticeConnectionString)
            cm.CommandType = CommandType.Text
            cm.CommandText = criteria.SQL
            cm.Connection.Open()
            Using dr As New SafeDataReader(cm.ExecuteReader)
                While dr.Read
                    Add(Appointment.GetAppointment(dr))
                End While
            End Using
            cm.Connection.Close()
        End Using

        IsReadOnly = True
        RaiseListChangedEvents = True

    End Sub

#End Region

End Class

''' <summary>
''' Read-only child of Appointments: the chart, case, provider and first insurance carrier of one
''' [Appt] row.
''' </summary>
<Serializable()> _
Public Class Appointment
    Inherits Csla.ReadOnlyBase(Of Appointment)

#Region " Business Methods "

    Private mApptID As Integer
    Private mChartNumber As String = ""
    Private mCaseNumber As Integer
    Private mProvider As String = ""
    Private mInsuranceCarrier1 As String = ""

    Public ReadOnly Property ChartNumber() As String
        Get
            Return mChartNumber
        End Get
    End Property

    Public ReadOnly Property CaseNumber() As Integer
        Get
            Return mCaseNumber
        End Get
    End Property

    Public ReadOnly Property Provider() As String
        Get
            Return mProvider
        End Get
    End Property

    Public ReadOnly Property InsuranceCarrier1() As String
        Get
            Return mInsuranceCarrier1
        End Get
    End Property

    Protected Overrides Function GetIdValue() As Object
        Return mApptID
    End Function

#End Region

#Region " Factory Methods "

    Friend Shared Function GetAppointment(ByVal dr As SafeDataReader) As Appointment
        Return New Appointment(dr)
    End Function

    Private Sub New(ByVal dr As SafeDataReader)
        Fetch(dr)
    End Sub

#End Region

#Region " Data Access "

    Private Sub Fetch(ByVal dr As SafeDataReader)
        mApptID = dr.GetInt32("ApptID")
        mChartNumber = dr.GetString("ChartNumber")
        mCaseNumber = dr.GetInt32("CaseNumber")
        mProvider = dr.GetString("Provider")
        mInsuranceCarrier1 = dr.GetString("InsuranceCarrier1")
    End Sub

#End Region

End Class
