''' <summary>
''' Constants and small lists the code names (missing from the tree; written from their users).
''' </summary>
Public Module Constants
    ' What PracticeDialog returns (Utilities.PracticeLocation.vb LocateCM).
    Public Const _cancelResult As String = "Cancel"
    Public Const _useDialogResult As String = "Dialog"
    Public Const _useFolderResult As String = "Folder"
    ' Parts of the path of an assembly built by Visual Studio in its own project (Utilities.PracticeLocation.vb).
    Public Const _binDebugPath As String = "\bin\Debug"
    Public Const _objDebugPath As String = "\obj\Debug"
End Module

Namespace Enums
    ''' <summary>The PMS versions that share a rule set (Database.Versions.vb CreateCMDBList).</summary>
    Public NotInheritable Class enumPMSVersions
        Public Const vbv2 As String = "2"
        Public Const vbv2a As String = "2a"
        Public Const vbv2c As String = "2c"
        Public Const vbv2d As String = "2d"
        Public Const vbv2e As String = "2e"
        Public Const vbv3d As String = "3d"
        Public Const vbv3e As String = "3e"
        Public Const vbv3f As String = "3f"
        Public Const vbv3g As String = "3g"
        Public Const vbv3h As String = "3h"
    End Class
End Namespace

Public NotInheritable Class ProgramInfo
    ''' <summary>The PMS name that selects the MS17Data adapter (Database.vb).</summary>
    Public Const PMS_MEDISOFT As String = "Medisoft"
End Class

Public NotInheritable Class GlobalArchiveOptions
    Public Const NEO_ATTACHMENT_ARCHIVE_OPTION As String = "NEO_ATTACHMENT"
End Class

Public NotInheritable Class CodeTypeList
    Public Const ReasonCode As String = "ReasonCode"
End Class

''' <summary>The roles a CM user can hold (CMUserRoles table).</summary>
Public NotInheritable Class RoleList
    Public Const CentralManagement As String = "CentralManagement"
    Public Const CMSecurityOfficer As String = "CMSecurityOfficer"
End Class

''' <summary>Names of the CMOptions parameters (CMOptions.vb); each is the column name with @.</summary>
Friend NotInheritable Class TableColumns
    Public Const WriteLogFile As String = "@WriteLogFile"
    Public Const DownLoadPatterns As String = "@DownLoadPatterns"
    Public Const DefaultExportFolder As String = "@DefaultExportFolder"
    Public Const UseCommonReportFolder As String = "@UseCommonReportFolder"
    Public Const UseInsurancePostingCodes As String = "@UseInsurancePostingCodes"
    Public Const PostSecondaryAdjustments As String = "@PostSecondaryAdjustments"
    Public Const UseMREP As String = "@UseMREP"
    Public Const Contractors As String = "@Contractors"
    Public Const CoverageTopics As String = "@CoverageTopics"
    Public Const CCIType As String = "@CCIType"
    Public Const StateList As String = "@StateList"
    Public Const GlobalsByCase As String = "@GlobalsByCase"
    Public Const ShowClaimServiceDate As String = "@ShowClaimServiceDate"
    Public Const AutoArchive As String = "@AutoArchive"
    Public Const AutoArchiveAfter As String = "@AutoArchiveAfter"
    Public Const AutoArchiveType As String = "@AutoArchiveType"
    Public Const LastAutoArchive As String = "@LastAutoArchive"
    Public Const AgeToArchiveReports As String = "@AgeToArchiveReports"
    Public Const AgeToArchiveClaims As String = "@AgeToArchiveClaims"
    Public Const ReportArchiveFolder As String = "@ReportArchiveFolder"
    Public Const ClaimArchiveFolder As String = "@ClaimArchiveFolder"
    Public Const ClaimPrefix As String = "@ClaimPrefix"
    Public Const FileExportCounter As String = "@FileExportCounter"
    Public Const AllowRemitEdits As String = "@AllowRemitEdits"
    Public Const ChangeNegativePayments As String = "@ChangeNegativePayments"
    Public Const NegativePaymentCode As String = "@NegativePaymentCode"
    Public Const NegativeCodeType As String = "@NegativeCodeType"
    Public Const AutoLogin As String = "@AutoLogin"
    Public Const AutoLoginUser As String = "@AutoLoginUser"
    Public Const AutoLoginPassword As String = "@AutoLoginPassword"
    Public Const LastArchiveCheck As String = "@LastArchiveCheck"
    Public Const SuppressUnlistedDxWarnings As String = "@SuppressUnlistedDxWarnings"
    Public Const RemitMatchLastName As String = "@RemitMatchLastName"
    Public Const RemitMatchFullNameID As String = "@RemitMatchFullNameID"
    Public Const RemitSetPriDeniedStatus As String = "@RemitSetPriDeniedStatus"
    Public Const RemitPriDeniedStatusCode As String = "@RemitPriDeniedStatusCode"
    Public Const RemitSetSecDeniedStatus As String = "@RemitSetSecDeniedStatus"
    Public Const RemitSecDeniedStatusCode As String = "@RemitSecDeniedStatusCode"
    Public Const PostICNToComment As String = "@PostICNToComment"
    Public Const NeverWriteOffPR As String = "@NeverWriteOffPR"
    Public Const UseFeeSchedule As String = "@UseFeeSchedule"
End Class

''' <summary>The kinds of claim history rows (the ActivityType of claim history).</summary>
Public Class HistoryActivityType
    Public Const ClaimSent As Integer = 1
    Public Const ClaimAcknowledged As Integer = 2
    Public Const StatusSent As Integer = 3
    Public Const StatusReceived As Integer = 4
    Public Const ClaimPassedEdits As Integer = 5
    Public Const ClaimFailedEdits As Integer = 6

    Private mID As Integer
    Private mActivityType As String = ""

    Public Property ID() As Integer
        Get
            Return mID
        End Get
        Set(ByVal value As Integer)
            mID = value
        End Set
    End Property

    Public Property ActivityType() As String
        Get
            Return mActivityType
        End Get
        Set(ByVal value As String)
            mActivityType = value
        End Set
    End Property
End Class

''' <summary>A place of service a claim can name.</summary>
Public Class PoSPickList
    Private mPickListID As String = ""
    Private mPickListName As String = ""

    Public Property PickListID() As String
        Get
            Return mPickListID
        End Get
        Set(ByVal value As String)
            mPickListID = value
        End Set
    End Property

    Public Property PickListName() As String
        Get
            Return mPickListName
        End Get
        Set(ByVal value As String)
            mPickListName = value
        End Set
    End Property
End Class

''' <summary>The filters of a claims grid (002 ClaimsEditor keeps one; nothing reads it yet).</summary>
Public Class GridFilters
End Class

''' <summary>
''' The practice chosen last (saved in the registry when CMRegistry is disposed).
''' </summary>
Public NotInheritable Class Globals
    Public Shared ReadOnly Instance As New Globals
    Private mCurrentPractice As String = ""

    Private Sub New()
    End Sub

    Public Property CurrentPractice() As String
        Get
            Return mCurrentPractice
        End Get
        Set(ByVal value As String)
            mCurrentPractice = value
        End Set
    End Property
End Class

''' <summary>The Win32 SHELLEXECUTEINFO block, for ShellExecuteEx (005 EVHandler, 013 ReportBrowser).</summary>
<Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential, CharSet:=Runtime.InteropServices.CharSet.Auto)>
Public Structure ShellExecuteInfo
    Public Size As Integer
    Public Mask As Integer
    Public Hwnd As IntPtr
    Public Verb As String
    Public File As String
    Public Parameters As String
    Public Directory As String
    Public Show As Integer
    Public InstApp As IntPtr
    Public IDList As IntPtr
    Public Class_ As String
    Public hkeyClass As IntPtr
    Public HotKey As Integer
    Public Icon As IntPtr
    Public Process As IntPtr
End Structure

''' <summary>Regular expressions of codes (005 ClaimEditRunner's LCD edits).</summary>
Public NotInheritable Class rxLib
    ''' <summary>A CPT code (four digits and a digit or letter: 99213, 0001F) or a HCPCS code (a letter and four digits: J1100).</summary>
    Public Const CPT As String = "\b(?:\d{4}[0-9A-Z]|[A-Z]\d{4})\b"
    ''' <summary>A range of two such codes joined by a dash, "99201-99205"; its first and last five characters are the ends.</summary>
    Public Const CPTRange As String = "\b(?:\d{4}[0-9A-Z]|[A-Z]\d{4})\s*-\s*(?:\d{4}[0-9A-Z]|[A-Z]\d{4})\b"
End Class

Namespace VbCommon
    ''' <summary>Messages of the claim runners (005 ClaimDataRunner).</summary>
    Public NotInheritable Class PcHelper
        ''' <summary>Shown before the case numbers of the claims dropped for lacking provider details.</summary>
        Public Const ClaimsWithoutProviderDetails As String = "Claims without provider details, left out of the batch; case numbers "
    End Class
End Namespace
