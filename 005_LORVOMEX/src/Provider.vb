Imports System.Data.SqlClient
Imports Csla
Imports Csla.Data
Imports Csla.Validation

''' <summary>
''' Child business object for one of the practice's own providers: a row of pmPartners in the
''' practice SQL Server database (the table ReferringPickList lists them from), keyed by p_Auto_Key,
''' the provider code. It is saved through Providers.
''' </summary>
<Serializable()> _
Public Class Provider
    Inherits Csla.BusinessBase(Of Provider)

#Region " Private Members "

    Private mKey As String = ""
    Private mCode As String = ""
    Private mLastName As String = ""
    Private mFirstName As String = ""
    Private mInitial As String = ""

#End Region

#Region " Business Methods "

    Protected Overrides Function GetIdValue() As Object
        Return mCode
    End Function

    ''' <summary>The provider code (p_Auto_Key).</summary>
    Public Property Code() As String
        Get
            Return mCode
        End Get
        Set(ByVal Value As String)
            If mCode <> Value Then
                mCode = Value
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

    Public Property Initial() As String
        Get
            Return mInitial
        End Get
        Set(ByVal Value As String)
            If mInitial <> Value Then
                mInitial = Value
                PropertyHasChanged()
            End If
        End Set
    End Property

    ''' <summary>The code is the row's key, so it may not be empty.</summary>
    Protected Overrides Sub AddBusinessRules()
        ValidationRules.AddRule(AddressOf CommonRules.StringRequired, "Code")
    End Sub

#End Region

#Region " Factory Methods "

    ''' <summary>A new provider, through the data portal so that its rules are checked at once.</summary>
    Friend Shared Function NewProvider() As Provider
        Return Csla.DataPortal.Create(Of Provider)()
    End Function

    Friend Shared Function GetProvider(ByVal dr As SafeDataReader) As Provider
        Return New Provider(dr)
    End Function

#End Region

#Region " Constructors "

    Private Sub New()
    End Sub

    Private Sub New(ByVal dr As SafeDataReader)
        MarkAsChild()
        mKey = dr.GetString("p_Auto_Key")
        mCode = mKey
        mLastName = dr.GetString("p_lname")
        mFirstName = dr.GetString("p_fname")
        mInitial = dr.GetString("p_initial")
        MarkOld()
    End Sub

#End Region

#Region " Data Access "

    Protected Overrides Sub DataPortal_Create()
        MarkAsChild()
    End Sub

    Friend Sub Insert(ByVal parent As Providers)
        Using cm As SqlCommand = NewCommand()
            cm.CommandText = "INSERT INTO pmPartners (p_Auto_Key, p_lname, p_fname, p_initial) VALUES (@code, @lname, @fname, @initial)"
            cm.Connection.Open()
            cm.ExecuteNonQuery()
            cm.Connection.Close()
        End Using
        mKey = mCode
        MarkOld()
    End Sub

    ''' <summary>Finds the row by the code it was read with, so a changed code is written too.</summary>
    Friend Sub Update(ByVal parent As Providers)
        If Not IsDirty Then Return
        Using cm As SqlCommand = NewCommand()
            cm.CommandText = "UPDATE pmPartners SET p_Auto_Key = @code, p_lname = @lname, p_fname = @fname, p_initial = @initial WHERE p_Auto_Key = @key"
            cm.Parameters.AddWithValue("@key", mKey)
            cm.Connection.Open()
            cm.ExecuteNonQuery()
            cm.Connection.Close()
        End Using
        mKey = mCode
        MarkOld()
    End Sub

    Private Function NewCommand() As SqlCommand
        Dim cm As New SqlCommand
        cm.Connection = New SqlConnection(CMLibrary.Declares.db.PracticeConnectionString)
        cm.CommandType = CommandType.Text
        cm.Parameters.AddWithValue("@code", mCode)
        cm.Parameters.AddWithValue("@lname", mLastName)
        cm.Parameters.AddWithValue("@fname", mFirstName)
        cm.Parameters.AddWithValue("@initial", mInitial)
        Return cm
    End Function

#End Region

End Class
