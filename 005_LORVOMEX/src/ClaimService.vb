Imports Csla.Data

''' <summary>
''' Read-only child of ClaimServices: one service line of a claim, a row of vw_OBTreeDetails.
''' UniqueID is the line's DetailNumber (the tblBill_Details number Claim.SplitByMaxTx moves) and
''' Item its ClaimServiceNumber. EditStatus and IsEdited are set by the edit run (ClaimEditRunner,
''' Claim.SetEdited) and are never saved.
''' </summary>
<Serializable()> _
Public Class ClaimService
    Inherits Csla.ReadOnlyBase(Of ClaimService)

#Region " Business Methods "

    Private mUniqueID As Integer
    Private mItem As Integer
    Private mTransactionCode As String = ""
    Private mCPTCode As String = ""
    Private mDateFrom As Date
    Private mModifier1 As String = ""
    Private mModifier2 As String = ""
    Private mModifier3 As String = ""
    Private mModifier4 As String = ""
    Private mDiagnosis1 As String = ""
    Private mDiagnosis2 As String = ""
    Private mDiagnosis3 As String = ""
    Private mDiagnosis4 As String = ""
    Private mUnits As Single
    Private mAmount As Decimal
    ''' <summary>
    ''' Claim.SetEdited turns a line still "Not Yet Checked" into "Unknown"; the edits set letters.
    ''' </summary>
    Private mEditStatus As String = "Not Yet Checked"
    Private mIsEdited As Boolean = False

    Public ReadOnly Property UniqueID() As Integer
        Get
            Return mUniqueID
        End Get
    End Property

    Public ReadOnly Property Item() As Integer
        Get
            Return mItem
        End Get
    End Property

    Public ReadOnly Property TransactionCode() As String
        Get
            Return mTransactionCode
        End Get
    End Property

    Public ReadOnly Property CPTCode() As String
        Get
            Return mCPTCode
        End Get
    End Property

    Public ReadOnly Property DateFrom() As Date
        Get
            Return mDateFrom
        End Get
    End Property

    Public ReadOnly Property Modifier1() As String
        Get
            Return mModifier1
        End Get
    End Property

    Public ReadOnly Property Modifier2() As String
        Get
            Return mModifier2
        End Get
    End Property

    Public ReadOnly Property Modifier3() As String
        Get
            Return mModifier3
        End Get
    End Property

    Public ReadOnly Property Modifier4() As String
        Get
            Return mModifier4
        End Get
    End Property

    Public ReadOnly Property Diagnosis1() As String
        Get
            Return mDiagnosis1
        End Get
    End Property

    Public ReadOnly Property Diagnosis2() As String
        Get
            Return mDiagnosis2
        End Get
    End Property

    Public ReadOnly Property Diagnosis3() As String
        Get
            Return mDiagnosis3
        End Get
    End Property

    Public ReadOnly Property Diagnosis4() As String
        Get
            Return mDiagnosis4
        End Get
    End Property

    Public ReadOnly Property Units() As Single
        Get
            Return mUnits
        End Get
    End Property

    Public ReadOnly Property Amount() As Decimal
        Get
            Return mAmount
        End Get
    End Property

    Public Property EditStatus() As String
        Get
            Return mEditStatus
        End Get
        Set(ByVal value As String)
            mEditStatus = value
        End Set
    End Property

    Public Property IsEdited() As Boolean
        Get
            Return mIsEdited
        End Get
        Set(ByVal value As Boolean)
            mIsEdited = value
        End Set
    End Property

    Protected Overrides Function GetIdValue() As Object
        Return mUniqueID
    End Function

#End Region

#Region " Factory Methods "

    Friend Shared Function GetClaimService(ByVal dr As SafeDataReader) As ClaimService
        Return New ClaimService(dr)
    End Function

    Private Sub New(ByVal dr As SafeDataReader)
        Fetch(dr)
    End Sub

#End Region

#Region " Data Access "

    Private Sub Fetch(ByVal dr As SafeDataReader)
        mUniqueID = dr.GetInt32("DetailNumber")
        mItem = dr.GetInt32("ClaimServiceNumber")
        mTransactionCode = dr.GetString("TransactionCode")
        mCPTCode = dr.GetString("CPTCode")
        mDateFrom = dr.GetDateTime("DateFrom")
        mModifier1 = dr.GetString("Modifier1")
        mModifier2 = dr.GetString("Modifier2")
        mModifier3 = dr.GetString("Modifier3")
        mModifier4 = dr.GetString("Modifier4")
        mDiagnosis1 = dr.GetString("Diagnosis1")
        mDiagnosis2 = dr.GetString("Diagnosis2")
        mDiagnosis3 = dr.GetString("Diagnosis3")
        mDiagnosis4 = dr.GetString("Diagnosis4")
        mUnits = dr.GetFloat("Units")
        mAmount = dr.GetDecimal("Amount")
    End Sub

#End Region

End Class
