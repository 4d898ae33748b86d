Imports System.Net

''' <summary>
''' The client of the registration (licence) service that License.vb posts to (the proxy was
''' missing from the tree). Url is the "RegistrationUrl" value of this program's registry key;
''' nothing in the code names an address. Post sends the bytes and returns the service's answer.
''' </summary>
Namespace RegWeb

    Public Class Activation
        Private mUrl As String

        Public Sub New()
            Dim key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("BriraVio\CMCM", False)
            mUrl = If(key Is Nothing, "", CStr(key.GetValue("RegistrationUrl", "")))
        End Sub

        Public Property Url() As String
            Get
                Return mUrl
            End Get
            Set(ByVal value As String)
                mUrl = value
            End Set
        End Property

        ''' <summary>Throws when no address is set or the service cannot be reached.</summary>
        Public Function Post(ByVal data As Byte()) As Byte()
            If String.IsNullOrEmpty(mUrl) Then Throw New InvalidOperationException("No registration service address is set (registry value RegistrationUrl).")
            Using client As New WebClient
                Return client.UploadData(mUrl, "POST", data)
            End Using
        End Function
    End Class

End Namespace
