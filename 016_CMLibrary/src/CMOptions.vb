' Holds the central-management option settings as one CSLA editable business object that is loaded
' from and saved to the CMOptions table. A caller gets it through GetCMOptions, which the
' DataPortal routes to DataPortal_Fetch. That method reads the first row, rebuilds the pattern and
' archive-option collections from their stored strings, and adds a 'Never' entry for any known
' report type that is missing; when the table is empty it writes a row of defaults through
' DataPortal_Insert instead. Property setters mark the object dirty only when a value really
' changes, and DataPortal_Update writes every column back in one statement, but only while IsDirty
' is true. Per-report archive settings are looked up by a case-insensitive name match over the
' ArchiveOptions collection.
Imports Advantage.Data.Provider
Imports Csla.Data
Imports System.Text
Imports Csla
Imports ActiveDatabaseSoftware.ActiveQueryBuilder

''' <summary>
''' Serializable so CSLA's DataPortal can move the object between client and server. The type
''' argument to BusinessBase is the class itself, so base-class helpers such as Save return a
''' CMOptions.
''' </summary>
<Serializable()> Public Class CMOptions
    Inherits BusinessBase(Of CMOptions)

#Region " Business Methods "

    ''' <summary>
    ''' The field initializers below are the values DataPortal_Insert writes when no row exists yet.
    ''' They are also the values that remain when a column read inside the fetch's Try block fails.
    ''' </summary>
    Private mWriteLogFile As Boolean = False
    Private mUseFeeSchedule As Boolean = False
    ''' <summary>
    ''' Child collections. DataPortal_Fetch fills them by parsing the stored strings, and the two
    ''' string fields that follow cache the last serialized form so the setters can tell when the
    ''' value has really changed.
    ''' </summary>
    Private mDownloadPatterns As New FolderPatterns()
    Private mArchiveFiles As New FolderPatterns()
    ''' <summary>
    ''' mArchiveString holds the ToStringForFilePatternOnly form of mArchiveFiles, and
    ''' mPatternString holds the ToString form of mDownloadPatterns. The two formats differ, so each
    ''' cache must be compared using the serializer that produced it.
    ''' </summary>
    Private mArchiveString As String = ""
    Private mPatternString As String = ""
    Private mDefaultExportFolder As String = ""
    Private mUseCommonReportFolder As Boolean = False
    Private mShowClaimServiceDate As Boolean = False
    Private mAutoLogin As Boolean = False
    Private mAutoLoginUser As String = ""
    Private mAutoLoginPassword As String = ""
    Private mUseMREP As Boolean = False
    Private mUseInsurancePostingCodes As Boolean = False
    Private mPostSecondaryAdjustments As Boolean = True
    Private mSuppressUnlistedDxWarnings As Boolean = False
    Private mStateList As String = ""
    Private mContractors As String = ""
    Private mCoverageTopics As String = ""
    Private mCCIType As String = ""
    Private mGlobalsByCase As Boolean = False
    Private mAutoArchive As Boolean = True
    ''' <summary>
    ''' These have no initializer, so both are Nothing until a fetch reads the AutoArchiveAfter and
    ''' AutoArchiveType columns. No public property exposes them; insert and update write back
    ''' whatever was read.
    ''' </summary>
    Private mAutoArchiveAfter As String
    Private mAutoArchiveType As String
    ''' <summary>
    ''' DateTime.MinValue stands until the LastAutoArchive column is read. LastArchiveCheck below
    ''' uses the same default.
    ''' </summary>
    Private mLastAutoArchive As DateTime = DateTime.MinValue
    ''' <summary>
    ''' These are month counts. The fetch reads them from the AgeToArchiveReports,
    ''' NewReportArchivePeriod, AgeToArchiveClaims and NewClaimArchivePeriod columns, and a newly
    ''' inserted row starts them at 12, 12, 24 and 24.
    ''' </summary>
    Private mAgeToArchiveReports As Integer = 12
    Private mNewReportArchiveMonths As Integer = 12
    Private mAgeToArchiveClaims As Integer = 24
    Private mNewClaimArchiveMonths As Integer = 24
    Private mReportArchiveFolder As String = ""
    Private mClaimArchiveFolder As String = ""
    Private mClaimPrefix As String = ""
    Private mAllowRemitEdits As Boolean = True
    Private mChangeNegativePayments As Boolean = True
    Private mNegativePaymentCode As String = ""
    ''' <summary>
    ''' Defaults to the ReasonCode value from CodeTypeList and is stored as a plain string.
    ''' </summary>
    Private mNegativeCodeType As String = CodeTypeList.ReasonCode
    Private mLastArchiveCheck As DateTime = DateTime.MinValue
    Private mRemitMatchLastName As Boolean = True
    Private mRemitMatchFullNameID As Boolean = False
    Private mRemitSetPriDeniedStatus As Boolean = False
    Private mRemitPriDeniedStatusCode As String = ""
    Private mRemitSetSecDeniedStatus As Boolean = False
    Private mRemitSecDeniedStatusCode As String = ""
    Private mPostICNToComment As Boolean = True
    Private mNeverWriteOffPR As Boolean = True
    ''' <summary>
    ''' Stays at -1 until DataPortal_Fetch fills both counters from db.PeekNextGroup and
    ''' db.PeekNextInterchange. Neither insert nor update writes these values back.
    ''' </summary>
    Private mNextGroup As Integer = -1
    Private mNextInterchange As Integer = -1
    Private mPMSName As String = ""
    Private mPMSVersion As String = ""
    ''' <summary>
    ''' The ERA default posting codes start as String.Empty. They are read inside the fetch's Try
    ''' block, so they stay empty if that block fails before reaching them.
    ''' </summary>
    Private mERADefaultPostingCodeAdjustment As String = String.Empty
    Private mERADefaultPostingCodeWithhold As String = String.Empty
    Private mERADefaultPostingCodeDeductible As String = String.Empty
    Private mERADefaultPostingCodeTakeBack As String = String.Empty
    ''' <summary>
    ''' Per-report-type archive settings. They are parsed from the ArchiveOptions column, serialized
    ''' back with ToString on save, and searched by the lookup methods below.
    ''' </summary>
    Private mMyArchiveOptions As New ArchiveOptions

#Region " Business Methods "
    ''' <summary>
    ''' Returns the first option whose ReportType contains sTypeName, ignoring case, or Nothing when
    ''' none does. Because this is a substring test, collection order decides the result. For
    ''' example, 'release' matches whichever of 'APF Releases', 'Disability Release' or 'PI Release'
    ''' comes first. An empty argument matches the very first option, since every string contains
    ''' the empty string.
    ''' </summary>
    Public Function GetArchiveOptionsByName(ByVal sTypeName As String) As ArchiveOption
        For Each oDaddy As ArchiveOption In mMyArchiveOptions
            ' Both sides are lowered, so 'accident' and 'ACCIDENT' both find an 'Accident' entry.
            ' ReportType must not be Nothing for the call to succeed.
            If oDaddy.ReportType.ToLower.Contains(sTypeName.ToLower) Then
                Return oDaddy
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Reports whether the named report type has an after-opening archive frequency set. Any
    ''' non-empty frequency returns True, even 'Never'; an empty one returns False. When no option
    ''' matches, the If is skipped and the function ends without a Return, which in Visual Basic
    ''' yields the Boolean default, False.
    ''' </summary>
    Public Function IsArchiveReportReady(ByVal sTypeName As String) As Boolean
        Dim oOpion As ArchiveOption = GetArchiveOptionsByName(sTypeName)
        If oOpion IsNot Nothing Then
            If Not oOpion.FrequencyToArchiveReportAfterOpening.ToLower = "" Then
                Return True
            Else
                Return False
            End If
        End If
    End Function
#End Region

#End Region

    ''' <summary>
    ''' Combines the download-pattern child's own dirty flag with CSLA's base flag, so editing an
    ''' entry inside DownLoadPatterns is enough for DataPortal_Update to run. Only that child is
    ''' checked. mArchiveFiles and mMyArchiveOptions do not feed this test, so changes made inside
    ''' them are saved only when some other property has also marked the object dirty.
    ''' </summary>
    Public Overrides ReadOnly Property IsDirty() As Boolean
        Get
            If mDownloadPatterns.IsDirty Then
                Return True
            End If
            Return MyBase.IsDirty

        End Get
    End Property

    ''' <summary>
    ''' CSLA uses this value as the object's identity. It comes from practice.Id, not from the
    ''' Criteria passed to the fetch.
    ''' </summary>
    Protected Overrides Function GetIdValue() As Object
        Return practice.Id
    End Function

    Public ReadOnly Property Id() As Guid
        Get
            Return practice.Id
        End Get
    End Property

    ''' <summary>
    ''' Every setter below follows one pattern: assign only when the value differs, then call
    ''' PropertyHasChanged, which in CSLA marks the object dirty and raises PropertyChanged.
    ''' Assigning the current value therefore leaves IsDirty unchanged, and DataPortal_Update will
    ''' skip the save.
    ''' </summary>
    Public Property WriteLogFile() As Boolean
        Get
            Return mWriteLogFile
        End Get
        Set(ByVal value As Boolean)
            If mWriteLogFile <> value Then
                mWriteLogFile = value
                PropertyHasChanged()
            End If
        End Set
    End Property

    Public Property UseFeeSchedule() As Boolean
        Get
            Return mUseFeeSchedule
        End Get
        Set(ByVal value As Boolean)
            If mUseFeeSchedule <> value Then
                mUseFeeSchedule = value
                PropertyHasChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Change detection compares serialized text rather than object references. Assigning a
    ''' different FolderPatterns object whose ToString equals the cached mPatternString counts as no
    ''' change, and the old object is kept.
    ''' </summary>
    Public Property DownLoadPatterns() As FolderPatterns
        Get
            Return mDownloadPatterns
        End Get
        Set(ByVal value As FolderPatterns)
            If mPatternString <> value.ToString() Then
                mDownloadPatterns = value
                PropertyHasChanged()
                ' The cache is refreshed after the swap, so the next assignment is compared
                ' against the patterns just stored rather than the ones loaded at fetch time.
                mPatternString = mDownloadPatterns.ToString()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Uses the same text-comparison scheme as DownLoadPatterns, but through the file-pattern-only
    ''' serializer. That is also the form written to the ArchiveFiles column.
    ''' </summary>
    Public Property ArchiveFiles() As FolderPatterns
        Get
            Return mArchiveFiles
        End Get
        Set(ByVal value As FolderPatterns)
            If mArchiveString <> value.ToStringForFilePatternOnly() Then
                mArchiveFiles = value
                PropertyHasChanged()
                mArchiveString = mArchiveFiles.ToStringForFilePatternOnly()
            End If
        End Set
    End Property

    Public Property DefaultExportFolder() As String
        Get
            Return mDefaultExportFolder
        End Get
        Set(ByVal value As String)
            If mDefaultExportFolder <> value Then
                mDefaultExportFolder = value
                PropertyHasChanged()
            End If
        End Set
    End Property

    Public Property UseCommonReportFolder() As Boolean
        Get
            Return mUseCommonReportFolder
        End Get
        Set(ByVal value As Boolean)
            If mUseCommonReportFolder <> value Then
                mUseCommonReportFolder = value
                PropertyHasChanged()
            End If
        End Set
    End Property

    Public Property UseMREP() As Boolean
        Get
            Return mUseMREP
        End Get
        Set(ByVal value As Boolean)
            If mUseMREP <> value Then
                mUseMREP = value
                PropertyHasChanged()
            End If
        End Set
    End Property

    Public Property UseInsurancePostingCodes() As Boolean
        Get
            Return mUseInsurancePostingCodes
        End Get
        Set(ByVal value As Boolean)
            If mUseInsurancePostingCodes <> value Then
                mUseInsurancePostingCodes = value
                PropertyHasChanged()
            End If
        End Set
    End Property

    Public Property PostSecondaryAdjustments() As Boolean
        Get
            Return mPostSecondaryAdjustments
        End Get
        Set(ByVal value As Boolean)
            If mPostSecondaryAdjustments <> value Then
                mPostSecondaryAdjustments = value
                PropertyHasChanged()
            End If
        End Set
    End Property

    Public Property SuppressUnlistedDxWarnings() As Boolean
        Get
            Return mSuppressUnlistedDxWarnings
        End Get
        Set(ByVal value As Boolean)
            If mSuppressUnlistedDxWarnings <> value Then
                mSuppressUnlistedDxWarnings = value
                PropertyHasChanged()
            End If
        End Set
    End Property

    Public Property Contractors() As String
        Get
            Return mContractors
        End Get
        Set(ByVal value As String)
            If mContractors <> value Then
                mContractors = value
                PropertyHasChanged()
            End If
        End Set
    End Property

    Public Property CoverageTopics() As String
        Get
            Return mCoverageTopics
        End Get
        Set(ByVal value As String)
            If mCoverageTopics <> value Then
                mCoverageTopics = value
                PropertyHasChanged()
            End If
        End Set
    End Property

    Public Property StateList() As String
        Get
            Return mStateList
        End Get
        Set(ByVal value As String)
            If mStateList <> value Then
                mStateList = value
                PropertyHasChanged()
            End If
        End Set
    End Property

    Public Property CCIType() As String
        Get
            Return mCCIType
        End Get
        Set(ByVal value As String)
            If mCCIType <> value Then
                mCCIType = value
                PropertyHasChanged()
            End If
        End Set
    End Property

    Public Property GlobalsByCase() As Boolean
        Get
            Return mGlobalsByCase
        End Get
        Set(ByVal value As Boolean)
            If mGlobalsByCase <> value Then
                mGlobalsByCase = value
                PropertyHasChanged()
            End If
        End Set
    End Property

    Public Property ShowClaimServiceDate() As Boolean
        Get
            Return mShowClaimServiceDate
        End Get
        Set(ByVal value As Boolean)
            If mShowClaimServiceDate <> value Then
                mShowClaimServiceDate = value
                PropertyHasChanged()
            End If
        End Set
    End Property

    Public Property AutoLogin() As Boolean
        Get
            Return mAutoLogin
        End Get
        Set(ByVal value As Boolean)
            If mAutoLogin <> value Then
                mAutoLogin = value
                PropertyHasChanged()
            End If
        End Set
    End Property

    Public Property AutoLoginUser() As String
        Get
            Return mAutoLoginUser
        End Get
        Set(ByVal value As String)
            If mAutoLoginUser <> value Then
                mAutoLoginUser = value
                PropertyHasChanged()
            End If
        End Set
    End Property

    Public Property AutoLoginPassword() As String
        Get
            Return mAutoLoginPassword
        End Get
        Set(ByVal value As String)
            If mAutoLoginPassword <> value Then
                mAutoLoginPassword = value
                PropertyHasChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' The NextGroup and NextInterchange setters assign without calling PropertyHasChanged.
    ''' Changing them neither marks the object dirty nor reaches the database, and the next fetch
    ''' replaces them with fresh values from db.
    ''' </summary>
    Public Property NextGroup() As Integer
        Get
            Return mNextGroup
        End Get
        Set(ByVal value As Integer)
            mNextGroup = value
        End Set
    End Property

    Public Property NextInterchange() As Integer
        Get
            Return mNextInterchange
        End Get
        Set(ByVal value As Integer)
            mNextInterchange = value
        End Set
    End Property

    ''' <summary>
    ''' Saved to the AutoArchive column. The per-report frequency is read separately through
    ''' AutoArchiveAfterAsEnum.
    ''' </summary>
    Public Property AutoArchive() As Boolean
        Get
            Return mAutoArchive
        End Get
        Set(ByVal value As Boolean)
            If mAutoArchive <> value Then
                mAutoArchive = value
                PropertyHasChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Converts the after-opening frequency text of the option found by GetArchiveOptionsByName
    ''' into the AutoArchiveAfter enum. The text is upper-cased first, so 'Two Hours' becomes 'TWO
    ''' HOURS' and returns twoHours. The caller must pass a name that matches some option, because
    ''' the lookup result is used immediately. Text that matches no Case, including an empty
    ''' frequency, leaves the Select, and the function returns the enum's zero value.
    ''' </summary>
    Public Function AutoArchiveAfterAsEnum(ByVal sArchiveType As String) As Declares.AutoArchiveAfter
        Dim oOption As ArchiveOption = GetArchiveOptionsByName(sArchiveType)
        ' Matching is on the whole string. 'TWO HOURS ' with a trailing space, or 'TWENTY-FOUR
        ' HOURS' with a hyphen, reaches no Case.
        Select Case oOption.FrequencyToArchiveReportAfterOpening.ToUpper
            Case "IMMEDIATELY"
                Return Declares.AutoArchiveAfter.Immediately
            Case "ONE HOUR"
                Return Declares.AutoArchiveAfter.oneHour
            Case "TWO HOURS"
                Return Declares.AutoArchiveAfter.twoHours
            Case "THREE HOURS"
                Return Declares.AutoArchiveAfter.threeHours
            Case "FOUR HOURS"
                Return Declares.AutoArchiveAfter.fourHours
            Case "FIVE HOURS"
                Return Declares.AutoArchiveAfter.fiveHours
            Case "SIX HOURS"
                Return Declares.AutoArchiveAfter.sixHours
            Case "SEVEN HOURS"
                Return Declares.AutoArchiveAfter.sevenHours
            Case "EIGHT HOURS"
                Return Declares.AutoArchiveAfter.eightHours
            Case "NINE HOURS"
                Return Declares.AutoArchiveAfter.nineHours
            Case "TEN HOURS"
                Return Declares.AutoArchiveAfter.tenHours
            Case "ELEVEN HOURS"
                Return Declares.AutoArchiveAfter.elevenHours
            Case "TWELVE HOURS"
                Return Declares.AutoArchiveAfter.twelveHours
            Case "EIGHTEEN HOURS"
                Return Declares.AutoArchiveAfter.eighteenHours
            Case "TWENTY FOUR HOURS"
                Return Declares.AutoArchiveAfter.twentyFourHours
            Case "TWO DAYS"
                Return Declares.AutoArchiveAfter.twoDays
            Case "FIVE DAYS"
                Return Declares.AutoArchiveAfter.fiveDays
            Case "SEVEN DAYS"
                Return Declares.AutoArchiveAfter.sevenDays
            Case "TEN DAYS"
                Return Declares.AutoArchiveAfter.tenDays
            Case "FIFTEEN DAYS"
                Return Declares.AutoArchiveAfter.fifteenDays
            Case "THIRTY DAYS"
                Return Declares.AutoArchiveAfter.thirtyDays
            Case "SIXTY DAYS"
                Return Declares.AutoArchiveAfter.sixtyDays
            Case "NINETY DAYS"
                Return Declares.AutoArchiveAfter.ninetyDays
            Case "ONE HUNDRED EIGHTY DAYS"
                Return Declares.AutoArchiveAfter.oneEightyDays
            Case "NEVER"
                Return Declares.AutoArchiveAfter.never
        End Select

    End Function


    ''' <summary>
    ''' DataPortal_Fetch reads this column before its Try block, so a failure reading it propagates
    ''' out of the fetch instead of being discarded.
    ''' </summary>
    Public Property LastAutoArchive() As DateTime
        Get
            Return mLastAutoArchive
        End Get
        Set(ByVal value As DateTime)
            If mLastAutoArchive <> value Then
                mLastAutoArchive = value
                PropertyHasChanged()
            End If
        End Set
    End Property

    Public Property AgeToArchiveReports() As Integer
        Get
            Return mAgeToArchiveReports
        End Get
        Set(ByVal value As Integer)
            If mAgeToArchiveReports <> value Then
                mAgeToArchiveReports = value
                PropertyHasChanged()
            End If
        End Set
    End Property

    Public Property AgeToArchiveClaims() As Integer
        Get
            Return mAgeToArchiveClaims
        End Get
        Set(ByVal value As Integer)
            If mAgeToArchiveClaims <> value Then
                mAgeToArchiveClaims = value
                PropertyHasChanged()
            End If
        End Set
    End Property

    Public Property NewClaimArchiveMonths() As Integer
        Get
            Return mNewClaimArchiveMonths
        End Get
        Set(ByVal value As Integer)
            If mNewClaimArchiveMonths <> value Then
                mNewClaimArchiveMonths = value
                PropertyHasChanged()
            End If
        End Set
    End Property

    Public Property NewReportArchiveMonths() As Integer
        Get
            Return mNewReportArchiveMonths
        End Get
        Set(ByVal value As Integer)
            If mNewReportArchiveMonths <> value Then
                mNewReportArchiveMonths = value
                PropertyHasChanged()
            End If
        End Set
    End Property

    Public Property ReportArchiveFolder() As String
        Get
            Return mReportArchiveFolder
        End Get
        Set(ByVal value As String)
            If mReportArchiveFolder <> value Then
                mReportArchiveFolder = value
                PropertyHasChanged()
            End If
        End Set
    End Property

    Public Property ClaimArchiveFolder() As String
        Get
            Return mClaimArchiveFolder
        End Get
        Set(ByVal value As String)
            If mClaimArchiveFolder <> value Then
                mClaimArchiveFolder = value
                PropertyHasChanged()
            End If
        End Set
    End Property

    Public Property ClaimPrefix() As String
        Get
            Return mClaimPrefix
        End Get
        Set(ByVal value As String)
            If mClaimPrefix <> value Then
                mClaimPrefix = value
                PropertyHasChanged()
            End If
        End Set
    End Property

    Public Property PMSName() As String
        Get
            Return mPMSName
        End Get
        Set(ByVal value As String)
            If mPMSName <> value Then
                mPMSName = value
                PropertyHasChanged()
            End If
        End Set
    End Property

    Public Property PMSVersion() As String
        Get
            Return mPMSVersion
        End Get
        Set(ByVal value As String)
            If mPMSVersion <> value Then
                mPMSVersion = value
                PropertyHasChanged()
            End If
        End Set
    End Property


    ''' <summary>
    ''' DataPortal_Update writes AllowRemitEdits and LastArchiveCheck, but DataPortal_Insert does
    ''' not. A row created by the insert leaves those two columns to whatever the table supplies.
    ''' </summary>
    Public Property AllowRemitEdits() As Boolean
        Get
            Return mAllowRemitEdits
        End Get
        Set(ByVal value As Boolean)
            If mAllowRemitEdits <> value Then
                mAllowRemitEdits = value
                PropertyHasChanged()
            End If
        End Set
    End Property

    Public Property ChangeNegativePayments() As Boolean
        Get
            Return mChangeNegativePayments
        End Get
        Set(ByVal value As Boolean)
            If mChangeNegativePayments <> value Then
                mChangeNegativePayments = value
                PropertyHasChanged()
            End If
        End Set
    End Property

    Public Property NegativePaymentCode() As String
        Get
            Return mNegativePaymentCode
        End Get
        Set(ByVal value As String)
            If mNegativePaymentCode <> value Then
                mNegativePaymentCode = value
                PropertyHasChanged()
            End If
        End Set
    End Property

    Public Property NegativeCodeType() As String
        Get
            Return mNegativeCodeType
        End Get
        Set(ByVal value As String)
            If mNegativeCodeType <> value Then
                mNegativeCodeType = value
                PropertyHasChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Written only by DataPortal_Update and read inside the fetch's Try block.
    ''' </summary>
    Public Property LastArchiveCheck() As DateTime
        Get
            Return mLastArchiveCheck
        End Get
        Set(ByVal value As DateTime)
            If mLastArchiveCheck <> value Then
                mLastArchiveCheck = value
                PropertyHasChanged()
            End If
        End Set
    End Property

    Public Property RemitMatchLastName() As Boolean
        Get
            Return mRemitMatchLastName
        End Get
        Set(ByVal value As Boolean)
            If mRemitMatchLastName <> value Then
                mRemitMatchLastName = value
                PropertyHasChanged()
            End If
        End Set
    End Property

    Public Property RemitMatchFullNameID() As Boolean
        Get
            Return mRemitMatchFullNameID
        End Get
        Set(ByVal value As Boolean)
            If mRemitMatchFullNameID <> value Then
                mRemitMatchFullNameID = value
                PropertyHasChanged()
            End If
        End Set
    End Property

    Public Property RemitSetPriDeniedStatus() As Boolean
        Get
            Return mRemitSetPriDeniedStatus
        End Get
        Set(ByVal value As Boolean)
            If mRemitSetPriDeniedStatus <> value Then
                mRemitSetPriDeniedStatus = value
                PropertyHasChanged()
            End If
        End Set
    End Property

    Public Property RemitPriDeniedStatusCode() As String
        Get
            Return mRemitPriDeniedStatusCode
        End Get
        Set(ByVal value As String)
            If mRemitPriDeniedStatusCode <> value Then
                mRemitPriDeniedStatusCode = value
                PropertyHasChanged()
            End If
        End Set
    End Property

    Public Property RemitSetSecDeniedStatus() As Boolean
        Get
            Return mRemitSetSecDeniedStatus
        End Get
        Set(ByVal value As Boolean)
            If mRemitSetSecDeniedStatus <> value Then
                mRemitSetSecDeniedStatus = value
                PropertyHasChanged()
            End If
        End Set
    End Property

    Public Property RemitSecDeniedStatusCode() As String
        Get
            Return mRemitSecDeniedStatusCode
        End Get
        Set(ByVal value As String)
            If mRemitSecDeniedStatusCode <> value Then
                mRemitSecDeniedStatusCode = value
                PropertyHasChanged()
            End If
        End Set
    End Property

    Public Property PostICNToComment() As Boolean
        Get
            Return mPostICNToComment
        End Get
        Set(ByVal value As Boolean)
            If mPostICNToComment <> value Then
                mPostICNToComment = value
                PropertyHasChanged()
            End If
        End Set
    End Property

    Public Property NeverWriteOffPR() As Boolean
        Get
            Return mNeverWriteOffPR
        End Get
        Set(ByVal value As Boolean)
            If mNeverWriteOffPR <> value Then
                mNeverWriteOffPR = value
                PropertyHasChanged()
            End If
        End Set
    End Property

    Public Property ERADefaultPostingCodeAdjustment() As String
        Get
            Return mERADefaultPostingCodeAdjustment
        End Get
        Set(ByVal value As String)
            If mERADefaultPostingCodeAdjustment <> value Then
                mERADefaultPostingCodeAdjustment = value
                PropertyHasChanged()
            End If
        End Set
    End Property
    Public Property ERADefaultPostingCodeWithhold() As String
        Get
            Return mERADefaultPostingCodeWithhold
        End Get
        Set(ByVal value As String)
            If mERADefaultPostingCodeWithhold <> value Then
                mERADefaultPostingCodeWithhold = value
                PropertyHasChanged()
            End If
        End Set
    End Property
    Public Property ERADefaultPostingCodeDeductible() As String
        Get
            Return mERADefaultPostingCodeDeductible
        End Get
        Set(ByVal value As String)
            If mERADefaultPostingCodeDeductible <> value Then
                mERADefaultPostingCodeDeductible = value
                PropertyHasChanged()
            End If
        End Set
    End Property
    Public Property ERADefaultPostingCodeTakeBack() As String
        Get
            Return mERADefaultPostingCodeTakeBack
        End Get
        Set(ByVal value As String)
            If mERADefaultPostingCodeTakeBack <> value Then
                mERADefaultPostingCodeTakeBack = value
                PropertyHasChanged()
            End If
        End Set
    End Property
    ''' <summary>
    ''' The setter replaces the collection without calling PropertyHasChanged, and IsDirty does not
    ''' look inside it. A new list therefore reaches the database only when some other property
    ''' change has made the object dirty.
    ''' </summary>
    Public Property MyArchiveOptions() As ArchiveOptions
        Get
            Return mMyArchiveOptions
        End Get
        Set(ByVal value As ArchiveOptions)
            mMyArchiveOptions = value
        End Set
    End Property
#Region " Validation Rules "

    ''' <summary>
    ''' No validation rules are registered, so CSLA's broken-rule list stays empty and does not
    ''' block a save. VerifyDownloadFolders is a separate public check and is not called from the
    ''' save path.
    ''' </summary>
    Protected Overrides Sub AddBusinessRules()
    End Sub

    ''' <summary>
    ''' Checks the download-pattern entries in order and returns a code for the first bad one: 0
    ''' when all are good (also for an empty collection), 1 when the folder is missing on disk, 2
    ''' when the file pattern is empty, and 3 for both. For an entry with a missing folder and a
    ''' pattern of '', result goes 1 then 3 and the loop stops, so later entries are never examined.
    ''' </summary>
    Public Function VerifyDownloadFolders() As Integer
        Const validInt As Integer = 0
        Const missingFolder As Integer = 1
        Const missingFilePattern As Integer = 2
        Const missingBoth As Integer = 3

        Dim result As Integer = validInt
        For Each item As FolderFilePattern In mDownloadPatterns
            ' Directory.Exists returns False for a null, empty or inaccessible path, so such
            ' entries count as a missing folder.
            If Not IO.Directory.Exists(item.FolderName) Then
                result = missingFolder
            End If
            If String.IsNullOrEmpty(item.FilePattern) Then
                ' result is never reset, but the loop exits on any non-zero value. It is therefore
                ' still 0 here unless this same entry has just failed the folder test.
                If result = missingFolder Then
                    result = missingBoth
                Else
                    result = missingFilePattern
                End If
            End If
            If result > validInt Then
                Exit For
            End If
        Next
        Return result
    End Function

#End Region

#Region " Authorization Rules "

    ''' <summary>
    ''' No per-property authorization rules are added. Access is controlled only by the shared Can
    ''' methods below.
    ''' </summary>
    Protected Overrides Sub AddAuthorizationRules()
    End Sub

    ''' <summary>
    ''' Always False. Creation happens inside the fetch, which inserts the row itself when none
    ''' exists.
    ''' </summary>
    Public Shared Function CanAddObject() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' True for users in either the CentralManagement or the CMSecurityOfficer role of
    ''' ApplicationContext.User. CanEditObject below applies the same test.
    ''' </summary>
    Public Shared Function CanGetObject() As Boolean
        If ApplicationContext.User.IsInRole(RoleList.CentralManagement) OrElse ApplicationContext.User.IsInRole(RoleList.CMSecurityOfficer) Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Shared Function CanEditObject() As Boolean
        If ApplicationContext.User.IsInRole(RoleList.CentralManagement) OrElse ApplicationContext.User.IsInRole(RoleList.CMSecurityOfficer) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Always False. DataPortal_DeleteSelf and DataPortal_Delete are also empty, so a delete would
    ''' not remove the row either.
    ''' </summary>
    Public Shared Function CanDeleteObject() As Boolean
        Return False
    End Function


#End Region

#Region " Shared Methods "

    ''' <summary>
    ''' Factory entry point. The practice ID is wrapped in a Criteria, and CSLA sends the call to
    ''' the DataPortal_Fetch overload that takes that Criteria type. The returned object is already
    ''' marked old and clean.
    ''' </summary>
    Public Shared Function GetCMOptions(ByVal practiceID As Guid) As CMOptions

        Return DataPortal.Fetch(Of CMOptions)(New Criteria(practiceID))

    End Function

#End Region

#Region " Constructor "

    ''' <summary>
    ''' Private so that instances come only from the DataPortal, which creates them by reflection.
    ''' </summary>
    Private Sub New()
        ' require use of factory methods
    End Sub

#End Region

#Region " Data Access "

#Region " Criteria "

    ''' <summary>
    ''' Serializable so the DataPortal can send it to a server. It carries only the practice ID,
    ''' which DataPortal_Fetch receives but does not use in its query.
    ''' </summary>
    <Serializable()> Private Class Criteria
        Private mId As Guid
        Public ReadOnly Property Id() As Guid
            Get
                Return mId
            End Get
        End Property

        Public Sub New(ByVal id As Guid)
            Me.mId = id
        End Sub
    End Class

#End Region

    ''' <summary>
    ''' Empty. No defaults are loaded here, and CanAddObject forbids creation.
    ''' </summary>
    Protected Overrides Sub DataPortal_Create()
    End Sub


    ''' <summary>
    ''' Loads the settings from the first row returned, or inserts a row of field defaults when the
    ''' table is empty. It then calls MarkOld so the object is clean and a later save goes to
    ''' DataPortal_Update. Columns read before the Try block must exist or the fetch fails; columns
    ''' read inside it are best effort.
    ''' </summary>
    Private Sub DataPortal_Fetch(ByVal criteria As Criteria)


        ' Using disposes both the command and the SafeDataReader. That includes the
        ' DataPortal_Insert path, which runs while the reader is still open.
        Using cm As AdsCommand = db.CMConnection.CreateCommand()
            cm.CommandType = CommandType.Text
            ' There is no WHERE clause. If the table holds several rows, only the first one read
            ' is used, because Read is called once.
            cm.CommandText = "select * from CMOptions"

            ' SafeDataReader turns database nulls into type defaults. A null string column loads
            ' as '' and a null Boolean as False, instead of throwing.
            Using reader As New SafeDataReader(cm.ExecuteReader)
                If reader.Read() Then
                    mWriteLogFile = reader.GetBoolean("WriteLogFile")
                    ' The raw strings are stored first, so the setter caches match what was
                    ' loaded. Only then are the collections rebuilt from them.
                    mPatternString = reader.GetString("DownLoadPatterns")
                    mArchiveString = reader.GetString("ArchiveFiles")
                    ' Each collection uses its own format. ArchiveFiles is parsed with the
                    ' file-pattern-only reader and DownLoadPatterns with FromString, matching the
                    ' serializers used on save.
                    mArchiveFiles.FromStringForFilePatternOnly(mArchiveString)
                    mDownloadPatterns.FromString(mPatternString)
                    mDefaultExportFolder = reader.GetString("DefaultExportFolder")
                    mUseCommonReportFolder = reader.GetBoolean("UseCommonReportFolder")
                    mUseInsurancePostingCodes = reader.GetBoolean("UseInsurancePostingCodes")
                    mUseMREP = reader.GetBoolean("UseMREP")
                    mContractors = reader.GetString("Contractors")
                    mCoverageTopics = reader.GetString("CoverageTopics")
                    mCCIType = reader.GetString("CCIType")
                    mShowClaimServiceDate = reader.GetBoolean("ShowClaimServiceDate")
                    mAutoArchive = reader.GetBoolean("AutoArchive")
                    ' Kept only so insert and update can write them back unchanged; nothing in
                    ' this class interprets them.
                    mAutoArchiveAfter = reader.GetString("AutoArchiveAfter")
                    mAutoArchiveType = reader.GetString("AutoArchiveType")
                    mLastAutoArchive = reader.GetDateTime("LastAutoArchive")

                    mAgeToArchiveReports = reader.GetInt32("AgeToArchiveReports")
                    ' The columns are named NewReportArchivePeriod and NewClaimArchivePeriod,
                    ' while the fields use the word Months.
                    mNewReportArchiveMonths = reader.GetInt32("NewReportArchivePeriod")

                    mAgeToArchiveClaims = reader.GetInt32("AgeToArchiveClaims")
                    mNewClaimArchiveMonths = reader.GetInt32("NewClaimArchivePeriod")

                    mReportArchiveFolder = reader.GetString("ReportArchiveFolder")
                    mClaimArchiveFolder = reader.GetString("ClaimArchiveFolder")

                    mClaimPrefix = reader.GetString("ClaimPrefix")
                    mUseFeeSchedule = reader.GetBoolean("UseFeeSchedule")
                    ' These are not stored in CMOptions. Both counters are taken from db each time
                    ' the options are fetched.
                    mNextGroup = db.PeekNextGroup()
                    mNextInterchange = db.PeekNextInterchange()
                    ' Every read in this block is best effort. If one throws, for example because
                    ' the column is absent, the Catch discards the exception. That field and all
                    ' later ones keep their initializer values, the archive-option list stays
                    ' empty, and UpdateArchiveOptions is skipped.
                    Try
                        mAllowRemitEdits = reader.GetBoolean("AllowRemitEdits")
                        mChangeNegativePayments = reader.GetBoolean("ChangeNegativePayments")
                        mNegativePaymentCode = reader.GetString("NegativePaymentCode")
                        mNegativeCodeType = reader.GetString("NegativeCodeType")
                        mGlobalsByCase = reader.GetBoolean("GlobalsByCase")
                        mStateList = reader.GetString("StateList")
                        mPostSecondaryAdjustments = reader.GetBoolean("PostSecondaryAdjustments")
                        mAutoLogin = reader.GetBoolean("AutoLogin")
                        mAutoLoginUser = reader.GetString("AutoLoginUser")
                        mAutoLoginPassword = reader.GetString("AutoLoginPassword")
                        mLastArchiveCheck = reader.GetDateTime("LastArchiveCheck")
                        mSuppressUnlistedDxWarnings = reader.GetBoolean("SuppressUnlistedDxWarnings")
                        mRemitMatchLastName = reader.GetBoolean("RemitMatchLastName")
                        mRemitMatchFullNameID = reader.GetBoolean("RemitMatchFullNameID")
                        mRemitSetPriDeniedStatus = reader.GetBoolean("RemitSetPriDeniedStatus")
                        mRemitPriDeniedStatusCode = reader.GetString("RemitPriDeniedStatusCode")
                        mRemitSetSecDeniedStatus = reader.GetBoolean("RemitSetSecDeniedStatus")
                        mRemitSecDeniedStatusCode = reader.GetString("RemitSecDeniedStatusCode")
                        mPostICNToComment = reader.GetBoolean("PostICNToComment")
                        mNeverWriteOffPR = reader.GetBoolean("NeverWriteOffPR")
                        mERADefaultPostingCodeAdjustment = reader.GetString("ERADefaultPostingCodeAdjustment")
                        mERADefaultPostingCodeDeductible = reader.GetString("ERADefaultPostingCodeDeductible")
                        mERADefaultPostingCodeTakeBack = reader.GetString("ERADefaultPostingCodeTakeBack")
                        mERADefaultPostingCodeWithhold = reader.GetString("ERADefaultPostingCodeWithhold")
                        ' Holds the text written by mMyArchiveOptions.ToString on save. Each
                        ' record in it becomes one ArchiveOption.
                        Dim sOldArchiveOptions As String = reader.GetString("ArchiveOptions")

                        Dim strArray() As String
                        Dim Index As Integer
                        ' Chr(30) is the ASCII record separator, so the split yields one piece per
                        ' option. Empty pieces are skipped, such as the one after a trailing
                        ' separator or the single piece from an empty column. So 'A|Never'
                        ' followed by Chr(30) yields exactly one option.
                        strArray = sOldArchiveOptions.Split(Chr(30))
                        For Index = 0 To strArray.Length - 1
                            If Not String.IsNullOrEmpty(strArray(Index)) Then
                                mMyArchiveOptions.Add(New ArchiveOption(strArray(Index)))
                            End If

                        Next

                        ' Runs after parsing, so report types missing from the stored text gain a
                        ' 'Never' entry. Those additions exist only in memory until the next save
                        ' writes ArchiveOptions back.
                        UpdateArchiveOptions(mMyArchiveOptions)


                    Catch ex As Exception

                    End Try

                Else
                    ' No row exists yet, so the current field values, all defaults at this point,
                    ' are written as a new row. mMyArchiveOptions is still empty and
                    ' UpdateArchiveOptions has not run. The new row's ArchiveOptions therefore
                    ' holds the serialized empty collection, and GetArchiveOptionsByName finds
                    ' nothing in this instance.
                    DataPortal_Insert()
                End If
            End Using
        End Using

        ' Marks the object as existing and clean, so CSLA routes the next save to
        ' DataPortal_Update. The DataPortal_Insert path has already done the same.
        MarkOld()
    End Sub

    ''' <summary>
    ''' Appends a 'Never' option for each of the 13 known report types that has no exact,
    ''' case-insensitive ReportType match in the list. Existing entries are never changed or
    ''' removed, and entries for types outside this list are left alone.
    ''' </summary>
    Private Sub UpdateArchiveOptions(ByRef myArchiveOptions As ArchiveOptions)
        'this method will make sure to add new types as they are added to CM.
        Dim sTypes As New List(Of String)
        sTypes.Add("Accident")
        sTypes.Add("APF Releases")
        sTypes.Add("Coverage by Insurance")
        sTypes.Add("Custody Letters")
        sTypes.Add("Disability Release")
        sTypes.Add("Final Reports")
        sTypes.Add("Imaging Services")
        sTypes.Add("Interrogatory Release")
        sTypes.Add("MT Auth To Release")
        sTypes.Add("New Patient Info Sheet")
        sTypes.Add("Pay and Patients Rights Act")
        sTypes.Add("PI Release")
        sTypes.Add("Quality of Care Release")


        For Each sType As String In sTypes
            Dim bFound As Boolean = False

            For Each oType As ArchiveOption In myArchiveOptions
                ' Unlike GetArchiveOptionsByName, this test uses full equality. A stored 'PI
                ' Releases' does not satisfy 'PI Release', so a 'PI Release|Never' entry is added
                ' beside it.
                If sType.ToLower.Equals(oType.ReportType.ToLower) Then
                    bFound = True
                    Exit For
                End If
            Next
            ' Additions go to the end of the list, after all parsed options, so substring lookups
            ' still find the stored entries first.
            If bFound = False Then
                ' Builds the same "type|frequency" text the parser accepts, e.g.
                ' "Accident|Never".
                Dim oNewOption As New ArchiveOption(String.Format("{0}|{1}", sType, "Never"))
                myArchiveOptions.Add(oNewOption)
            End If
        Next

    End Sub


    ''' <summary>
    ''' Writes a new CMOptions row from the current fields. FileExportCounter is always written as
    ''' '0', and AllowRemitEdits and LastArchiveCheck are not in the column list. Afterwards the
    ''' object and its download-pattern child are marked old, so IsDirty reads False.
    ''' </summary>
    Protected Overrides Sub DataPortal_Insert()
        ' Set up the SQL query CommandText property
        Dim sSQL As String =
                   "insert into CMOptions" & _
                    "(WriteLogFile, DownLoadPatterns, DefaultExportFolder" & _
                    ", UseCommonReportFolder, UseInsurancePostingCodes, PostSecondaryAdjustments" & _
                    ", UseMREP, Contractors, CoverageTopics" & _
                    ", CCIType, StateList, GlobalsByCase" & _
                    ",ShowClaimServiceDate, AutoArchive, AutoArchiveAfter" & _
                    ",AutoArchiveType, LastAutoArchive, AgeToArchiveReports" & _
                    ",NewReportArchivePeriod, AgeToArchiveClaims, NewClaimArchivePeriod" & _
                    ",ReportArchiveFolder, ClaimArchiveFolder, ClaimPrefix" & _
                    ", FileExportCounter, ChangeNegativePayments" & _
                    ",NegativePaymentCode, NegativeCodeType, AutoLogin, AutoLoginUser, AutoLoginPassword" & _
                    ", SuppressUnlistedDxWarnings" & _
                    ", RemitMatchLastName, RemitMatchFullNameID, RemitSetPriDeniedStatus" & _
                    ", RemitPriDeniedStatusCode, RemitSetSecDeniedStatus, RemitSecDeniedStatusCode" & _
                    ", PostICNToComment, NeverWriteOffPR, ArchiveFiles, ERADefaultPostingCodeAdjustment, ERADefaultPostingCodeWithhold" & _
                    ", ERADefaultPostingCodeDeductible, ERADefaultPostingCodeTakeBack, ArchiveOptions" & _
                    ",UseFeeSchedule" & _
                    ")" & _
                    " VALUES " & _
                    "(@WriteLogFile, @DownLoadPatterns, @DefaultExportFolder" & _
                    ", @UseCommonReportFolder, @UseInsurancePostingCodes, @PostSecondaryAdjustments" & _
                    ", @UseMREP, @Contractors, @CoverageTopics" & _
                    ", @CCIType, @StateList, @GlobalsByCase" & _
                    ", @ShowClaimServiceDate, @AutoArchive, @AutoArchiveAfter" & _
                    ", @AutoArchiveType, @LastAutoArchive, @AgeToArchiveReports" & _
                    ", @NewReportArchivePeriod, @AgeToArchiveClaims, @NewClaimArchivePeriod" & _
                    ", @ReportArchiveFolder, @ClaimArchiveFolder, @ClaimPrefix" & _
                    ", @FileExportCounter, @ChangeNegativePayments" & _
                    ", @NegativePaymentCode, @NegativeCodeType, @AutoLogin, @AutoLoginUser, @AutoLoginPassword" & _
                    ", @SuppressUnlistedDxWarnings" & _
                    ", @RemitMatchLastName, @RemitMatchFullNameID, @RemitSetPriDeniedStatus" & _
                    ", @RemitPriDeniedStatusCode, @RemitSetSecDeniedStatus, @RemitSecDeniedStatusCode" & _
                    ", @PostICNToComment, @NeverWriteOffPR, @ArchiveFiles, @ERADefaultPostingCodeAdjustment, @ERADefaultPostingCodeWithhold, @ERADefaultPostingCodeDeductible, @ERADefaultPostingCodeTakeBack, @ArchiveOptions" & _
                    ", @UseFeeSchedule" & _
                    ")"
        ' Create a ADO.Net command
        Using command As AdsCommand = db.CMConnection.CreateCommand

        ' Set the type of SQL Command
        command.CommandType = CommandType.Text
        ' Set the text of the SQL Command
        command.CommandText = sSQL
        ' Clear the ADO.Net Parameters collection
        command.Parameters.Clear()
        ' Add any required parameters

        command.Parameters.Add(TableColumns.WriteLogFile, mWriteLogFile)
        ' Collections are written as serialized text, using the same serializer each property's
        ' setter compares against.
        command.Parameters.Add(TableColumns.DownLoadPatterns, mDownloadPatterns.ToString())
        command.Parameters.Add(TableColumns.DefaultExportFolder, mDefaultExportFolder)
        command.Parameters.Add(TableColumns.UseCommonReportFolder, mUseCommonReportFolder)
        command.Parameters.Add(TableColumns.UseInsurancePostingCodes, mUseInsurancePostingCodes)
        command.Parameters.Add(TableColumns.PostSecondaryAdjustments, mPostSecondaryAdjustments)
        command.Parameters.Add(TableColumns.UseMREP, mUseMREP)
        command.Parameters.Add(TableColumns.Contractors, mContractors)
        command.Parameters.Add(TableColumns.CoverageTopics, mCoverageTopics)
        command.Parameters.Add(TableColumns.CCIType, mCCIType)
        command.Parameters.Add(TableColumns.StateList, mStateList)
        command.Parameters.Add(TableColumns.GlobalsByCase, mGlobalsByCase)
        command.Parameters.Add(TableColumns.ShowClaimServiceDate, mShowClaimServiceDate)
        command.Parameters.Add(TableColumns.AutoArchive, mAutoArchive)
        command.Parameters.Add(TableColumns.AutoArchiveAfter, mAutoArchiveAfter)
        command.Parameters.Add(TableColumns.AutoArchiveType, mAutoArchiveType)
        command.Parameters.Add(TableColumns.LastAutoArchive, mLastAutoArchive)
        command.Parameters.Add(TableColumns.AgeToArchiveReports, mAgeToArchiveReports)
        ' Passed under a literal name that must match the @NewReportArchivePeriod placeholder in
        ' the VALUES list; every placeholder there needs a parameter.
        command.Parameters.Add("@NewReportArchivePeriod", mNewReportArchiveMonths)
        command.Parameters.Add(TableColumns.AgeToArchiveClaims, mAgeToArchiveClaims)
        command.Parameters.Add("@NewClaimArchivePeriod", mNewClaimArchiveMonths)
        command.Parameters.Add(TableColumns.ReportArchiveFolder, mReportArchiveFolder)
        command.Parameters.Add(TableColumns.ClaimArchiveFolder, mClaimArchiveFolder)
        command.Parameters.Add(TableColumns.ClaimPrefix, mClaimPrefix)
        ' Written only on insert. DataPortal_Update leaves this column as it is.
        command.Parameters.Add(TableColumns.FileExportCounter, "0")
        command.Parameters.Add(TableColumns.ChangeNegativePayments, mChangeNegativePayments)
        command.Parameters.Add(TableColumns.NegativePaymentCode, mNegativePaymentCode)
        command.Parameters.Add(TableColumns.NegativeCodeType, mNegativeCodeType)
        command.Parameters.Add(TableColumns.AutoLogin, mAutoLogin)
        command.Parameters.Add(TableColumns.AutoLoginUser, mAutoLoginUser)
        command.Parameters.Add(TableColumns.AutoLoginPassword, mAutoLoginPassword)
        command.Parameters.Add(TableColumns.SuppressUnlistedDxWarnings, mSuppressUnlistedDxWarnings)
        command.Parameters.Add(TableColumns.RemitMatchLastName, mRemitMatchLastName)
        command.Parameters.Add(TableColumns.RemitMatchFullNameID, mRemitMatchFullNameID)
        command.Parameters.Add(TableColumns.RemitSetPriDeniedStatus, mRemitSetPriDeniedStatus)
        command.Parameters.Add(TableColumns.RemitPriDeniedStatusCode, mRemitPriDeniedStatusCode)
        command.Parameters.Add(TableColumns.RemitSetSecDeniedStatus, mRemitSetSecDeniedStatus)
        command.Parameters.Add(TableColumns.RemitSecDeniedStatusCode, mRemitSecDeniedStatusCode)
        command.Parameters.Add(TableColumns.PostICNToComment, mPostICNToComment)
        command.Parameters.Add(TableColumns.NeverWriteOffPR, mNeverWriteOffPR)
        command.Parameters.Add("@ArchiveFiles", mArchiveFiles.ToStringForFilePatternOnly)
        command.Parameters.Add("@ERADefaultPostingCodeAdjustment", mERADefaultPostingCodeAdjustment.ToString)
        command.Parameters.Add("@ERADefaultPostingCodeWithhold", mERADefaultPostingCodeWithhold.ToString)
        command.Parameters.Add("@ERADefaultPostingCodeDeductible", mERADefaultPostingCodeDeductible.ToString)
        command.Parameters.Add("@ERADefaultPostingCodeTakeBack", mERADefaultPostingCodeTakeBack.ToString)
        ' ArchiveOptions.ToString must produce the Chr(30)-separated 'type|frequency' records that
        ' DataPortal_Fetch splits, or the options will not reload.
        command.Parameters.Add("@ArchiveOptions", mMyArchiveOptions.ToString)
        command.Parameters.Add(TableColumns.UseFeeSchedule, mUseFeeSchedule)

        Dim sbStoreLog = New StringBuilder
        Dim intExecuteNonQuery = command.ExecuteNonQuery()
        End Using
        ' Marks both the object and the download-pattern child old and clean. The child's MarkOld
        ' is needed because the overridden IsDirty also reads its flag.
        MarkOld()
        mDownloadPatterns.MarkOld()

    End Sub


    ''' <summary>
    ''' Writes every column of CMOptions in one statement when the object or its download-pattern
    ''' child is dirty, and returns at once otherwise.
    ''' </summary>
    Protected Overrides Sub DataPortal_Update()
        ' This is the overridden IsDirty. A change inside DownLoadPatterns alone is enough to
        ' save, but a change inside ArchiveFiles or MyArchiveOptions alone is not.
        If Not IsDirty Then Exit Sub
        ' The UPDATE has no WHERE clause, so it sets these columns on every row of CMOptions,
        ' matching the fetch that reads the first row. FileExportCounter is not in the SET list
        ' and keeps its stored value.
        Try
            ' Set up the SQL query CommandText property
            Dim sSQL As String =
                       "update CMOptions set" & _
                        " WriteLogFile = @WriteLogFile" & _
                        ", DownLoadPatterns = @DownLoadPatterns" & _
                        ", DefaultExportFolder = @DefaultExportFolder" & _
                        ", UseCommonReportFolder = @UseCommonReportFolder" & _
                        ", UseInsurancePostingCodes = @UseInsurancePostingCodes" & _
                        ", PostSecondaryAdjustments = @PostSecondaryAdjustments" & _
                        ", UseMREP = @UseMREP" & _
                        ", Contractors = @Contractors" & _
                        ", CoverageTopics = @CoverageTopics" & _
                        ", CCIType = @CCIType" & _
                        ", StateList = @StateList" & _
                        ", GlobalsByCase = @GlobalsByCase" & _
                        ", ShowClaimServiceDate = @ShowClaimServiceDate" & _
                        ", AutoArchive = @AutoArchive" & _
                        ", AutoArchiveAfter = @AutoArchiveAfter" & _
                        ", AutoArchiveType = @AutoArchiveType" & _
                        ", LastAutoArchive = @LastAutoArchive" & _
                        ", AgeToArchiveReports = @AgeToArchiveReports" & _
                        ", NewReportArchivePeriod = @NewReportArchivePeriod" & _
                        ", AgeToArchiveClaims = @AgeToArchiveClaims" & _
                        ", NewClaimArchivePeriod = @NewClaimArchivePeriod" & _
                        ", ReportArchiveFolder = @ReportArchiveFolder" & _
                        ", ClaimArchiveFolder = @ClaimArchiveFolder" & _
                        ", ClaimPrefix = @ClaimPrefix" & _
                        ", AllowRemitEdits = @AllowRemitEdits" & _
                        ", ChangeNegativePayments = @ChangeNegativePayments" & _
                        ", NegativePaymentCode = @NegativePaymentCode" & _
                        ", NegativeCodeType = @NegativeCodeType" & _
                        ", AutoLogin = @AutoLogin" & _
                        ", AutoLoginUser = @AutoLoginUser" & _
                        ", LastArchiveCheck = @LastArchiveCheck" & _
                        ", AutoLoginPassword = @AutoLoginPassword" & _
                        ", SuppressUnlistedDxWarnings = @SuppressUnlistedDxWarnings" & _
                        ", RemitMatchLastName = @RemitMatchLastName" & _
                        ", RemitMatchFullNameID = @RemitMatchFullNameID" & _
                        ", RemitSetPriDeniedStatus = @RemitSetPriDeniedStatus" & _
                        ", RemitPriDeniedStatusCode = @RemitPriDeniedStatusCode" & _
                        ", RemitSetSecDeniedStatus = @RemitSetSecDeniedStatus" & _
                        ", RemitSecDeniedStatusCode = @RemitSecDeniedStatusCode" & _
                        ", PostICNToComment = @PostICNToComment" & _
                        ", NeverWriteOffPR = @NeverWriteOffPR" & _
                        ", ArchiveFiles = @ArchiveFiles" & _
                        ", ERADefaultPostingCodeAdjustment = @ERADefaultPostingCodeAdjustment" & _
                        ", ERADefaultPostingCodeWithhold = @ERADefaultPostingCodeWithhold" & _
                        ", ERADefaultPostingCodeDeductible = @ERADefaultPostingCodeDeductible" & _
                        ", ERADefaultPostingCodeTakeBack = @ERADefaultPostingCodeTakeBack" & _
                        ", ArchiveOptions = @ArchiveOptions" & _
                        ", UseFeeSchedule = @UseFeeSchedule" & _
                        ""
            ' Create a ADO.Net command
            Using command As AdsCommand = db.CMConnection.CreateCommand

            ' Set the type of SQL Command
            command.CommandType = CommandType.Text
            ' Set the text of the SQL Command
            command.CommandText = sSQL

            ' Add any required parameters
            command.Parameters.Add(TableColumns.WriteLogFile, mWriteLogFile)
            ' Each collection is serialized with the same method its setter uses for comparison,
            ' so a saved value reloads into an equal cache on the next fetch.
            command.Parameters.Add(TableColumns.DownLoadPatterns, mDownloadPatterns.ToString())
            command.Parameters.Add(TableColumns.DefaultExportFolder, mDefaultExportFolder)
            command.Parameters.Add(TableColumns.UseCommonReportFolder, mUseCommonReportFolder)
            command.Parameters.Add(TableColumns.UseInsurancePostingCodes, mUseInsurancePostingCodes)
            command.Parameters.Add(TableColumns.PostSecondaryAdjustments, mPostSecondaryAdjustments)
            command.Parameters.Add(TableColumns.UseMREP, mUseMREP)
            command.Parameters.Add(TableColumns.Contractors, mContractors)
            command.Parameters.Add(TableColumns.CoverageTopics, mCoverageTopics)
            command.Parameters.Add(TableColumns.CCIType, mCCIType)
            command.Parameters.Add(TableColumns.StateList, mStateList)
            command.Parameters.Add(TableColumns.GlobalsByCase, mGlobalsByCase)
            command.Parameters.Add(TableColumns.ShowClaimServiceDate, mShowClaimServiceDate)
            command.Parameters.Add(TableColumns.AutoArchive, mAutoArchive)
            command.Parameters.Add(TableColumns.AutoArchiveAfter, mAutoArchiveAfter)
            command.Parameters.Add(TableColumns.AutoArchiveType, mAutoArchiveType)
            command.Parameters.Add(TableColumns.LastAutoArchive, mLastAutoArchive)
            command.Parameters.Add(TableColumns.AgeToArchiveReports, mAgeToArchiveReports)
            command.Parameters.Add("@NewReportArchivePeriod", mNewReportArchiveMonths)
            command.Parameters.Add(TableColumns.AgeToArchiveClaims, mAgeToArchiveClaims)
            command.Parameters.Add("@NewClaimArchivePeriod", mNewClaimArchiveMonths)
            command.Parameters.Add(TableColumns.ReportArchiveFolder, mReportArchiveFolder)
            command.Parameters.Add(TableColumns.ClaimArchiveFolder, mClaimArchiveFolder)
            command.Parameters.Add(TableColumns.ClaimPrefix, mClaimPrefix)
            ' AllowRemitEdits and LastArchiveCheck are written here but not by DataPortal_Insert.
            command.Parameters.Add(TableColumns.AllowRemitEdits, mAllowRemitEdits)
            command.Parameters.Add(TableColumns.ChangeNegativePayments, mChangeNegativePayments)
            command.Parameters.Add(TableColumns.NegativePaymentCode, mNegativePaymentCode)
            command.Parameters.Add(TableColumns.NegativeCodeType, mNegativeCodeType)
            command.Parameters.Add(TableColumns.AutoLogin, mAutoLogin)
            command.Parameters.Add(TableColumns.AutoLoginUser, mAutoLoginUser)
            command.Parameters.Add(TableColumns.LastArchiveCheck, mLastArchiveCheck)
            command.Parameters.Add(TableColumns.AutoLoginPassword, mAutoLoginPassword)
            command.Parameters.Add(TableColumns.SuppressUnlistedDxWarnings, mSuppressUnlistedDxWarnings)
            command.Parameters.Add(TableColumns.RemitMatchLastName, mRemitMatchLastName)
            command.Parameters.Add(TableColumns.RemitMatchFullNameID, mRemitMatchFullNameID)
            command.Parameters.Add(TableColumns.RemitSetPriDeniedStatus, mRemitSetPriDeniedStatus)
            command.Parameters.Add(TableColumns.RemitPriDeniedStatusCode, mRemitPriDeniedStatusCode)
            command.Parameters.Add(TableColumns.RemitSetSecDeniedStatus, mRemitSetSecDeniedStatus)
            command.Parameters.Add(TableColumns.RemitSecDeniedStatusCode, mRemitSecDeniedStatusCode)
            command.Parameters.Add(TableColumns.PostICNToComment, mPostICNToComment)
            command.Parameters.Add(TableColumns.NeverWriteOffPR, mNeverWriteOffPR)
            command.Parameters.Add("@ArchiveFiles", mArchiveFiles.ToStringForFilePatternOnly)
            command.Parameters.Add("@ERADefaultPostingCodeAdjustment", mERADefaultPostingCodeAdjustment.ToString)
            command.Parameters.Add("@ERADefaultPostingCodeWithhold", mERADefaultPostingCodeWithhold.ToString)
            command.Parameters.Add("@ERADefaultPostingCodeDeductible", mERADefaultPostingCodeDeductible.ToString)
            command.Parameters.Add("@ERADefaultPostingCodeTakeBack", mERADefaultPostingCodeTakeBack.ToString)
            ' Includes any 'Never' entries that UpdateArchiveOptions added during the fetch, so
            ' the first save after a fetch stores them.
            command.Parameters.Add("@ArchiveOptions", mMyArchiveOptions.ToString)
            command.Parameters.Add(TableColumns.UseFeeSchedule, mUseFeeSchedule)

            Dim sbStoreLog = New StringBuilder
            Dim intExecuteNonQuery = command.ExecuteNonQuery
            End Using


            ' Reached only after ExecuteNonQuery succeeds. An exception skips both MarkOld calls,
            ' so the object stays dirty and a retry writes again; the Catch passes the exception
            ' on to the caller.
            MarkOld()
            mDownloadPatterns.MarkOld()

        Catch ex As Exception
            Throw (ex)
        End Try
    End Sub


    ''' <summary>
    ''' Empty, so deleting the object does nothing, in line with CanDeleteObject returning False.
    ''' </summary>
    Protected Overrides Sub DataPortal_DeleteSelf()
    End Sub


    ''' <summary>
    ''' Also empty, so a criteria-based delete through the DataPortal leaves the CMOptions row in
    ''' place.
    ''' </summary>
    Private Sub DataPortal_Delete(ByVal criteria As Criteria)
    End Sub

#End Region

End Class
