Imports System.IO

''' <summary>
''' The envelope License.vb sends to and reads from the registration service (missing from the
''' tree; written from its users): a comment and the contents, closed into one block of bytes.
''' </summary>
Namespace Messaging

    Public Class Package
        Private mContents As Crypto.Data
        Private mErrorMsg As String = ""

        Public ReadOnly Property Contents() As Crypto.Data
            Get
                Return mContents
            End Get
        End Property

        Public ReadOnly Property ErrorMsg() As String
            Get
                Return mErrorMsg
            End Get
        End Property

        ''' <summary>The block to send: the comment and the contents, each with its length.</summary>
        Public Function ClosePkg(ByVal comment As String, ByVal contents As Crypto.Data) As Crypto.Data
            Using ms As New MemoryStream
                Using w As New BinaryWriter(ms)
                    w.Write(comment)
                    w.Write(contents.Bytes.Length)
                    w.Write(contents.Bytes)
                End Using
                Return New Crypto.Data(ms.ToArray)
            End Using
        End Function

        ''' <summary>Reads a block ClosePkg made; False, with ErrorMsg set, when it is not one.</summary>
        Public Function Open(ByVal block As Crypto.Data) As Boolean
            mContents = Nothing
            Try
                Using r As New BinaryReader(New MemoryStream(block.Bytes))
                    r.ReadString()
                    Dim length As Integer = r.ReadInt32()
                    If length < 0 OrElse length > block.Bytes.Length Then Throw New InvalidDataException("bad length")
                    mContents = New Crypto.Data(r.ReadBytes(length))
                End Using
                Return True
            Catch ex As Exception
                mErrorMsg = ex.Message
                Return False
            End Try
        End Function
    End Class

End Namespace
