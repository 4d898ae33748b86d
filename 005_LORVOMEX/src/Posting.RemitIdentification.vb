' Identifies which insurance code, receiver and payer an incoming remittance belongs to, and
' builds remit items from its services. IdentifyRemit takes a code from GetInsuranceCode, which
' checks the claims of the first services. It then either lets the user pick a practice through
' db.PracticeChooser or chooses the receiver from that code, and stores the receiver and the
' single matching payer in the class fields mReceiver and mPayer. GetNewItem copies identifying
' fields from the shared mMasterItem, so that field must be set before it is called. The fee
' schedule helpers overwrite service codes and modifiers in place, and the region functions query
' the practice database for an insurance code by ID suffix, ID prefix or billing ID.
Imports CMLibrary.Utilities
Imports CMLibrary.Declares
Imports DevExpress.XtraEditors
Imports ReportLib

Partial Public Class Posting
    Implements PMS.IPosting
    '=========================================================================================
    ' Ramdom variable
    '=========================================================================================

    '=========================================================================================
    '=========================================================================================
    ' Fuctions starting here.
    '=========================================================================================
    '=========================================================================================
    Private Function GetPLBCode(ByVal code As String) As String
        ' Translates one code into another through a fixed table; any code not listed returns an
        ' empty string. VB tests the cases in order and takes the first match, so for a code
        ' listed more than once only its first entry counts: "72" gives "73", and "90" gives "YA".
        Select Case code
            Case "CT"
                Return "61"
            Case "ZD"
                Return "F6"
            Case "IP"
                Return "AH"
            Case "51"
                Return "BS"
            Case "9C"
                Return "FB"
            Case "SL"
                Return "FM"
            Case "AH"
                Return "72"
            Case "MR"
                Return "AW"
            Case "IR"
                Return "AZ"
            Case "95"
                Return "BC"
            Case "WO"
                Return "BZ"
            Case "FB"
                Return "C5"
            Case "51"
                Return "C6"
            Case "RA"
                Return "50"
            Case "71"
                Return "72"
            Case "72"
                Return "73"
            Case "41"
                Return "6R"
            Case "L6"
                Return "WZ"
            Case "42"
                Return "C7"
            Case "72"
                Return "EV"
            Case "90"
                Return "YA"
            Case "TL"
                Return "OA"
            Case "73"
                Return "WW"
            Case "90"
                Return "XQ"
            Case "90"
                Return "Y1"
            Case "C3"
                Return "E6"
            Case "73"
                Return "DM"
            Case "LE"
                Return "Y3"
            Case "B2"
                Return "L6"
            Case "B3"
                Return "V9"
            Case "BN"
                Return "X9"
            Case "IR"
                Return "C8"
            Case "72"
                Return "FC"
            Case "72"
                Return "N9"
            Case "72"
                Return "PT"
            Case "HM"
                Return "49"
            Case "CR"
                Return "FA"
            Case "KE"
                Return "XT"
            Case "L6"
                Return "5A"
            Case "90"
                Return "SU"
            Case Else
                Return String.Empty
        End Select
    End Function

    ''' <summary>
    ''' Builds an item for one service by copying chart, case, claim, insurance, responsibility and
    ''' service line fields from mMasterItem, then attaching the service and the claim it belongs
    ''' to; mMasterItem must not be Nothing.
    ''' </summary>
    Private Function GetNewItem(ByVal svc As RemitService) As RemitItem
        Dim newItem As New RemitItem
        newItem.ChartNumber = Me.mMasterItem.ChartNumber
        newItem.CaseNumber = Me.mMasterItem.CaseNumber
        newItem.ClaimID = Me.mMasterItem.ClaimID
        newItem.InsuranceCode = Me.mMasterItem.InsuranceCode
        newItem.InsuranceName = Me.mMasterItem.InsuranceName
        newItem.Responsibility = Me.mMasterItem.Responsibility
        newItem.ServiceLineID = Me.mMasterItem.ServiceLineID

        newItem.RemitService = svc
        newItem.RemitClaim = svc.Claim

        Return newItem
    End Function
    ''' <summary>
    ''' New logic for geting insurance code
    ''' </summary>
    Private Function GetInsuranceCode(ByVal services As List(Of RemitService)) As String
        ' Starts empty, so a list with no services, or one where nothing matches, returns an empty
        ' string, which IdentifyRemit treats as a cue to ask the user.
        Dim insuranceCode As String = ""
        Dim insuredID As String = ""
        ' Caps the search: the counter rises only after a service fails to give a code, so at most
        ' ten services are examined.
        Dim searchTimes As Integer = 10
        Dim currentTimes As Integer = 0
        Dim serviceDate As String = ""


        For Each svc As ReportLib.RemitService In services
            If currentTimes >= searchTimes Then Exit For
            insuredID = svc.Claim.InsuredID

            ' A claim with a valid token supplies its token insurance code at once, without a
            ' database search.
            If svc.Claim.TokenIsValid Then
                insuranceCode = svc.Claim.Token_InsuranceCode
                Exit For
            End If

            ' The search date is the first service date's second element when the service has one,
            ' and otherwise comes from GetServiceDate for the claim's start date.
            If svc.ServiceDates.Count > 0 Then
                serviceDate = svc.ServiceDates(0).Element2
            Else
                serviceDate = GetServiceDate(svc.Claim, svc.Claim.DateFrom)
            End If

            ' Only the CLP02 values "22", "2", "23" and "3" start a search, by insured ID, CLP01
            ' and service date; every other value, such as "1", leaves the code empty and moves on
            ' to the next service.
            Select Case svc.Claim.CLP02
                Case "22", "2"
                    insuranceCode = SearchInsuranceCode(InsuranceCodeResults.InsuranceCode, svc.Claim.InsuredID, svc.Claim.CLP01, serviceDate)
                Case "23", "3"
                    insuranceCode = SearchInsuranceCode(InsuranceCodeResults.InsuranceCode, svc.Claim.InsuredID, svc.Claim.CLP01, serviceDate)
                Case "25", "9", "1", "4", "11"
                    insuranceCode = ""
                Case Else
                    insuranceCode = ""
            End Select
            If Not String.IsNullOrEmpty(insuranceCode) Then Exit For
            currentTimes += 1
        Next
        Return insuranceCode
    End Function
    ''' <summary>
    ''' Upate all CPT code and
    ''' </summary>
    Private Sub UpdateServicesWithFeeScheduleCPTCode(ByVal insuranceCode As String, ByVal services As List(Of RemitService))
        ' An empty insurance code leaves every service untouched, because no fee schedule can be
        ' keyed without it.
        If String.IsNullOrEmpty(insuranceCode) Then Exit Sub

        Dim results As CMLibrary.FeeScheduleSearchResults = Nothing
        For Each svc As RemitService In services
            results = SearchFeeScheduleCPTCode(insuranceCode, svc)
            ' Only a found CPT code replaces the service code and all four modifiers together; a
            ' null or empty code keeps the service as it was.
            If Not String.IsNullOrEmpty(results.CPTCode) Then
                svc.ServiceCode = results.CPTCode
                svc.M1 = results.Mod1
                svc.M2 = results.Mod2
                svc.M3 = results.Mod3
                svc.M4 = results.Mod4
            End If
        Next
    End Sub

    ''' <summary>
    ''' Searches the fee schedule by the service's own code, the given insurance code, the service
    ''' start date as text and the place of service.
    ''' </summary>
    Private Function SearchFeeScheduleCPTCode(ByVal insuranceCode As String, ByVal service As RemitService) As CMLibrary.FeeScheduleSearchResults
        Dim fs As New CMLibrary.FeeScheduleSearch
        Dim results As New CMLibrary.FeeScheduleSearchResults

        fs.TransactionCode = service.ServiceCode
        fs.InsuranceCode = insuranceCode
        fs.StartDate = CStr(service.DateFrom)
        fs.PlaceOfService = service.PlaceOfService

        ' When no fee schedule exists, the freshly built results object is returned as is, so
        ' callers must check its CPTCode before using it.
        If fs.HasFeeSchedule Then
            results = fs.SearchForTransactionCode
        End If

        Return results
    End Function

    Private Function IdentifyRemit(ByVal myHeader As ReportLib.RemitHeader, ByVal services As List(Of RemitService)) As Boolean
        Dim MustIdentifyPayer As Boolean = False
        Dim InsuranceCode As String = ""
        '==========================================================================================
        ' Insurance code
        '==========================================================================================
        InsuranceCode = GetInsuranceCode(services)
        ' With no code from the services, the payer has to be picked by hand through the practice
        ' chooser.
        If String.IsNullOrEmpty(InsuranceCode) Then
            MustIdentifyPayer = True
        End If


        If MustIdentifyPayer Then
            ' Builds a text such as "Payer=[A] Trace=[B]. Payee=[C] D." from the header's payer
            ' name, trace number and payee names, to help the user recognise the remittance.
            Dim strDesc As String = String.Format("Payer=[{0}] Trace=[{1}]{2}", myHeader.PayerName02, myHeader.TRN03, ".")
            strDesc = String.Format("{0} Payee=[{1}] {2}{3}", strDesc, myHeader.PayeeName02, myHeader.PayeeName04, ".")
            db.PracticeChooser.Description = strDesc
            db.PracticeChooser.PracticeAlias = myHeader.PayeeName04
            db.PracticeChooser.ReceiverAlias = myHeader.TRN03

            db.PracticeChooser.Title = _
                "Imaged payer: " & myHeader.TRN02 & _
                ", Check# :" & _
                Format(myHeader.BPR02, "0,000,000.00") & _
                ", Dated: " & CMLibrary.Utilities.AnsiDate(myHeader.BPR16).ToShortDateString
            db.PracticeChooser.Type = "3"
            ' If the user cancels the chooser, the function ends with its default value False, and
            ' mReceiver and mPayer keep their earlier values.
            If db.PracticeChooser.Choose(False) = False Then
                Exit Function
            End If
            ' Assign Multi Practice
            Me.mRemitXchg.MultiPractice = db.PracticeChooser.MultiPractice
            ' mReceiver is replaced even when the code turns out to be new, so after a False
            ' return it may hold an unsaved receiver.
            Me.mReceiver = Receiver.GetReceiver(db.PracticeChooser.ReceiverCode)
            If Me.mReceiver.IsNew Then
                XtraMessageBox.Show("Receiver code: " & db.PracticeChooser.ReceiverCode & " does not exist.  Please select again.")
                Return False
            End If
            Dim mPayers As Payers = Payers.GetPayers(ECode.ListByCode, db.PracticeChooser.InsuranceCode)
            ' The chosen insurance code must match exactly one payer; no match or several matches
            ' both show a message and return False.
            If mPayers.Count <> 1 Then
                XtraMessageBox.Show("Payer code: " & db.PracticeChooser.InsuranceCode & " does not uniqe.  Please select again.")
                Return False
            End If
            Me.mPayer = mPayers(0)
            Return True
        Else
            ' With a known insurance code, the chooser selects the receiver from that code itself,
            ' and the same receiver and single-payer checks follow as in the manual branch.
            Dim myPractice As PracticeChooser = CType(db.PracticeChooser, PracticeChooser)
            myPractice.ChooseReceiver(InsuranceCode)
            Me.mReceiver = Receiver.GetReceiver(db.PracticeChooser.ReceiverCode)
            If Me.mReceiver.IsNew Then
                XtraMessageBox.Show("Receiver code: " & db.PracticeChooser.ReceiverCode & " does not exist.  Please select again.")
                Return False
            End If
            Dim mPayers As Payers = Payers.GetPayers(ECode.ListByCode, db.PracticeChooser.InsuranceCode)
            If mPayers.Count <> 1 Then
                XtraMessageBox.Show("Payer code: " & db.PracticeChooser.InsuranceCode & " does not uniqe.  Please select again.")
                Return False
            End If
            Me.mPayer = mPayers(0)
            Return True
        End If
    End Function


#Region " Insurance Code "
    ''' <summary>
    ''' Finds an insurance code whose stored ID ends with the cleaned insured ID. "Primary" searches
    ''' the practice table and any other value searches the receiver table's Medicaid codes.
    ''' </summary>
    Private Function SearchInsuranceCodeSkipPreFix(ByVal primaryOrSecondary As String, ByVal insuredID As String) As String
        Dim strSearchTable As String = ""
        Dim strSearchFieldName As String = ""
        Dim strResults As String = ""
        Dim strSql As String = ""
        Dim strCase As String = ""
        Dim intPosition As String = ""
        Dim cmd As New SqlClient.SqlCommand

        cmd.CommandType = CommandType.Text
        cmd.Connection = New SqlClient.SqlConnection(db.PracticeConnectionString)
        cmd.CommandTimeout = 0

        If primaryOrSecondary = "Primary" Then
            strSearchTable = "PracticeInsuranceCodes"
            strSearchFieldName = "InsuranceIDCode"
        Else
            strSearchTable = "ReceiverInsuranceCodes"
            strSearchFieldName = "MedicaidCode"
        End If

        ' Stars and dashes are removed, spaces trimmed and letters lowered; for example "AB-12*3"
        ' becomes "ab123", whose length 5 sets how many trailing characters of the stored ID are
        ' compared.
        strCase = insuredID.Replace("*", "")
        strCase = strCase.Replace("-", "")
        strCase = strCase.Trim
        strCase = strCase.ToLower

        intPosition = strCase.Length.ToString

        strSql = "Select InsuranceCode From " & strSearchTable
        strSql &= " Where  RIGHT(" & strSearchFieldName & "," & intPosition & ") IN ("
        strSql &= "@InsuredID" & ")"

        cmd.CommandText = strSql
        cmd.Parameters.AddWithValue("@InsuredID", strCase)

        Try
            cmd.Connection.Open()
            ' ExecuteScalar gives the first column of the first row, so among several matches only
            ' one code is returned. No row or an empty value yields an empty string.
            strResults = CStr(cmd.ExecuteScalar)
            If strResults = Nothing Then Return ""
            Return strResults
        Catch ex As Exception
        Finally
            cmd.Connection.Close()
            cmd.Dispose()
        End Try
        Return strResults
    End Function
    ''' <summary>
    ''' Finds an insurance code by the record's billing ID. "Primary" picks the practice table and
    ''' any other value the receiver table. The ID is written into the SQL text as a number.
    ''' </summary>
    Private Function SearchInsuranceCodeByBillingID(ByVal primaryOrSecondary As String, ByVal billID As Integer) As String
        Dim strSearchTable As String = ""
        Dim strSearchFieldName As String = ""
        Dim strResults As String = ""
        Dim strSql As String = ""
        Dim strCase As String = ""
        Dim cmd As New SqlClient.SqlCommand

        cmd.CommandType = CommandType.Text
        cmd.Connection = New SqlClient.SqlConnection(db.PracticeConnectionString)
        cmd.CommandTimeout = 0

        If primaryOrSecondary = "Primary" Then
            strSearchTable = "PracticeInsuranceCodes"
            strSearchFieldName = "InsuranceIDCode"
        Else
            strSearchTable = "ReceiverInsuranceCodes"
            strSearchFieldName = "MedicaidCode"
        End If
        strCase = billID.ToString

        strSql = "Select InsuranceCode From " & strSearchTable
        strSql &= " Where  BillingID =" & strCase

        cmd.CommandText = strSql

        Try
            cmd.Connection.Open()
            strResults = CStr(cmd.ExecuteScalar)
            If strResults = Nothing Then Return ""
            Return strResults
        Catch ex As Exception
        Finally
            cmd.Connection.Close()
            cmd.Dispose()
        End Try
        Return strResults
    End Function
    ''' <summary>
    ''' Works like SearchInsuranceCodeSkipPreFix but compares the leading characters of the stored
    ''' ID; for "ab123", LEFT(field, 5) must equal "ab123".
    ''' </summary>
    Private Function SearchInsuranceCodeSkipPostFix(ByVal primaryOrSecondary As String, ByVal insuredID As String) As String
        Dim strSearchTable As String = ""
        Dim strSearchFieldName As String = ""
        Dim strResults As String = ""
        Dim strSql As String = ""
        Dim strCase As String = ""
        Dim intPosition As String = ""
        Dim cmd As New SqlClient.SqlCommand

        cmd.CommandType = CommandType.Text
        cmd.Connection = New SqlClient.SqlConnection(db.PracticeConnectionString)
        cmd.CommandTimeout = 0

        If primaryOrSecondary = "Primary" Then
            strSearchTable = "PracticeInsuranceCodes"
            strSearchFieldName = "InsuranceIDCode"
        Else
            strSearchTable = "ReceiverInsuranceCodes"
            strSearchFieldName = "MedicaidCode"
        End If

        strCase = insuredID.Replace("*", "")
        strCase = strCase.Replace("-", "")
        strCase = strCase.Trim
        strCase = strCase.ToLower

        intPosition = strCase.Length.ToString

        strSql = "Select InsuranceCode From " & strSearchTable
        strSql &= " Where  LEFT(" & strSearchFieldName & "," & intPosition & ") IN ("
        strSql &= "@InsuredID" & ")"

        cmd.CommandText = strSql
        cmd.Parameters.AddWithValue("@InsuredID", strCase)

        Try
            cmd.Connection.Open()
            ' As in the other lookups, only the first matching row counts, and a missing value or
            ' a caught error gives an empty string.
            strResults = CStr(cmd.ExecuteScalar)
            If strResults = Nothing Then Return ""
            Return strResults
        Catch ex As Exception
        Finally
            cmd.Connection.Close()
            cmd.Dispose()
        End Try
        Return strResults
    End Function

#End Region
End Class
