Imports System.Globalization

''' <summary>
''' The claims of an 837 interchange as an import reads them: one AnsiClaimSet per transaction set,
''' in it one AnsiClaim per CLM with its HI codes and its service lines (LX with SV1 or SV2 and the
''' service date DTP*472). Each object keeps the segments it was read from.
''' </summary>
Public Class ImportFileClass

    Private ReadOnly mClaimSets As New AnsiClaimSets

    Public Sub New(ByVal xchg As AnsiXchg)
        Dim sep As Char = xchg.SubElementSeparator
        Dim cset As AnsiClaimSet = Nothing
        Dim claim As AnsiClaim = Nothing
        Dim service As AnsiClaimService = Nothing
        Dim patient As String = ""
        For Each seg As AnsiSegment In xchg.Segments("")
            Select Case seg.Name
                Case "ST"
                    cset = New AnsiClaimSet(seg.Element(2))
                    mClaimSets.Add(cset)
                Case "HL"
                    ' A new level (billing provider, subscriber, patient) ends the claim before it.
                    claim = Nothing
                    service = Nothing
                Case "NM1"
                    If seg.Element(1) = "IL" OrElse seg.Element(1) = "QC" Then
                        patient = (seg.Element(3) & ", " & seg.Element(4)).Trim(","c, " "c)
                    End If
                Case "CLM"
                    If cset IsNot Nothing Then
                        claim = New AnsiClaim(seg.Element(1), ToAmount(seg.Element(2)), patient)
                        cset.Claims.Add(claim)
                        service = Nothing
                    End If
                Case "LX"
                    If claim IsNot Nothing Then
                        service = New AnsiClaimService
                        claim.Services.Add(service)
                    End If
            End Select
            If claim IsNot Nothing AndAlso service Is Nothing AndAlso seg.Name = "HI" Then
                For i As Integer = 1 To seg.Elements.Count - 1
                    If seg.Element(i) <> "" Then claim.AddHInfo(New HInfo(seg.Element(i), sep))
                Next
            End If
            If service IsNot Nothing Then service.Read(seg, sep)
            If cset IsNot Nothing Then cset.Segments.Add(seg)
            If claim IsNot Nothing Then claim.Segments.Add(seg)
            If service IsNot Nothing Then service.Segments.Add(seg)
            If seg.Name = "SE" Then
                cset = Nothing
                claim = Nothing
                service = Nothing
            End If
        Next
    End Sub

    Public ReadOnly Property ClaimSets() As AnsiClaimSets
        Get
            Return mClaimSets
        End Get
    End Property

    Private Shared Function ToAmount(ByVal text As String) As Decimal
        Dim value As Decimal = 0
        Decimal.TryParse(text, NumberStyles.Number, CultureInfo.InvariantCulture, value)
        Return value
    End Function

    ''' <summary>The claims of one transaction set.</summary>
    Public Class AnsiClaimSet
        Inherits AnsiBase

        Private ReadOnly mControlNumber As String
        Private ReadOnly mClaims As New AnsiClaims

        Public Sub New(ByVal controlNumber As String)
            mControlNumber = controlNumber
        End Sub

        ''' <summary>ST02.</summary>
        Public ReadOnly Property ControlNumber() As String
            Get
                Return mControlNumber
            End Get
        End Property

        Public ReadOnly Property Claims() As AnsiClaims
            Get
                Return mClaims
            End Get
        End Property
    End Class

    ''' <summary>One claim: CLM01, CLM02, the patient named before it, its HI codes by kind and its service lines.</summary>
    Public Class AnsiClaim
        Inherits AnsiBase

        Private ReadOnly mClaimID As String
        Private ReadOnly mAmount As Decimal
        Private ReadOnly mPatientName As String
        Private ReadOnly mDiags As New AnsiClaimDiags
        Private ReadOnly mProcedures As New AnsiClaimProcedures
        Private ReadOnly mConditions As New AnsiClaimConditions
        Private ReadOnly mOccurrences As New AnsiClaimOccurrences
        Private ReadOnly mOccurrenceSpans As New AnsiClaimOccurrenceSpans
        Private ReadOnly mValues As New AnsiClaimValues
        Private ReadOnly mTreatments As New AnsiclaimTreatments
        Private ReadOnly mServices As New List(Of AnsiClaimService)

        Public Sub New(ByVal claimID As String, ByVal amount As Decimal, ByVal patientName As String)
            mClaimID = claimID
            mAmount = amount
            mPatientName = patientName
        End Sub

        Public ReadOnly Property ClaimID() As String
            Get
                Return mClaimID
            End Get
        End Property

        Public ReadOnly Property Amount() As Decimal
            Get
                Return mAmount
            End Get
        End Property

        Public ReadOnly Property PatientName() As String
            Get
                Return mPatientName
            End Get
        End Property

        Public ReadOnly Property Diags() As AnsiClaimDiags
            Get
                Return mDiags
            End Get
        End Property

        Public ReadOnly Property Procedures() As AnsiClaimProcedures
            Get
                Return mProcedures
            End Get
        End Property

        Public ReadOnly Property Conditions() As AnsiClaimConditions
            Get
                Return mConditions
            End Get
        End Property

        Public ReadOnly Property Occurrences() As AnsiClaimOccurrences
            Get
                Return mOccurrences
            End Get
        End Property

        Public ReadOnly Property OccurrenceSpans() As AnsiClaimOccurrenceSpans
            Get
                Return mOccurrenceSpans
            End Get
        End Property

        Public ReadOnly Property Values() As AnsiClaimValues
            Get
                Return mValues
            End Get
        End Property

        Public ReadOnly Property Treatments() As AnsiclaimTreatments
            Get
                Return mTreatments
            End Get
        End Property

        Public ReadOnly Property Services() As List(Of AnsiClaimService)
            Get
                Return mServices
            End Get
        End Property

        ''' <summary>Files an HI composite under its kind by the code list qualifier.</summary>
        Friend Sub AddHInfo(ByVal info As HInfo)
            Select Case info.Qualifier
                Case "ABK", "ABF", "ABJ", "ABN", "APR", "BK", "BF", "BJ", "BN", "PR"
                    mDiags.Add(info)
                Case "BBR", "BBQ", "BR", "BQ", "BP", "BO"
                    mProcedures.Add(info)
                Case "BG"
                    mConditions.Add(info)
                Case "BH"
                    mOccurrences.Add(info)
                Case "BI"
                    mOccurrenceSpans.Add(info)
                Case "BE"
                    mValues.Add(info)
                Case "TC"
                    mTreatments.Add(info)
            End Select
        End Sub
    End Class

    ''' <summary>One service line: the procedure, charge and units of its SV1 or SV2 and its date.</summary>
    Public Class AnsiClaimService
        Inherits AnsiBase

        Private mProcedure As String = ""
        Private mAmount As Decimal
        Private mUnits As Decimal
        Private mServiceDate As String = ""

        ''' <summary>The procedure code, without its qualifier and modifiers.</summary>
        Public ReadOnly Property Procedure() As String
            Get
                Return mProcedure
            End Get
        End Property

        Public ReadOnly Property Amount() As Decimal
            Get
                Return mAmount
            End Get
        End Property

        Public ReadOnly Property Units() As Decimal
            Get
                Return mUnits
            End Get
        End Property

        ''' <summary>DTP03 of the DTP*472, CCYYMMDD or a range.</summary>
        Public ReadOnly Property ServiceDate() As String
            Get
                Return mServiceDate
            End Get
        End Property

        Friend Sub Read(ByVal seg As AnsiSegment, ByVal sep As Char)
            Select Case seg.Name
                Case "SV1"
                    mProcedure = New HInfo(seg.Element(1), sep).Code
                    mAmount = ToAmount(seg.Element(2))
                    mUnits = ToAmount(seg.Element(4))
                Case "SV2"
                    mProcedure = If(seg.Element(2) <> "", New HInfo(seg.Element(2), sep).Code, seg.Element(1))
                    mAmount = ToAmount(seg.Element(3))
                    mUnits = ToAmount(seg.Element(5))
                Case "DTP"
                    If seg.Element(1) = "472" Then mServiceDate = seg.Element(3)
            End Select
        End Sub
    End Class

End Class
