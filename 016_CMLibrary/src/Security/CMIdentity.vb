Imports System.Security.Principal
Imports Csla
Imports Csla.Data

''' <summary>
''' A CM user and the roles they hold (missing from the tree; written from 019 MainForm). A row of
''' CMUsers holds the user name, the SHA-512 hex of the password and the roles, comma-separated; a
''' row with no password cannot log in. Roles that another login grants are added with AddRole.
''' </summary>
Namespace Security

    <Serializable()> Public Class CMIdentity
        Inherits ReadOnlyBase(Of CMIdentity)
        Implements IIdentity

        Private mName As String = ""
        Private mIsAuthenticated As Boolean = False
        Private ReadOnly mRoles As New List(Of String)

        Protected Overrides Function GetIdValue() As Object
            Return mName
        End Function

        Public ReadOnly Property AuthenticationType() As String Implements IIdentity.AuthenticationType
            Get
                Return "CM"
            End Get
        End Property

        Public ReadOnly Property IsAuthenticated() As Boolean Implements IIdentity.IsAuthenticated
            Get
                Return mIsAuthenticated
            End Get
        End Property

        Public ReadOnly Property Name() As String Implements IIdentity.Name
            Get
                Return mName
            End Get
        End Property

        Public Function IsInRole(ByVal role As String) As Boolean
            Return mRoles.Contains(role)
        End Function

        Public Sub AddRole(ByVal roles As List(Of String))
            For Each role As String In roles
                If Not mRoles.Contains(role) Then mRoles.Add(role)
            Next
        End Sub

        Friend Shared Function UnauthenticatedIdentity() As CMIdentity
            Return New CMIdentity
        End Function

        Friend Shared Function GetIdentity(ByVal username As String, ByVal password As String) As CMIdentity
            Return DataPortal.Fetch(Of CMIdentity)(New Criteria(username, password))
        End Function

        Private Sub New()
        End Sub

        <Serializable()> Private Class Criteria
            Public ReadOnly Username As String
            Public ReadOnly Password As String

            Public Sub New(ByVal username As String, ByVal password As String)
                Me.Username = username
                Me.Password = password
            End Sub
        End Class

        Private Sub DataPortal_Fetch(ByVal criteria As Criteria)
            Dim hash As New Crypto.Hash(Crypto.Hash.Provider.SHA512)
            hash.Calculate(New Crypto.Data(criteria.Password))
            Using cmd As IDbCommand = db.CMConnection.CreateCommand
                cmd.CommandText = "SELECT UserName, Password, Roles FROM CMUsers WHERE UserName = ?"
                Dim p As IDbDataParameter = cmd.CreateParameter
                p.Value = criteria.Username
                cmd.Parameters.Add(p)
                Using dr As New SafeDataReader(cmd.ExecuteReader)
                    If dr.Read AndAlso dr.GetString("Password") <> "" AndAlso String.Compare(dr.GetString("Password"), hash.Value.Hex, True) = 0 Then
                        mName = dr.GetString("UserName")
                        mIsAuthenticated = True
                        For Each role As String In dr.GetString("Roles").Split(","c)
                            If role.Trim <> "" Then mRoles.Add(role.Trim)
                        Next
                    End If
                End Using
            End Using
        End Sub

    End Class

End Namespace
