Imports Csla
Imports Csla.Data

''' <summary>
''' Child business object pairing one payer code with the receiver its eligibility (270) requests
''' go to. PayerEligibilityS loads and saves it; the edit flags and rule set are only written, with
''' the receiver, when PayerEligibilityS adds the payer's 'ELIG' row.
''' </summary>
<Serializable()> _
Public Class PayerEligibility
    Inherits Csla.BusinessBase(Of PayerEligibility)

#Region " Private Members "

    Private mCode As String = ""
    Private mEligibilityReceiver As String = ""
    Private mUseMCD As Boolean = False
    Private mValidateProcs As Boolean = False
    Private mValidateDiags As Boolean = False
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

    Public ReadOnly Property Code() As String
        Get
            Return mCode
        End Get
    End Property

    Public Property EligibilityReceiver() As String
        Get
            Return mEligibilityReceiver
        End Get
        Set(ByVal Value As String)
            If mEligibilityReceiver <> Value Then
                mEligibilityReceiver = Value
                PropertyHasChanged()
            End If
        End Set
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
    ''' Called by PayerEligibilityS after it copied the stored receiver in and after a save, so the
    ''' values count as stored.
    ''' </summary>
    Friend Sub MarkMeOld()
        MarkOld()
    End Sub

#End Region

#Region " Factory Methods "

    Friend Shared Function GetPayerEligibility(ByVal dr As SafeDataReader) As PayerEligibility
        Return New PayerEligibility(dr)
    End Function

    ''' <summary>
    ''' The eligibility entry of one payer code, loaded through PayerEligibilityS with the code as its
    ''' filter. Returns Nothing when the code has no entry.
    ''' </summary>
    Public Shared Function GetPayerEligibility(ByVal code As String) As PayerEligibility
        Dim list As PayerEligibilityS = PayerEligibilityS.GetPayerEligibilitys(code)
        Dim index As Integer = list.IndexOf(code)
        If index > -1 Then
            Return list(index)
        End If
        Return Nothing
    End Function

#End Region

#Region " Constructors "

    ''' <summary>
    ''' Marked as a child, so it is saved only through PayerEligibilityS.
    ''' </summary>
    Private Sub New(ByVal dr As SafeDataReader)
        MarkAsChild()
        Fetch(dr)
    End Sub

#End Region

#Region " Data Access "

    ''' <summary>
    ''' Reads the two columns of PayerEligibilityS' SQL (Code, EligibilityReceiver).
    ''' </summary>
    Private Sub Fetch(ByVal dr As SafeDataReader)
        mCode = dr.GetString("Code")
        mEligibilityReceiver = dr.GetString("EligibilityReceiver")
        MarkOld()
    End Sub

    ''' <summary>
    ''' PayerEligibilityS.CanDeleteObject is always False, so a removed entry keeps its 'ELIG' row
    ''' (as PIN and Claim do).
    ''' </summary>
    Friend Sub DeleteSelf()
    End Sub

#End Region

End Class
