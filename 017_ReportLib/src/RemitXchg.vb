Imports System.Globalization
Imports System.Text.RegularExpressions

''' <summary>
''' A health care claim payment/advice (X12 835) read for posting. Each transaction set is one
''' RemitHeader (check, payer, payee) with its claims (CLP) and their service lines (SVC); the
''' claim- and service-level adjustments (CAS), dates (DTM), line control numbers (REF*6R) and
''' remarks (LQ) are kept on them, and the provider-level adjustments (PLB) on the Remit. The
''' whole interchange is one Remit, myRemit(0).
''' </summary>
Public Class RemitXchg
    Inherits AnsiInboundXchg

    Private ReadOnly mRemits As New List(Of Remit)

    Public ReadOnly Property myRemit() As List(Of Remit)
        Get
            Return mRemits
        End Get
    End Property

    ''' <summary>The end of a character class after the code of a composite: the escaped
    ''' sub-element separator and "]", so that "PER[" &amp; SubRegex matches "PER:".</summary>
    Public ReadOnly Property SubRegex() As String
        Get
            Return Regex.Escape(SubElementSep) & "]"
        End Get
    End Property

    Protected Overrides Sub Read(ByVal text As String)
        MyBase.Read(text)
        mRemits.Clear()
        Dim remit As Remit = Nothing
        Dim header As RemitHeader = Nothing
        Dim claim As RemitClaim = Nothing
        Dim service As RemitService = Nothing
        For Each seg As AnsiIBSegment In Segments
            Select Case seg.SegmentType
                Case "ST"
                    If remit Is Nothing Then
                        remit = New Remit
                        mRemits.Add(remit)
                    End If
                    header = New RemitHeader
                    remit.Headers.Add(header)
                    claim = Nothing
                    service = Nothing
                Case "BPR"
                    header.BPR02 = ToAmount(seg.Element(2))
                    header.BPR16 = seg.Element(16)
                    header.CheckDate = CMLibrary.Utilities.AnsiDate(header.BPR16)
                Case "TRN"
                    header.TRN02 = seg.Element(2)
                    header.TRN03 = seg.Element(3)
                Case "N1"
                    If seg.Element1 = "PR" Then
                        header.PayerName02 = seg.Element2
                        PayerName = seg.Element2
                    ElseIf seg.Element1 = "PE" Then
                        header.PayeeName02 = seg.Element2
                        header.PayeeName04 = seg.Element(4)
                        SubmitterName = seg.Element2
                    End If
                Case "CLP"
                    claim = New RemitClaim
                    claim.DateFrom = header.CheckDate
                    claim.CLP01 = seg.Element(1)
                    claim.CLP02 = seg.Element(2)
                    claim.CLPChargeAmount = ToAmount(seg.Element(3))
                    claim.CLPPaidAmount = ToAmount(seg.Element(4))
                    claim.PlaceOfService = seg.Element(8)
                    header.Claims.Add(claim)
                    service = Nothing
                Case "NM1"
                    If claim IsNot Nothing AndAlso seg.Element1 = "QC" Then
                        claim.PatientName03 = seg.Element(3)
                        claim.PatientName04 = seg.Element(4)
                        If claim.InsuredID = "" Then claim.InsuredID = seg.Element(9)
                    ElseIf claim IsNot Nothing AndAlso seg.Element1 = "IL" Then
                        claim.InsuredID = seg.Element(9)
                    End If
                Case "SVC"
                    service = New RemitService(Component(seg.Element1, 2), claim.DateFrom, ToAmount(seg.Element(2)), ToAmount(seg.Element(3)))
                    service.SVC01 = seg.Element1
                    service.M1 = Component(seg.Element1, 3)
                    service.M2 = Component(seg.Element1, 4)
                    service.M3 = Component(seg.Element1, 5)
                    service.M4 = Component(seg.Element1, 6)
                    service.PlaceOfService = claim.PlaceOfService
                    service.Claim = claim
                    service.Sequence = remit.ServiceSequence
                    remit.ServiceSequence += 1
                    claim.Services.Add(service)
                    remit.Services.Add(service)
                Case "CAS"
                    If service IsNot Nothing Then
                        service.ServiceAdjustments.Add(seg)
                    ElseIf claim IsNot Nothing Then
                        claim.CASs.Add(seg)
                    End If
                Case "DTM"
                    If service IsNot Nothing Then
                        service.ServiceDates.Add(seg)
                        If seg.Element1 = "472" OrElse seg.Element1 = "150" Then service.DateFrom = CMLibrary.Utilities.AnsiDate(seg.Element2)
                    ElseIf claim IsNot Nothing Then
                        claim.ClaimDates.Add(seg)
                        If seg.Element1 = "232" OrElse seg.Element1 = "472" Then claim.DateFrom = CMLibrary.Utilities.AnsiDate(seg.Element2)
                    End If
                Case "REF"
                    If service IsNot Nothing AndAlso seg.Element1 = "6R" Then Integer.TryParse(seg.Element2, service.REF6R)
                Case "LQ"
                    If service IsNot Nothing Then service.Remarks.Add(seg)
                Case "PLB"
                    remit.PLBs.Add(seg)
                Case "SE"
                    claim = Nothing
                    service = Nothing
            End Select
        Next
    End Sub

    Friend Shared Function ToAmount(ByVal text As String) As Decimal
        Dim amount As Decimal
        Decimal.TryParse(text, NumberStyles.Number, CultureInfo.InvariantCulture, amount)
        Return amount
    End Function

End Class

''' <summary>
''' The remittance of an 835: its checks (Headers), every service line (Services, which the posting
''' adds its own lines to), the items the posting makes of them (Items), the remark and adjustment
''' codes met, and the provider-level adjustments (PLBs).
''' </summary>
Public Class Remit

    Private ReadOnly mHeaders As New List(Of RemitHeader)
    Private ReadOnly mServices As New List(Of RemitService)
    Private ReadOnly mItems As New List(Of RemitItem)
    Private ReadOnly mRemarks As New CodeDefs
    Private ReadOnly mAdjustments As New CodeDefs
    Private mPLBs As New List(Of AnsiIBSegment)
    Private mServiceSequence As Integer = 1

    Public ReadOnly Property Headers() As List(Of RemitHeader)
        Get
            Return mHeaders
        End Get
    End Property

    Public ReadOnly Property Services() As List(Of RemitService)
        Get
            Return mServices
        End Get
    End Property

    Public ReadOnly Property Items() As List(Of RemitItem)
        Get
            Return mItems
        End Get
    End Property

    Public ReadOnly Property Remarks() As CodeDefs
        Get
            Return mRemarks
        End Get
    End Property

    Public ReadOnly Property Adjustments() As CodeDefs
        Get
            Return mAdjustments
        End Get
    End Property

    Public Property PLBs() As List(Of AnsiIBSegment)
        Get
            Return mPLBs
        End Get
        Set(ByVal value As List(Of AnsiIBSegment))
            mPLBs = value
        End Set
    End Property

    ''' <summary>The number the next service line gets; the reader and the posting count it up.</summary>
    Public Property ServiceSequence() As Integer
        Get
            Return mServiceSequence
        End Get
        Set(ByVal value As Integer)
            mServiceSequence = value
        End Set
    End Property

    Public Property InsuranceCode() As String = ""
    Public Property DefaultPaymentCode() As String = ""
    Public Property DefaultAdjustmentCode() As String = ""
    Public Property DefaultDeductibleCode() As String = ""
    Public Property DefaultTakeBackCode() As String = ""
    Public Property DefaultWithHoldCode() As String = ""

    ''' <summary>
    ''' Whether the checks balance: the checks' total (BPR02) equals what the claims paid (CLP04)
    ''' less the provider-level adjustments (the amounts of the PLB code and amount pairs).
    ''' </summary>
    Public Function CheckAndBalance() As Boolean
        Dim paid As Decimal = 0
        Dim checks As Decimal = 0
        For Each header As RemitHeader In mHeaders
            checks += header.BPR02
            For Each claim As RemitClaim In header.Claims
                paid += claim.CLPPaidAmount
            Next
        Next
        For Each plb As AnsiIBSegment In mPLBs
            For i As Integer = 4 To 14 Step 2
                paid -= RemitXchg.ToAmount(plb.Element(i))
            Next
        Next
        Return paid = checks
    End Function

End Class

''' <summary>One check or transfer of an 835 (one transaction set) and the claims it pays.</summary>
Public Class RemitHeader

    Private ReadOnly mClaims As New List(Of RemitClaim)

    Public ReadOnly Property Claims() As List(Of RemitClaim)
        Get
            Return mClaims
        End Get
    End Property

    ''' <summary>The total paid (BPR02).</summary>
    Public Property BPR02() As Decimal
    ''' <summary>The check or transfer date (BPR16), as CCYYMMDD.</summary>
    Public Property BPR16() As String = ""
    Public Property CheckDate() As Date
    ''' <summary>The check or transfer trace number (TRN02).</summary>
    Public Property TRN02() As String = ""
    ''' <summary>The payer's identifier (TRN03).</summary>
    Public Property TRN03() As String = ""
    Public Property PayerName02() As String = ""
    Public Property PayeeName02() As String = ""
    ''' <summary>The payee's identifier (N104).</summary>
    Public Property PayeeName04() As String = ""

End Class

''' <summary>
''' One claim of an 835 (CLP) with its service lines, adjustments, dates and patient, and the
''' posting items made for it. The patient control number (CLP01) carries a token when it is the
''' claim number and the insurance code joined by "-" (as "1042-BCBS").
''' </summary>
Public Class RemitClaim

    Private Shared ReadOnly TokenPattern As New Regex("^(?<claim>\d+)-(?<insurance>[A-Za-z0-9]+)$")

    Private ReadOnly mServices As New List(Of RemitService)
    Private ReadOnly mCASs As New List(Of AnsiIBSegment)
    Private ReadOnly mClaimDates As New List(Of AnsiIBSegment)
    Private ReadOnly mServiceItems As New List(Of RemitItem)

    Public ReadOnly Property Services() As List(Of RemitService)
        Get
            Return mServices
        End Get
    End Property

    ''' <summary>The claim-level adjustments (CAS).</summary>
    Public ReadOnly Property CASs() As List(Of AnsiIBSegment)
        Get
            Return mCASs
        End Get
    End Property

    ''' <summary>The claim-level dates (DTM).</summary>
    Public ReadOnly Property ClaimDates() As List(Of AnsiIBSegment)
        Get
            Return mClaimDates
        End Get
    End Property

    ''' <summary>The posting items made for the claim's lines.</summary>
    Public ReadOnly Property ServiceItems() As List(Of RemitItem)
        Get
            Return mServiceItems
        End Get
    End Property

    ''' <summary>The patient control number.</summary>
    Public Property CLP01() As String = ""
    ''' <summary>The claim status (1 processed as primary, 2 as secondary, 4 denied...).</summary>
    Public Property CLP02() As String = ""
    Public Property CLPChargeAmount() As Decimal
    Public Property CLPPaidAmount() As Decimal
    Public Property PlaceOfService() As String = ""
    Public Property PatientName03() As String = ""
    Public Property PatientName04() As String = ""
    Public Property InsuredID() As String = ""
    ''' <summary>The first date of service: the claim's statement date, else its check's date.</summary>
    Public Property DateFrom() As Date

    ''' <summary>The total of the claim-level adjustments.</summary>
    Public ReadOnly Property CASAmount() As Decimal
        Get
            Dim total As Decimal = 0
            For Each cas As AnsiIBSegment In mCASs
                For i As Integer = 3 To 18 Step 3
                    total += RemitXchg.ToAmount(cas.Element(i))
                Next
            Next
            Return total
        End Get
    End Property

    ''' <summary>What the claim's service lines paid (SVC03).</summary>
    Public ReadOnly Property TotalPayments() As Decimal
        Get
            Dim total As Decimal = 0
            For Each svc As RemitService In mServices
                total += svc.PaidAmount
            Next
            Return total
        End Get
    End Property

    Public ReadOnly Property TokenIsValid() As Boolean
        Get
            Return TokenPattern.IsMatch(CLP01)
        End Get
    End Property

    Public ReadOnly Property Token_ClaimNumber() As String
        Get
            Return TokenPattern.Match(CLP01).Groups("claim").Value
        End Get
    End Property

    Public ReadOnly Property Token_InsuranceCode() As String
        Get
            Return TokenPattern.Match(CLP01).Groups("insurance").Value
        End Get
    End Property

End Class

''' <summary>
''' One service line of an 835 (SVC), or a line the posting makes: the procedure and modifiers of
''' SVC01, the charge and payment, its dates, adjustments, line control number and remarks, and
''' the PMS receivable it is matched to (PMSService).
''' </summary>
Public Class RemitService

    Private ReadOnly mServiceAdjustments As New List(Of AnsiIBSegment)
    Private ReadOnly mServiceDates As New List(Of AnsiIBSegment)
    Private ReadOnly mRemarks As New List(Of AnsiIBSegment)
    Private ReadOnly mRemarkCodes As New List(Of CodeDef)
    Private ReadOnly mPMSService As New PMSRemitService

    Public Sub New(ByVal serviceCode As String, ByVal dateFrom As Date)
        Me.New(serviceCode, dateFrom, 0D, 0D)
    End Sub

    Public Sub New(ByVal serviceCode As String, ByVal dateFrom As Date, ByVal chargeAmount As Decimal, ByVal paidAmount As Decimal)
        Me.ServiceCode = serviceCode
        Me.DateFrom = dateFrom
        Me.ChargeAmount = chargeAmount
        Me.PaidAmount = paidAmount
    End Sub

    Public ReadOnly Property ServiceAdjustments() As List(Of AnsiIBSegment)
        Get
            Return mServiceAdjustments
        End Get
    End Property

    Public ReadOnly Property ServiceDates() As List(Of AnsiIBSegment)
        Get
            Return mServiceDates
        End Get
    End Property

    ''' <summary>The remark segments (LQ) of the line.</summary>
    Public ReadOnly Property Remarks() As List(Of AnsiIBSegment)
        Get
            Return mRemarks
        End Get
    End Property

    Public ReadOnly Property RemarkCodes() As List(Of CodeDef)
        Get
            Return mRemarkCodes
        End Get
    End Property

    Public ReadOnly Property PMSService() As PMSRemitService
        Get
            Return mPMSService
        End Get
    End Property

    Public Property Claim() As RemitClaim
    Public Property ServiceCode() As String = ""
    ''' <summary>The composite procedure (as "HC:99213:25").</summary>
    Public Property SVC01() As String = ""
    Public Property M1() As String = ""
    Public Property M2() As String = ""
    Public Property M3() As String = ""
    Public Property M4() As String = ""
    Public Property DateFrom() As Date
    Public Property ChargeAmount() As Decimal
    Public Property PaidAmount() As Decimal
    Public Property PlaceOfService() As String = ""
    ''' <summary>The line item control number (REF*6R): the receivable the line was billed from.</summary>
    Public Property REF6R() As Integer
    Public Property Sequence() As Integer
    ''' <summary>Set when an adjustment of the line is only a comment.</summary>
    Public Property IsCommented() As Boolean

End Class

''' <summary>The PMS receivable a remitted line is matched to, and what was paid on it before.</summary>
Public Class PMSRemitService
    Public Property ChartNumber() As String = ""
    Public Property CaseNumber() As Integer
    Public Property ClaimNumber() As Integer
    Public Property ProviderCode() As String = ""
    Public Property DateFrom() As Date
    Public Property Mod1() As String = ""
    Public Property Mod2() As String = ""
    Public Property Mod3() As String = ""
    Public Property Mod4() As String = ""
    Public Property ServiceCode() As String = ""
    Public Property ServiceID() As Integer
    Public Property Units() As Double
    Public Property Amount() As Decimal
    Public Property InsuranceCode() As String = ""
    Public Property Responsibility() As String = ""
    Public Property Adjust() As Double
    Public Property Ins1Paid() As Double
    Public Property Ins2Paid() As Double
    Public Property Ins3Paid() As Double
    Public Property PatientPaid() As Double
End Class

Public Enum RemitItemType
    Payment
    Adjustment
    Deductible
    TakeBack
    ProviderLevel
    Unknown
End Enum

''' <summary>Who a posted amount is the responsibility of.</summary>
Public Enum eResporg
    Primary
    Secondary
    Patient
    Assignee
    Unknow
End Enum

''' <summary>One amount the posting of an 835 writes to the PMS: a payment, adjustment or other.</summary>
Public Class RemitItem

    Private ReadOnly mRemarks As New List(Of CodeDef)

    Public ReadOnly Property Remarks() As List(Of CodeDef)
        Get
            Return mRemarks
        End Get
    End Property

    Public Property Type() As RemitItemType = RemitItemType.Unknown
    Public Property Amount() As Decimal
    Public Property ChartNumber() As String = ""
    Public Property CaseNumber() As Integer
    Public Property ClaimID() As Integer
    Public Property InsuranceCode() As String = ""
    Public Property InsuranceName() As String = ""
    Public Property Responsibility() As String = ""
    Public Property ServiceLineID() As Integer
    Public Property RemitService() As RemitService
    Public Property RemitClaim() As RemitClaim
    Public Property PostingCode() As String = ""
    Public Property PostingCodeType() As String = ""
    ''' <summary>The reason or remark code as received, its description and its group (CAS01).</summary>
    Public Property InboundCode() As String = ""
    Public Property InboundCodeDef() As String = ""
    Public Property InboundGroup() As String = ""
    ''' <summary>Whether the item is written to the PMS.</summary>
    Public Property Post() As Boolean

End Class

''' <summary>A code received and its description.</summary>
Public Class CodeDef
    Public Property Code() As String = ""
    Public Property Def() As String = ""
End Class

''' <summary>Codes met in a remittance, each listed once.</summary>
Public Class CodeDefs
    Inherits List(Of CodeDef)

    Public Function ContainsCode(ByVal code As String) As Boolean
        Return Exists(Function(c) c.Code = code)
    End Function
End Class
