''' <summary>
''' Holds one request for a patient, appointment or case, plus which payer slot (1 to 3) and an
''' insurance code to use. SetPayer turns a payer description into a slot number. ToString builds a
''' short readable summary from the ids and the slot.
''' </summary>
<Serializable()> _
Public Class EVRequest

    Private mApptID As Integer = 0
    Private mPatientID As String = ""
    Private mCaseID As Integer = 0
    Private mPayerToUse As Integer = 0
    Private mInsuranceCode As String = ""

    Public Property ApptID() As Integer
        Get
            Return mApptID
        End Get
        Set(ByVal Value As Integer)
            mApptID = Value
        End Set
    End Property

    Public Property PatientID() As String
        Get
            Return mPatientID
        End Get
        Set(ByVal Value As String)
            mPatientID = Value
        End Set
    End Property

    Public Property CaseID() As Integer
        Get
            Return mCaseID
        End Get
        Set(ByVal Value As Integer)
            mCaseID = Value
        End Set
    End Property

    Public Property PayerToUse() As Integer
        Get
            Return mPayerToUse
        End Get
        Set(ByVal Value As Integer)
            mPayerToUse = Value
        End Set
    End Property

    Public Property InsuranceCode() As String
        Get
            Return mInsuranceCode
        End Get
        Set(ByVal Value As String)
            mInsuranceCode = Value
        End Set
    End Property

    ''' <summary>
    ''' The text is trimmed and lowercased before comparing, so " Secondary " selects slot 2. A
    ''' recognised value also clears InsuranceCode. Unrecognised text returns False and leaves both
    ''' fields as they were. A Nothing argument throws at ToLower.
    ''' </summary>
    Public Function SetPayer(ByVal payerToUse As String) As Boolean
        Dim compareValue As String = payerToUse.ToLower.Trim

        Select Case compareValue
            Case "1st to be billed", "primary", "patient default"
                mPayerToUse = 1
                mInsuranceCode = ""
            Case "2nd to be billed", "secondary"
                mPayerToUse = 2
                mInsuranceCode = ""
            Case "3rd to be billed", "tertiary", "secondary gic"
                mPayerToUse = 3
                mInsuranceCode = ""
            Case Else
                Return False
        End Select

        Return True
    End Function

    ''' <summary>
    ''' The subject is the appointment when ApptID &gt; 0, otherwise the case when CaseID &gt; 0,
    ''' otherwise the patient id. For example, ApptID 0, CaseID 12 and PayerToUse 2 give "Case 12
    ''' secondary payer". Any slot outside 1 to 3, including the default 0, reads "default payer".
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim returnValue As String = ""

        If mApptID > 0 Then
            returnValue = String.Format("Appointment {0}", mApptID)
        ElseIf mCaseID > 0 Then
            returnValue = String.Format("Case {0}", mCaseID)
        Else
            returnValue = "Patient " & mPatientID
        End If
        Select Case mPayerToUse
            Case 1
                returnValue = returnValue & " primary payer"
            Case 2
                returnValue = returnValue & " secondary payer"
            Case 3
                returnValue = returnValue & " tertiary payer"
            Case Else
                returnValue = returnValue & " default payer"
        End Select

        Return returnValue
    End Function

End Class
