Imports System.Data.SqlClient
Imports Csla
Imports Csla.Data

''' <summary>
''' Child business object for one row of referring_provider in the practice SQL Server database. It
''' holds the columns ReferringProviders' SQL reads and is saved through that list.
''' </summary>
<Serializable()> _
Public Class ReferringProvider
    Inherits Csla.BusinessBase(Of ReferringProvider)

#Region " Private Members "

    Private mRpID As Integer = 0
    Private mName As String = ""
    Private mLastName As String = ""
    Private mFirstName As String = ""
    Private mMiddleName As String = ""
    Private mSuffix As String = ""
    Private mTitle As String = ""
    Private mDegree As String = ""
    Private mAddress1 As String = ""
    Private mAddress2 As String = ""
    Private mCity As String = ""
    Private mState As String = ""
    Private mZip As String = ""
    Private mPhone As String = ""
    Private mPhone2 As String = ""
    Private mFax As String = ""
    Private mNotes As String = ""
    Private mGroupID As Integer = 0
    Private mReferralSourceID As Integer = 0
    Private mNumberToFax As String = ""
    Private mNumberToPrint As String = ""
    Private mNPI As String = ""
    Private mInsurerCode As String = ""
    Private mPIN As String = ""
    Private mGroupPIN As String = ""
    Private mID As String = ""
    Private mTaxonomy As String = ""
    Private mTaxonomy1 As String = ""
    Private mTaxonomy2 As String = ""
    Private mUserName As String = ""
    Private mLicenseState As String = ""
    Private mEffectiveDate As Date = Date.MinValue
    Private mIsInsurer As Boolean = False
    Private mSex As String = ""
    Private mRole As String = ""
    Private mEnteredBy As String = ""
    Private mStatus As String = ""
    Private mEmail As String = ""
    Private mDeveloper As String = ""
    Private mUidString As String = ""

#End Region

#Region " Business Methods "

    Protected Overrides Function GetIdValue() As Object
        Return mRpID
    End Function

    ''' <summary>
    ''' The row's key (rp_id). The database assigns it when the row is inserted.
    ''' </summary>
    Public ReadOnly Property RpID() As Integer
        Get
            Return mRpID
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

    Public Property LastName() As String
        Get
            Return mLastName
        End Get
        Set(ByVal Value As String)
            If mLastName <> Value Then
                mLastName = Value
                PropertyHasChanged()
            End If
        End Set
    End Property

    Public Property FirstName() As String
        Get
            Return mFirstName
        End Get
        Set(ByVal Value As String)
            If mFirstName <> Value Then
                mFirstName = Value
                PropertyHasChanged()
            End If
        End Set
    End Property

    Public Property MiddleName() As String
        Get
            Return mMiddleName
        End Get
        Set(ByVal Value As String)
            If mMiddleName <> Value Then
                mMiddleName = Value
                PropertyHasChanged()
            End If
        End Set
    End Property

    Public Property Suffix() As String
        Get
            Return mSuffix
        End Get
        Set(ByVal Value As String)
            If mSuffix <> Value Then
                mSuffix = Value
                PropertyHasChanged()
            End If
        End Set
    End Property

    Public Property Title() As String
        Get
            Return mTitle
        End Get
        Set(ByVal Value As String)
            If mTitle <> Value Then
                mTitle = Value
                PropertyHasChanged()
            End If
        End Set
    End Property

    Public Property Degree() As String
        Get
            Return mDegree
        End Get
        Set(ByVal Value As String)
            If mDegree <> Value Then
                mDegree = Value
                PropertyHasChanged()
            End If
        End Set
    End Property

    Public Property Address1() As String
        Get
            Return mAddress1
        End Get
        Set(ByVal Value As String)
            If mAddress1 <> Value Then
                mAddress1 = Value
                PropertyHasChanged()
            End If
        End Set
    End Property

    Public Property Address2() As String
        Get
            Return mAddress2
        End Get
        Set(ByVal Value As String)
            If mAddress2 <> Value Then
                mAddress2 = Value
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

    Public Property Phone2() As String
        Get
            Return mPhone2
        End Get
        Set(ByVal Value As String)
            If mPhone2 <> Value Then
                mPhone2 = Value
                PropertyHasChanged()
            End If
        End Set
    End Property

    Public Property Fax() As String
        Get
            Return mFax
        End Get
        Set(ByVal Value As String)
            If mFax <> Value Then
                mFax = Value
                PropertyHasChanged()
            End If
        End Set
    End Property

    Public Property Notes() As String
        Get
            Return mNotes
        End Get
        Set(ByVal Value As String)
            If mNotes <> Value Then
                mNotes = Value
                PropertyHasChanged()
            End If
        End Set
    End Property

    Public Property GroupID() As Integer
        Get
            Return mGroupID
        End Get
        Set(ByVal Value As Integer)
            If mGroupID <> Value Then
                mGroupID = Value
                PropertyHasChanged()
            End If
        End Set
    End Property

    Public Property ReferralSourceID() As Integer
        Get
            Return mReferralSourceID
        End Get
        Set(ByVal Value As Integer)
            If mReferralSourceID <> Value Then
                mReferralSourceID = Value
                PropertyHasChanged()
            End If
        End Set
    End Property

    Public Property NumberToFax() As String
        Get
            Return mNumberToFax
        End Get
        Set(ByVal Value As String)
            If mNumberToFax <> Value Then
                mNumberToFax = Value
                PropertyHasChanged()
            End If
        End Set
    End Property

    Public Property NumberToPrint() As String
        Get
            Return mNumberToPrint
        End Get
        Set(ByVal Value As String)
            If mNumberToPrint <> Value Then
                mNumberToPrint = Value
                PropertyHasChanged()
            End If
        End Set
    End Property

    Public Property NPI() As String
        Get
            Return mNPI
        End Get
        Set(ByVal Value As String)
            If mNPI <> Value Then
                mNPI = Value
                PropertyHasChanged()
            End If
        End Set
    End Property

    Public Property InsurerCode() As String
        Get
            Return mInsurerCode
        End Get
        Set(ByVal Value As String)
            If mInsurerCode <> Value Then
                mInsurerCode = Value
                PropertyHasChanged()
            End If
        End Set
    End Property

    Public Property PIN() As String
        Get
            Return mPIN
        End Get
        Set(ByVal Value As String)
            If mPIN <> Value Then
                mPIN = Value
                PropertyHasChanged()
            End If
        End Set
    End Property

    Public Property GroupPIN() As String
        Get
            Return mGroupPIN
        End Get
        Set(ByVal Value As String)
            If mGroupPIN <> Value Then
                mGroupPIN = Value
                PropertyHasChanged()
            End If
        End Set
    End Property

    Public Property ID() As String
        Get
            Return mID
        End Get
        Set(ByVal Value As String)
            If mID <> Value Then
                mID = Value
                PropertyHasChanged()
            End If
        End Set
    End Property

    Public Property Taxonomy() As String
        Get
            Return mTaxonomy
        End Get
        Set(ByVal Value As String)
            If mTaxonomy <> Value Then
                mTaxonomy = Value
                PropertyHasChanged()
            End If
        End Set
    End Property

    Public Property Taxonomy1() As String
        Get
            Return mTaxonomy1
        End Get
        Set(ByVal Value As String)
            If mTaxonomy1 <> Value Then
                mTaxonomy1 = Value
                PropertyHasChanged()
            End If
        End Set
    End Property

    Public Property Taxonomy2() As String
        Get
            Return mTaxonomy2
        End Get
        Set(ByVal Value As String)
            If mTaxonomy2 <> Value Then
                mTaxonomy2 = Value
                PropertyHasChanged()
            End If
        End Set
    End Property

    Public Property UserName() As String
        Get
            Return mUserName
        End Get
        Set(ByVal Value As String)
            If mUserName <> Value Then
                mUserName = Value
                PropertyHasChanged()
            End If
        End Set
    End Property

    Public Property LicenseState() As String
        Get
            Return mLicenseState
        End Get
        Set(ByVal Value As String)
            If mLicenseState <> Value Then
                mLicenseState = Value
                PropertyHasChanged()
            End If
        End Set
    End Property

    Public Property EffectiveDate() As Date
        Get
            Return mEffectiveDate
        End Get
        Set(ByVal Value As Date)
            If Not mEffectiveDate.Equals(Value) Then
                mEffectiveDate = Value
                PropertyHasChanged()
            End If
        End Set
    End Property

    Public Property IsInsurer() As Boolean
        Get
            Return mIsInsurer
        End Get
        Set(ByVal Value As Boolean)
            If mIsInsurer <> Value Then
                mIsInsurer = Value
                PropertyHasChanged()
            End If
        End Set
    End Property

    Public Property Sex() As String
        Get
            Return mSex
        End Get
        Set(ByVal Value As String)
            If mSex <> Value Then
                mSex = Value
                PropertyHasChanged()
            End If
        End Set
    End Property

    Public Property Role() As String
        Get
            Return mRole
        End Get
        Set(ByVal Value As String)
            If mRole <> Value Then
                mRole = Value
                PropertyHasChanged()
            End If
        End Set
    End Property

    Public Property EnteredBy() As String
        Get
            Return mEnteredBy
        End Get
        Set(ByVal Value As String)
            If mEnteredBy <> Value Then
                mEnteredBy = Value
                PropertyHasChanged()
            End If
        End Set
    End Property

    Public Property Status() As String
        Get
            Return mStatus
        End Get
        Set(ByVal Value As String)
            If mStatus <> Value Then
                mStatus = Value
                PropertyHasChanged()
            End If
        End Set
    End Property

    Public Property Email() As String
        Get
            Return mEmail
        End Get
        Set(ByVal Value As String)
            If mEmail <> Value Then
                mEmail = Value
                PropertyHasChanged()
            End If
        End Set
    End Property

    Public Property Developer() As String
        Get
            Return mDeveloper
        End Get
        Set(ByVal Value As String)
            If mDeveloper <> Value Then
                mDeveloper = Value
                PropertyHasChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' uid1 as the text ReferringProviders' SQL converts it to. It is never written back.
    ''' </summary>
    Public ReadOnly Property UidString() As String
        Get
            Return mUidString
        End Get
    End Property

#End Region

#Region " Factory Methods "

    ''' <summary>A new, active referring provider of the ReferringProviders list (a child, saved through the list).</summary>
    Friend Shared Function NewReferringProvider() As ReferringProvider
        Return Csla.DataPortal.Create(Of ReferringProvider)()
    End Function

    Friend Shared Function GetReferringProvider(ByVal dr As SafeDataReader) As ReferringProvider
        Return New ReferringProvider(dr)
    End Function

#End Region

#Region " Constructors "

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Marked as a child, so it is saved only through ReferringProviders.
    ''' </summary>
    Private Sub New(ByVal dr As SafeDataReader)
        MarkAsChild()
        Fetch(dr)
    End Sub

#End Region

#Region " Data Access "

    Protected Overrides Sub DataPortal_Create()
        MarkAsChild()
        mStatus = "ACTIVE"
    End Sub

    Private Sub Fetch(ByVal dr As SafeDataReader)
        mRpID = dr.GetInt32("rp_id")
        mName = dr.GetString("name")
        mLastName = dr.GetString("last_name")
        mFirstName = dr.GetString("first_name")
        mMiddleName = dr.GetString("middle_name")
        mSuffix = dr.GetString("suffix")
        mTitle = dr.GetString("title")
        mDegree = dr.GetString("degree")
        mAddress1 = dr.GetString("address1")
        mAddress2 = dr.GetString("address2")
        mCity = dr.GetString("city")
        mState = dr.GetString("state")
        mZip = dr.GetString("zip")
        mPhone = dr.GetString("phone")
        mPhone2 = dr.GetString("phone2")
        mFax = dr.GetString("fax")
        mNotes = dr.GetString("notes")
        mGroupID = dr.GetInt32("group_id")
        mReferralSourceID = dr.GetInt32("referralsource_id")
        mNumberToFax = dr.GetString("number_to_fax")
        mNumberToPrint = dr.GetString("number_to_print")
        mNPI = dr.GetString("NPI")
        mInsurerCode = dr.GetString("insurercode")
        mPIN = dr.GetString("PIN")
        mGroupPIN = dr.GetString("GroupPIN")
        mID = dr.GetString("ID")
        mTaxonomy = dr.GetString("taxonomy")
        mTaxonomy1 = dr.GetString("taxonomy1")
        mTaxonomy2 = dr.GetString("taxonomy2")
        mUserName = dr.GetString("username")
        mLicenseState = dr.GetString("license_state")
        mEffectiveDate = dr.GetDateTime("effective_date")
        mIsInsurer = dr.GetBoolean("isinsurer")
        mSex = dr.GetString("sex")
        mRole = dr.GetString("role")
        mEnteredBy = dr.GetString("enteredby")
        mStatus = dr.GetString("status")
        mEmail = dr.GetString("email")
        mDeveloper = dr.GetString("developer")
        mUidString = dr.GetString("uidstring")
        MarkOld()
    End Sub

    ''' <summary>
    ''' Inserts the row without rp_id and reads back the key the database gave it, so a later
    ''' Update finds the row.
    ''' </summary>
    Friend Sub Insert(ByVal parent As ReferringProviders)
        Using cm As SqlCommand = NewCommand()
            cm.CommandText = "INSERT INTO referring_provider (" & _
                             "name, last_name, first_name, middle_name, suffix, title, degree, address1, " & _
                             "address2, city, state, zip, phone, phone2, fax, notes, " & _
                             "group_id, referralsource_id, number_to_fax, number_to_print, NPI, insurercode, PIN, GroupPIN, " & _
                             "ID, taxonomy, taxonomy1, taxonomy2, username, license_state, effective_date, isinsurer, " & _
                             "sex, role, enteredby, status, email, developer) " & _
                             "VALUES (" & _
                             "@name, @last_name, @first_name, @middle_name, @suffix, @title, @degree, @address1, " & _
                             "@address2, @city, @state, @zip, @phone, @phone2, @fax, @notes, " & _
                             "@group_id, @referralsource_id, @number_to_fax, @number_to_print, @NPI, @insurercode, @PIN, @GroupPIN, " & _
                             "@ID, @taxonomy, @taxonomy1, @taxonomy2, @username, @license_state, @effective_date, @isinsurer, " & _
                             "@sex, @role, @enteredby, @status, @email, @developer)"
            cm.Connection.Open()
            cm.ExecuteNonQuery()
            cm.Parameters.Clear()
            cm.CommandText = "SELECT MAX(rp_id) FROM referring_provider"
            mRpID = CInt(cm.ExecuteScalar)
            cm.Connection.Close()
        End Using
        MarkOld()
    End Sub

    Friend Sub Update(ByVal parent As ReferringProviders)
        If Not IsDirty Then Return
        Using cm As SqlCommand = NewCommand()
            cm.CommandText = "UPDATE referring_provider SET " & _
                             "name = @name, last_name = @last_name, first_name = @first_name, middle_name = @middle_name, suffix = @suffix, " & _
                             "title = @title, degree = @degree, address1 = @address1, address2 = @address2, city = @city, " & _
                             "state = @state, zip = @zip, phone = @phone, phone2 = @phone2, fax = @fax, " & _
                             "notes = @notes, group_id = @group_id, referralsource_id = @referralsource_id, number_to_fax = @number_to_fax, number_to_print = @number_to_print, " & _
                             "NPI = @NPI, insurercode = @insurercode, PIN = @PIN, GroupPIN = @GroupPIN, ID = @ID, " & _
                             "taxonomy = @taxonomy, taxonomy1 = @taxonomy1, taxonomy2 = @taxonomy2, username = @username, license_state = @license_state, " & _
                             "effective_date = @effective_date, isinsurer = @isinsurer, sex = @sex, role = @role, enteredby = @enteredby, " & _
                             "status = @status, email = @email, developer = @developer " & _
                             "WHERE rp_id = @rp_id"
            cm.Parameters.AddWithValue("@rp_id", mRpID)
            cm.Connection.Open()
            cm.ExecuteNonQuery()
            cm.Connection.Close()
        End Using
        MarkOld()
    End Sub

    ''' <summary>
    ''' ReferringProviders.CanDeleteObject is always False, so a removed provider keeps its row (as
    ''' PIN and Claim do).
    ''' </summary>
    Friend Sub DeleteSelf()
    End Sub

    ''' <summary>
    ''' A command on a new practice connection holding the value of every column Insert and Update
    ''' write. An unset effective date (Date.MinValue, as SafeDataReader reads a null) is written
    ''' as null.
    ''' </summary>
    Private Function NewCommand() As SqlCommand
        Dim cm As New SqlCommand
        cm.Connection = New SqlConnection(CMLibrary.Declares.db.PracticeConnectionString)
        cm.CommandType = CommandType.Text
        cm.Parameters.AddWithValue("@name", mName)
        cm.Parameters.AddWithValue("@last_name", mLastName)
        cm.Parameters.AddWithValue("@first_name", mFirstName)
        cm.Parameters.AddWithValue("@middle_name", mMiddleName)
        cm.Parameters.AddWithValue("@suffix", mSuffix)
        cm.Parameters.AddWithValue("@title", mTitle)
        cm.Parameters.AddWithValue("@degree", mDegree)
        cm.Parameters.AddWithValue("@address1", mAddress1)
        cm.Parameters.AddWithValue("@address2", mAddress2)
        cm.Parameters.AddWithValue("@city", mCity)
        cm.Parameters.AddWithValue("@state", mState)
        cm.Parameters.AddWithValue("@zip", mZip)
        cm.Parameters.AddWithValue("@phone", mPhone)
        cm.Parameters.AddWithValue("@phone2", mPhone2)
        cm.Parameters.AddWithValue("@fax", mFax)
        cm.Parameters.AddWithValue("@notes", mNotes)
        cm.Parameters.AddWithValue("@group_id", mGroupID)
        cm.Parameters.AddWithValue("@referralsource_id", mReferralSourceID)
        cm.Parameters.AddWithValue("@number_to_fax", mNumberToFax)
        cm.Parameters.AddWithValue("@number_to_print", mNumberToPrint)
        cm.Parameters.AddWithValue("@NPI", mNPI)
        cm.Parameters.AddWithValue("@insurercode", mInsurerCode)
        cm.Parameters.AddWithValue("@PIN", mPIN)
        cm.Parameters.AddWithValue("@GroupPIN", mGroupPIN)
        cm.Parameters.AddWithValue("@ID", mID)
        cm.Parameters.AddWithValue("@taxonomy", mTaxonomy)
        cm.Parameters.AddWithValue("@taxonomy1", mTaxonomy1)
        cm.Parameters.AddWithValue("@taxonomy2", mTaxonomy2)
        cm.Parameters.AddWithValue("@username", mUserName)
        cm.Parameters.AddWithValue("@license_state", mLicenseState)
        If mEffectiveDate = Date.MinValue Then
            cm.Parameters.AddWithValue("@effective_date", DBNull.Value)
        Else
            cm.Parameters.AddWithValue("@effective_date", mEffectiveDate)
        End If
        cm.Parameters.AddWithValue("@isinsurer", mIsInsurer)
        cm.Parameters.AddWithValue("@sex", mSex)
        cm.Parameters.AddWithValue("@role", mRole)
        cm.Parameters.AddWithValue("@enteredby", mEnteredBy)
        cm.Parameters.AddWithValue("@status", mStatus)
        cm.Parameters.AddWithValue("@email", mEmail)
        cm.Parameters.AddWithValue("@developer", mDeveloper)
        Return cm
    End Function

#End Region

End Class
