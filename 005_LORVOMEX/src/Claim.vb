' Represents one billing claim row from tblBillings as a CSLA child business object, loaded from a
' data reader and saved through its parent's calls to Insert or Update. Fetch fills most fields in
' one pass. Setters mark the object dirty and flag provider, facility and place-of-service
' changes, so Update can write the main columns and UpdateChildren can then write the flagged
' provider and place-of-service columns. Services, history and history headers load on first
' access and stay cached until cleared. Edit results live in a ClaimEdits collection that
' SetEdited and EditStatus summarize, while SplitByMaxTx moves services beyond an insurance type's
' per-claim limit onto new claim rows.
Imports CMLibrary.Declares
Imports Csla
Imports Csla.Data
Imports System.Data.SqlClient
Imports CMLibrary.Utilities
Imports System.Xml
Imports System.Text
Imports System.Security

<Serializable()> _
Public Class Claim
  Inherits BusinessBase(Of Claim)

  ''' <summary>
  ''' Shared command object that ServiceFrom rebuilds on each lookup, so every Claim instance uses
  ''' this one field rather than a command of its own.
  ''' </summary>
  Private Shared pmsCommand As SqlCommand = Nothing

  ''' <summary>
  ''' Wraps one filter string that cannot change after construction.
  ''' </summary>
  <Serializable()>
  Private Class Criteria
    Public Sub New(ByVal Filter As String)
      mFilter = Filter
    End Sub
    Public ReadOnly Property Filter() As String
      Get
        Return mFilter
      End Get
    End Property
    Private mFilter As String
  End Class

#Region " Tostring "

  ''' <summary>
  ''' Joins billing number, chart and FullName with semicolons, for example "BillingNum=1001;
  ''' Chart=C42;  Patient=" followed by the "Last, First MI" form that FullName builds.
  ''' </summary>
  Public Overrides Function ToString() As String
    Return "BillingNum=" & mBilling & ";  Chart=" & mChart & ";  Patient=" & FullName
  End Function

#End Region

#Region " Private Members "

  'SQL-M Version Move Process
  Private mChart As String = ""
  ''' <summary>
  ''' -1 until a factory method or Fetch assigns a real billing number. GetIdValue returns this
  ''' value, so CSLA identity depends on it.
  ''' </summary>
  Private mBilling As Integer = -1
  ''' <summary>
  ''' Defaults to the time of construction, and Fetch replaces it with the stored LogDate.
  ''' </summary>
  Private mCreatedDate As Date = Date.Now
  Private mBillPatient As Boolean = True
  Private mBillPrimary As Boolean = True
  Private mBillSecondary As Boolean = True
  Private mBillTertiary As Boolean = True
  Private mPrimInsPayment As Boolean = False
  Private mSecInsPayment As Boolean = False
  Private mTertInsPayment As Boolean = False
  Private mPartialPrimPayment As Boolean = False
  Private mPartialSecPayment As Boolean = False
  Private mPartialTerPayment As Boolean = False
  Private mPrimaryCode As String = ""
  Private mPrimaryType As Integer = 0
  Private mSecondaryCode As String = ""
  Private mSecondaryType As Integer = 0
  Private mTertiaryCode As String = ""
  Private mTertiaryType As Integer = 0
  ''' <summary>
  ''' The money fields come only from Fetch. No setter in this class changes them.
  ''' </summary>
  Private mCopay As Decimal = 0
  Private mTotal As Decimal = 0
  Private mCharges As Decimal = 0
  Private mPayments As Decimal = 0
  Private mProvider As String = ""
  Private mFacility As String = ""
  Private mForcePrintPrimary As Boolean
  Private mForcePrintSecondar As Boolean
  Private mForcePrintTertiary As Boolean
  Private mEMCReceiver1 As String = ""
  Private mEMCReceiver2 As String = ""
  Private mDiagnosisCodeSet As String = ""
  Private mLastName As String = ""
  Private mFirstName As String = ""
  Private mMiddleInitial As String = ""
  Private mPoS As String = ""
  Private mSend As Boolean = False
  ''' <summary>
  ''' Date.MinValue here tells ServiceFrom that the first service date has not been looked up yet.
  ''' </summary>
  Private mServiceFrom As Date
  Private mCoveredDays As Integer = 0
  Private mEligReceiver As String = ""

  Private mDiagnosisCode1 As String = ""
  Private mDiagnosisCode2 As String = ""
  Private mDiagnosisCode3 As String = ""
  Private mDiagnosisCode4 As String = ""
  Private mDiagnosisCode5 As String = ""
  Private mDiagnosisCode6 As String = ""
  Private mDiagnosisCode7 As String = ""
  Private mDiagnosisCode8 As String = ""
  Private mDiagnosisCode9 As String = ""
  Private mDiagnosisCode10 As String = ""
  Private mDiagnosisCode11 As String = ""
  Private mDiagnosisCode12 As String = ""

  ''' <summary>
  ''' Lazily loaded child collections. Nothing means "not loaded yet", and the matching property
  ''' fetches the collection on its next read.
  ''' </summary>
  Private mClaimServices As ClaimServices = Nothing
  Private mClaimHistoryS As ClaimHistoryS = Nothing
  Private mClaimServiceDetails As ClaimServiceDetails = Nothing
  Private mHistoryHeaders As HistoryHeaders = Nothing
  Private mIsEdited As Boolean = False
  Private mEditsPassed As Boolean = False
  ''' <summary>
  ''' Created up front so EditStatus and SetEdited can read its counts without a null check.
  ''' </summary>
  Private mClaimEdits As ClaimEdits = New ClaimEdits
  ''' <summary>
  ''' Set by the PlaceOfService, Facility and Provider setters. UpdateChildren reads the POS and
  ''' provider flags to decide which extra columns to write.
  ''' </summary>
  Private mPOSChanged As Boolean = False
  Private mFacilityChanged As Boolean = False
  Private mProviderChanged As Boolean = False
  ''' <summary>
  ''' Set only by the detailed NewClaim overload. Fetch does not load it, so fetched claims report
  ''' 0.
  ''' </summary>
  Private mApptID As Integer = 0

#End Region

#Region " Public Properties "

  Public ReadOnly Property Billing() As Integer
    Get
      Return mBilling
    End Get
  End Property

  Public ReadOnly Property Chart() As String
    Get
      Return mChart
    End Get
  End Property

  Public ReadOnly Property CreatedDate() As DateTime
    Get
      Return mCreatedDate
    End Get
  End Property

  ''' <summary>
  ''' The four Bill* setters raise PropertyHasChanged only when the value actually changes, so
  ''' assigning the same value leaves IsDirty untouched and Update skips the write.
  ''' </summary>
  Public Property BillPatient() As Boolean
    Get
      Return mBillPatient
    End Get
    Set(ByVal value As Boolean)
      If Not value = mBillPatient Then
        mBillPatient = value
        PropertyHasChanged()
      End If
    End Set
  End Property

  Public Property BillPrimary() As Boolean
    Get
      Return mBillPrimary
    End Get
    Set(ByVal value As Boolean)
      If Not value = mBillPrimary Then
        mBillPrimary = value
        PropertyHasChanged()
      End If
    End Set
  End Property

  Public Property BillSecondary() As Boolean
    Get
      Return mBillSecondary
    End Get
    Set(ByVal value As Boolean)
      If Not value = mBillSecondary Then
        mBillSecondary = value
        PropertyHasChanged()
      End If
    End Set
  End Property

  Public Property BillTertiary() As Boolean
    Get
      Return mBillTertiary
    End Get
    Set(ByVal value As Boolean)
      If Not value = mBillTertiary Then
        mBillTertiary = value
        PropertyHasChanged()
      End If
    End Set
  End Property

  Public ReadOnly Property PrimInsPayment() As Boolean
    Get
      Return mPrimInsPayment
    End Get
  End Property

  Public ReadOnly Property SecInsPayment() As Boolean
    Get
      Return mSecInsPayment
    End Get
  End Property

  Public ReadOnly Property TertInsPayment() As Boolean
    Get
      Return mTertInsPayment
    End Get
  End Property

  Public ReadOnly Property PartialPrimPayment() As Boolean
    Get
      Return mPartialPrimPayment
    End Get
  End Property

  Public ReadOnly Property PartialSecPayment() As Boolean
    Get
      Return mPartialSecPayment
    End Get
  End Property

  Public ReadOnly Property PartialTerPayment() As Boolean
    Get
      Return mPartialTerPayment
    End Get
  End Property

  ''' <summary>
  ''' Changing the code also refreshes mPrimaryType from tblInsurance_Codes, so the type column
  ''' written by Update matches the new code. Each real change costs one database round trip.
  ''' </summary>
  Public Property PrimaryCode() As String
    Get
      Return mPrimaryCode
    End Get
    Set(ByVal value As String)
      If Not mPrimaryCode = value Then
        mPrimaryCode = value
        PropertyHasChanged()
        mPrimaryType = GetInsType(mPrimaryCode)
      End If
    End Set
  End Property

  ''' <summary>
  ''' Looks up the insurance type for a code with its own connection. When no row matches,
  ''' ExecuteScalar returns Nothing and the result is 0.
  ''' </summary>
  Private Function GetInsType(ByVal insuranceCode As String) As Integer
    Dim InsType As Integer = 0
    Using cm As New SqlCommand
      cm.Connection = New SqlClient.SqlConnection(db.PracticeConnectionString)
      cm.CommandText = "SELECT InsuranceType FROM tblInsurance_Codes WHERE InsuranceCode = @Code"
      cm.Parameters.AddWithValue("@Code", insuranceCode)
      cm.Connection.Open()
      Dim objInsType As Object = cm.ExecuteScalar
      If objInsType Is Nothing Then
        InsType = 0
      Else
        InsType = CInt(objInsType)
      End If
      cm.Connection.Close()
    End Using
    Return InsType
  End Function

  Public Property SecondaryCode() As String
    Get
      Return mSecondaryCode
    End Get
    Set(ByVal value As String)
      If Not mSecondaryCode = value Then
        mSecondaryCode = value
        PropertyHasChanged()
        mSecondaryType = GetInsType(mSecondaryCode)
      End If
    End Set
  End Property

  Public Property TertiaryCode() As String
    Get
      Return mTertiaryCode
    End Get
    Set(ByVal value As String)
      If Not mTertiaryCode = value Then
        mTertiaryCode = value
        PropertyHasChanged()
        mTertiaryType = GetInsType(mTertiaryCode)
      End If
    End Set
  End Property

  Public ReadOnly Property Copay() As Decimal
    Get
      Return mCopay
    End Get
  End Property

  Public ReadOnly Property Total() As Decimal
    Get
      Return mTotal
    End Get
  End Property

  Public ReadOnly Property Charges() As Decimal
    Get
      Return mCharges
    End Get
  End Property

  Public ReadOnly Property Payments() As Decimal
    Get
      Return mPayments
    End Get
  End Property

  ''' <summary>
  ''' Provider, Facility and PlaceOfService use String.Equals on the stored value. Each change also
  ''' sets a flag that UpdateChildren uses later.
  ''' </summary>
  Public Property Provider() As String
    Get
      Return mProvider
    End Get
    Set(ByVal value As String)
      If Not mProvider.Equals(value) Then
        mProvider = value
        mProviderChanged = True
        PropertyHasChanged()
      End If
    End Set
  End Property

  Public Property Facility() As String
    Get
      Return mFacility
    End Get
    Set(ByVal value As String)
      If Not mFacility.Equals(value) Then
        mFacility = value
        mFacilityChanged = True
        PropertyHasChanged()
      End If
    End Set
  End Property

  ''' <summary>
  ''' The ForcePrint setters call PropertyHasChanged on every assignment, even when the value is the
  ''' same, so any assignment makes the object dirty.
  ''' </summary>
  Public Property ForcePrintPrimary() As Boolean
    Get
      Return mForcePrintPrimary
    End Get
    Set(ByVal value As Boolean)
      mForcePrintPrimary = value
      PropertyHasChanged()
    End Set
  End Property

  Public Property ForcePrintSecondar() As Boolean
    Get
      Return mForcePrintSecondar
    End Get
    Set(ByVal value As Boolean)
      mForcePrintSecondar = value
      PropertyHasChanged()
    End Set
  End Property

  Public Property ForcePrintTertiary() As Boolean
    Get
      Return mForcePrintTertiary
    End Get
    Set(ByVal value As Boolean)
      mForcePrintTertiary = value
      PropertyHasChanged()
    End Set
  End Property

  Public ReadOnly Property EMCReceiver1() As String
    Get
      Return mEMCReceiver1
    End Get
  End Property

  Public ReadOnly Property EMCReceiver2() As String
    Get
      Return mEMCReceiver2
    End Get
  End Property

  ''' <summary>
  ''' Picks the EMC receiver for the first payer being billed. Primary billing uses receiver 1,
  ''' secondary-only billing uses receiver 2, and every other case falls back to receiver 1.
  ''' </summary>
  Public ReadOnly Property ActiveReceiver() As String
    Get
      If mBillPrimary Then
        Return mEMCReceiver1
      ElseIf mBillSecondary Then
        Return mEMCReceiver2
      Else
        Return mEMCReceiver1
      End If
    End Get
  End Property

  ''' <summary>
  ''' EligReceiver and CoveredDays store the value without PropertyHasChanged, so changing them
  ''' alone does not make Update run. Update also has no column for either.
  ''' </summary>
  Public Property EligReceiver() As String
    Get
      Return mEligReceiver
    End Get
    Set(ByVal value As String)
      mEligReceiver = value
    End Set
  End Property

  Public ReadOnly Property LastName() As String
    Get
      Return mLastName
    End Get
  End Property

  Public ReadOnly Property FirstName() As String
    Get
      Return mFirstName
    End Get
  End Property

  Public ReadOnly Property MiddleInitial() As String
    Get
      Return mMiddleInitial
    End Get
  End Property

  ''' <summary>
  ''' Built as "Last, First MI". When the middle initial is empty, the result ends with a trailing
  ''' space.
  ''' </summary>
  Public ReadOnly Property FullName() As String
    Get
      Return mLastName & ", " & mFirstName & " " & mMiddleInitial
    End Get
  End Property

  Public ReadOnly Property AppointmentID() As String
    Get
      Return mApptID
    End Get
  End Property

  Public Property CoveredDays() As Integer
    Get
      Return mCoveredDays
    End Get
    Set(ByVal value As Integer)
      mCoveredDays = value
    End Set
  End Property

#End Region

#Region " Object References "

  Protected Overrides Function GetIdValue() As Object
    Return mBilling
  End Function

  ''' <summary>
  ''' The first read loads services for mBilling and caches them. Assigning Nothing clears the
  ''' cache, so the next read reloads, which is how Split refreshes after the dialog.
  ''' </summary>
  Public Property Services() As ClaimServices
    Get
      If mClaimServices Is Nothing Then
        mClaimServices = ClaimServices.GetList(mBilling)
      End If
      Return mClaimServices
    End Get
    Set(ByVal value As ClaimServices)
      If mClaimServices Is Nothing Then
        mClaimServices = value
      Else
        If mClaimServices.Equals(value) Then
          Exit Property
        Else
          mClaimServices = value
        End If
      End If
    End Set
  End Property

  ''' <summary>
  ''' Loaded on first read for this billing number and cached afterward. The setter skips the
  ''' assignment when the new list Equals the current one.
  ''' </summary>
  Public Property HistoryHeader() As HistoryHeaders
    Get
      If mHistoryHeaders Is Nothing Then
        mHistoryHeaders = HistoryHeaders.GetList(Me.mBilling)
      End If
      Return mHistoryHeaders
    End Get
    Set(ByVal value As HistoryHeaders)
      If mHistoryHeaders Is Nothing Then
        mHistoryHeaders = value
      Else
        If mHistoryHeaders.Equals(value) Then
          Exit Property
        Else
          mHistoryHeaders = value
        End If
      End If
    End Set
  End Property

  ''' <summary>
  ''' Loaded on first read and cached in the same way as HistoryHeader.
  ''' </summary>
  Public Property History() As ClaimHistoryS
    Get
      If mClaimHistoryS Is Nothing Then
        mClaimHistoryS = ClaimHistoryS.GetList(Me.mBilling)
      End If
      Return mClaimHistoryS
    End Get
    Set(ByVal value As ClaimHistoryS)
      If mClaimHistoryS.Equals(value) Then
        Exit Property
      Else
        mClaimHistoryS = value
      End If
    End Set
  End Property

  ''' <summary>
  ''' Has no lazy load. The value stays Nothing until something assigns it.
  ''' </summary>
  Public Property ServiceDetails() As ClaimServiceDetails
    Get
      Return mClaimServiceDetails
    End Get
    Set(ByVal value As ClaimServiceDetails)
      If Not mClaimServiceDetails.Equals(value) Then
        mClaimServiceDetails = value
      End If
    End Set
  End Property

#End Region

  Public ReadOnly Property IsEdited() As Boolean
    Get
      Return mIsEdited
    End Get
  End Property

  Public ReadOnly Property EditsPassed() As Boolean
    Get
      Return mEditsPassed
    End Get
  End Property

  ''' <summary>
  ''' Results are tested in a fixed order: unchecked, passed, any errors, any warnings. A claim with
  ''' both errors and warnings reports "Errors Exist".
  ''' </summary>
  Public ReadOnly Property EditStatus() As String
    Get
      'don't evaluate edits for self pay bills and $0 charges bills
      If mBillPrimary AndAlso mCharges > 0 Then
        If Not mIsEdited Then
          Return "Not Yet Checked"
        ElseIf mEditsPassed Then
          Return "Passed"
        ElseIf mClaimEdits.Errors.Count > 0 Then
          Return "Errors Exist"
        ElseIf mClaimEdits.Warnings.Count > 0 Then
          Return "Warning"
        Else
          Return "Unknown"
        End If
      Else
        Return "N/A"
      End If
    End Get
  End Property

  Public ReadOnly Property Edits() As ClaimEdits
    Get
      Return mClaimEdits
    End Get
  End Property

  ''' <summary>
  ''' A change here reaches the database only through UpdateChildren, because the main UPDATE in
  ''' Update has no place-of-service column.
  ''' </summary>
  Public Property PlaceOfService() As String
    Get
      Return mPoS
    End Get
    Set(ByVal value As String)
      If Not mPoS.Equals(value) Then
        mPoS = value
        mPOSChanged = True
        PropertyHasChanged()
      End If
    End Set
  End Property

  ''' <summary>
  ''' Does not call PropertyHasChanged, so toggling Send never makes the claim dirty. SetEdited and
  ''' Fetch also set it directly.
  ''' </summary>
  Public Property Send() As Boolean
    Get
      Return mSend
    End Get
    Set(ByVal value As Boolean)
      If Not mSend.Equals(value) Then
        mSend = value
      End If
    End Set
  End Property

  ''' <summary>
  ''' When the practice option is on and no date is cached, reads dtmDateFrom of the lowest-numbered
  ''' detail row for this billing. A NULL date is stored as 1 Jan 1900 so later reads use the cache
  ''' instead of querying again.
  ''' </summary>
  Public ReadOnly Property ServiceFrom() As Date
    Get
      If practice.Options.ShowClaimServiceDate AndAlso mServiceFrom = Date.MinValue Then
        pmsCommand = New SqlCommand()
        pmsCommand.Connection = New SqlClient.SqlConnection(db.PracticeConnectionString)
        pmsCommand.CommandType = CommandType.Text
        Dim sqlStr As String = "SELECT Top 1 dtmDateFrom from tblBill_Details with (NOLOCK) where uniqBillingNumber = @BillingNum  order by uniqBilLDetailsNumber"
        pmsCommand.CommandText = sqlStr
        pmsCommand.Parameters.AddWithValue("@BillingNum", mBilling)
        pmsCommand.Connection.Open()
        Dim returnValue As Object = pmsCommand.ExecuteScalar

        If returnValue IsNot DBNull.Value Then
          mServiceFrom = CDate(returnValue)
        Else : mServiceFrom = "01/01/1900"
        End If

        pmsCommand.Connection.Close()
      End If

      Return mServiceFrom
    End Get
  End Property

  ''' <summary>
  ''' Stores a code in slots 1 to 12. Any other number falls through the Select Case and is ignored
  ''' without error.
  ''' </summary>
  Public Sub SetDiag(ByVal diagnosisNumber As Integer, ByVal dxCode As String)
    Select Case diagnosisNumber
      Case 1
        mDiagnosisCode1 = dxCode
      Case 2
        mDiagnosisCode2 = dxCode
      Case 3
        mDiagnosisCode3 = dxCode
      Case 4
        mDiagnosisCode4 = dxCode
      Case 5
        mDiagnosisCode5 = dxCode
      Case 6
        mDiagnosisCode6 = dxCode
      Case 7
        mDiagnosisCode7 = dxCode
      Case 8
        mDiagnosisCode8 = dxCode
      Case 9
        mDiagnosisCode9 = dxCode
      Case 10
        mDiagnosisCode10 = dxCode
      Case 11
        mDiagnosisCode11 = dxCode
      Case 12
        mDiagnosisCode12 = dxCode
    End Select
  End Sub

  ''' <summary>
  ''' Each DiagnosisCode property returns its stored slot after passing it through FixDiag. The raw
  ''' value set by SetDiag is never returned directly.
  ''' </summary>
  Public ReadOnly Property DiagnosisCode1() As String
    Get
      Return FixDiag(mDiagnosisCode1)
    End Get
  End Property

  Public ReadOnly Property DiagnosisCode2() As String
    Get
      Return FixDiag(mDiagnosisCode2)
    End Get
  End Property

  Public ReadOnly Property DiagnosisCode3() As String
    Get
      Return FixDiag(mDiagnosisCode3)
    End Get
  End Property

  Public ReadOnly Property DiagnosisCode4() As String
    Get
      Return FixDiag(mDiagnosisCode4)
    End Get
  End Property

  Public ReadOnly Property DiagnosisCode5() As String
    Get
      Return FixDiag(mDiagnosisCode5)
    End Get
  End Property

  Public ReadOnly Property DiagnosisCode6() As String
    Get
      Return FixDiag(mDiagnosisCode6)
    End Get
  End Property

  Public ReadOnly Property DiagnosisCode7() As String
    Get
      Return FixDiag(mDiagnosisCode7)
    End Get
  End Property

  Public ReadOnly Property DiagnosisCode8() As String
    Get
      Return FixDiag(mDiagnosisCode8)
    End Get
  End Property

  Public ReadOnly Property DiagnosisCode9() As String
    Get
      Return FixDiag(mDiagnosisCode9)
    End Get
  End Property

  Public ReadOnly Property DiagnosisCode10() As String
    Get
      Return FixDiag(mDiagnosisCode10)
    End Get
  End Property

  Public ReadOnly Property DiagnosisCode11() As String
    Get
      Return FixDiag(mDiagnosisCode11)
    End Get
  End Property

  Public ReadOnly Property DiagnosisCode12() As String
    Get
      Return FixDiag(mDiagnosisCode12)
    End Get
  End Property

  Public ReadOnly Property DiagnosisCodeSet() As String
    Get
      Return mDiagnosisCodeSet
    End Get
  End Property

  ''' <summary>
  ''' Shows the splitter dialog modally with this claim and its list, then clears the cached
  ''' services, because the split may have moved service lines to other claims.
  ''' </summary>
  Public Sub Split(ByVal claimList As Claims)
    Dim split As New ClaimSplitter
    split.Claim = Me
    split.Claims = claimList
    split.PrepareForm()
    split.ShowDialog()
    Services = Nothing
  End Sub

#Region "Business Rules"

  ''' <summary>
  ''' Cache shared by every call. The MaxTx query runs again only when the claim's primary code
  ''' differs from the code used on the previous call.
  ''' </summary>
  Shared insMaxTx As Integer = 0
  Shared insCode As String = ""
  ''' <summary>
  ''' Splits a claim whose service count is above the insurance type's MaxTx limit. For example,
  ''' with 120 services and a limit of 50, services 0-49 stay on the original claim, 50-99 go to one
  ''' new claim and 100-119 go to another. The returned list starts with the original claim,
  ''' followed by each new claim that was found.
  ''' </summary>
  Public Shared Function SplitByMaxTx(ByVal thisClaim As Claim) As List(Of Claim)
    Dim NewBillingList As New List(Of Claim)
    Using cm As New SqlClient.SqlCommand
      cm.Connection = New SqlClient.SqlConnection(db.PracticeConnectionString)
      cm.CommandType = CommandType.Text
      If insCode <> thisClaim.PrimaryCode Then
        Dim sqlStr As String = "SELECT mtc.MaxTx FROM tblInsCo_MaxTx mtc with (NOLOCK) JOIN tblInsurance_Codes ic with (NOLOCK) ON mtc.InsuranceType = ic.InsuranceType WHERE ic.InsuranceCode = @Code"
        cm.CommandText = sqlStr
        cm.Parameters.AddWithValue("@Code", thisClaim.PrimaryCode)
        cm.Connection.Open()
        Dim o As Object
        o = cm.ExecuteScalar
        ' A NULL MaxTx falls back to 50. When the limit is 0, the count check below skips
        ' splitting entirely.
        If Not IsDBNull(o) Then
          insMaxTx = CInt(o)
        Else
          insMaxTx = 50
        End If

        cm.Connection.Close()
        insCode = thisClaim.PrimaryCode
        cm.Parameters.Clear()
      End If

      ' Services are listed in the order the detail query returns them, so the positions used for
      ' chunking follow that order.
      Dim assList As String = String.Format("SELECT [uniqBilLDetailsNumber] from tblBill_Details with (NOLOCK) WHERE uniqBillingNumber = {0}", thisClaim.Billing)
      Dim theServices As ClaimServices = ClaimServices.GetList(assList)

      ' A claim with no services returns an empty list. A claim within its limit returns a list
      ' holding only itself.
      If theServices.Count = 0 Then
        Return NewBillingList
      Else
        NewBillingList.Add(thisClaim)
        If insMaxTx <> 0 AndAlso theServices.Count > insMaxTx Then

          ' x steps through the start index of each extra chunk, and the inner loop collects up to
          ' insMaxTx detail IDs, stopping at the end of the list. For 120 services and a limit of
          ' 50, x takes the values 50 and 100.
          For x = insMaxTx To theServices.Count - 1 Step insMaxTx
            Dim newdetails As String = ""
            For y = x To x + insMaxTx - 1
              If y < theServices.Count Then
                newdetails += "," & theServices(y).UniqueID
              End If
            Next
            ' Creates a new tblBillings row whose master bill number is this claim's billing
            ' number. The next query then takes that new row to be the highest 'M' billing number
            ' for the chart.
            thisClaim.Insert(thisClaim.Parent)

            Dim nbNum As Integer
            Using cm2 As New SqlCommand
              cm2.Connection = New SqlConnection(db.PracticeConnectionString)
              cm2.CommandText = "SELECT MAX(uniqBillingNumber) FROM tblBillings with (NOLOCK) WHERE chrTranRecType = 'M' AND chrChartNum = @Chart"
              cm2.Parameters.AddWithValue("@Chart", thisClaim.Chart)
              cm2.Connection.Open()
              nbNum = CInt(cm2.ExecuteScalar)
              cm2.Connection.Close()

              ' Loads the new row as a Claim so callers get it in the returned list. If the query
              ' finds no row, nothing is added for that chunk.
              Dim newClaims As Claims = Claims.GetClaims(String.Format("SELECT uniqBillingNumber, chrChartNum FROM tblBillings with (NOLOCK) Where uniqBillingNumber = {0}", nbNum))
              If newClaims.Count > 0 Then
                NewBillingList.Add(newClaims(0))
              End If

              ' The ID list is put straight into the IN clause. The leading comma built up in
              ' newdetails is trimmed off first, so ",51,52" becomes "51,52".
              Dim assignSqlStr As String = "UPDATE tblBill_Details SET [uniqBillingNumber] = @NewBillNum WHERE [uniqBilLDetailsNumber] IN ({0})" 'No Hx for now

              cm2.Parameters.Clear()
              cm2.CommandText = String.Format(assignSqlStr, newdetails.TrimStart(CChar(",")))

              cm2.Parameters.AddWithValue("@NewBillNum", nbNum)
              cm2.Connection.Open()
              cm2.ExecuteNonQuery()
              cm2.Connection.Close()

            End Using
          Next
        Else
          Return NewBillingList
        End If
      End If
    End Using

    ' Reloads the original claim's services after the moves, so it now holds only the first chunk.
    thisClaim.Services = ClaimServices.GetList(thisClaim.Billing)
    NewBillingList.Add(thisClaim)
    Return NewBillingList
  End Function

  Protected Overrides Sub AddBusinessRules()
    'No BR yet
  End Sub

#End Region

#Region "Authorization Rules"

  ''' <summary>
  ''' Only SuperUser and Clerical Manager may write the billing flags and insurance codes. The four
  ''' money properties are limited to SuperUser.
  ''' </summary>
  Protected Overrides Sub AddAuthorizationRules()

    Dim readWriteRules As String() = {"SuperUser", "Clerical Manager"}

    AuthorizationRules.AllowWrite("BillPatient", readWriteRules)
    AuthorizationRules.AllowWrite("BillPrimary", readWriteRules)
    AuthorizationRules.AllowWrite("BillSecondary", readWriteRules)
    AuthorizationRules.AllowWrite("BillTertiary", readWriteRules)
    AuthorizationRules.AllowWrite("PrimInsPayment", readWriteRules)
    AuthorizationRules.AllowWrite("SecInsPayment", readWriteRules)
    AuthorizationRules.AllowWrite("TertInsPayment", readWriteRules)
    AuthorizationRules.AllowWrite("PartialPrimPayment", readWriteRules)
    AuthorizationRules.AllowWrite("PartialSecPayment", readWriteRules)
    AuthorizationRules.AllowWrite("PartialTerPayment", readWriteRules)
    AuthorizationRules.AllowWrite("PrimaryCode", readWriteRules)
    AuthorizationRules.AllowWrite("SecondaryCode", readWriteRules)
    AuthorizationRules.AllowWrite("TertiaryCode", readWriteRules)
    AuthorizationRules.AllowWrite("Copay", New String() {"SuperUser"})
    AuthorizationRules.AllowWrite("Total", New String() {"SuperUser"})
    AuthorizationRules.AllowWrite("Charges", New String() {"SuperUser"})
    AuthorizationRules.AllowWrite("Payments", New String() {"SuperUser"})

  End Sub

  ''' <summary>
  ''' The result starts as False and becomes True if the user is in either allowed role.
  ''' </summary>
  Public Shared Function CanAddObject() As Boolean
    Dim result As Boolean
    If CSLA.ApplicationContext.User.IsInRole("SuperUser") Then
      result = True
    End If
    If CSLA.ApplicationContext.User.IsInRole("Clerical Manager") Then
      result = True
    End If
    Return result
  End Function

  ''' <summary>
  ''' Reading is also allowed for Administrator, a role that CanAddObject and CanEditObject do not
  ''' include.
  ''' </summary>
  Public Shared Function CanGetObject() As Boolean
    Dim result As Boolean
    If CSLA.ApplicationContext.User.IsInRole("Administrator") Then
      result = True
    End If
    If CSLA.ApplicationContext.User.IsInRole("SuperUser") Then
      result = True
    End If
    If CSLA.ApplicationContext.User.IsInRole("Clerical Manager") Then
      result = True
    End If
    Return result
  End Function

  Public Shared Function CanEditObject() As Boolean
    Dim result As Boolean
    If CSLA.ApplicationContext.User.IsInRole("SuperUser") Then
      result = True
    End If
    If CSLA.ApplicationContext.User.IsInRole("Clerical Manager") Then
      result = True
    End If
    Return result
  End Function

  ''' <summary>
  ''' Always returns False, so no role may delete a claim.
  ''' </summary>
  Public Shared Function CanDeleteObject() As Boolean
    Return False
  End Function


#End Region

#Region " Factory Methods "

  ''' <summary>
  ''' Throws a SecurityException before construction when the user lacks an add role.
  ''' </summary>
  Friend Shared Function NewClaim() As Claim
    If Not CanAddObject() Then
      Throw New SecurityException( _
    "User not authorized to add a Claim")
    End If

    Dim neo As New Claim

    Return neo
  End Function

  ''' <summary>
  ''' Assigns the fields directly, bypassing the setters. Because of that, no insurance type lookup
  ''' runs, no change flags are set and the object does not become dirty.
  ''' </summary>
  Friend Shared Function NewClaim(ByVal chart As String, ByVal caseNumber As Integer, ByVal claimNumber As Integer, EMCReceiver1 As String, ByVal Insurance As String,
                                  ByVal Provider As String, ByVal apptid As Integer) As Claim
    If Not CanAddObject() Then
      Throw New SecurityException( _
    "User not authorized to add a Claim")
    End If

    Dim neo As New Claim
    neo.mApptID = apptid
    neo.mChart = chart
    neo.mBilling = claimNumber
    neo.mEMCReceiver1 = EMCReceiver1
    neo.mPrimaryCode = Insurance
    neo.mProvider = Provider

    Return neo
  End Function

  ''' <summary>
  ''' Builds the claim from the reader's current row after the view permission check. The caller
  ''' must already have the reader positioned on a row.
  ''' </summary>
  Friend Shared Function GetClaim(ByVal dr As SafeDataReader) As Claim
    If Not CanGetObject() Then
      Throw New SecurityException( _
    "User not authorized to view a Claim")
    End If

    Return New Claim(dr)
  End Function

#End Region

#Region " Constructors "

  ''' <summary>
  ''' Marked as a child so it is saved through its parent collection's Insert or Update calls rather
  ''' than saved on its own.
  ''' </summary>
  Private Sub New()
    ' prevents direct creation
    MarkAsChild()
  End Sub

  Private Sub New(ByVal dr As SafeDataReader)
    MarkAsChild()
    Fetch(dr)
  End Sub

  ''' <summary>
  ''' Clears the cached services so the next read of Services reloads them from the database.
  ''' </summary>
  Public Sub ResetServices()
    mClaimServices = Nothing
  End Sub

#End Region

#Region " Data Access "

  ''' <summary>
  ''' Flag columns are read as bytes and converted with CBool, so any nonzero value means True.
  ''' Column names must match the query that produced the reader.
  ''' </summary>
  Private Sub Fetch(ByVal dr As SafeDataReader)
    mChart = dr.GetString("chrChartNum")
    mBilling = dr.GetInt32("uniqBillingNumber")
    mCreatedDate = dr.GetDateTime("LogDate")
    mBillPatient = CBool(dr.GetByte("BillPatient"))
    mBillPrimary = CBool(dr.GetByte("BillPrimary"))
    mBillSecondary = CBool(dr.GetByte("BillSecondary"))
    mBillTertiary = CBool(dr.GetByte("BillTertiary"))
    mPrimInsPayment = CBool(dr.GetByte("PrimInsPayment"))
    mSecInsPayment = CBool(dr.GetByte("SecInsPayment"))
    mTertInsPayment = CBool(dr.GetByte("TertInsPayment"))
    mPartialPrimPayment = CBool(dr.GetByte("PartialPrimPayment"))
    mPartialSecPayment = CBool(dr.GetByte("PartialSecPayment"))
    mPartialTerPayment = CBool(dr.GetByte("PartialTerPayment"))
    mPrimaryCode = dr.GetString("PrimaryCode")
    mSecondaryCode = dr.GetString("SecondaryCode")
    mTertiaryCode = dr.GetString("TertiaryCode")
    mCopay = dr.GetDecimal("Copay")
    mTotal = dr.GetDecimal("Total")
    mCharges = dr.GetDecimal("Charges")
    mPayments = dr.GetDecimal("Payments")
    mProvider = dr.GetString("chrTransProvider")
    mFacility = dr.GetString("chrTranFacility")
    mForcePrintPrimary = CBool(dr.GetByte("ForcePrintPrimary"))
    mForcePrintSecondar = CBool(dr.GetByte("ForcePrintSecondar"))
    mForcePrintTertiary = CBool(dr.GetByte("ForcePrintTertiary"))
    mEMCReceiver1 = dr.GetString("EMCReceiver1")
    mEMCReceiver2 = dr.GetString("EMCReceiver2")
    mPrimaryType = dr.GetInt32("PrimaryType")
    mSecondaryType = dr.GetInt32("SecondaryType")
    mTertiaryType = dr.GetInt32("TertiaryType")
    mDiagnosisCodeSet = dr.GetString("DiagnosisCodeSet")
    mLastName = dr.GetString("chrLastName")
    mFirstName = dr.GetString("chrFirstName")
    mMiddleInitial = dr.GetString("MiddleInitial")
    ' Applies the same auto-pass rule as SetEdited: a claim billed only to secondary with a second
    ' receiver counts as edited, passed and ready to send as soon as it loads.
    If Not mBillPrimary AndAlso mBillSecondary AndAlso Not String.IsNullOrEmpty(mEMCReceiver2) Then
      mEditsPassed = True
      mSend = True
      mIsEdited = True
    End If

    ' Marks the freshly loaded object as not new and not dirty, so a later Update writes only if a
    ' setter changes something.
    MarkOld()
  End Sub

  ''' <summary>
  ''' Takes the next billing number by incrementing tblNumbers and reading it back in one batch,
  ''' then inserts a master row that points to this claim's billing number.
  ''' </summary>
  Friend Sub Insert(ByVal parent As Object)
    'DataPortal_Insert

    Dim cm As New SqlCommand
    cm.Connection = New SqlConnection(db.PracticeConnectionString)
    cm.CommandType = CommandType.Text
    ' The increment and the read run as one batch, so the number read back is the one just
    ' incremented.
    cm.CommandText = "UPDATE tblNumbers SET uniqBillingNumber = uniqBillingNumber + 1; SELECT TOP 1 uniqBillingNumber FROM tblNumbers"
    cm.Connection.Open()
    Dim myBillNum As Integer = CInt(cm.ExecuteScalar)
    cm.Connection.Close()

    Dim sqlStr As String = "Insert Into tblBillings (uniqBillingNumber , LogDate, " &
    "chrTranRecType, uniqMasterBillNum) Values (@BillingNum, @LogDate, 'M', @MasterBillingNum)"
    cm.CommandText = sqlStr
    cm.Parameters.AddWithValue("@BillingNum", myBillNum)
    cm.Parameters.AddWithValue("@LogDate", Date.Now)
    cm.Parameters.AddWithValue("@MasterBillingNum", mBilling)
    cm.Connection.Open()
    cm.ExecuteNonQuery()
    cm.Connection.Close()
    ' Clears the command's parameters before reusing it for the tracked provider and
    ' place-of-service columns.
    UpdateChildren(cm)
    MarkOld()
  End Sub

  ''' <summary>
  ''' Runs only when IsDirty, which the setters cause through PropertyHasChanged. Changes to Send,
  ''' EligReceiver and CoveredDays alone never reach this write.
  ''' </summary>
  Friend Sub Update(ByVal parent As Object)
    'DataPortal_Update
    If Me.IsDirty Then
      Dim sqlStr As String = "UPDATE tblBillings SET " &
      "BillPatient = @BillPatient, " &
      "BillPrimary = @BillPrimary, " &
      "BillSecondary = @BillSecondary, " &
      "BillTertiary = @BillTertiary, " &
      "ForcePrintPrimary = @ForcePrintPrimary, " &
      "ForcePrintSecondar = @ForcePrintSecondar, " &
      "ForcePrintTertiary = @ForcePrintTertiary, " &
      "PrimaryCode = @PrimaryCode, " &
      "SecondaryCode = @SecondaryCode, " &
      "TertiaryCode = @TertiaryCode, " &
      "PrimaryType = @PrimaryType, " &
      "SecondaryType = @SecondaryType, " &
      "TertiaryType = @TertiaryType, " &
      "chrTransProvider = @chrTransProvider, " & _
      "chrTranFacility = @chrTranFacility " &
      "WHERE uniqBillingNumber = @BillingNum"

      Dim cm As New SqlClient.SqlCommand
      With cm
        .Connection = New SqlClient.SqlConnection(db.PracticeConnectionString)
        .CommandType = CommandType.Text
        .CommandText = sqlStr
        .Parameters.AddWithValue("@BillPatient", Me.mBillPatient)
        .Parameters.AddWithValue("@BillPrimary", Me.mBillPrimary)
        .Parameters.AddWithValue("@BillSecondary", Me.mBillSecondary)
        .Parameters.AddWithValue("@BillTertiary", Me.mBillTertiary)
        .Parameters.AddWithValue("@ForcePrintPrimary", Me.mForcePrintPrimary)
        .Parameters.AddWithValue("@ForcePrintSecondar", Me.mForcePrintSecondar)
        .Parameters.AddWithValue("@ForcePrintTertiary", Me.mForcePrintTertiary)
        .Parameters.AddWithValue("@PrimaryCode", Me.mPrimaryCode)
        .Parameters.AddWithValue("@SecondaryCode", Me.mSecondaryCode)
        .Parameters.AddWithValue("@TertiaryCode", Me.mTertiaryCode)
        .Parameters.AddWithValue("@PrimaryType", Me.mPrimaryType)
        .Parameters.AddWithValue("@SecondaryType", Me.mSecondaryType)
        .Parameters.AddWithValue("@TertiaryType", Me.mTertiaryType)
        .Parameters.AddWithValue("@chrTransProvider", Me.mProvider)
        .Parameters.AddWithValue("@chrTranFacility", Me.mFacility)
        .Parameters.AddWithValue("@BillingNum", Me.mBilling)
        .Connection.Open()
        .ExecuteNonQuery()
        ' Called while the connection is still open, because UpdateChildren runs ExecuteNonQuery
        ' on this same command.
        UpdateChildren(cm)
        .Connection.Close()
        .Dispose()
      End With
      MarkOld()
    End If
  End Sub

  ''' <summary>
  ''' Reuses the caller's command. Its connection must be open whenever a change flag is set, since
  ''' ExecuteNonQuery runs on it directly.
  ''' </summary>
  Private Sub UpdateChildren(ByVal cm As SqlClient.SqlCommand)
    'necessary updates that are mapped to tblBillings table
    Dim updateSql As String = ""
    cm.Parameters.Clear()

    'chk bill
    updateSql = "UPDATE tblBillings SET "
    If mProviderChanged Then
      updateSql &= "chrTransProvider = @Provider, "
      cm.Parameters.AddWithValue("@Provider", mProvider)
    End If
    If mPOSChanged Then
      updateSql &= "chrTranPOS = @POS, "
      cm.Parameters.AddWithValue("@POS", mPoS)
    End If

    If cm.Parameters.Count > 0 Then
      ' Trim drops the trailing space and TrimEnd the trailing comma. For example, "UPDATE
      ' tblBillings SET chrTransProvider = @Provider, " becomes "UPDATE tblBillings SET
      ' chrTransProvider = @Provider".
      updateSql = updateSql.Trim.TrimEnd(CChar(","))
      updateSql += " WHERE uniqBillingNumber = @BillingNumber"
      cm.Parameters.AddWithValue("@BillingNumber", mBilling)
      cm.CommandText = updateSql
      cm.ExecuteNonQuery()

      'reset services list to force retrieval of changed data if requested by UI
      mClaimServices = Nothing
    End If
  End Sub

  Friend Sub DeleteSelf()
    'DataPortal_DeleteSelf
  End Sub

  ''' <summary>
  ''' A claim billed to primary passes only when mClaimEdits holds no entries, and Send follows that
  ''' result. Claims that are neither primary-billed nor secondary-only with a receiver keep their
  ''' flags unchanged.
  ''' </summary>
  Public Sub SetEdited()
    If mBillPrimary Then
      mEditsPassed = mClaimEdits.Count <= 0
      mSend = mEditsPassed
      mIsEdited = True
    ElseIf Not mBillPrimary AndAlso mBillSecondary AndAlso Not String.IsNullOrEmpty(mEMCReceiver2) Then
      mEditsPassed = True
      mSend = True
      mIsEdited = True
    End If

    ' Reading Services here may load them from the database. Every service is marked edited, and
    ' any service still "Not Yet Checked" moves to "Unknown".
    For Each item As ClaimService In Services
      item.IsEdited = True
      If item.EditStatus = "Not Yet Checked" Then
        item.EditStatus = "Unknown"
      End If
    Next
  End Sub

#End Region


End Class
