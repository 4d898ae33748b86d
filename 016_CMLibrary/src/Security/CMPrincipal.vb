Imports Csla
Imports Csla.Security

''' <summary>
''' The principal of the program's user (missing from the tree; written from 019 MainForm): after
''' Login it holds the CM user whose name and password match a row of the CMUsers table of the
''' current practice's CM database; after Logout, an identity that is not authenticated.
''' </summary>
Namespace Security

    <Serializable()> Public Class CMPrincipal
        Inherits BusinessPrincipalBase

        Private Sub New(ByVal identity As CMIdentity)
            MyBase.New(identity)
        End Sub

        ''' <summary>Checks the user against CMUsers and makes the result the current principal.</summary>
        Public Shared Function Login(ByVal username As String, ByVal password As String) As Boolean
            Dim identity As CMIdentity = CMIdentity.GetIdentity(username, password)
            ApplicationContext.User = New CMPrincipal(identity)
            Return identity.IsAuthenticated
        End Function

        Public Shared Sub Logout()
            ApplicationContext.User = New CMPrincipal(CMIdentity.UnauthenticatedIdentity())
        End Sub

        Public Overrides Function IsInRole(ByVal role As String) As Boolean
            Return DirectCast(Identity, CMIdentity).IsInRole(role)
        End Function

    End Class

End Namespace
