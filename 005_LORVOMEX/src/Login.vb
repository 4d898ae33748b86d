Imports CMLibrary.Declares

''' <summary>
''' Authenticates the given user name and password when constructed, chooses the practice connection
''' string, and grants a fixed set of roles on success.
''' </summary>
Public Class Login
    Implements PMS.ILogin

    Private mRoles As New List(Of String)
    Private mIsAuthenticated As Boolean = False
    Private mUserName As String = ""
    Private mPassword As String = ""

    ''' <summary>
    ''' Validation runs inside the constructor, and roles are added only after it succeeds. A failed
    ''' login therefore leaves Roles empty and IsAuthenticated False.
    ''' </summary>
    Public Sub New(ByVal UserName As String, ByVal Password As String)

        mUserName = UserName
        mPassword = Password

        ValidateLogin()


        If mIsAuthenticated Then
            SetPermissions()
        End If

    End Sub

    Public ReadOnly Property Roles() As List(Of String) Implements PMS.ILogin.Roles
        Get
            Return mRoles
        End Get
    End Property

    Public ReadOnly Property IsAuthenticated() As Boolean Implements PMS.ILogin.IsAuthenticated
        Get
            Return mIsAuthenticated
        End Get
    End Property

    Private Sub ValidateLogin()
        ' If the credentials exactly match the global loginUserName and loginPassword and a
        ' command-line connection string exists, the login is accepted and the connection string
        ' is applied without querying the database.
        If SkipCredentialCheck() And gCmdLinePracticeConnString <> "" Then
            Dim CS As Object
            CS = GetPracticeConnectionString()

            db.PracticeConnectionString = CS
            mIsAuthenticated = True
        Else
            Dim CS As Object
            CS = GetPracticeConnectionString()

            ' With no command-line string, an empty password is accepted directly. Otherwise the
            ' password is checked against the stored one. db.PracticeConnectionString changes only
            ' on success, so a failed login keeps the previous value.
            If IsEligibility() Then
                mIsAuthenticated = True
            Else
                mIsAuthenticated = ValidateCredentials(CS)
            End If

            If mIsAuthenticated Then
                db.PracticeConnectionString = CS
            End If
        End If
    End Sub

    ''' <summary>
    ''' Both strings are upper-cased before comparing, so "abc" matches a stored "ABC". An empty
    ''' stored password, or any exception from connecting, reading or decrypting, yields False.
    ''' </summary>
    Private Function ValidateCredentials(connStr As String) As Boolean
        Dim ret As Boolean = False
        Dim WelnenixUserPwd As String = ""

        Try
            WelnenixUserPwd = GetWelnenixUserPassword(connStr)

            If WelnenixUserPwd <> "" Then
                If mPassword.ToUpper <> WelnenixUserPwd.ToUpper Then
                    Return False
                Else
                    ret = True
                End If
            Else
                ret = False
            End If

        Catch ex As Exception
            ret = False
        End Try

        Return ret
    End Function

    Private Function IsEligibility() As Boolean
        Dim ret As Boolean = False

        If gCmdLinePracticeConnString = "" And mPassword = "" Then
            ret = True
        End If

        Return ret
    End Function

    ''' <summary>
    ''' ExecuteScalar returns the first column of the first row, or Nothing if there is none, in
    ''' which case "" is returned. Otherwise the value is cast to a byte array, decrypted, and the
    ''' first character of the result is dropped.
    ''' </summary>
    Private Function GetWelnenixUserPassword(connStr As String) As String
        Dim ret As String = ""
        Dim WelnenixUserPwd As Object = ""

        Using conn As New SqlClient.SqlConnection(connStr), cmd As New SqlClient.SqlCommand
            cmd.Connection = conn
            cmd.CommandText = "select WelnenixUserPwd from WelnenixSystem"
            cmd.Parameters.AddWithValue("@UserName", mUserName.ToUpper)
            cmd.Connection.Open()
            WelnenixUserPwd = cmd.ExecuteScalar

            If WelnenixUserPwd IsNot Nothing Then
                ret = CLibrary.DecryptForWelnenixDatabase.Decrypt(CType(WelnenixUserPwd, Byte()))
                ret = ret.Substring(1)
            End If

            cmd.Connection.Close()
        End Using

        Return ret
    End Function

    ''' <summary>
    ''' This is an exact, case-sensitive match of both user name and password against the global
    ''' login values.
    ''' </summary>
    Private Function SkipCredentialCheck() As Boolean
        Dim ret As Boolean = False

        If loginUserName = mUserName And loginPassword = mPassword Then
            ret = True
        End If

        Return ret
    End Function

    ''' <summary>
    ''' Every authenticated user gets the same 15 role names. It is called once, from the
    ''' constructor, so the list holds no duplicates.
    ''' </summary>
    Private Sub SetPermissions()
        mRoles.Add("Add Appointment")
        mRoles.Add("Add Flagealert")
        mRoles.Add("Add LYEComm")
        mRoles.Add("Delete Appointment")
        mRoles.Add("Delete Flagalert")
        mRoles.Add("Change alert severity")
        mRoles.Add("Reschedule Appointments")
        mRoles.Add("Change Appointment status")
        mRoles.Add("Override default length requirements")
        mRoles.Add("Block Entry of Appointment")
        mRoles.Add("View Appointment Information")
        mRoles.Add("View Flagalert")
        mRoles.Add("View LyeComm")
        mRoles.Add("Update Flagalert")
        mRoles.Add("Update LyeComm")
    End Sub

    ''' <summary>
    ''' The command-line string is used if set, otherwise the current db.PracticeConnectionString.
    ''' It is split on ';', one token's value is replaced with practice.PMSID, and the result is
    ''' rejoined.
    ''' </summary>
    Private Function GetPracticeConnectionString() As Object
        Dim arr As String()
        Dim CS As String = gCmdLinePracticeConnString

        If gCmdLinePracticeConnString = "" Then
            CS = db.PracticeConnectionString
        End If

        arr = CS.Split(";"c)


        SetConnectionStringToken(arr, "Server Name|Windows Domain|Database", practice.PMSID)

        CS = String.Join(";", arr)

        Return CS
    End Function


    ''' <summary>
    ''' Segments are scanned in order, and each is tested against every pattern word with a
    ''' case-sensitive Contains. The first hit has everything after its '=' replaced, then the
    ''' method returns, so at most one segment changes. Example: "Server=x;Database=y" becomes
    ''' "Server=x;Database=" followed by the PMSID. A matching segment without '=' becomes just the
    ''' replacement value, since IndexOf gives -1 and Remove(0) empties it.
    ''' </summary>
    Private Sub SetConnectionStringToken(ByRef arr As String(), pattern As String, replaceValue As String)
        Dim searchStrings As String() = pattern.Split("|"c)
        Dim value As String = ""
        Dim indexOfEqualSign As Integer

        For i = 0 To arr.Length - 1
            For j = 0 To searchStrings.Length - 1
                If arr(i).Contains(searchStrings(j)) Then
                    value = ""
                    indexOfEqualSign = arr(i).IndexOf("=")
                    value = arr(i).Remove(indexOfEqualSign + 1)
                    value += replaceValue
                    arr(i) = value
                    Return
                End If
            Next
        Next
    End Sub

End Class
