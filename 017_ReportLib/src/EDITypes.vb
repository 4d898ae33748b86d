''' <summary>
''' The X12 code lists the report readers describe codes with, and the status a 271 gives while the
''' payer has not decided (STATUS_PENDING). A code a list does not hold is described as "".
''' </summary>
Public Class EDITypes

    ''' <summary>The eligibility status of a benefit with no status code (EB01 blank).</summary>
    Public Const STATUS_PENDING As Integer = 2

    ''' <summary>Claim status category codes (STC01-1).</summary>
    Public Shared ReadOnly ClaimStatusCategories As New Dictionary(Of String, String) From {
        {"A0", "Acknowledgement/Forwarded"}, {"A1", "Acknowledgement/Receipt"},
        {"A2", "Acknowledgement/Acceptance into adjudication system"},
        {"A3", "Acknowledgement/Returned as unprocessable claim"}, {"A4", "Acknowledgement/Not Found"},
        {"A5", "Acknowledgement/Split Claim"}, {"A6", "Acknowledgement/Rejected for Missing Information"},
        {"A7", "Acknowledgement/Rejected for Invalid Information"}, {"A8", "Acknowledgement/Rejected for relational field in error"},
        {"D0", "Data Search Unsuccessful"}, {"E0", "Response not possible - error on submitted request data"},
        {"E1", "Response not possible - System Status"}, {"E2", "Information Holder is not responding"},
        {"E3", "Correction required - relational fields in error"}, {"E4", "Trading partner agreement specific requirement not met"},
        {"F0", "Finalized"}, {"F1", "Finalized/Payment"}, {"F2", "Finalized/Denial"},
        {"F3", "Finalized/Revised"}, {"F4", "Finalized/Adjudication Complete - No payment forthcoming"},
        {"P0", "Pending: Adjudication/Details"}, {"P1", "Pending/In Process"}, {"P2", "Pending/Payer Review"},
        {"P3", "Pending/Provider Requested Information"}, {"P4", "Pending/Patient Requested Information"},
        {"P5", "Pending/Payer Administrative/System hold"}, {"R0", "Requests for additional Information/General Requests"},
        {"R1", "Requests for additional Information/Entity Requests"}}

    ''' <summary>Eligibility or benefit information codes (EB01).</summary>
    Public Shared ReadOnly EligibilityCodes As New Dictionary(Of String, String) From {
        {"1", "Active Coverage"}, {"2", "Active - Full Risk Capitation"}, {"3", "Active - Services Capitated"},
        {"4", "Active - Services Capitated to Primary Care Physician"}, {"5", "Active - Pending Investigation"},
        {"6", "Inactive"}, {"7", "Inactive - Pending Eligibility Update"}, {"8", "Inactive - Pending Investigation"},
        {"A", "Co-Insurance"}, {"B", "Co-Payment"}, {"C", "Deductible"}, {"D", "Benefit Description"},
        {"E", "Exclusions"}, {"F", "Limitations"}, {"G", "Out of Pocket (Stop Loss)"}, {"I", "Non-Covered"},
        {"L", "Primary Care Provider"}, {"R", "Other or Additional Payor"}, {"U", "Contact Following Entity for Eligibility or Benefit Information"},
        {"V", "Cannot Process"}}

    ''' <summary>Reject reason codes of a request validation (AAA03).</summary>
    Public Shared ReadOnly RejectReasons As New Dictionary(Of String, String) From {
        {"04", "Authorized Quantity Exceeded"}, {"15", "Required application data missing"},
        {"41", "Authorization/Access Restrictions"}, {"42", "Unable to Respond at Current Time"},
        {"43", "Invalid/Missing Provider Identification"}, {"44", "Invalid/Missing Provider Name"},
        {"45", "Invalid/Missing Provider Specialty"}, {"47", "Invalid/Missing Provider State"},
        {"48", "Invalid/Missing Referring Provider Identification Number"}, {"51", "Provider Not on File"},
        {"52", "Service Dates Not Within Provider Plan Enrollment"}, {"56", "Inappropriate Date"},
        {"57", "Invalid/Missing Date(s) of Service"}, {"58", "Invalid/Missing Date-of-Birth"},
        {"60", "Date of Birth Follows Date(s) of Service"}, {"62", "Date of Death Precedes Date(s) of Service"},
        {"63", "Date of Service Not Within Allowable Inquiry Period"}, {"64", "Invalid/Missing Patient ID"},
        {"65", "Invalid/Missing Patient Name"}, {"66", "Invalid/Missing Patient Gender Code"},
        {"67", "Patient Not Found"}, {"68", "Duplicate Patient ID Number"}, {"71", "Patient Birth Date Does Not Match That for the Patient on the Database"},
        {"72", "Invalid/Missing Subscriber/Insured ID"}, {"73", "Invalid/Missing Subscriber/Insured Name"},
        {"75", "Subscriber/Insured Not Found"}, {"76", "Duplicate Subscriber/Insured ID Number"},
        {"78", "Subscriber/Insured Not in Group/Plan Identified"}, {"79", "Invalid Participant Identification"}}

    ''' <summary>Follow-up action codes of a request validation (AAA04).</summary>
    Public Shared ReadOnly FollowupActions As New Dictionary(Of String, String) From {
        {"C", "Please Correct and Resubmit"}, {"N", "Resubmission Not Allowed"},
        {"P", "Please Resubmit Original Transaction"}, {"R", "Resubmission Allowed"},
        {"S", "Do Not Resubmit; Inquiry Initiated to a Third Party"}, {"W", "Please Wait 30 Days and Resubmit"},
        {"X", "Please Wait 10 Days and Resubmit"}, {"Y", "Do Not Resubmit; We Will Hand Over Your Request"}}

    ''' <summary>The description of a code in a list, "" when the list does not hold it.</summary>
    Public Shared Function Describe(ByVal list As Dictionary(Of String, String), ByVal code As String) As String
        Dim text As String = ""
        If code IsNot Nothing Then list.TryGetValue(code, text)
        Return If(text, "")
    End Function

End Class
