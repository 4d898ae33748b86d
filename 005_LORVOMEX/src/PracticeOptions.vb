' Holds practice-wide settings as a CSLA business object, but only the AutoCheckClaims flag is
' stored in and loaded from the PRACTICE_OPTIONS table. GetPracticeOptions goes through the data
' portal, which builds the object and runs DataPortal_Fetch to load the first row. Saving runs
' DataPortal_Update, which writes the flag and then marks the object as saved. Setters that track
' state call PropertyHasChanged only when the value really differs. CanGetObject and CanEditObject
' grant access by checking the current user's roles.
Imports System.Security.Permissions
Imports Csla
Imports Csla.Data
Imports System.Data
Imports Advantage.Data.Provider
Imports CMLibrary
Imports PMS

<Serializable()> Public Class PracticeOptions
    Inherits BusinessBase(Of PracticeOptions)
    Implements IPracticeOptions

#Region " Business Methods "

    Private mId As Integer
    Private mCreateBillingNotes As Boolean = True
    Private mBillingNoteCode As String = ""
    Private mAutoLogOff As Boolean = True
    Private mLogOffMin As Integer = 15

    Public Property Id() As Integer Implements IPracticeOptions.Id
        Get
            Return mId
        End Get
        Set(ByVal Value As Integer)
            ' A value equal to the current one leaves the object unchanged, so re-assigning the
            ' same Id does not make it dirty or raise change notification.
            If mId <> Value Then
                mId = Value
                PropertyHasChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' CSLA uses this value as the object's identity for equality and hashing.
    ''' </summary>
    Protected Overrides Function GetIdValue() As Object
        Return mId
    End Function

    Public Property CreateBillingNotes() As Boolean Implements IPracticeOptions.CreateBillingNotes
        Get
            Return False
        End Get
        Set(ByVal Value As Boolean)

        End Set
    End Property

    Public Property BillingNoteCode() As String Implements IPracticeOptions.BillingNoteCode
        Get
            Return String.Empty
        End Get
        Set(ByVal Value As String)

        End Set
    End Property

    Public Property AutoLogOff() As Boolean Implements IPracticeOptions.AutoLogOff
        Get
            Return False
        End Get
        Set(ByVal Value As Boolean)

        End Set
    End Property
    ''' <summary>
    ''' Defaults to True and keeps that value when the fetch finds no row.
    ''' </summary>
    Private mAutoCheckClaims As Boolean = True
    Public Property AutoCheckClaims() As Boolean Implements IPracticeOptions.AutoCheckClaims
        Get
            Return mAutoCheckClaims
        End Get
        Set(ByVal Value As Boolean)
            If mAutoCheckClaims <> Value Then
                mAutoCheckClaims = Value
                PropertyHasChanged()
            End If
        End Set
    End Property

    Public Property LogOffMin() As Integer Implements IPracticeOptions.LogOffMin
        Get

        End Get
        Set(ByVal Value As Integer)

        End Set
    End Property


#End Region

#Region " Validation Rules "

    Protected Overrides Sub AddBusinessRules()

    End Sub

#End Region

#Region " Authorization Rules "

    Protected Overrides Sub AddAuthorizationRules()

    End Sub

    Public Shared Function CanAddObject() As Boolean

    End Function

    Public Shared Function CanGetObject() As Boolean
        ' Either the edit role or the view role allows fetching; otherwise the function ends
        ' without a Return and yields False, the Boolean default.
        If ApplicationContext.User.IsInRole("Practice Options Edit") OrElse ApplicationContext.User.IsInRole("Practice Options View") Then
            Return True
        End If
    End Function

    Public Shared Function CanEditObject() As Boolean
        ' Editing is allowed for the edit or add role; any other user gets the default False.
        If ApplicationContext.User.IsInRole("Practice Options Edit") OrElse ApplicationContext.User.IsInRole("Practice Options Add") Then
            Return True
        End If
    End Function

    Public Shared Function CanDeleteObject() As Boolean

    End Function

#End Region

#Region " Data Access "

    'Only one Practice Options object will ever exist
    <Serializable()> _
    Private Class Criteria

        ''' <summary>
        ''' Nothing ever assigns this, so Id is always 0; DataPortal_Fetch does not read it.
        ''' </summary>
        Private mId As Integer = 0
        Public ReadOnly Property Id() As Integer
            Get
                Return mId
            End Get
        End Property

    End Class

    Public Shared Function GetPracticeOptions() As PracticeOptions
        ' The data portal creates the instance through the private constructor and then calls
        ' DataPortal_Fetch with this Criteria.
        Return DataPortal.Fetch(Of PracticeOptions)(New Criteria)
    End Function

    ''' <summary>
    ''' Private so that callers must use GetPracticeOptions.
    ''' </summary>
    Private Sub New()
    End Sub

    Private Sub DataPortal_Fetch(ByVal criteria As Criteria)

        Using cmd As AdsCommand = db.CMConnection.CreateCommand
            With cmd
                .CommandType = CommandType.Text
                .CommandText = "SELECT * FROM PRACTICE_OPTIONS"

                ' Only the first row is read; SafeDataReader returns False for a null
                ' AUTO_CHECK_CLAIMS instead of throwing.
                Using reader As New SafeDataReader(.ExecuteReader)
                    If reader.Read Then

                        mAutoCheckClaims = reader.GetBoolean("AUTO_CHECK_CLAIMS")
                    End If
                End Using

            End With
        End Using

    End Sub

    Protected Overrides Sub DataPortal_Update()

        Using cmd As AdsCommand = db.CMConnection.CreateCommand
            With cmd
                .CommandType = CommandType.Text
                ' No WHERE clause, so every row receives the value; the single positional ? is
                ' bound by the one parameter added next.
                .CommandText = "UPDATE PRACTICE_OPTIONS SET AUTO_CHECK_CLAIMS = ?"
                .Parameters.Add("AUTO_CHECK_CLAIMS", mAutoCheckClaims)
                .ExecuteNonQuery()
            End With
        End Using
        ' Clears the new and dirty flags so the object reports itself as saved.
        MarkOld()
    End Sub

#End Region

End Class
