' Finds the fee schedule billing-code row that applies to a transaction code. Callers set the
' search parameters directly or through PopululateFromAnsiRunner, which can also look up locality
' and carrier from the location. HasFeeSchedule must run next: it resolves a fee schedule type
' name from the insurance code and start date and keeps it in mFeeScheduleType.
' SearchForTransactionCode needs that stored type. It loads every detail row for the type and
' code, then picks the most specific match by place of service, locality and carrier.
' FeeScheduleSearchResults carries the chosen row, or error text.
Imports System.Data.SqlClient
Imports System.Text
Imports Csla.Data
Imports Csla.Core
Imports Csla.Validation


Public Class FeeScheduleSearch

    Private mBillingID As String = ""
    Private mTransactionCode As String = ""
    ''' <summary>
    ''' The PayerToUse setter keeps this in step with mInsuranceCodeType, which names the runner
    ''' parameter that holds the insurance code.
    ''' </summary>
    Private mPayerToUse As String = ""
    Private mInsuranceCodeType As String = ""
    Private mInsuranceCode As String = ""
    Private mStartDate As String = ""
    Private mEndDate As String = ""
    Private mBilling_PlaceOfService As String = ""
    Private mLocality As String = ""
    Private mLocationCode As String = ""
    Private mCarrier As String = ""

    ''' <summary>
    ''' Nothing until HasFeeSchedule runs. After that it holds the type name that was found, or ""
    ''' when none was. SearchForTransactionCode reads it as its fee type filter.
    ''' </summary>
    Private mFeeScheduleType As Object

#Region " Search Parameters "

    Public Property BillingID() As String
        Get
            Return mBillingID
        End Get
        Set(ByVal Value As String)
            mBillingID = Value
        End Set
    End Property

    Public Property TransactionCode() As String
        Get
            Return mTransactionCode
        End Get
        Set(ByVal Value As String)
            mTransactionCode = Value
        End Set
    End Property

    Public Property PayerToUse() As String
        Get
            Return mPayerToUse
        End Get
        Set(ByVal Value As String)
            mPayerToUse = Value
            ' "86" maps to "ID#", "13" to "PlanID#" and "11" to "GroupID#". Any other value, empty
            ' string or Nothing falls back to "ID#". For example, "13" makes
            ' PopululateFromAnsiRunner read the parameter "COBPlanID#".
            If Not String.IsNullOrEmpty(Value) Then
                If mPayerToUse = "86" Then
                    mInsuranceCodeType = "ID#"
                ElseIf mPayerToUse = "13" Then
                    mInsuranceCodeType = "PlanID#"
                ElseIf mPayerToUse = "11" Then
                    mInsuranceCodeType = "GroupID#"
                Else
                    mInsuranceCodeType = "ID#"
                End If
            Else
                mInsuranceCodeType = "ID#"
            End If
        End Set
    End Property

    Public ReadOnly Property InsuranceCodeType() As String
        Get
            Return mInsuranceCodeType
        End Get
    End Property

    Public Property InsuranceCode() As String
        Get
            Return mInsuranceCode
        End Get
        Set(ByVal Value As String)
            mInsuranceCode = Value
        End Set
    End Property

    Public Property StartDate() As String
        Get
            Return mStartDate
        End Get
        Set(ByVal Value As String)
            mStartDate = Value
        End Set
    End Property

    Public Property EndDate() As String
        Get
            Return mEndDate
        End Get
        Set(ByVal Value As String)
            mEndDate = Value
        End Set
    End Property

    Public Property PlaceOfService() As String
        Get
            Return mBilling_PlaceOfService
        End Get
        Set(ByVal Value As String)
            mBilling_PlaceOfService = Value
        End Set
    End Property

    Public Property Locality() As String
        Get
            Return mLocality
        End Get
        Set(ByVal Value As String)
            mLocality = Value
        End Set
    End Property

    Public Property Carrier() As String
        Get
            Return mCarrier
        End Get
        Set(ByVal Value As String)
            mCarrier = Value
        End Set
    End Property

#End Region

#Region " Search Methods "

    ''' <summary>
    ''' Reflects the last HasFeeSchedule call: Nothing before any call, "" when no type was found.
    ''' </summary>
    Public ReadOnly Property FeeType() As String
        Get
            Return CType(mFeeScheduleType, String)
        End Get
    End Property

    ''' <summary>
    ''' PayerToUse is assigned through the property, not the field, so mInsuranceCodeType is already
    ''' set when the next line builds the "COB" parameter name. Swapping those two lines would read
    ''' the wrong parameter. Locality and carrier are only looked up when AppointmentsCode is
    ''' non-empty; otherwise they keep their earlier values.
    ''' </summary>
    Public Sub PopululateFromAnsiRunner(ByVal runner As IAnsiRunner)
        mBillingID = GetSafeIGParameterValue(runner, "BillingID")
        mTransactionCode = GetSafeIGParameterValue(runner, "CODE")
        PayerToUse = GetSafeIGParameterValue(runner, "cptPayersToUse")
        mInsuranceCode = GetSafeIGParameterValue(runner, String.Format("COB{0}", mInsuranceCodeType))
        mStartDate = GetSafeIGParameterValue(runner, "COB")
        mEndDate = GetSafeIGParameterValue(runner, "ReverseCOB")
        mBilling_PlaceOfService = GetSafeIGParameterValue(runner, "PlaceOfService")
        mLocationCode = GetSafeIGParameterValue(runner, "AppointmentsCode")
        If Not String.IsNullOrEmpty(mLocationCode) Then SetLocationAndCarrierCodes()
    End Sub

    ''' <summary>
    ''' Any exception from GetParmValue or the string conversion gives "". A parameter whose value
    ''' is Nothing converts to Nothing, so callers test results with String.IsNullOrEmpty, which
    ''' covers both cases.
    ''' </summary>
    Private Function GetSafeIGParameterValue(ByVal runner As IAnsiRunner, ByVal valueName As String) As String
        Dim parmValue As Object
        Dim returnValue As String = ""

        parmValue = Nothing
        Try
            parmValue = runner.GetParmValue(valueName)
            returnValue = CType(parmValue, String)
        Catch ex As Exception
            returnValue = ""
        End Try

        Return returnValue

    End Function

    ''' <summary>
    ''' Uses only the first matching location row. When there is no row, mLocality and mCarrier are
    ''' left unchanged. Csla's SafeDataReader returns "" for null columns, so a location without
    ''' codes blanks them.
    ''' </summary>
    Private Sub SetLocationAndCarrierCodes()
        Using cmd As New SqlCommand(), cn As New SqlConnection(Declares.db.PracticeConnectionString)
            cmd.Connection = cn
            cmd.CommandText = "SELECT Location_LocalityCode, Location_CarrierCode FROM dbo.Locations WHERE Location_ID = @LocationCode"
            cmd.CommandType = CommandType.Text
            cmd.Connection.Open()
            cmd.Parameters.AddWithValue("@LocationCode", mLocationCode)
            Using dr As New SafeDataReader(cmd.ExecuteReader)
                If dr.Read() Then
                    mLocality = dr.GetString("Location_LocalityCode")
                    mCarrier = dr.GetString("Location_CarrierCode")
                End If
            End Using
            cmd.Connection.Close()
        End Using

    End Sub

    Public Function HasFeeSchedule() As Boolean
        Dim returnValue As Boolean = False

        ' Resets the type on every call, so a type from an earlier search never carries into
        ' SearchForTransactionCode.
        mFeeScheduleType = ""
        ' Both insurance code and start date are required before querying. Returns True only when
        ' a non-empty type name was found.
        If Not String.IsNullOrEmpty(mInsuranceCode) And Not String.IsNullOrEmpty(mStartDate) Then
            mFeeScheduleType = GetFeeScheduleType()
            returnValue = Not String.IsNullOrEmpty(CType(mFeeScheduleType, String))
        End If

        Return returnValue

    End Function

    ''' <summary>
    ''' Works in two steps. The insurance cross-reference gives a fee type id, then the
    ''' FeeScheduleType rows with that id and TypeOfFee 0 are scanned. The first row whose
    ''' start-to-end range contains the start date wins, with both ends inclusive. A start date that
    ''' cannot be parsed throws before any query runs.
    ''' </summary>
    Private Function GetFeeScheduleType() As String
        Dim feeTypeID As String
        Dim returnValue As String = ""
        Dim compareDate As DateTime
        Dim feeTypeDateStart, feeTypeDateEnd As DateTime
        Dim feeTypeName As String

        compareDate = DateTime.Parse(mStartDate)
        feeTypeID = ""
        Using cmd As New SqlCommand(), cn As New SqlConnection(Declares.db.PracticeConnectionString)
            cmd.Connection = cn

            cmd.CommandText = "SELECT InsuranceCrossReference_FeeTypeID FROM dbo.InsuranceCrossReference WHERE InsuranceCrossReference_InsuranceIDCode = @ID"
            cmd.Parameters.AddWithValue("@ID", mInsuranceCode)
            cmd.Connection.Open()
            Dim result As Object = cmd.ExecuteScalar
            ' ExecuteScalar gives Nothing when no row matches and DBNull when the column is null.
            ' Either case ends the search with "".
            If result Is Nothing OrElse result Is DBNull.Value Then
                feeTypeID = ""
            Else
                feeTypeID = CType(result, String)
            End If
            cmd.Connection.Close()
            If String.IsNullOrEmpty(feeTypeID) Then
                returnValue = ""
                Return returnValue
            End If

            cmd.CommandText = "SELECT FeeScheduleType_Type, FeeScheduleType_StartDate, FeeScheduleType_EndDate " & _
            "FROM dbo.FeeScheduleType WHERE FeeScheduleType_ID = @ID AND FeeScheduleType_TypeOfFee = @TypeOfFee"
            cmd.CommandType = CommandType.Text
            ' Parameters are cleared so that @ID is bound to the fee type id instead of the
            ' insurance code from the first query.
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@ID", feeTypeID)
            cmd.Parameters.AddWithValue("@TypeOfFee", 0)
            cmd.Connection.Open()
            feeTypeName = Nothing
            feeTypeDateStart = Nothing
            feeTypeDateEnd = Nothing
            Using dr As New SafeDataReader(cmd.ExecuteReader)
                Do While dr.Read
                    feeTypeName = dr.GetString("FeeScheduleType_Type")
                    feeTypeDateStart = dr.GetDateTime("FeeScheduleType_StartDate")
                    feeTypeDateEnd = dr.GetDateTime("FeeScheduleType_EndDate")
                    If compareDate >= feeTypeDateStart And compareDate <= feeTypeDateEnd Then
                        returnValue = feeTypeName
                        Exit Do
                    End If
                Loop
            End Using
            cmd.Connection.Close()
        End Using
        Return returnValue
    End Function

    ''' <summary>
    ''' Returns every detail row for the stored type and transaction code, in whatever order the
    ''' database supplies. The match methods take the first qualifying row in that order.
    ''' TransactionCode and CPTCode are both filled from the billing code column.
    ''' </summary>
    Private Function GetMatchingFeeScheduleCodes() As ArrayList
        Dim returnValue As New ArrayList
        Dim result As FeeScheduleSearchResults

        Using cmd As New SqlCommand()
            cmd.Connection = New SqlConnection(Declares.db.PracticeConnectionString)
            cmd.CommandText = "SELECT FeeScheduleType_Type, FeeScheduleDetail_BillingCode, FeeScheduleDetail_POSCode, FeeScheduleDetail_LocalityCode, " & _
            "FeeScheduleDetail_CarrierCode, FeeScheduleDetail_ModCode1, FeeScheduleDetail_ModCode2, FeeScheduleDetail_ModCode3, FeeScheduleDetail_ModCode4 " & _
            "FROM dbo.FeeScheduleType INNER JOIN dbo.FeeScheduleDetail ON FeeScheduleType.FeeScheduleType_ID = FeeScheduleDetail.FeeScheduleDetail_FeeScheduleTypeID " & _
            "WHERE FeeScheduleType_Type = @FeeType AND FeeScheduleDetail_TransactionCode = @Code"
            cmd.CommandType = CommandType.Text
            cmd.Connection.Open()
            cmd.Parameters.AddWithValue("@FeeType", mFeeScheduleType)
            cmd.Parameters.AddWithValue("@Code", mTransactionCode)
            Using dr As New SafeDataReader(cmd.ExecuteReader)
                Do While dr.Read
                    result = New FeeScheduleSearchResults
                    result.TransactionCode = dr.GetString("FeeScheduleDetail_BillingCode")
                    result.CPTCode = dr.GetString("FeeScheduleDetail_BillingCode")
                    result.Mod1 = dr.GetString("FeeScheduleDetail_ModCode1")
                    result.Mod2 = dr.GetString("FeeScheduleDetail_ModCode2")
                    result.Mod3 = dr.GetString("FeeScheduleDetail_ModCode3")
                    result.Mod4 = dr.GetString("FeeScheduleDetail_ModCode4")
                    result.Locality = dr.GetString("FeeScheduleDetail_LocalityCode")
                    result.Carrier = dr.GetString("FeeScheduleDetail_CarrierCode")
                    result.POS = dr.GetString("FeeScheduleDetail_POSCode")
                    returnValue.Add(result)
                Loop
            End Using
            cmd.Connection.Close()
        End Using
        Return returnValue
    End Function

    ''' <summary>
    ''' Six passes run from most to least specific, and the first hit returns. The order is: POS,
    ''' locality and carrier all equal; locality and carrier with blank POS; POS and locality with
    ''' blank carrier; locality only; POS and carrier with blank locality; carrier only. A row
    ''' holding a different non-blank value never matches. For example, with POS A, locality B and
    ''' carrier C, the rows (blank,B,C) and (A,B,blank) give the first one, via pass two. Returns
    ''' Nothing when no pass hits.
    ''' </summary>
    Private Function MatchLocalityAndCarrier(ByVal codeList As ArrayList) As FeeScheduleSearchResults
        Dim returnValue As FeeScheduleSearchResults = Nothing

        For Each result As FeeScheduleSearchResults In codeList
            If result.POS = mBilling_PlaceOfService And result.Locality = mLocality And result.Carrier = mCarrier Then
                returnValue = result
                Return returnValue
            End If
        Next

        If returnValue Is Nothing Then
            For Each result As FeeScheduleSearchResults In codeList
                If result.Locality = mLocality And result.Carrier = mCarrier And result.POS = "" Then
                    returnValue = result
                    Return returnValue
                End If
            Next
        End If

        If returnValue Is Nothing Then
            For Each result As FeeScheduleSearchResults In codeList
                If result.POS = mBilling_PlaceOfService And result.Locality = mLocality And result.Carrier = "" Then
                    returnValue = result
                    Return returnValue
                End If
            Next
        End If

        If returnValue Is Nothing Then
            For Each result As FeeScheduleSearchResults In codeList
                If result.POS = "" And result.Locality = mLocality And result.Carrier = "" Then
                    returnValue = result
                    Return returnValue
                End If
            Next
        End If

        If returnValue Is Nothing Then
            For Each result As FeeScheduleSearchResults In codeList
                If result.POS = mBilling_PlaceOfService And result.Locality = "" And result.Carrier = mCarrier Then
                    returnValue = result
                    Return returnValue
                End If
            Next
        End If

        If returnValue Is Nothing Then
            For Each result As FeeScheduleSearchResults In codeList
                If result.POS = "" And result.Locality = "" And result.Carrier = mCarrier Then
                    returnValue = result
                    Return returnValue
                End If
            Next
        End If

        Return returnValue
    End Function

    ''' <summary>
    ''' Fallback for rows without locality and carrier. A row with the same POS is preferred, then a
    ''' fully blank row, else Nothing.
    ''' </summary>
    Private Function MatchCode(ByVal codeList As ArrayList) As FeeScheduleSearchResults
        Dim returnValue As FeeScheduleSearchResults = Nothing

        For Each result As FeeScheduleSearchResults In codeList
            If result.POS = mBilling_PlaceOfService And result.Locality = "" And result.Carrier = "" Then
                returnValue = result
                Return returnValue
            End If
        Next

        If returnValue Is Nothing Then
            For Each result As FeeScheduleSearchResults In codeList
                If result.POS = "" And result.Locality = "" And result.Carrier = "" Then
                    returnValue = result
                    Return returnValue
                End If
            Next
        End If

        Return returnValue
    End Function

    Public Function SearchForTransactionCode() As FeeScheduleSearchResults
        Dim searchResult As FeeScheduleSearchResults
        Dim codeList As ArrayList

        searchResult = New FeeScheduleSearchResults

        ' Needs a transaction code and a type set by HasFeeSchedule. ErrorText echoes both values;
        ' a type still Nothing prints as empty.
        If String.IsNullOrEmpty(mTransactionCode) Or String.IsNullOrEmpty(CType(mFeeScheduleType, String)) Then
            searchResult.ErrorText = String.Format("Transaction code is {0} and fee type is {1}.", mTransactionCode, mFeeScheduleType)
            Return searchResult
        End If

        codeList = GetMatchingFeeScheduleCodes()

        ' With no rows, the result is empty and ErrorText stays blank. This is how it differs from
        ' the precondition failure above.
        If codeList.Count = 0 Then
            Return searchResult
        End If

        ' Locality and carrier matching is tried only when at least one of them is known.
        ' Otherwise searchResult stays the new empty object, and its empty CPTCode sends it to
        ' MatchCode below.
        If Not String.IsNullOrEmpty(mLocality) Or Not String.IsNullOrEmpty(mCarrier) Then
            searchResult = MatchLocalityAndCarrier(codeList)
        End If

        If searchResult Is Nothing Then
            searchResult = MatchCode(codeList)
        ElseIf Not searchResult Is Nothing And String.IsNullOrEmpty(searchResult.CPTCode) Then
            searchResult = MatchCode(codeList)
        End If

        ' The method never returns Nothing. Callers detect "no match" by an empty CPTCode.
        If searchResult Is Nothing Then
            searchResult = New FeeScheduleSearchResults
        End If

        Return searchResult

    End Function

#End Region

End Class

''' <summary>
''' Plain holder for one search outcome. Every field defaults to "", so unmatched results carry
''' blank codes.
''' </summary>
Public Class FeeScheduleSearchResults

    Public CPTCode As String = ""
    Public TransactionCode As String = ""
    Public Mod1 As String = ""
    Public Mod2 As String = ""
    Public Mod3 As String = ""
    Public Mod4 As String = ""
    Public Locality As String = ""
    Public Carrier As String = ""
    Public POS As String = ""
    Public ErrorText As String = ""

End Class
