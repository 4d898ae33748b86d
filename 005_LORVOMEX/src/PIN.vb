' Represents one payer-address row, which links an insurer code and an address code to an ID
' number and a qualifier, as a child business object. NewPIN creates an empty one, and GetPIN
' loads one from a reader through Fetch; persistence then goes through Insert, Update or
' DeleteSelf. Fetch, Insert and Update each copy the current codes into the original-code fields
' and end with MarkOld, so the next save takes the update path and finds the stored row.
' FetchNames fills the two read-only names for an object built in memory, and Exists runs a count
' query through the data portal.
Imports System.Data.SqlClient
Imports Csla
Imports Csla.Data
Imports Csla.Validation

<Serializable()> _
Public Class PIN
    Inherits Csla.BusinessBase(Of PIN)

    ''' <summary>
    ''' The two key codes; together they form the identity and are what ExistsCommand counts on.
    ''' </summary>
    Private mInsuranceCode As String = ""
    Private mAddressCode As String = ""
    ''' <summary>
    ''' Exposed as PinNumber and stored in the Insurer_ID column.
    ''' </summary>
    Private mInsuranceID As String = ""
    ''' <summary>
    ''' Exposed as PinQualifier and stored in the IDQualifier column.
    ''' </summary>
    Private mIDQualifier As String = ""
    ''' <summary>
    ''' Display names only: set by Fetch or FetchNames and never written back to the database.
    ''' </summary>
    Private mAddressName As String = ""
    Private mInsuranceName As String = ""
    ''' <summary>
    ''' Codes as last read or written. Update matches the stored row on these, so they stay empty on
    ''' a new object until Insert sets them.
    ''' </summary>
    Private mOriginalInsuranceCode As String = ""
    Private mOriginalAddressCode As String = ""


#Region " Business Methods "

 
    ''' <summary>
    ''' Shows only the two codes, not the ID number or qualifier.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return "Insurance Code: " & mInsuranceCode & " AddressCode: " & mAddressCode
    End Function


    ''' <summary>
    ''' The identity is the insurer code's length and a colon, then the two codes. For example,
    ''' insurer "AB" at address "MAIN" gives "2:ABMAIN".
    ''' </summary>
    Protected Overrides Function GetIdValue() As Object
        Dim s As String = mInsuranceCode.Length.ToString() & ":" & mInsuranceCode & mAddressCode
        Return s
    End Function


    Public Property InsuranceCode() As String
        Get
            Return mInsuranceCode
        End Get
        Set(ByVal Value As String)
            ' Assigning the same value leaves the object clean; only a real change calls
            ' PropertyHasChanged, which marks the object dirty and rechecks this property's rules.
            If mInsuranceCode <> Value Then
                mInsuranceCode = Value
                PropertyHasChanged()
            End If
        End Set
    End Property

    Public Property AddressCode() As String
        Get
            Return mAddressCode
        End Get
        Set(ByVal Value As String)
            If mAddressCode <> Value Then
                mAddressCode = Value
                PropertyHasChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' The validation rules refer to this property name, not to the field name behind it.
    ''' </summary>
    Public Property PinNumber() As String
        Get
            Return mInsuranceID
        End Get
        Set(ByVal Value As String)
            If mInsuranceID <> Value Then
                mInsuranceID = Value
                PropertyHasChanged()
            End If
        End Set
    End Property

    Public Property PinQualifier() As String
        Get
            Return mIDQualifier
        End Get
        Set(ByVal Value As String)
            If mIDQualifier <> Value Then
                mIDQualifier = Value
                PropertyHasChanged()
            End If
        End Set
    End Property

    Public ReadOnly Property AddressName() As String
        Get
            Return mAddressName
        End Get
    End Property

    Public ReadOnly Property InsuranceName() As String
        Get
            Return mInsuranceName
        End Get
    End Property


  
    ''' <summary>
    ''' Both codes are required, while the ID number and qualifier may be empty. Maximum lengths are
    ''' 14 for the address code, 2 for the insurer code and 9 each for number and qualifier, so an
    ''' insurer code of "ABC" breaks its rule.
    ''' </summary>
    Protected Overrides Sub AddBusinessRules()

        ValidationRules.AddRule(AddressOf CommonRules.StringRequired, "AddressCode")
        ValidationRules.AddRule(AddressOf CommonRules.StringRequired, "InsuranceCode")
        ValidationRules.AddRule(AddressOf CommonRules.StringMaxLength, New CommonRules.MaxLengthRuleArgs("AddressCode", 14))
        ValidationRules.AddRule(AddressOf CommonRules.StringMaxLength, New CommonRules.MaxLengthRuleArgs("PinNumber", 9))
        ValidationRules.AddRule(AddressOf CommonRules.StringMaxLength, New CommonRules.MaxLengthRuleArgs("PinQualifier", 9))
        ValidationRules.AddRule(AddressOf CommonRules.StringMaxLength, New CommonRules.MaxLengthRuleArgs("InsuranceCode", 2))

    End Sub

  
    Protected Overrides Sub AddAuthorizationRules()

        Dim roles As String() = New String() {"", "", ""}

    End Sub

    ''' <summary>
    ''' The result starts False and becomes True when the current user is in any of the three listed
    ''' roles. CanGetObject and CanEditObject check the same three roles.
    ''' </summary>
    Public Shared Function CanAddObject() As Boolean

         Dim result As Boolean
        If Csla.ApplicationContext.User.IsInRole("SystemSupervisor") Then
            result = True
        End If
        If Csla.ApplicationContext.User.IsInRole("SystemAdministrator") Then
            result = True
        End If
        If Csla.ApplicationContext.User.IsInRole("KareoAdministrator") Then
            result = True
        End If
        
        Return result
    End Function

    Public Shared Function CanGetObject() As Boolean
         Dim result As Boolean
        If Csla.ApplicationContext.User.IsInRole("SystemSupervisor") Then
            result = True
        End If
        If Csla.ApplicationContext.User.IsInRole("SystemAdministrator") Then
            result = True
        End If
        If Csla.ApplicationContext.User.IsInRole("KareoAdministrator") Then
            result = True
        End If
        Return result
    End Function

    Public Shared Function CanEditObject() As Boolean
        Dim result As Boolean
        If Csla.ApplicationContext.User.IsInRole("SystemSupervisor") Then
            result = True
        End If
        If Csla.ApplicationContext.User.IsInRole("SystemAdministrator") Then
            result = True
        End If
        If Csla.ApplicationContext.User.IsInRole("KareoAdministrator") Then
            result = True
        End If
        Return result

    End Function

    ''' <summary>
    ''' Always returns False, whatever the user's roles.
    ''' </summary>
    Public Shared Function CanDeleteObject() As Boolean

        Return False

    End Function

#End Region

#Region " Constructors "

    ''' <summary>
    ''' The role check runs before construction, so an unauthorized caller gets a SecurityException
    ''' and no object.
    ''' </summary>
    Friend Shared Function NewPIN() As PIN

        If Not CanAddObject() Then Throw New System.Security.SecurityException("User not authorized to add an object")
        Return New PIN

    End Function

    ''' <summary>
    ''' Checks the view roles and then loads the new object from the reader's current row.
    ''' </summary>
    Friend Shared Function GetPIN(ByVal dr As Csla.Data.SafeDataReader) As PIN

        If Not CanGetObject() Then Throw New System.Security.SecurityException("User not authorized to view an object")
        Return New PIN(dr)

    End Function

    ''' <summary>
    ''' Marking as a child means the object is not saved on its own but through its parent.
    ''' </summary>
    Private Sub New()
        MarkAsChild()
       
    End Sub

    Private Sub New(ByVal dr As Csla.Data.SafeDataReader)

        MarkAsChild()
        Fetch(dr)

    End Sub

#End Region

#Region " Data Access "

    ''' <summary>
    ''' Reads the current row by column name, and CSLA's SafeDataReader returns an empty string for
    ''' a null column, so the fields stay non-null. It then records the loaded codes as originals
    ''' and calls MarkOld, leaving the object clean so that its next save is an update.
    ''' </summary>
    Public Sub Fetch(ByVal dr As Csla.Data.SafeDataReader)

        ' Value properties
        mAddressCode = dr.GetString("Addresscode")
        mInsuranceCode = dr.GetString("Insurancecode")
        mInsuranceID = dr.GetString("Insurer_ID")
        mInsuranceName = dr.GetString("insurancename")
        mAddressName = dr.GetString("addressname")
        mIDQualifier = dr.GetString("IDQualifier")
        mOriginalInsuranceCode = mInsuranceCode
        mOriginalAddressCode = mAddressCode
        MarkOld()

    End Sub

    ' Called by Transaction.
    Friend Sub Insert(ByVal parent As Object)
        ' Writes only the two codes, the ID number and the qualifier; the two names are not
        ' stored.
        Dim strInsert As String = "INSERT INTO [CustomerData].[dbo].[Payer_Address]" & _
                                                  "([Addresscode]" & _
                                                  ",[Insurancecode]" & _
                                                  ",[Insurer_ID]" & _
                                                  ",[IDQualifier])" & _
                                                  "VALUES (@AddressCode, @Insurance, @InsurerID, @Qualifier)"
        Using cm As New SqlCommand
            cm.Connection = New SqlConnection(CMLibrary.Declares.db.PracticeConnectionString)
            cm.CommandType = CommandType.Text
            cm.CommandText = strInsert
            cm.Parameters.AddWithValue("@AddressCode", mAddressCode)
            cm.Parameters.AddWithValue("@Insurance", mInsuranceCode)
            cm.Parameters.AddWithValue("@InsurerID", mInsuranceID)
            cm.Parameters.AddWithValue("@Qualifier", mIDQualifier)
            cm.Connection.Open()
            cm.ExecuteNonQuery()
            cm.Connection.Close()
        End Using
        ' After the insert, the current codes become the originals, so a later edit updates this
        ' same row rather than missing it.
        mOriginalInsuranceCode = mInsuranceCode
        mOriginalAddressCode = mAddressCode
        MarkOld()

    End Sub

    ' Called by Transaction.
    Friend Sub Update(ByVal parent As Object)

        ' A clean object sends no SQL and leaves its original codes untouched.
        If Not IsDirty Then Return
        ' The WHERE clause matches the two codes as first loaded, so changing either code on a
        ' saved record moves that row to the new codes.
        Dim strUpdate As String = "UPDATE " & _
                                "[CustomerData].[dbo].[Payer_Address] " & _
                                "SET " & _
                                "[Addresscode] = @AddressCode " & _
                                ",[Insurancecode] = @Insurance " & _
                                ",[Insurer_ID] = @InsurerID " & _
                                ",[IDQualifier] = @Qualifier " & _
                                "WHERE [Addresscode]=@OriginalAddressCode And [insurancecode]=@OriginalInsurance"

        Using cn As New SqlConnection(CMLibrary.Declares.db.PracticeConnectionString)
        Using cm As New SqlCommand
        With cm
            .Connection = cn
            .CommandType = CommandType.Text
            .CommandText = strUpdate
            '@InsurerID, @Qualifier, @AddressCode, @Insurance
            .Parameters.AddWithValue("@InsurerID", mInsuranceID)
            .Parameters.AddWithValue("@Qualifier", mIDQualifier)
            .Parameters.AddWithValue("@AddressCode", mAddressCode)
            .Parameters.AddWithValue("@Insurance", mInsuranceCode)
            ' The WHERE parameters take the original codes while the SET parameters take the
            ' current ones. For example, changing the address from "MAIN" to "EAST" matches on
            ' "MAIN" and writes "EAST".
            .Parameters.AddWithValue("@OriginalAddressCode", mOriginalAddressCode)
            .Parameters.AddWithValue("@OriginalInsurance", mOriginalInsuranceCode)

            .Connection.Open()
            .ExecuteNonQuery()
            .Connection.Close()
            .Dispose()
        End With
        End Using
        End Using
        ' Me has no children
        mOriginalInsuranceCode = mInsuranceCode
        mOriginalAddressCode = mAddressCode
        MarkOld()

    End Sub

    ' Called by Transaction.
    Friend Sub DeleteSelf()

        ' Do not do anything because we know
        ' the object is new and, therefore, was
        ' never actually persisted.

    End Sub

#End Region

#Region "Shared Methods"

    ''' <summary>
    ''' Runs ExistsCommand through the data portal and returns True when at least one row has both
    ''' codes.
    ''' </summary>
    Public Shared Function Exists(ByVal Code As String, ByVal Insurance As String) As Boolean
      
        Dim result As ExistsCommand = DataPortal.Execute(Of ExistsCommand)(New ExistsCommand(Code, Insurance))
        Return result.Exists
    End Function

    ''' <summary>
    ''' Looks up each name with its own query on one shared command and sets the private fields
    ''' directly, since the properties are read-only. SingleRow reads at most the first match, and
    ''' when no row is found the name keeps its earlier value.
    ''' </summary>
    Public Shared Sub FetchNames(ByVal newPIN As PIN)
        Using cn As New SqlConnection(CMLibrary.Declares.db.PracticeConnectionString)
        Using cm As New SqlCommand
            cm.Connection = cn
            cm.CommandType = CommandType.Text
            cm.CommandText = "Select Insurancename from Insurers where insurancecode = @Insurance"

            cm.Parameters.AddWithValue("@Insurance", newPIN.InsuranceCode)
            cm.Connection.Open()
            Using dr As New SafeDataReader(cm.ExecuteReader(CommandBehavior.SingleRow))
                If dr.Read Then
                    newPIN.mInsuranceName = dr.GetString("Insurancename")
                End If
                dr.Close()
            End Using
            cm.Connection.Close()
            ' Clearing the parameters stops @Insurance from carrying over into the address query.
            cm.Parameters.Clear()
            cm.CommandText = "Select addressName from PracticeAddresses where addresscode = @Code"
            cm.Parameters.AddWithValue("@Code", newPIN.AddressCode)
            cm.Connection.Open()
            Using dr As New SafeDataReader(cm.ExecuteReader(CommandBehavior.SingleRow))
                If dr.Read Then
                    newPIN.mAddressName = dr.GetString("AddressName")
                End If
                dr.Close()
            End Using
            cm.Connection.Close()
        End Using
        End Using
    End Sub


#End Region

#Region "Criteria"

    ''' <summary>
    ''' Holds a filter string fixed when it is constructed; nothing shown reads it.
    ''' </summary>
    <Serializable()> _
    Private Class Criteria
        Private mFilter As String
        Public ReadOnly Property Filter() As String
            Get
                Return mFilter
            End Get
        End Property
        Public Sub New(ByVal Filter As String)
            mFilter = Filter
        End Sub
    End Class

#End Region

#Region "Needed Commands"
    ''' <summary>
    ''' A serializable command object carries the two codes to wherever the data portal executes it
    ''' and brings the result back in mExists.
    ''' </summary>
    <Serializable()> _
    Private Class ExistsCommand
        Inherits CommandBase

        Private mCode As String = ""
        Private mInsurance As String = ""

        Private mExists As Boolean = False

        Public ReadOnly Property Exists() As Boolean
            Get
                Return mExists
            End Get
        End Property


        Public Sub New(ByVal Code As String, ByVal Insurance As String)
            mCode = Code
            mInsurance = Insurance
        End Sub
        ''' <summary>
        ''' Counts Payer_address rows matching both codes, and any count above zero sets mExists. A
        ''' count of 2 gives True, and a count of 0 gives False.
        ''' </summary>
        Protected Overrides Sub DataPortal_Execute()
            Dim Count As Integer = 0

            Dim cmd As New SqlCommand
            cmd.Connection = New SqlConnection(CMLibrary.Declares.db.PracticeConnectionString)
            cmd.CommandType = CommandType.Text
            cmd.CommandText = "SELECT count(*) FROM [CustomerData].[dbo].[Payer_address] where addresscode = @Code and insurancecode = @Insurance"
            cmd.Parameters.AddWithValue("@Code", mCode)
            cmd.Parameters.AddWithValue("@Insurance", mInsurance)
            cmd.Connection.Open()
            ' ExecuteScalar returns the single count(*) value, which CInt converts to an Integer.
            Count = CInt(cmd.ExecuteScalar)
            cmd.Connection.Close()

            If Count > 0 Then
                mExists = True
            Else
                mExists = False
            End If

        End Sub
    End Class

#End Region

End Class
