Imports System.IO
Imports System.Text

''' <summary>
''' A report file the program received or made (missing from the tree; written from its users in
''' 016 Database.Maintenance/Utilities.ArchivingAndMisc, 005 EVHandler and 013 ReportBrowser). The file holds one line that
''' describes it (the text of ToString) and then the report itself.
''' </summary>
<Serializable()> Public Class ReportDescriptor
    Private Const Marker As String = "CMR"

    Private mFileName As String = ""
    Private mFilePath As String = ""
    Private mFileDate As Date
    Private mPrepDate As Date
    Private mFileType As String = ""
    Private mDescription As String = ""
    Private mOriginalName As String = ""
    Private mPosted As Boolean
    Private mReceivedFrom As String = ""
    Private mSentTo As String = ""
    Private mAmount As Decimal
    Private mContent As Byte() = New Byte() {}

    Public Property FileName() As String
        Get
            Return mFileName
        End Get
        Set(ByVal value As String)
            mFileName = value
        End Set
    End Property

    Public Property FileDate() As Date
        Get
            Return mFileDate
        End Get
        Set(ByVal value As Date)
            mFileDate = value
        End Set
    End Property

    Public Property PrepDate() As Date
        Get
            Return mPrepDate
        End Get
        Set(ByVal value As Date)
            mPrepDate = value
        End Set
    End Property

    Public Property FileType() As String
        Get
            Return mFileType
        End Get
        Set(ByVal value As String)
            mFileType = value
        End Set
    End Property

    Public Property Description() As String
        Get
            Return mDescription
        End Get
        Set(ByVal value As String)
            mDescription = value
        End Set
    End Property

    Public Property OriginalName() As String
        Get
            Return mOriginalName
        End Get
        Set(ByVal value As String)
            mOriginalName = value
        End Set
    End Property

    Public Property Posted() As Boolean
        Get
            Return mPosted
        End Get
        Set(ByVal value As Boolean)
            mPosted = value
        End Set
    End Property

    Public Property ReceivedFrom() As String
        Get
            Return mReceivedFrom
        End Get
        Set(ByVal value As String)
            mReceivedFrom = value
        End Set
    End Property

    Public Property SentTo() As String
        Get
            Return mSentTo
        End Get
        Set(ByVal value As String)
            mSentTo = value
        End Set
    End Property

    Public Property Amount() As Decimal
        Get
            Return mAmount
        End Get
        Set(ByVal value As Decimal)
            mAmount = value
        End Set
    End Property

    ''' <summary>The report itself, without the describing line; Nothing when it is empty.</summary>
    Public ReadOnly Property ContentStream() As MemoryStream
        Get
            If mContent.Length = 0 Then Return Nothing
            Return New MemoryStream(mContent)
        End Get
    End Property

    Public ReadOnly Property ContentLines() As String()
        Get
            If mContent.Length = 0 Then Return Nothing
            Return Encoding.Default.GetString(mContent).Replace(vbCrLf, vbLf).Split(ChrW(10))
        End Get
    End Property

    ''' <summary>The describing line: the fields separated by tabs, ended by a line break.</summary>
    Public Overrides Function ToString() As String
        Return String.Join(vbTab, New String() {Marker, mFileType, mDescription, mOriginalName, mFileDate.ToString("o"), _
            mPrepDate.ToString("o"), mPosted.ToString, mReceivedFrom, mSentTo, mAmount.ToString(Globalization.CultureInfo.InvariantCulture)}) & vbCrLf
    End Function

    ''' <summary>The report in a file; Nothing when the file does not start with a describing line.</summary>
    Public Shared Function FromFile(ByVal path As String) As ReportDescriptor
        Dim bytes As Byte() = File.ReadAllBytes(path)
        Dim text As String = Encoding.Default.GetString(bytes)
        Dim lineEnd As Integer = text.IndexOf(vbCrLf)
        If lineEnd < 0 Then Return Nothing
        Dim fields As String() = text.Substring(0, lineEnd).Split(ChrW(9))
        If fields.Length <> 10 OrElse fields(0) <> Marker Then Return Nothing
        Dim rd As New ReportDescriptor
        rd.mFilePath = path
        rd.mFileName = IO.Path.GetFileName(path)
        rd.mFileType = fields(1)
        rd.mDescription = fields(2)
        rd.mOriginalName = fields(3)
        rd.mFileDate = Date.Parse(fields(4), Nothing, Globalization.DateTimeStyles.RoundtripKind)
        rd.mPrepDate = Date.Parse(fields(5), Nothing, Globalization.DateTimeStyles.RoundtripKind)
        rd.mPosted = Boolean.Parse(fields(6))
        rd.mReceivedFrom = fields(7)
        rd.mSentTo = fields(8)
        rd.mAmount = Decimal.Parse(fields(9), Globalization.CultureInfo.InvariantCulture)
        Dim headerLength As Integer = Encoding.Default.GetByteCount(text.Substring(0, lineEnd + 2))
        rd.mContent = New Byte(bytes.Length - headerLength - 1) {}
        Array.Copy(bytes, headerLength, rd.mContent, 0, rd.mContent.Length)
        Return rd
    End Function

    ''' <summary>Writes the report as FileName in folder, with its describing line unless
    ''' contentOnly; an existing file is replaced only when replace is set.</summary>
    Public Sub WriteFile(ByVal folder As String, ByVal replace As Boolean, ByVal contentOnly As Boolean)
        Dim target As String = folder.TrimEnd("\"c) & "\" & mFileName
        If File.Exists(target) AndAlso Not replace Then Return
        Using fs As New FileStream(target, FileMode.Create, FileAccess.Write)
            If Not contentOnly Then
                Dim header As Byte() = Encoding.Default.GetBytes(ToString())
                fs.Write(header, 0, header.Length)
            End If
            fs.Write(mContent, 0, mContent.Length)
        End Using
        mFilePath = target
    End Sub

    ''' <summary>Writes the report into the temporary folder and returns the file's path.</summary>
    Public Function WriteFile(ByVal replace As Boolean, ByVal contentOnly As Boolean) As String
        WriteFile(Path.GetTempPath, replace, contentOnly)
        Return mFilePath
    End Function

    ''' <summary>Deletes the file the report was read from or last written to; a file that cannot
    ''' be deleted is reported unless quiet.</summary>
    Public Sub DeleteSelf(ByVal quiet As Boolean)
        Try
            If File.Exists(mFilePath) Then File.Delete(mFilePath)
        Catch ex As IOException
            If Not quiet Then DevExpress.XtraEditors.XtraMessageBox.Show("The report " & mFileName & " could not be deleted: " & ex.Message)
        End Try
    End Sub

End Class

''' <summary>The reports of a folder, found by file name.</summary>
<Serializable()> Public Class ReportDescriptors
    Inherits ComponentModel.BindingList(Of ReportDescriptor)

    Public Overloads Function Contains(ByVal fileName As String) As Boolean
        For Each rd As ReportDescriptor In Me
            If String.Compare(rd.FileName, fileName, True) = 0 Then Return True
        Next
        Return False
    End Function
End Class
