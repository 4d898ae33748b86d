Imports Csla
Imports Csla.Data

''' <summary>
''' Child business object for the claim-edit settings of one payer. PayerEdits loads the payer from
''' the practice database (PMS$.dbo.payers) and lays the settings kept in the CM database's Insur
''' table over it; ClaimEditRunner reads one payer's settings through GetPayerEdit(code).
''' </summary>
<Serializable()> _
Public Class PayerEdit
    Inherits Csla.BusinessBase(Of PayerEdit)

#Region " Roles "

    ''' <summary>
    ''' The role names PayerEdits checks. Edit.PayerEdit.vb reaches them unqualified through its
    ''' Imports LORVOMEX.PayerEdit.
    ''' </summary>
    Public NotInheritable Class BORoles
        Public Const AddPayerEdit As String = "AddPayerEdit"
        Public Const ViewPayerEdit As String = "ViewPayerEdit"
        Public Const ChangePayerEdit As String = "ChangePayerEdit"
        Public Const PayerEditAdmin As String = "PayerEditAdmin"

        Private Sub New()
        End Sub
    End Class

#End Region

#Region " Private Members "

    Private mCode As String = ""
    Private mName As String = ""
    Private mLocPayerID As String = ""
    Private mUseMCD As Boolean = False
    Private mValidateDiags As Boolean = False
    Private mValidateProcs As Boolean = False
    Private mUseGlobals As Boolean = False
    Private mUseCCI As Boolean = False
    Private mUseCommon As Boolean = False
    Private mUseCustom As Boolean = False
    Private mUserRule As Guid = Guid.Empty

#End Region

#Region " Business Methods "

    Protected Overrides Function GetIdValue() As Object
        Return mCode
    End Function

    ''' <summary>
    ''' The payer ID (carid). PayerEdits matches the Insur rows on it and saves them under it.
    ''' </summary>
    Public ReadOnly Property Code() As String
        Get
            Return mCode
        End Get
    End Property

    Public ReadOnly Property Name() As String
        Get
            Return mName
        End Get
    End Property

    Public ReadOnly Property LocPayerID() As String
        Get
            Return mLocPayerID
        End Get
    End Property

    Public Property UseMCD() As Boolean
        Get
            Return mUseMCD
        End Get
        Set(ByVal Value As Boolean)
            If mUseMCD <> Value Then
                mUseMCD = Value
                PropertyHasChanged()
            End If
        End Set
    End Property

    Public Property ValidateDiags() As Boolean
        Get
            Return mValidateDiags
        End Get
        Set(ByVal Value As Boolean)
            If mValidateDiags <> Value Then
                mValidateDiags = Value
                PropertyHasChanged()
            End If
        End Set
    End Property

    Public Property ValidateProcs() As Boolean
        Get
            Return mValidateProcs
        End Get
        Set(ByVal Value As Boolean)
            If mValidateProcs <> Value Then
                mValidateProcs = Value
                PropertyHasChanged()
            End If
        End Set
    End Property

    Public Property UseGlobals() As Boolean
        Get
            Return mUseGlobals
        End Get
        Set(ByVal Value As Boolean)
            If mUseGlobals <> Value Then
                mUseGlobals = Value
                PropertyHasChanged()
            End If
        End Set
    End Property

    Public Property UseCCI() As Boolean
        Get
            Return mUseCCI
        End Get
        Set(ByVal Value As Boolean)
            If mUseCCI <> Value Then
                mUseCCI = Value
                PropertyHasChanged()
            End If
        End Set
    End Property

    Public Property UseCommon() As Boolean
        Get
            Return mUseCommon
        End Get
        Set(ByVal Value As Boolean)
            If mUseCommon <> Value Then
                mUseCommon = Value
                PropertyHasChanged()
            End If
        End Set
    End Property

    Public Property UseCustom() As Boolean
        Get
            Return mUseCustom
        End Get
        Set(ByVal Value As Boolean)
            If mUseCustom <> Value Then
                mUseCustom = Value
                PropertyHasChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' The ID of the custom rule set; Guid.Empty when the payer has none.
    ''' </summary>
    Public Property UserRule() As Guid
        Get
            Return mUserRule
        End Get
        Set(ByVal Value As Guid)
            If Not mUserRule.Equals(Value) Then
                mUserRule = Value
                PropertyHasChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Called by PayerEdits after it copied the stored settings in and after a save, so the
    ''' settings count as stored.
    ''' </summary>
    Friend Sub MarkMeOld()
        MarkOld()
    End Sub

#End Region

#Region " Factory Methods "

    Friend Shared Function GetPayerEdit(ByVal dr As SafeDataReader) As PayerEdit
        Return New PayerEdit(dr)
    End Function

    ''' <summary>
    ''' The settings of one payer, read from the CM database's Insur table as PayerEdits reads them.
    ''' A payer with no (visible) Insur row gets all edits off and no rule set, never Nothing.
    ''' </summary>
    Public Shared Function GetPayerEdit(ByVal code As String) As PayerEdit
        Dim result As New PayerEdit(code)
        Using cm As Advantage.Data.Provider.AdsCommand = CMLibrary.Declares.db.CMConnection.CreateCommand
            cm.CommandType = CommandType.Text
            cm.CommandText = "select insName, LocPayerID, UseMCD1500, isnull(globals,0) as globals, " & _
                             "isnull(CCI,0) as cci, isnull(common,0) as common, " & _
                             "isnull(custom,0) as custom, isnull(UserRuleId,'') as UserRuleId, " & _
                             "isnull(ValidateDiag,0) as ValidateDiag, isnull(ValidateProc,0) as ValidateProc " & _
                             "from insur where hidden=0 and carid = ?"
            cm.Parameters.Add("?", DbType.String)
            cm.Parameters(0).Value = code
            Using dr As New SafeDataReader(cm.ExecuteReader)
                If dr.Read Then
                    result.mName = dr.GetString("insName")
                    result.mLocPayerID = dr.GetString("LocPayerID")
                    result.mUseMCD = dr.GetBoolean("UseMCD1500")
                    result.mValidateDiags = dr.GetBoolean("ValidateDiag")
                    result.mValidateProcs = dr.GetBoolean("ValidateProc")
                    result.mUseGlobals = dr.GetBoolean("globals")
                    result.mUseCCI = dr.GetBoolean("cci")
                    result.mUseCommon = dr.GetBoolean("common")
                    result.mUseCustom = dr.GetBoolean("custom")
                    result.mUserRule = dr.GetGuidString("UserRuleId")
                    result.MarkOld()
                End If
                dr.Close()
            End Using
        End Using
        Return result
    End Function

#End Region

#Region " Constructors "

    ''' <summary>
    ''' Marked as a child, so it is saved only through PayerEdits.
    ''' </summary>
    Private Sub New(ByVal code As String)
        MarkAsChild()
        mCode = code
    End Sub

    Private Sub New(ByVal dr As SafeDataReader)
        MarkAsChild()
        Fetch(dr)
    End Sub

#End Region

#Region " Data Access "

    ''' <summary>
    ''' Reads the columns of PayerEdits' practice SQL (carid, insName, LocPayerID). The settings
    ''' keep their defaults until PayerEdits copies the Insur row over them.
    ''' </summary>
    Private Sub Fetch(ByVal dr As SafeDataReader)
        mCode = dr.GetString("carid")
        mName = dr.GetString("insName")
        mLocPayerID = dr.GetString("LocPayerID")
        MarkOld()
    End Sub

    ''' <summary>
    ''' PayerEdits.CanDeleteObject is always False, so a removed payer keeps its Insur row (as PIN
    ''' and Claim do).
    ''' </summary>
    Friend Sub DeleteSelf()
    End Sub

#End Region

End Class
