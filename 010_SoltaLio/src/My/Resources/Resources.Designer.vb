Namespace My.Resources

    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "2.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("SoltaLio.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property

        Friend ReadOnly Property Green_Checkmark_16_n_p8() As System.Drawing.Bitmap
            Get
                Dim [object] As Object = ResourceManager.GetObject("Green_Checkmark_16_n_p8", resourceCulture)
                Return CType([object],System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Red_Delete_16_n_p8() As System.Drawing.Bitmap
            Get
                Dim [object] As Object = ResourceManager.GetObject("Red_Delete_16_n_p8", resourceCulture)
                Return CType([object],System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Refresh_16_n_p() As System.Drawing.Bitmap
            Get
                Dim [object] As Object = ResourceManager.GetObject("Refresh_16_n_p", resourceCulture)
                Return CType([object],System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property SQLAppointment() As String
            Get
                Return ResourceManager.GetString("SQLAppointment", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQLBilling() As String
            Get
                Return ResourceManager.GetString("SQLBilling", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQLBillingCustom() As String
            Get
                Return ResourceManager.GetString("SQLBillingCustom", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQLBillingNoteHeader() As String
            Get
                Return ResourceManager.GetString("SQLBillingNoteHeader", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQLBillingNoteText() As String
            Get
                Return ResourceManager.GetString("SQLBillingNoteText", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQLBillingService() As String
            Get
                Return ResourceManager.GetString("SQLBillingService", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQLCharge() As String
            Get
                Return ResourceManager.GetString("SQLCharge", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQLChargeCustom() As String
            Get
                Return ResourceManager.GetString("SQLChargeCustom", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQLChargeNoteHeader() As String
            Get
                Return ResourceManager.GetString("SQLChargeNoteHeader", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQLChargeNoteText() As String
            Get
                Return ResourceManager.GetString("SQLChargeNoteText", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQLClaim() As String
            Get
                Return ResourceManager.GetString("SQLClaim", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQLClaimCN1() As String
            Get
                Return ResourceManager.GetString("SQLClaimCN1", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQLClaimDiagnosis1() As String
            Get
                Return ResourceManager.GetString("SQLClaimDiagnosis1", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQLClaimDiagnosis10() As String
            Get
                Return ResourceManager.GetString("SQLClaimDiagnosis10", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQLClaimDiagnosis11() As String
            Get
                Return ResourceManager.GetString("SQLClaimDiagnosis11", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQLClaimDiagnosis12() As String
            Get
                Return ResourceManager.GetString("SQLClaimDiagnosis12", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQLClaimDiagnosis2() As String
            Get
                Return ResourceManager.GetString("SQLClaimDiagnosis2", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQLClaimDiagnosis3() As String
            Get
                Return ResourceManager.GetString("SQLClaimDiagnosis3", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQLClaimDiagnosis4() As String
            Get
                Return ResourceManager.GetString("SQLClaimDiagnosis4", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQLClaimDiagnosis5() As String
            Get
                Return ResourceManager.GetString("SQLClaimDiagnosis5", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQLClaimDiagnosis6() As String
            Get
                Return ResourceManager.GetString("SQLClaimDiagnosis6", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQLClaimDiagnosis7() As String
            Get
                Return ResourceManager.GetString("SQLClaimDiagnosis7", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQLClaimDiagnosis8() As String
            Get
                Return ResourceManager.GetString("SQLClaimDiagnosis8", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQLClaimDiagnosis9() As String
            Get
                Return ResourceManager.GetString("SQLClaimDiagnosis9", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQLClaimEOB() As String
            Get
                Return ResourceManager.GetString("SQLClaimEOB", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQLClaimNTE() As String
            Get
                Return ResourceManager.GetString("SQLClaimNTE", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQLClaimPWK1() As String
            Get
                Return ResourceManager.GetString("SQLClaimPWK1", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQLClaimPWK10() As String
            Get
                Return ResourceManager.GetString("SQLClaimPWK10", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQLClaimPWK2() As String
            Get
                Return ResourceManager.GetString("SQLClaimPWK2", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQLClaimPWK3() As String
            Get
                Return ResourceManager.GetString("SQLClaimPWK3", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQLClaimPWK4() As String
            Get
                Return ResourceManager.GetString("SQLClaimPWK4", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQLClaimPWK5() As String
            Get
                Return ResourceManager.GetString("SQLClaimPWK5", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQLClaimPWK6() As String
            Get
                Return ResourceManager.GetString("SQLClaimPWK6", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQLClaimPWK7() As String
            Get
                Return ResourceManager.GetString("SQLClaimPWK7", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQLClaimPWK8() As String
            Get
                Return ResourceManager.GetString("SQLClaimPWK8", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQLClaimPWK9() As String
            Get
                Return ResourceManager.GetString("SQLClaimPWK9", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQLDetailCN1() As String
            Get
                Return ResourceManager.GetString("SQLDetailCN1", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQLDetailNTE() As String
            Get
                Return ResourceManager.GetString("SQLDetailNTE", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQLDetailPWK1() As String
            Get
                Return ResourceManager.GetString("SQLDetailPWK1", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQLDetailPWK10() As String
            Get
                Return ResourceManager.GetString("SQLDetailPWK10", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQLDetailPWK2() As String
            Get
                Return ResourceManager.GetString("SQLDetailPWK2", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQLDetailPWK3() As String
            Get
                Return ResourceManager.GetString("SQLDetailPWK3", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQLDetailPWK4() As String
            Get
                Return ResourceManager.GetString("SQLDetailPWK4", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQLDetailPWK5() As String
            Get
                Return ResourceManager.GetString("SQLDetailPWK5", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQLDetailPWK6() As String
            Get
                Return ResourceManager.GetString("SQLDetailPWK6", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQLDetailPWK7() As String
            Get
                Return ResourceManager.GetString("SQLDetailPWK7", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQLDetailPWK8() As String
            Get
                Return ResourceManager.GetString("SQLDetailPWK8", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQLDetailPWK9() As String
            Get
                Return ResourceManager.GetString("SQLDetailPWK9", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQLDrug() As String
            Get
                Return ResourceManager.GetString("SQLDrug", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQLDrugProcedure() As String
            Get
                Return ResourceManager.GetString("SQLDrugProcedure", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQLFacility() As String
            Get
                Return ResourceManager.GetString("SQLFacility", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQLFacilityCustom() As String
            Get
                Return ResourceManager.GetString("SQLFacilityCustom", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQLFacilityID() As String
            Get
                Return ResourceManager.GetString("SQLFacilityID", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQLGroup() As String
            Get
                Return ResourceManager.GetString("SQLGroup", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQLGroupID() As String
            Get
                Return ResourceManager.GetString("SQLGroupID", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQLInsurance() As String
            Get
                Return ResourceManager.GetString("SQLInsurance", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQLInsuranceCustom() As String
            Get
                Return ResourceManager.GetString("SQLInsuranceCustom", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQLInsured() As String
            Get
                Return ResourceManager.GetString("SQLInsured", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQLLab() As String
            Get
                Return ResourceManager.GetString("SQLLab", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQLMEA1() As String
            Get
                Return ResourceManager.GetString("SQLMEA1", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQLMEA2() As String
            Get
                Return ResourceManager.GetString("SQLMEA2", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQLMEA3() As String
            Get
                Return ResourceManager.GetString("SQLMEA3", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQLMEA4() As String
            Get
                Return ResourceManager.GetString("SQLMEA4", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQLMEA5() As String
            Get
                Return ResourceManager.GetString("SQLMEA5", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQLMiscellaneous() As String
            Get
                Return ResourceManager.GetString("SQLMiscellaneous", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQLOHOptions() As String
            Get
                Return ResourceManager.GetString("SQLOHOptions", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQLOHReason() As String
            Get
                Return ResourceManager.GetString("SQLOHReason", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQLOtherInsurance() As String
            Get
                Return ResourceManager.GetString("SQLOtherInsurance", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQLOtherInsured() As String
            Get
                Return ResourceManager.GetString("SQLOtherInsured", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQLPatient() As String
            Get
                Return ResourceManager.GetString("SQLPatient", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQLPatientCustom() As String
            Get
                Return ResourceManager.GetString("SQLPatientCustom", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQLPractice() As String
            Get
                Return ResourceManager.GetString("SQLPractice", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQLPracticeID() As String
            Get
                Return ResourceManager.GetString("SQLPracticeID", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQLProcedure() As String
            Get
                Return ResourceManager.GetString("SQLProcedure", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQLProvider() As String
            Get
                Return ResourceManager.GetString("SQLProvider", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQLProviderCustom() As String
            Get
                Return ResourceManager.GetString("SQLProviderCustom", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQLProviderID() As String
            Get
                Return ResourceManager.GetString("SQLProviderID", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQLReceiver() As String
            Get
                Return ResourceManager.GetString("SQLReceiver", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQLReferringID() As String
            Get
                Return ResourceManager.GetString("SQLReferringID", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQLReferringProvider() As String
            Get
                Return ResourceManager.GetString("SQLReferringProvider", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQLServiceEOB() As String
            Get
                Return ResourceManager.GetString("SQLServiceEOB", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQLServiceProvider() As String
            Get
                Return ResourceManager.GetString("SQLServiceProvider", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQLServiceProviderID() As String
            Get
                Return ResourceManager.GetString("SQLServiceProviderID", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQLSupervisingID() As String
            Get
                Return ResourceManager.GetString("SQLSupervisingID", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQLSupervisingProvider() As String
            Get
                Return ResourceManager.GetString("SQLSupervisingProvider", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQLTransactionSet() As String
            Get
                Return ResourceManager.GetString("SQLTransactionSet", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WhereAppointment() As String
            Get
                Return ResourceManager.GetString("WhereAppointment", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WHEREBilling() As String
            Get
                Return ResourceManager.GetString("WHEREBilling", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WHEREBillingCustom() As String
            Get
                Return ResourceManager.GetString("WHEREBillingCustom", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WHEREBillingNoteHeader() As String
            Get
                Return ResourceManager.GetString("WHEREBillingNoteHeader", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WHEREBillingNoteText() As String
            Get
                Return ResourceManager.GetString("WHEREBillingNoteText", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WHEREBillingService() As String
            Get
                Return ResourceManager.GetString("WHEREBillingService", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WHERECharge() As String
            Get
                Return ResourceManager.GetString("WHERECharge", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WHEREChargeCustom() As String
            Get
                Return ResourceManager.GetString("WHEREChargeCustom", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WHEREChargeNoteHeader() As String
            Get
                Return ResourceManager.GetString("WHEREChargeNoteHeader", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WHEREChargeNoteText() As String
            Get
                Return ResourceManager.GetString("WHEREChargeNoteText", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WhereClaimCN1() As String
            Get
                Return ResourceManager.GetString("WhereClaimCN1", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WHEREClaimDiagnosis1() As String
            Get
                Return ResourceManager.GetString("WHEREClaimDiagnosis1", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WHEREClaimDiagnosis10() As String
            Get
                Return ResourceManager.GetString("WHEREClaimDiagnosis10", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WHEREClaimDiagnosis11() As String
            Get
                Return ResourceManager.GetString("WHEREClaimDiagnosis11", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WHEREClaimDiagnosis12() As String
            Get
                Return ResourceManager.GetString("WHEREClaimDiagnosis12", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WHEREClaimDiagnosis2() As String
            Get
                Return ResourceManager.GetString("WHEREClaimDiagnosis2", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WHEREClaimDiagnosis3() As String
            Get
                Return ResourceManager.GetString("WHEREClaimDiagnosis3", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WHEREClaimDiagnosis4() As String
            Get
                Return ResourceManager.GetString("WHEREClaimDiagnosis4", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WHEREClaimDiagnosis5() As String
            Get
                Return ResourceManager.GetString("WHEREClaimDiagnosis5", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WHEREClaimDiagnosis6() As String
            Get
                Return ResourceManager.GetString("WHEREClaimDiagnosis6", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WHEREClaimDiagnosis7() As String
            Get
                Return ResourceManager.GetString("WHEREClaimDiagnosis7", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WHEREClaimDiagnosis8() As String
            Get
                Return ResourceManager.GetString("WHEREClaimDiagnosis8", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WHEREClaimDiagnosis9() As String
            Get
                Return ResourceManager.GetString("WHEREClaimDiagnosis9", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WHEREClaimEOB() As String
            Get
                Return ResourceManager.GetString("WHEREClaimEOB", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WhereClaimNTE() As String
            Get
                Return ResourceManager.GetString("WhereClaimNTE", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WhereClaimPWK1() As String
            Get
                Return ResourceManager.GetString("WhereClaimPWK1", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WhereClaimPWK10() As String
            Get
                Return ResourceManager.GetString("WhereClaimPWK10", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WhereClaimPWK2() As String
            Get
                Return ResourceManager.GetString("WhereClaimPWK2", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WhereClaimPWK3() As String
            Get
                Return ResourceManager.GetString("WhereClaimPWK3", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WhereClaimPWK4() As String
            Get
                Return ResourceManager.GetString("WhereClaimPWK4", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WhereClaimPWK5() As String
            Get
                Return ResourceManager.GetString("WhereClaimPWK5", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WhereClaimPWK6() As String
            Get
                Return ResourceManager.GetString("WhereClaimPWK6", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WhereClaimPWK7() As String
            Get
                Return ResourceManager.GetString("WhereClaimPWK7", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WhereClaimPWK8() As String
            Get
                Return ResourceManager.GetString("WhereClaimPWK8", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WhereClaimPWK9() As String
            Get
                Return ResourceManager.GetString("WhereClaimPWK9", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WhereDetailCN1() As String
            Get
                Return ResourceManager.GetString("WhereDetailCN1", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WhereDetailNTE() As String
            Get
                Return ResourceManager.GetString("WhereDetailNTE", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WhereDetailPWK1() As String
            Get
                Return ResourceManager.GetString("WhereDetailPWK1", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WhereDetailPWK10() As String
            Get
                Return ResourceManager.GetString("WhereDetailPWK10", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WhereDetailPWK2() As String
            Get
                Return ResourceManager.GetString("WhereDetailPWK2", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WhereDetailPWK3() As String
            Get
                Return ResourceManager.GetString("WhereDetailPWK3", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WhereDetailPWK4() As String
            Get
                Return ResourceManager.GetString("WhereDetailPWK4", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WhereDetailPWK5() As String
            Get
                Return ResourceManager.GetString("WhereDetailPWK5", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WhereDetailPWK6() As String
            Get
                Return ResourceManager.GetString("WhereDetailPWK6", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WhereDetailPWK7() As String
            Get
                Return ResourceManager.GetString("WhereDetailPWK7", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WhereDetailPWK8() As String
            Get
                Return ResourceManager.GetString("WhereDetailPWK8", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WhereDetailPWK9() As String
            Get
                Return ResourceManager.GetString("WhereDetailPWK9", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WHEREDrug() As String
            Get
                Return ResourceManager.GetString("WHEREDrug", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WHEREDrugProcedure() As String
            Get
                Return ResourceManager.GetString("WHEREDrugProcedure", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WHEREFacility() As String
            Get
                Return ResourceManager.GetString("WHEREFacility", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WHEREFacilityCustom() As String
            Get
                Return ResourceManager.GetString("WHEREFacilityCustom", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WHEREFacilityID() As String
            Get
                Return ResourceManager.GetString("WHEREFacilityID", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WHEREGroup() As String
            Get
                Return ResourceManager.GetString("WHEREGroup", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WHEREGroupID() As String
            Get
                Return ResourceManager.GetString("WHEREGroupID", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WHEREInsurance() As String
            Get
                Return ResourceManager.GetString("WHEREInsurance", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WHEREInsuranceCustom() As String
            Get
                Return ResourceManager.GetString("WHEREInsuranceCustom", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WHEREInsured() As String
            Get
                Return ResourceManager.GetString("WHEREInsured", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WHERELab() As String
            Get
                Return ResourceManager.GetString("WHERELab", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WhereMEA1() As String
            Get
                Return ResourceManager.GetString("WhereMEA1", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WhereMEA2() As String
            Get
                Return ResourceManager.GetString("WhereMEA2", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WhereMEA3() As String
            Get
                Return ResourceManager.GetString("WhereMEA3", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WhereMEA4() As String
            Get
                Return ResourceManager.GetString("WhereMEA4", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WhereMEA5() As String
            Get
                Return ResourceManager.GetString("WhereMEA5", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WHEREMiscellaneous() As String
            Get
                Return ResourceManager.GetString("WHEREMiscellaneous", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WHEREOHOptions() As String
            Get
                Return ResourceManager.GetString("WHEREOHOptions", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WhereOHReason() As String
            Get
                Return ResourceManager.GetString("WhereOHReason", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WHEREOtherInsurance() As String
            Get
                Return ResourceManager.GetString("WHEREOtherInsurance", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WHEREOtherInsured() As String
            Get
                Return ResourceManager.GetString("WHEREOtherInsured", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WHEREPatient() As String
            Get
                Return ResourceManager.GetString("WHEREPatient", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WHEREPatientCustom() As String
            Get
                Return ResourceManager.GetString("WHEREPatientCustom", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WHEREPractice() As String
            Get
                Return ResourceManager.GetString("WHEREPractice", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WHEREPracticeID() As String
            Get
                Return ResourceManager.GetString("WHEREPracticeID", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WHEREProcedure() As String
            Get
                Return ResourceManager.GetString("WHEREProcedure", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WHEREProvider() As String
            Get
                Return ResourceManager.GetString("WHEREProvider", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WHEREProviderCustom() As String
            Get
                Return ResourceManager.GetString("WHEREProviderCustom", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WHEREProviderID() As String
            Get
                Return ResourceManager.GetString("WHEREProviderID", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WHEREReceiver() As String
            Get
                Return ResourceManager.GetString("WHEREReceiver", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WHEREReferringID() As String
            Get
                Return ResourceManager.GetString("WHEREReferringID", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WHEREReferringProvider() As String
            Get
                Return ResourceManager.GetString("WHEREReferringProvider", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WHEREServiceEOB() As String
            Get
                Return ResourceManager.GetString("WHEREServiceEOB", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WHEREServiceProvider() As String
            Get
                Return ResourceManager.GetString("WHEREServiceProvider", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WHEREServiceProviderID() As String
            Get
                Return ResourceManager.GetString("WHEREServiceProviderID", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WHERESupervisingID() As String
            Get
                Return ResourceManager.GetString("WHERESupervisingID", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WHERESupervisingProvider() As String
            Get
                Return ResourceManager.GetString("WHERESupervisingProvider", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WHERETransactionSet() As String
            Get
                Return ResourceManager.GetString("WHERETransactionSet", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
