Imports System.Data.SqlClient
Imports Csla
Imports Csla.Data

''' <summary>
''' Child business object for one insurance payer of the practice SQL Server database. It is loaded
''' by Payers from the columns Payers' SQL names and saved through that list.
''' </summary>
<Serializable()> _
Public Class Payer
    Inherits Csla.BusinessBase(Of Payer)

#Region " Private Members "

    Private mCode As String = ""
    Private mName As String = ""
    Private mAddressName As String = ""
    Private mAddressLine1 As String = ""
    Private mAddressLine2 As String = ""
    Private mCity As String = ""
    Private mState As String = ""
    Private mZip As String = ""
    Private mPhone As String = ""
    Private mUsersRule As Guid = Guid.Empty
    Private mUseMCD As Boolean = False
    Private mUseCCI As Boolean = False
    Private mUseCommon As Boolean = False
    Private mUseCustom As Boolean = False
    Private mValidateProcs As Boolean = False
    Private mValidateDiags As Boolean = False
    Private mUseGlobals As Boolean = False
    ''' <summary>
    ''' Payers' SQL has no column for it, so it keeps its empty default and the posting code takes
    ''' its "no DestinationID" branches.
    ''' </summary>
    Private mDestinationID As String = ""

#End Region

#Region " Business Methods "

    Protected Overrides Function GetIdValue() As Object
        Return mCode
    End Function

    ''' <summary>
    ''' The InsuranceCode. It is the key of every statement Insert and Update run, so it cannot be
    ''' changed.
    ''' </summary>
    Public ReadOnly Property Code() As String
        Get
            Return mCode
        End Get
    End Property

    Public Property Name() As String
        Get
            Return mName
        End Get
        Set(ByVal Value As String)
            If mName <> Value Then
                mName = Value
                PropertyHasChanged()
            End If
        End Set
    End Property

    Public Property AddressName() As String
        Get
            Return mAddressName
        End Get
        Set(ByVal Value As String)
            If mAddressName <> Value Then
                mAddressName = Value
                PropertyHasChanged()
            End If
        End Set
    End Property

    Public Property AddressLine1() As String
        Get
            Return mAddressLine1
        End Get
        Set(ByVal Value As String)
            If mAddressLine1 <> Value Then
                mAddressLine1 = Value
                PropertyHasChanged()
            End If
        End Set
    End Property

    Public Property AddressLine2() As String
        Get
            Return mAddressLine2
        End Get
        Set(ByVal Value As String)
            If mAddressLine2 <> Value Then
                mAddressLine2 = Value
                PropertyHasChanged()
            End If
        End Set
    End Property

    Public Property City() As String
        Get
            Return mCity
        End Get
        Set(ByVal Value As String)
            If mCity <> Value Then
                mCity = Value
                PropertyHasChanged()
            End If
        End Set
    End Property

    Public Property State() As String
        Get
            Return mState
        End Get
        Set(ByVal Value As String)
            If mState <> Value Then
                mState = Value
                PropertyHasChanged()
            End If
        End Set
    End Property

    Public Property Zip() As String
        Get
            Return mZip
        End Get
        Set(ByVal Value As String)
            If mZip <> Value Then
                mZip = Value
                PropertyHasChanged()
            End If
        End Set
    End Property

    Public Property Phone() As String
        Get
            Return mPhone
        End Get
        Set(ByVal Value As String)
            If mPhone <> Value Then
                mPhone = Value
                PropertyHasChanged()
            End If
        End Set
    End Property

    Public Property UsersRule() As Guid
        Get
            Return mUsersRule
        End Get
        Set(ByVal Value As Guid)
            If Not mUsersRule.Equals(Value) Then
                mUsersRule = Value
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

    Public ReadOnly Property DestinationID() As String
        Get
            Return mDestinationID
        End Get
    End Property

#End Region

#Region " Factory Methods "

    Friend Shared Function GetPayer(ByVal dr As SafeDataReader) As Payer
        Return New Payer(dr)
    End Function

#End Region

#Region " Constructors "

    ''' <summary>
    ''' Marked as a child, so it is saved only through Payers.
    ''' </summary>
    Private Sub New(ByVal dr As SafeDataReader)
        MarkAsChild()
        Fetch(dr)
    End Sub

#End Region

#Region " Data Access "

    ''' <summary>
    ''' Reads the aliases of Payers' SQL. A payer without an InsuranceAddress row reads its address
    ''' columns back as empty strings through SafeDataReader.
    ''' </summary>
    Private Sub Fetch(ByVal dr As SafeDataReader)
        mCode = dr.GetString("Code")
        mName = dr.GetString("Name")
        mAddressName = dr.GetString("Address Name")
        mAddressLine1 = dr.GetString("Address Line 1")
        mAddressLine2 = dr.GetString("Address Line 2")
        mCity = dr.GetString("City")
        mState = dr.GetString("State")
        mZip = dr.GetString("Zip")
        mPhone = dr.GetString("Phone")
        mUsersRule = dr.GetGuidString("Users Rule")
        mUseMCD = dr.GetBoolean("UseMCD")
        mUseCCI = dr.GetBoolean("UseCCI")
        mUseCommon = dr.GetBoolean("UseCommon")
        mUseCustom = dr.GetBoolean("UseCustom")
        mValidateProcs = dr.GetBoolean("ValidateProcs")
        mValidateDiags = dr.GetBoolean("ValidateDiags")
        mUseGlobals = dr.GetBoolean("UseGlobals")
        MarkOld()
    End Sub

    ' Called by Payers.DataPortal_Update.
    Friend Sub Insert(ByVal parent As Payers)
        Using cm As SqlCommand = NewCommand()
            cm.CommandText = "INSERT INTO Insurance (InsuranceCode, InsuranceName, AddressName) " & _
                             "VALUES (@Code, @Name, @AddressName)"
            cm.Connection.Open()
            cm.ExecuteNonQuery()
            SaveDetails(cm)
            cm.Connection.Close()
        End Using
        MarkOld()
    End Sub

    ' Called by Payers.DataPortal_Update.
    Friend Sub Update(ByVal parent As Payers)
        If Not IsDirty Then Return
        Using cm As SqlCommand = NewCommand()
            cm.CommandText = "UPDATE Insurance SET InsuranceName = @Name, AddressName = @AddressName " & _
                             "WHERE InsuranceCode = @Code"
            cm.Connection.Open()
            cm.ExecuteNonQuery()
            SaveDetails(cm)
            cm.Connection.Close()
        End Using
        MarkOld()
    End Sub

    ''' <summary>
    ''' Payers.CanDeleteObject is always False, as it is for the other lists of this part, so a
    ''' removed payer is not deleted from the practice database (as PIN and Claim do).
    ''' </summary>
    Friend Sub DeleteSelf()
    End Sub

    ''' <summary>
    ''' A command on a new practice connection holding every value Insert and Update write. Each
    ''' statement uses the parameters it names.
    ''' </summary>
    Private Function NewCommand() As SqlCommand
        Dim cm As New SqlCommand
        cm.Connection = New SqlConnection(CMLibrary.Declares.db.PracticeConnectionString)
        cm.CommandType = CommandType.Text
        cm.Parameters.AddWithValue("@Code", mCode)
        cm.Parameters.AddWithValue("@Name", mName)
        cm.Parameters.AddWithValue("@AddressName", mAddressName)
        cm.Parameters.AddWithValue("@AddressLine1", mAddressLine1)
        cm.Parameters.AddWithValue("@AddressLine2", mAddressLine2)
        cm.Parameters.AddWithValue("@City", mCity)
        cm.Parameters.AddWithValue("@State", mState)
        cm.Parameters.AddWithValue("@Zip", mZip)
        cm.Parameters.AddWithValue("@Phone", mPhone)
        cm.Parameters.AddWithValue("@UsersRule", mUsersRule.ToString)
        cm.Parameters.AddWithValue("@UseMCD", mUseMCD)
        cm.Parameters.AddWithValue("@UseCCI", mUseCCI)
        cm.Parameters.AddWithValue("@UseCommon", mUseCommon)
        cm.Parameters.AddWithValue("@UseCustom", mUseCustom)
        cm.Parameters.AddWithValue("@ValidateProcs", mValidateProcs)
        cm.Parameters.AddWithValue("@ValidateDiags", mValidateDiags)
        cm.Parameters.AddWithValue("@UseGlobals", mUseGlobals)
        Return cm
    End Function

    ''' <summary>
    ''' The address row is updated, or added when the payer has none (Payers reads it through a
    ''' LEFT JOIN). The edit flags are written to the payer's existing InsurancePayerCommunication
    ''' rows; no row is added there, as no PayerTypeCode other than 'ELIG' is known.
    ''' </summary>
    Private Sub SaveDetails(ByVal cm As SqlCommand)
        cm.CommandText = "UPDATE InsuranceAddress SET AddressLine1 = @AddressLine1, AddressLine2 = @AddressLine2, " & _
                         "City = @City, State = @State, Zip = @Zip, Phone = @Phone " & _
                         "WHERE InsuranceCode = @Code"
        If cm.ExecuteNonQuery() = 0 Then
            cm.CommandText = "INSERT INTO InsuranceAddress (InsuranceCode, AddressLine1, AddressLine2, City, State, Zip, Phone) " & _
                             "VALUES (@Code, @AddressLine1, @AddressLine2, @City, @State, @Zip, @Phone)"
            cm.ExecuteNonQuery()
        End If

        cm.CommandText = "UPDATE InsurancePayerCommunication SET UsersRule = @UsersRule, UseMCD = @UseMCD, " & _
                         "UseCCI = @UseCCI, UseCommon = @UseCommon, UseCustom = @UseCustom, " & _
                         "ValidateProcs = @ValidateProcs, ValidateDiags = @ValidateDiags, UseGlobals = @UseGlobals " & _
                         "WHERE InsuranceCode = @Code"
        cm.ExecuteNonQuery()
    End Sub

#End Region

End Class
