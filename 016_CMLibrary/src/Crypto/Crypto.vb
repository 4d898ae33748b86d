Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' The data, hash and symmetric-cipher helpers that License.vb and Database.Versions.vb name under
''' CMLibrary.Crypto (missing from the tree), written from their users over
''' System.Security.Cryptography.
''' </summary>
Namespace Crypto

    ''' <summary>A block of bytes, seen as bytes, text (UTF-8), Base64 or hex.</summary>
    Public Class Data
        Private mBytes As Byte() = New Byte() {}

        Public Sub New()
        End Sub

        Public Sub New(ByVal bytes As Byte())
            mBytes = bytes
        End Sub

        Public Sub New(ByVal text As String)
            Me.Text = text
        End Sub

        Public Property Bytes() As Byte()
            Get
                Return mBytes
            End Get
            Set(ByVal value As Byte())
                mBytes = value
            End Set
        End Property

        Public Property Text() As String
            Get
                Return Encoding.UTF8.GetString(mBytes)
            End Get
            Set(ByVal value As String)
                mBytes = Encoding.UTF8.GetBytes(value)
            End Set
        End Property

        Public Property Base64() As String
            Get
                Return Convert.ToBase64String(mBytes)
            End Get
            Set(ByVal value As String)
                mBytes = Convert.FromBase64String(value)
            End Set
        End Property

        ''' <summary>Upper-case hex, two digits a byte.</summary>
        Public ReadOnly Property Hex() As String
            Get
                Return BitConverter.ToString(mBytes).Replace("-", "")
            End Get
        End Property
    End Class

    ''' <summary>A hash of data; Value holds the last one calculated.</summary>
    Public Class Hash
        Public Enum Provider
            MD5
            SHA512
        End Enum

        Private ReadOnly mProvider As Provider
        Private mValue As New Data

        Public Sub New(ByVal p As Provider)
            mProvider = p
        End Sub

        Public ReadOnly Property Value() As Data
            Get
                Return mValue
            End Get
        End Property

        Public Function Calculate(ByVal d As Data) As Data
            Using algorithm As HashAlgorithm = If(mProvider = Provider.MD5, CType(MD5.Create(), HashAlgorithm), SHA512.Create())
                mValue = New Data(algorithm.ComputeHash(d.Bytes))
            End Using
            Return mValue
        End Function
    End Class

    ''' <summary>
    ''' A symmetric cipher. The key is given as data of any length and hashed to the algorithm's key
    ''' size; with useDefaultIV the IV is zero, so the same key always gives the same cipher text.
    ''' </summary>
    Public Class Symmetric
        Public Enum Provider
            Rijndael
        End Enum

        Private mKey As New Data

        Public Sub New(ByVal p As Provider, ByVal useDefaultIV As Boolean)
        End Sub

        Public Property Key() As Data
            Get
                Return mKey
            End Get
            Set(ByVal value As Data)
                mKey = value
            End Set
        End Property

        Public Function Encrypt(ByVal plain As Data) As Data
            Using aes As SymmetricAlgorithm = Create()
                Return New Data(aes.CreateEncryptor().TransformFinalBlock(plain.Bytes, 0, plain.Bytes.Length))
            End Using
        End Function

        Public Function Decrypt(ByVal cipher As Data) As Data
            Using aes As SymmetricAlgorithm = Create()
                Return New Data(aes.CreateDecryptor().TransformFinalBlock(cipher.Bytes, 0, cipher.Bytes.Length))
            End Using
        End Function

        Private Function Create() As SymmetricAlgorithm
            Dim algorithm As SymmetricAlgorithm = New RijndaelManaged()
            Using sha As SHA256 = SHA256.Create()
                algorithm.Key = sha.ComputeHash(mKey.Bytes)
            End Using
            algorithm.IV = New Byte(algorithm.BlockSize \ 8 - 1) {}
            Return algorithm
        End Function
    End Class

End Namespace
