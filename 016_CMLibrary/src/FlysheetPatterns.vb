' Stores folder-and-file-pattern pairs and converts them to and from delimited strings.
' FolderFilePattern normalises each half whenever it is assigned. FolderPatterns is a list of
' these pairs with two text forms: entries joined by FoptVertBarChar, or patterns only joined by
' semicolons. The list counts as dirty when its own flag is set or its text differs from the
' baseline that MarkOld records, so call MarkOld after loading.
Imports Csla
Imports ClientCommon

<Serializable()> _
Public Class FolderFilePattern

    Private mFolderName As String = ""
    Private mFilePattern As String = ""
    Private mIsDirty As Boolean = False

    Public ReadOnly Property IsDirty() As Boolean
        Get
            Return mIsDirty
        End Get
    End Property

    Public Sub MarkOld()
        mIsDirty = False
    End Sub

    Public Property FolderName() As String
        Get
            Return mFolderName
        End Get
        Set(ByVal value As String)
            ' Whitespace and any trailing backslashes are stripped, so " C:\Data\ " becomes
            ' "C:\Data". Every set marks the item dirty, even when the value is unchanged.
            mFolderName = value.Trim().TrimEnd("\"c)
            mIsDirty = True
        End Set
    End Property

    Public Property FilePattern() As String
        Get
            Return mFilePattern
        End Get
        Set(ByVal value As String)
            mFilePattern = value.Trim().TrimStart("\"c)
            mIsDirty = True
        End Set
    End Property

    Public Sub FromString(ByVal folderFileName As String)

        ' Wildcard characters are removed before splitting. Input that has no FoptSlashChar clears
        ' both fields directly and does not mark the item dirty.
        Dim str As String = folderFileName.Trim().Replace(FoptWildcardChar, "")

        If String.IsNullOrEmpty(str) OrElse Not str.Contains(FoptSlashChar) Then
            mFolderName = ""
            mFilePattern = ""
        Else
            ' The substring starts at the last FoptSlashChar, so the separator is included before
            ' the FilePattern setter trims the value.
            FilePattern = str.Substring(str.LastIndexOf(FoptSlashChar))
            ' The folder is whatever remains after the stored pattern text is removed from the
            ' string.
            FolderName = str.Replace(mFilePattern, "")
        End If
    End Sub

End Class

<Serializable()> _
Public Class FolderPatterns
    Inherits List(Of FolderFilePattern)

    Private mIsDirty As Boolean = False
    Private mOriginalText As String = ""

    ''' <summary>
    ''' Items' own IsDirty flags are not checked here. Edits to items are caught only by comparing
    ''' ToString against the saved baseline.
    ''' </summary>
    Public Function IsDirty() As Boolean
        If mIsDirty = True Then
            Return True
        Else
            If Me.ToString <> mOriginalText Then
                Return True
            End If
        End If
        Return False
    End Function

    Public Sub MarkOld()
        With Me
            mIsDirty = False
            For Each obj As FolderFilePattern In Me
                obj.MarkOld()
            Next
            ' The baseline is captured after the flags are cleared, so IsDirty returns False until
            ' the text changes.
            mOriginalText = Me.ToString
        End With
    End Sub

    Public Overrides Function ToString() As String
        Dim str As String = ""

        For Each fp As FolderFilePattern In Me
            ' Every entry, including the last, ends with FoptVertBarChar. FromString skips the
            ' resulting empty trailing piece.
            str = str + fp.FolderName + FoptSlashChar + fp.FilePattern + FoptVertBarChar
        Next
        Return str

    End Function

    Public Function ToStringForFilePatternOnly() As String

        Dim str As String = ""

        With Me
            For Each fp As FolderFilePattern In Me
                If String.IsNullOrEmpty(fp.FilePattern) Then Continue For
                str = str + fp.FilePattern + FoptSemiColonChar
            Next

            ' Removes the final separator, so "*.txt" and "*.log" give "*.txt;*.log".
            If str.Length > 0 Then str = str.Substring(0, str.Length - 1)

        End With

        Return str

    End Function

    ''' <summary>
    ''' Replaces all current entries, skips the empty pieces produced by ";;", and gives each kept
    ''' pattern an empty folder.
    ''' </summary>
    Public Sub FromStringForFilePatternOnly(ByVal patternString As String)
        Me.Clear()

        Dim patternArray() As String = patternString.Split(";"c)
        Dim pattern As FolderFilePattern
        Dim loop1 As Integer

        For loop1 = 0 To patternArray.Length - 1
            If String.IsNullOrEmpty(patternArray(loop1)) Then Continue For
            pattern = New FolderFilePattern
            pattern.FolderName = String.Empty
            pattern.FilePattern = patternArray(loop1)
            Add(pattern)
        Next

        mIsDirty = True
    End Sub

    Public Sub FromString(ByVal patternString As String)

        Me.Clear()

        Dim patternArray() As String = patternString.Split(FoptVertBarChar)

        For loop1 As Integer = 0 To patternArray.Length - 1
            patternArray(loop1) = patternArray(loop1).Trim()

            If Not String.IsNullOrEmpty(patternArray(loop1)) Then
                ' An entry without FoptSlashChar is taken whole as the pattern, with an
                ' empty folder.
                Dim slashIndex As Integer = Math.Max(0, patternArray(loop1).LastIndexOf(FoptSlashChar))
                Dim filePattern As String = patternArray(loop1).Substring(slashIndex)
                Dim folderName As String = patternArray(loop1).Substring(0, slashIndex)

                ' Removes trailing semicolons carried over from the patterns-only form.
                filePattern = filePattern.TrimEnd(";"c)

                Dim pattern As New FolderFilePattern
                pattern.FolderName = folderName
                pattern.FilePattern = filePattern

                ' Only entries whose folder exists on disk when parsed are kept. An empty pattern
                ' defaults to "*.*".
                If IO.Directory.Exists(pattern.FolderName) Then
                    If pattern.FilePattern = "" Then pattern.FilePattern = "*.*"
                    Add(pattern)
                End If

            End If
        Next

        ' The list is marked dirty even when no entry was added.
        mIsDirty = True

    End Sub

End Class
