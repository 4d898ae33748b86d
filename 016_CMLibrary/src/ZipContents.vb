Imports Xceed.Compression
Imports Xceed.FileSystem
Imports Xceed.Zip

''' <summary>
''' Plain list of ZipContentsItem with no added behaviour.
''' </summary>
Public Class ZipContents
    Inherits List(Of ZipContentsItem)

End Class

''' <summary>
''' Wraps an Xceed AbstractFile for display. The compression and comment details are available only
''' when the file is a ZippedFile.
''' </summary>
Public Class ZipContentsItem

    Dim m_file As AbstractFile
    Dim mComment As String = ""

    Sub New(ByVal File As ZippedFile)

        Me.m_file = File

    End Sub

    Sub New(ByVal File As AbstractFile, ByVal Comment As String)
        Me.m_file = File
        Me.mComment = Comment
    End Sub

    ReadOnly Property File() As AbstractFile
        Get
            Return m_file
        End Get
    End Property

    ReadOnly Property Name() As String
        Get
            Return m_file.Name
        End Get
    End Property


    ReadOnly Property FullName() As String
        Get
            Return m_file.FullName
        End Get
    End Property


    ReadOnly Property LastWriteDate() As Date
        Get
            Return m_file.LastWriteDateTime
        End Get
    End Property

    ReadOnly Property Size() As Long
        Get
            Return m_file.Size
        End Get
    End Property

    ''' <summary>
    ''' A file that is not zipped reports its own size, so its Ratio comes out as 0.
    ''' </summary>
    ReadOnly Property CompressedSize() As Long
        Get
            If TypeOf m_file Is ZippedFile Then
                Return CType(m_file, ZippedFile).CompressedSize
            Else
                Return m_file.Size
            End If
        End Get
    End Property

    ''' <summary>
    ''' The percentage of the original size saved by compression. For example, Size 1000 and
    ''' CompressedSize 250 give 100 - 25 = 75.
    ''' </summary>
    ReadOnly Property Ratio() As Integer
        Get
            ' A nonzero Long converts to True, so a zero-byte file skips the division and returns
            ' 0.
            If m_file.Size Then
                Return CInt(Math.Round(100 - CompressedSize / m_file.Size * 100))
            End If
            Return 0

        End Get
    End Property

    ''' <summary>
    ''' A comment passed to the constructor takes precedence. Otherwise a ZippedFile supplies its
    ''' archive comment, and any other file gets "".
    ''' </summary>
    ReadOnly Property Comment() As String
        Get
            If Not String.IsNullOrEmpty(mComment) Then Return mComment
            If TypeOf m_file Is ZippedFile Then
                Return CType(m_file, ZippedFile).Comment
            Else
                Return ""
            End If
        End Get
    End Property

    ''' <summary>
    ''' The cast assumes that the wrapped file is a FileSystemItem. A file that is not one throws
    ''' InvalidCastException.
    ''' </summary>
    ReadOnly Property Attributes() As String
        Get
            Return CType(m_file, FileSystemItem).Attributes.ToString()
        End Get
    End Property

End Class
