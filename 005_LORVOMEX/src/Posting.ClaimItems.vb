' Turns parsed remittance claim, adjustment and provider-level segments into RemitService and
' RemitItem objects on mRemit, as part of the Posting class. AddClaimItems is the main path. It
' loads the claim's stored services and splits the claim payment and each claim adjustment across
' them in proportion to their charges. It then builds one RemitService per service and hands each
' to AddServiceItems, with a single placeholder service when none are stored. Every service
' created here takes the next mRemit.ServiceSequence value, and mMasterItem.ServiceLineID is set
' just before AddServiceItems so items attach to the right line. Provider-level PLB code/amount
' pairs are turned into unposted items and can be flattened for display.
Imports PMS.Library
Imports CMLibrary
Partial Public Class Posting
    Implements PMS.IPosting

    ''' <summary>
    ''' Returns the InsuranceClass of the row whose insurance code and program, joined together,
    ''' equal code (for example code "AB12" matches code "AB" with program "12"); any failure while
    ''' opening or querying is swallowed and yields "".
    ''' </summary>
    Private Function GetInsuranceClass(ByVal code As String) As String
        Dim cm As New SqlClient.SqlCommand
        cm.CommandType = CommandType.Text
        cm.Connection = New SqlClient.SqlConnection(CMLibrary.Declares.db.PracticeConnectionString)
        ' A timeout of zero makes the query wait without limit instead of failing after the
        ' default period.
        cm.CommandTimeout = 0
        cm.CommandText = <SQL>
SELECT InsuranceClass
FROM InsurerServiceCodes
WHERE
    InsuranceCode + InsuranceProgram = @LineID
                         </SQL>
        cm.Parameters.AddWithValue("@LineID", code)
        Dim ret As String = ""
        Try
            cm.Connection.Open()
            ret = cm.ExecuteScalar
            cm.Connection.Close()
            ' In VB comparing a String to Nothing is true for both Nothing and "", so a missing
            ' row and an empty class both return "".
            If ret = Nothing Then
                Return ""
            Else
                Return ret
            End If
        Catch ex As Exception
        Finally
            ' Close runs again here so the connection is released when ExecuteScalar throws;
            ' closing an already closed connection is harmless.
            cm.Connection.Close()
            cm.Dispose()
        End Try
        Return ret
    End Function
    ''' <summary>
    ''' Each adjustment segment carries up to six reason/amount/quantity triples after the group
    ''' code in element 1: reasons at elements 2, 5, 8, 11, 14 and 17, amounts one element after
    ''' each reason. A triple is used only when its reason is present and its amount is numeric.
    ''' </summary>
    Private Sub AddServiceAdjustments(ByVal remitSvc As ReportLib.RemitService, _
                                ByVal mySegment As ReportLib.AnsiIBSegment, _
                                ByVal typeCode As String)
        For count As Integer = 2 To 17 Step 3
            If Not String.IsNullOrEmpty(mySegment.Element(count)) AndAlso IsNumeric(mySegment.Element(count + 1)) Then
                Dim newItem As ReportLib.RemitItem = GetNewItem(remitSvc)
                ' Amounts are rounded to cents and negated, so a reported "40.00" becomes an item
                ' of -40.
                newItem.Amount = (Math.Round(CDbl(mySegment.Element(count + 1)), 2)) * -1
                ' The item type comes from the caller's typeCode, not from the segment's group
                ' code; unlisted codes become Unknown.
                Select Case typeCode
                    Case "A1"
                        newItem.Type = ReportLib.RemitItemType.Deductible
                    Case "OT", "PR", "CR"
                        newItem.Type = ReportLib.RemitItemType.Adjustment
                    Case "WO"
                        newItem.Type = ReportLib.RemitItemType.TakeBack
                    Case Else
                        newItem.Type = ReportLib.RemitItemType.Unknown
                End Select
                newItem.InboundCode = mySegment.Element(count)
                newItem.InboundGroup = mySegment.Element(1)
                'lookup reason codes
                Dim index As Integer = mAdjustmentCodes.IndexOfCode(newItem.InboundCode)
                If index > -1 Then
                    newItem.InboundCodeDef = mAdjustmentCodes(index).Description
                Else
                    newItem.InboundCodeDef = "Unknown Service Code"
                End If
                ' GetPostingCode fills in the posting fields checked next; a posting code type of
                ' W, F or Z flags the whole service as commented.
                GetPostingCode(newItem, typeCode)
                If newItem.PostingCodeType = "W" OrElse _
                    newItem.PostingCodeType = "F" OrElse _
                    newItem.PostingCodeType = "Z" Then
                    remitSvc.IsCommented = True
                End If
                newItem.Post = True
                ' Items whose responsibility is "O" are still recorded but not posted unless the
                ' practice option for secondary adjustments is on.
                If Not CMLibrary.Declares.practice.Options.PostSecondaryAdjustments _
                        AndAlso newItem.Responsibility = "O" Then
                    newItem.Post = False
                End If
                ' The item goes into both the remit-wide list and the claim's service item list;
                ' its reason code is added to the remit's adjustment code list only the first time
                ' it appears.
                mRemit.Items.Add(newItem)
                remitSvc.Claim.ServiceItems.Add(newItem)
                If Not mRemit.Adjustments.ContainsCode(newItem.InboundCode) Then
                    Dim newCode As New ReportLib.CodeDef
                    newCode.Code = newItem.InboundCode
                    newCode.Def = newItem.InboundCodeDef
                    mRemit.Adjustments.Add(newCode)
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Starts from the default date and replaces it with each claim date whose qualifier is "472",
    ''' so the last such date wins. The result is returned as a string that the caller turns back
    ''' into a Date.
    ''' </summary>
    Private Function GetServiceDate(ByVal mClaim As ReportLib.RemitClaim, ByVal dtDefaultDate As Date) As String
        Dim sDate As Date = dtDefaultDate
        If mClaim IsNot Nothing Then
            For Each dateItem As ReportLib.AnsiIBSegment In mClaim.ClaimDates
                If dateItem.Element1 = "472" Then
                    sDate = CMLibrary.Utilities.AnsiDate(dateItem.Element2)
                End If
            Next
        End If
        Return CStr(sDate)
    End Function
    Private Sub AddClaimItems(ByVal mClaim As ReportLib.RemitClaim)
        ' A ClaimID below 1 means the claim has not been matched yet, so FindClaim runs before
        ' stored services are loaded by that ID.
        If mMasterItem.ClaimID < 1 Then
            FindClaim(mClaim)
        End If
        Dim claimServiceList As ClaimServices = ClaimServices.GetList(mMasterItem.ClaimID)
        Dim remitSvc As ReportLib.RemitService
        Dim avgPmt As Posting.ServiceRate
        Dim avgPmts As New Posting.ServiceRates()
        Dim runningPaymentTotal As Decimal = 0
        Dim totalToPay As Decimal = 0
        Dim totalCharges As Decimal = 0
        ' Stores total charges for distributing charges across services
        For Each claimSvc As ClaimService In claimServiceList
            avgPmt = New Posting.ServiceRate()
            avgPmt.Service = claimSvc
            ' Charges are rounded to cents before summing so the rates below add up over the same
            ' figures that are shown.
            avgPmt.Charge = Math.Round(claimSvc.Amount, 2)
            totalCharges = Decimal.Add(totalCharges, avgPmt.Charge)
            avgPmts.Add(avgPmt)
        Next

        If avgPmts.Count > 0 Then
            ' Now loop through payments and average them out by services
            For Each Pmt As Posting.ServiceRate In avgPmts
                If totalCharges <> 0 Then
                    ' Each service's rate is its share of the total charge; charges of 100 and 300
                    ' give rates 0.25 and 0.75. With a zero total every rate is 0, so every share
                    ' is 0 and the rounding step moves the whole amount onto the first service.
                    Pmt.Rate = Pmt.Charge / totalCharges
                Else
                    Pmt.Rate = 0
                End If
            Next

            ' Get total to payout by adding payments and CLP04
            totalToPay = 0
            runningPaymentTotal = 0
            ' The amount to split is the claim paid amount plus other payments; when that is zero,
            ' no payments are set and both totals stay 0.
            If Math.Round(mClaim.CLPPaidAmount + mClaim.TotalPayments, 2) <> 0 Then
                totalToPay = CDec(Math.Round(mClaim.CLPPaidAmount + mClaim.TotalPayments, 2))
                For Each Pmt As Posting.ServiceRate In avgPmts
                    ' Example: 100.01 over three equal charges gives 33.34 each, 100.02 in total;
                    ' the step below takes the 0.01 excess off the first service, leaving 33.33.
                    Pmt.Payment = CDec(Math.Round(Pmt.Rate * CDbl(totalToPay), 2))
                    runningPaymentTotal += Pmt.Payment
                Next
            End If
            ' Add difference to first for rounding issues
            If runningPaymentTotal <> totalToPay Then
                ' The first service absorbs any rounding difference so the shares always add up
                ' exactly to the claim total.
                avgPmts(0).Payment -= (runningPaymentTotal - totalToPay)
            End If

            'Distribute adjustments 
            If mClaim.CASAmount <> 0D Then
                For Each CASs As ReportLib.AnsiIBSegment In mClaim.CASs
                    For Ctr As Integer = 2 To 17 Step 3
                        If Not String.IsNullOrEmpty(CASs.Element(Ctr)) AndAlso IsNumeric(CASs.Element(Ctr + 1)) Then
                            'adjustments distribution
                            totalToPay = CDec(CASs.Element(Ctr + 1))
                            runningPaymentTotal = 0
                            For Each Pmt As Posting.ServiceRate In avgPmts
                                ' Each service gets its own four-element segment in the same
                                ' layout as an adjustment triple: group code, reason code, this
                                ' service's share and an empty quantity. This lets the
                                ' service-level code read it like a received segment.
                                Dim CAS As New ReportLib.AnsiIBSegment
                                CAS.SegmentType = CASs.SegmentType 'create new adjustments  segment
                                'Add Groups code
                                Dim Elem As New ReportLib.AnsiIBElement
                                Elem.Value = CASs.Element1
                                CAS.ChildList.Add(Elem)
                                'Add Adjustment code
                                Elem = New ReportLib.AnsiIBElement
                                Elem.Value = CASs.Element(Ctr)
                                'Add Adjustment amount
                                CAS.ChildList.Add(Elem)
                                Elem = New ReportLib.AnsiIBElement
                                Elem.Value = CDec(Math.Round(CDbl(totalToPay) * Pmt.Rate, 2))
                                runningPaymentTotal += CDec(Math.Round(CDbl(totalToPay) * Pmt.Rate, 2))
                                CAS.ChildList.Add(Elem)
                                'Add unit
                                Elem = New ReportLib.AnsiIBElement
                                Elem.Value = ""
                                CAS.ChildList.Add(Elem)
                                Pmt.CASs.Add(CAS)
                            Next
                            ' load running total for distribution to first service
                            ' Add difference to first for rounding issues
                            If runningPaymentTotal <> totalToPay Then
                                ' The segment just appended to the first service belongs to this
                                ' adjustment; element 2 is its amount, so the rounding difference
                                ' is subtracted there.
                                avgPmts(0).CASs(avgPmts(0).CASs.Count - 1).ChildList(2).Value = CDec(avgPmts(0).CASs(avgPmts(0).CASs.Count - 1).ChildList(2).Value) - (runningPaymentTotal - totalToPay)
                            End If
                        End If
                    Next
                Next
            End If

            For Each Pmt As Posting.ServiceRate In avgPmts
                ' Add the service with the total charge and payment breakout
                remitSvc = New ReportLib.RemitService(Pmt.Service.TransactionCode, Pmt.Service.DateFrom, Pmt.Charge, Pmt.Payment)
                ' Sequence numbers are shared by every service type in the remit and increase by
                ' one per service created.
                remitSvc.Sequence = mRemit.ServiceSequence
                mRemit.ServiceSequence += 1
                remitSvc.Claim = mClaim
                ' GetServiceTotals runs before the stored service's details are copied onto
                ' PMSService below.
                GetServiceTotals(remitSvc)
                With remitSvc.PMSService
                    .Amount = CDbl(Pmt.Service.Amount)
                    .CaseNumber = Pmt.Service.Item
                    .ChartNumber = mMasterItem.ChartNumber
                    .ClaimNumber = mMasterItem.ClaimID
                    .DateFrom = Pmt.Service.DateFrom
                    .InsuranceCode = mPayer.Code
                    .Mod1 = Pmt.Service.Modifier1
                    .Mod2 = Pmt.Service.Modifier2
                    .Mod3 = Pmt.Service.Modifier3
                    .Mod4 = Pmt.Service.Modifier4
                    .Responsibility = mMasterItem.Responsibility
                    .ServiceCode = Pmt.Service.TransactionCode
                    .ServiceID = Pmt.Service.UniqueID
                    .Units = CDbl(Pmt.Service.Units)
                End With
                mRemit.Services.Add(remitSvc)

                'Add service adjustments
                For Each CAS As ReportLib.AnsiIBSegment In Pmt.CASs
                    remitSvc.ServiceAdjustments.Add(CAS)
                Next
                ' Add the items to the service
                mMasterItem.ServiceLineID = Pmt.Service.UniqueID
                AddServiceItems(remitSvc)
            Next

        Else
            ' create the service date from the main claim dates
            Dim sDate As Date = CDate(GetServiceDate(mClaim, mRemit.Headers(0).CheckDate))
            ' The placeholder service uses "NoAch" plus the claim's CLP01 value as its code and
            ' carries the full claim charge and paid amounts.
            remitSvc = New ReportLib.RemitService("NoAch" & mClaim.CLP01, sDate _
                                        , CDec(Math.Round(mClaim.CLPChargeAmount, 2)) _
                                            , CDec(Math.Round(mClaim.CLPPaidAmount + mClaim.TotalPayments, 2)))
            remitSvc.Sequence = mRemit.ServiceSequence
            mRemit.ServiceSequence += 1
            remitSvc.Claim = mClaim
            remitSvc.PMSService.Adjust = 0
            remitSvc.PMSService.Amount = mClaim.CLPChargeAmount
            remitSvc.PMSService.CaseNumber = mMasterItem.CaseNumber
            remitSvc.PMSService.ChartNumber = mMasterItem.ChartNumber
            remitSvc.PMSService.ClaimNumber = mMasterItem.ClaimID
            remitSvc.PMSService.DateFrom = sDate
            remitSvc.PMSService.Ins1Paid = 0
            remitSvc.PMSService.Ins2Paid = 0
            remitSvc.PMSService.Ins3Paid = 0
            remitSvc.PMSService.InsuranceCode = mPayer.Code
            remitSvc.PMSService.Mod1 = ""
            remitSvc.PMSService.Mod2 = ""
            remitSvc.PMSService.Mod3 = ""
            remitSvc.PMSService.Mod4 = ""
            remitSvc.PMSService.PatientPaid = 0
            remitSvc.PMSService.Responsibility = mMasterItem.Responsibility
            remitSvc.PMSService.ServiceCode = ""
            ' A ServiceID of -1, matched by ServiceLineID below, marks a service with no stored
            ' line.
            remitSvc.PMSService.ServiceID = -1
            remitSvc.PMSService.Units = 0

            mRemit.Services.Add(remitSvc)

            'Add service adjustments
            Dim remitCAS As ReportLib.AnsiIBSegment
            If mClaim.CASAmount <> 0D Then
                For Each CAS As ReportLib.AnsiIBSegment In mClaim.CASs
                    For Ctr As Integer = 2 To 17 Step 3
                        If Not String.IsNullOrEmpty(CAS.Element(Ctr)) AndAlso IsNumeric(CAS.Element(Ctr + 1)) Then
                            remitCAS = New ReportLib.AnsiIBSegment
                            remitCAS.SegmentType = CAS.SegmentType 'create new adjustments  segment
                            'Add Groups code
                            Dim Elem As New ReportLib.AnsiIBElement
                            Elem.Value = CAS.Element1
                            remitCAS.ChildList.Add(Elem)
                            'Add Adjustment code
                            Elem = New ReportLib.AnsiIBElement
                            Elem.Value = CAS.Element(Ctr)
                            'Add Adjustment amount
                            remitCAS.ChildList.Add(Elem)
                            Elem = New ReportLib.AnsiIBElement
                            ' Here each adjustment amount is copied whole and unrounded, since
                            ' there is only one service to carry it.
                            Elem.Value = CDec(CAS.Element(Ctr + 1))
                            remitCAS.ChildList.Add(Elem)
                            'Add unit
                            Elem = New ReportLib.AnsiIBElement
                            Elem.Value = ""
                            remitCAS.ChildList.Add(Elem)
                            remitSvc.ServiceAdjustments.Add(remitCAS)
                        End If
                    Next
                Next
            End If
            ' Add the items to the service
            mMasterItem.ServiceLineID = -1
            AddServiceItems(remitSvc)
        End If
    End Sub

    ''' <summary>
    ''' PLB segments hold up to six code/amount pairs at elements 3/4 through 13/14. Each nonzero
    ''' numeric amount becomes a provider-level item, negated and rounded like service adjustments.
    ''' </summary>
    Private Sub AddProviderAdjustments()
        For Each plbSegment As ReportLib.AnsiIBSegment In mRemit.PLBs
            For count As Integer = 3 To 13 Step 2
                Dim item As New ReportLib.RemitItem
                If IsNumeric(plbSegment.Element(count + 1)) Then
                    item.Amount = (Math.Round(CDbl(plbSegment.Element(count + 1)), 2)) * -1
                    If item.Amount <> 0 Then
                        ' This is a misc service so we can apply payments to claims if needed
                        Dim remitSvc As New ReportLib.RemitService("ProviderPayment", mRemit.Headers(0).CheckDate)
                        remitSvc.Claim = New ReportLib.RemitClaim
                        remitSvc.Sequence = mRemit.ServiceSequence
                        mRemit.ServiceSequence += 1
                        item.RemitService = remitSvc
                        mRemit.Services.Add(remitSvc)
                        Dim tmpCode As String = plbSegment.Element(count)
                        ' The pattern is "PER[" followed by the exchange's sub-element expression.
                        ' On a match the matched prefix, without its trailing sub-element
                        ' separator, becomes the code and the remaining text becomes the chart
                        ' number. Otherwise both take the whole code.
                        Dim match As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(tmpCode, "PER[" & mRemitXchg.SubRegex, Text.RegularExpressions.RegexOptions.IgnoreCase)
                        If match.Success Then
                            item.InboundCode = match.ToString.TrimEnd(CChar(mRemitXchg.SubElementSep))
                            item.ChartNumber = tmpCode.Substring(match.Length)
                        Else
                            item.InboundCode = tmpCode
                            item.ChartNumber = tmpCode
                        End If
                        item.InboundCodeDef = GetPLBCode(item.InboundCode)
                        ' Provider-level items are listed but never posted directly.
                        item.Post = False
                        item.InsuranceName = plbSegment.Element1
                        item.Type = ReportLib.RemitItemType.ProviderLevel
                        mRemit.Items.Add(item)
                    End If
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Replaces mRemit.PLBs with one segment per nonzero pair, for the report. Each segment has two
    ''' empty elements followed by the code and the amount, which keeps its original text and sign.
    ''' If no pair qualifies or an exception occurs, the original PLBs are left as they were,
    ''' because the assignment is the last step.
    ''' </summary>
    Private Sub RebuildPLBsForReportDisplay()
        Dim newPlbs As New List(Of ReportLib.AnsiIBSegment)
        Try
            For Each plbSegment As ReportLib.AnsiIBSegment In mRemit.PLBs
                For count As Integer = 3 To 13 Step 2
                    If IsNumeric(plbSegment.Element(count + 1)) Then
                        Dim amount As Double = (Math.Round(CDbl(plbSegment.Element(count + 1)), 2)) * -1
                        If amount <> 0 Then
                            Dim tmpSeg As New ReportLib.AnsiIBSegment
                            Dim tmpEl1 As New ReportLib.AnsiIBElement
                            Dim tmpEl2 As New ReportLib.AnsiIBElement
                            tmpEl1.Value = plbSegment.Element(count)
                            tmpEl2.Value = plbSegment.Element(count + 1)
                            tmpSeg.ChildList.Add(New ReportLib.AnsiIBElement)
                            tmpSeg.ChildList.Add(New ReportLib.AnsiIBElement)
                            tmpSeg.ChildList.Add(tmpEl1)
                            tmpSeg.ChildList.Add(tmpEl2)
                            newPlbs.Add(tmpSeg)
                        End If
                    End If
                Next
            Next
            If newPlbs.Count > 0 Then
                mRemit.PLBs = newPlbs
            End If
        Catch ex As Exception
        End Try
    End Sub
End Class
