Imports System.ComponentModel
Imports System.Reflection

''' <summary>
''' The claims of the claims editor, with their service lines, history and edits: the rows of
''' MS17Claim, MS17ClaimService, MS17ClaimHistory and MS17ClaimEdit in the practice database, one
''' property for each field the editor shows. A claim is changed when a field the editor edits differs
''' from what was read; Save writes those fields back.
''' </summary>
Public Class Claims
    Inherits BindingList(Of Claim)

    ''' <summary>The claims sent first to the receiver (EMCReceiver1); "" reads every claim.</summary>
    Public Shared Function GetList(ByVal receiverCode As String) As Claims
        Dim list As New Claims
        Dim byNumber As New Dictionary(Of String, Claim)
        Const match As String = " WHERE (@receiver = '' OR c.EMCReceiver1 = @receiver)"
        Using cn As IDbConnection = PracticeDatabase.Open()
            For Each c As Claim In Read(Of Claim)(cn, "SELECT c.* FROM MS17Claim c" & match & " ORDER BY c.EMCReceiver1, c.ClaimNumber", receiverCode)
                c.MarkOld()
                list.Add(c)
                byNumber(c.ClaimNumber) = c
            Next
            For Each s As ClaimService In Read(Of ClaimService)(cn, "SELECT s.* FROM MS17ClaimService s JOIN MS17Claim c ON c.ClaimNumber = s.ClaimNumber" & match, receiverCode)
                byNumber(s.ClaimNumber).ClaimServices.Add(s)
            Next
            For Each h As ClaimHistoryItem In Read(Of ClaimHistoryItem)(cn, "SELECT h.* FROM MS17ClaimHistory h JOIN MS17Claim c ON c.ClaimNumber = h.ClaimNumber" & match, receiverCode)
                byNumber(h.ClaimNumber).ClaimHistory.Add(h)
            Next
            For Each e As ClaimEdit In Read(Of ClaimEdit)(cn, "SELECT e.* FROM MS17ClaimEdit e JOIN MS17Claim c ON c.ClaimNumber = e.ClaimNumber" & match, receiverCode)
                byNumber(e.ClaimNumber).ClaimEdits.Add(e)
            Next
        End Using
        Return list
    End Function

    ''' <summary>The rows of a query as objects: each column sets the property of its name.</summary>
    Private Shared Function Read(Of T As New)(ByVal cn As IDbConnection, ByVal sql As String, ByVal receiverCode As String) As List(Of T)
        Dim rows As New List(Of T)
        Using cmd As IDbCommand = PracticeDatabase.Command(cn, sql, "@receiver", receiverCode)
            Using dr As IDataReader = cmd.ExecuteReader
                Do While dr.Read
                    Dim row As New T
                    For i As Integer = 0 To dr.FieldCount - 1
                        Dim field As PropertyInfo = GetType(T).GetProperty(dr.GetName(i))
                        If field IsNot Nothing AndAlso field.CanWrite Then field.SetValue(row, If(dr.IsDBNull(i), "", CStr(dr.GetValue(i))), Nothing)
                    Next
                    rows.Add(row)
                Loop
            End Using
        End Using
        Return rows
    End Function

    Public ReadOnly Property IsDirty() As Boolean
        Get
            For Each c As Claim In Me
                If c.IsDirty Then Return True
            Next
            Return False
        End Get
    End Property

    ''' <summary>Writes the edited fields of each changed claim.</summary>
    Public Sub Save()
        Dim sets As String = String.Join(", ", Array.ConvertAll(Claim.EditedFields, Function(f) f & " = @" & f))
        Using cn As IDbConnection = PracticeDatabase.Open()
            For Each c As Claim In Me
                If Not c.IsDirty Then Continue For
                Using cmd As IDbCommand = PracticeDatabase.Command(cn, "UPDATE MS17Claim SET " & sets & " WHERE ClaimNumber = @ClaimNumber", "@ClaimNumber", c.ClaimNumber)
                    For Each f As String In Claim.EditedFields
                        Dim p As IDbDataParameter = cmd.CreateParameter
                        p.ParameterName = "@" & f
                        p.Value = c.Field(f)
                        cmd.Parameters.Add(p)
                    Next
                    cmd.ExecuteNonQuery()
                End Using
                c.MarkOld()
            Next
        End Using
    End Sub

End Class

''' <summary>One claim of the claims editor; Send marks it for the next send.</summary>
Public Class Claim

    ''' <summary>The fields the claims editor edits and Save writes.</summary>
    Friend Shared ReadOnly EditedFields As String() = {"ProviderFK", "FacilityFK", "ClaimStatus1", "ClaimStatus2", "ClaimStatus3", "PrimaryBillingMethod", "SecondaryBillingMethod", "TertiaryBillingMethod", "EMCReceiver1", "EMCReceiver2", "EMCReceiver3", "FrequencyType", "PlaceOfService", "ActiveReceiver"}

    Private ReadOnly mRead As New Dictionary(Of String, String)
    Private ReadOnly mServices As New List(Of ClaimService)
    Private ReadOnly mHistory As New List(Of ClaimHistoryItem)
    Private ReadOnly mEdits As New List(Of ClaimEdit)

    Public Property Send() As Boolean
    Public Property ClaimNumber() As String = ""
    Public Property ChartNumber() As String = ""
    Public Property CaseNumber() As String = ""
    Public Property FullName() As String = ""
    Public Property EditStatus() As String = ""
    Public Property ProviderFK() As String = ""
    Public Property FacilityFK() As String = ""
    Public Property InsuranceCarrier1() As String = ""
    Public Property ClaimStatus1() As String = ""
    Public Property PrimaryBillingMethod() As String = ""
    Public Property BatchNumber1() As String = ""
    Public Property PrimaryBillingDate() As String = ""
    Public Property InsuranceCarrier2() As String = ""
    Public Property ClaimStatus2() As String = ""
    Public Property SecondaryBillingMethod() As String = ""
    Public Property BatchNumber2() As String = ""
    Public Property SecondaryBillingDate() As String = ""
    Public Property EMCReceiver2() As String = ""
    Public Property DiagnosisCode1() As String = ""
    Public Property DiagnosisCode2() As String = ""
    Public Property DiagnosisCode3() As String = ""
    Public Property DiagnosisCode4() As String = ""
    Public Property InsuranceCarrier3() As String = ""
    Public Property ClaimStatus3() As String = ""
    Public Property TertiaryBillingMethod() As String = ""
    Public Property BatchNumber3() As String = ""
    Public Property TertiaryBillingDate() As String = ""
    Public Property DateCreated() As String = ""
    Public Property ServiceFrom() As String = ""
    Public Property TertiarySubmissionCount() As String = ""
    Public Property IsEdited() As String = ""
    Public Property ActiveReceiver() As String = ""
    Public Property Indicator1() As String = ""
    Public Property BillingCode() As String = ""
    Public Property EMCReceiver1() As String = ""
    Public Property EMCReceiver3() As String = ""
    Public Property EditsPassed() As String = ""
    Public Property PrimarySubmissionCount() As String = ""
    Public Property DateModified() As String = ""
    Public Property UserCode() As String = ""
    Public Property FrequencyType() As String = ""
    Public Property FirstName() As String = ""
    Public Property InitialBillingDate3() As String = ""
    Public Property InitialBillingDate2() As String = ""
    Public Property InitialBillingDate1() As String = ""
    Public Property PlaceOfService() As String = ""
    Public Property MiddleInitial() As String = ""
    Public Property SecondarySubmissionCount() As String = ""
    Public Property LastName() As String = ""
    Public Property Comment() As String = ""
    Public Property DiagnosisCode5() As String = ""
    Public Property DiagnosisCode6() As String = ""
    Public Property DiagnosisCode7() As String = ""
    Public Property DiagnosisCode8() As String = ""
    Public Property DiagnosisCode9() As String = ""
    Public Property DiagnosisCode10() As String = ""
    Public Property DiagnosisCode11() As String = ""
    Public Property DiagnosisCode12() As String = ""

    Public ReadOnly Property ClaimServices() As List(Of ClaimService)
        Get
            Return mServices
        End Get
    End Property

    Public ReadOnly Property ClaimHistory() As List(Of ClaimHistoryItem)
        Get
            Return mHistory
        End Get
    End Property

    Public ReadOnly Property ClaimEdits() As List(Of ClaimEdit)
        Get
            Return mEdits
        End Get
    End Property

    Friend Function Field(ByVal name As String) As String
        Return CStr(GetType(Claim).GetProperty(name).GetValue(Me, Nothing))
    End Function

    ''' <summary>Takes the edited fields as they are now for the ones read.</summary>
    Friend Sub MarkOld()
        For Each f As String In EditedFields
            mRead(f) = Field(f)
        Next
    End Sub

    Public ReadOnly Property IsDirty() As Boolean
        Get
            For Each f As String In EditedFields
                If Field(f) <> mRead(f) Then Return True
            Next
            Return False
        End Get
    End Property

End Class

''' <summary>One service line of a claim.</summary>
Public Class ClaimService
    Public Property ClaimNumber() As String = ""
    Public Property EditStatus() As String = ""
    Public Property DateFrom() As String = ""
    Public Property DateTo() As String = ""
    Public Property ProcedureCode() As String = ""
    Public Property Modifier1() As String = ""
    Public Property Modifier2() As String = ""
    Public Property Modifier3() As String = ""
    Public Property Modifier4() As String = ""
    Public Property Units() As String = ""
    Public Property Amount() As String = ""
    Public Property Diagnosis1() As String = ""
    Public Property Diagnosis2() As String = ""
    Public Property Diagnosis3() As String = ""
    Public Property Diagnosis4() As String = ""
    Public Property AttendingProviderID() As String = ""
    Public Property PlaceOfService() As String = ""
    Public Property NDCCode() As String = ""
    Public Property ProcedureDescription() As String = ""
    Public Property EntryNumber() As String = ""
    Public Property Insurance1AmountPaid() As String = ""
    Public Property Insurance2AmountPaid() As String = ""
    Public Property Insurance3AmountPaid() As String = ""
    Public Property AdjustmentAmount() As String = ""
    Public Property GuarantorAmountPaid() As String = ""
    Public Property Balance() As String = ""
    Public Property BilledtoInsurance1() As String = ""
    Public Property BilledtoInsurance2() As String = ""
    Public Property BilledtoInsurance3() As String = ""
    Public Property IsEdited() As String = ""
    Public Property EditsPassed() As String = ""
    Public Property Diagnosis6() As String = ""
    Public Property Diagnosis5() As String = ""
    Public Property Diagnosis9() As String = ""
    Public Property Diagnosis10() As String = ""
    Public Property Diagnosis11() As String = ""
    Public Property Diagnosis12() As String = ""
    Public Property Indicator() As String = ""
    Public Property Indicator2() As String = ""
    Public Property Indicator3() As String = ""
    Public Property PaidIndicatorGuarantor() As String = ""
    Public Property PaidIndicatorInsurer1() As String = ""
    Public Property PaidIndicatorInsurer2() As String = ""
    Public Property PaidIndicatorInsurer3() As String = ""
    Public Property ResponsibleIndicatorGuarantor() As String = ""
    Public Property ResponsibleIndicatorInsurer1() As String = ""
    Public Property ResponsibleIndicatorInsurer2() As String = ""
    Public Property ResponsibleIndicatorInsurer3() As String = ""
    Public Property AttorneyPaid() As String = ""
    Public Property Principal_Procedure() As String = ""
    Public Property AttorneyResponsible() As String = ""
    Public Property CopaymentRequired() As String = ""
    Public Property CopaymentPaid() As String = ""
    Public Property PrimaryUBNotCovered() As String = ""
    Public Property SecondaryUBNotCovered() As String = ""
    Public Property TertiaryUBNotCovered() As String = ""
    Public Property DateofFirstStatement() As String = ""
    Public Property DateofSecondStatement() As String = ""
    Public Property DateofLastStatement() As String = ""
    Public Property VisitNumber() As String = ""
    Public Property VisitTotalinSeries() As String = ""
    Public Property Minutes() As String = ""
    Public Property AttorneyAmountPaid() As String = ""
    Public Property AllowedAmount() As String = ""
    Public Property UnappliedAmount() As String = ""
    Public Property CopymentExpectedAmount() As String = ""
    Public Property CopayAmountPaid() As String = ""
    Public Property NDCUnitPrice() As String = ""
    Public Property NDCUnitCount() As String = ""
    Public Property PurchSvcAmt() As String = ""
    Public Property DepositID() As String = ""
    Public Property StatementNumber() As String = ""
    Public Property Quantity() As String = ""
    Public Property DocumentNumber() As String = ""
    Public Property Description() As String = ""
    Public Property InsuranceCategory() As String = ""
    Public Property TypeofService() As String = ""
    Public Property VisitSeriesID() As String = ""
    Public Property DocumentationType() As String = ""
    Public Property Documentation() As String = ""
    Public Property Diagnosis1Description() As String = ""
    Public Property Diagnosis2Description() As String = ""
    Public Property Diagnosis3Description() As String = ""
    Public Property Diagnosis4Description() As String = ""
    Public Property Diagnosis5Description() As String = ""
    Public Property Diagnosis6Description() As String = ""
    Public Property Diagnosis7Description() As String = ""
    Public Property Diagnosis8Description() As String = ""
    Public Property Diagnosis9Description() As String = ""
    Public Property Diagnosis10Description() As String = ""
    Public Property Diagnosis11Description() As String = ""
    Public Property Diagnosis12Description() As String = ""
    Public Property Diagnosis7() As String = ""
    Public Property Diagnosis8() As String = ""
    Public Property Diagnosis1POA() As String = ""
    Public Property Diagnosis2POA() As String = ""
    Public Property Diagnosis3POA() As String = ""
    Public Property Diagnosis4POA() As String = ""
    Public Property Diagnosis5POA() As String = ""
    Public Property Diagnosis6POA() As String = ""
    Public Property Diagnosis7POA() As String = ""
    Public Property Diagnosis8POA() As String = ""
    Public Property Diagnosis9POA() As String = ""
    Public Property Diagnosis10POA() As String = ""
    Public Property Diagnosis11POA() As String = ""
    Public Property Diagnosis12POA() As String = ""
    Public Property NDCUnitMeasurement() As String = ""
    Public Property NDCPrescriptionNumber() As String = ""
    Public Property NDCRefIDQualifier() As String = ""
    Public Property ClaimRejectionCode() As String = ""
    Public Property CopayStatusCode() As String = ""
    Public Property QuantityQualifier() As String = ""
    Public Property PrimaryRunID() As String = ""
    Public Property SecondaryRunID() As String = ""
    Public Property TertiaryRunID() As String = ""
    Public Property UB04Box49() As String = ""
    Public Property ImmunizationBatchNumber() As String = ""
End Class

''' <summary>One entry of a claim's history.</summary>
Public Class ClaimHistoryItem
    Public Property ActivityDate() As String = ""
    Public Property EMCReceiver() As String = ""
    Public Property Group() As String = ""
    Public Property UserCode() As String = ""
    Public Property EntryNumber() As String = ""
    Public Property Interchange() As String = ""
    Public Property ClaimNumber() As String = ""
    Public Property ActivityType() As String = ""
    Public Property HistoryReference() As String = ""
End Class

''' <summary>One finding of the claim edits on a claim.</summary>
Public Class ClaimEdit
    Public Property ClaimNumber() As String = ""
    Public Property Message() As String = ""
    Public Property Source() As String = ""
    Public Property Severity() As String = ""
    Public Property Reference() As String = ""
End Class
