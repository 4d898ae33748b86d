' The strongly typed access to the strings of Resources.resx (the designer file was not in the tree).
Namespace My.Resources

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then resourceMan = New Global.System.Resources.ResourceManager("CMLibrary.Resources", GetType(Resources).Assembly)
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property bTrue() As String
            Get
                Return ResourceManager.GetString("bTrue")
            End Get
        End Property

        Friend ReadOnly Property b1() As String
            Get
                Return ResourceManager.GetString("b1")
            End Get
        End Property

        Friend ReadOnly Property bT() As String
            Get
                Return ResourceManager.GetString("bT")
            End Get
        End Property

        Friend ReadOnly Property bYes() As String
            Get
                Return ResourceManager.GetString("bYes")
            End Get
        End Property

        Friend ReadOnly Property bY() As String
            Get
                Return ResourceManager.GetString("bY")
            End Get
        End Property

        Friend ReadOnly Property ConvertToNameDotBeforeSupport() As String
            Get
                Return ResourceManager.GetString("ConvertToNameDotBeforeSupport")
            End Get
        End Property

        Friend ReadOnly Property ConvertToNameTempDotBeforeSupport() As String
            Get
                Return ResourceManager.GetString("ConvertToNameTempDotBeforeSupport")
            End Get
        End Property

        Friend ReadOnly Property RemoveNonSuffixPeriods() As String
            Get
                Return ResourceManager.GetString("RemoveNonSuffixPeriods")
            End Get
        End Property

        Friend ReadOnly Property RemoveNonSuffixPeriodsReplacement() As String
            Get
                Return ResourceManager.GetString("RemoveNonSuffixPeriodsReplacement")
            End Get
        End Property

        Friend ReadOnly Property ConvertToNameDotAfterSupport() As String
            Get
                Return ResourceManager.GetString("ConvertToNameDotAfterSupport")
            End Get
        End Property

        Friend ReadOnly Property ConvertToNameTempDotAfterSupport() As String
            Get
                Return ResourceManager.GetString("ConvertToNameTempDotAfterSupport")
            End Get
        End Property

        Friend ReadOnly Property RemoveSuffix() As String
            Get
                Return ResourceManager.GetString("RemoveSuffix")
            End Get
        End Property

        Friend ReadOnly Property RemoveLastName() As String
            Get
                Return ResourceManager.GetString("RemoveLastName")
            End Get
        End Property

        Friend ReadOnly Property RemoveLastName2() As String
            Get
                Return ResourceManager.GetString("RemoveLastName2")
            End Get
        End Property

        Friend ReadOnly Property dtText() As String
            Get
                Return ResourceManager.GetString("dtText")
            End Get
        End Property

        Friend ReadOnly Property dtVarchar() As String
            Get
                Return ResourceManager.GetString("dtVarchar")
            End Get
        End Property

        Friend ReadOnly Property dtSmallint() As String
            Get
                Return ResourceManager.GetString("dtSmallint")
            End Get
        End Property

        Friend ReadOnly Property dtInt() As String
            Get
                Return ResourceManager.GetString("dtInt")
            End Get
        End Property

        Friend ReadOnly Property dtChar() As String
            Get
                Return ResourceManager.GetString("dtChar")
            End Get
        End Property

        Friend ReadOnly Property dtVarbinary() As String
            Get
                Return ResourceManager.GetString("dtVarbinary")
            End Get
        End Property

        Friend ReadOnly Property AnsiDTText() As String
            Get
                Return ResourceManager.GetString("AnsiDTText")
            End Get
        End Property

        Friend ReadOnly Property AnsiDTVarchar() As String
            Get
                Return ResourceManager.GetString("AnsiDTVarchar")
            End Get
        End Property

        Friend ReadOnly Property AnsiDTSmallint() As String
            Get
                Return ResourceManager.GetString("AnsiDTSmallint")
            End Get
        End Property

        Friend ReadOnly Property AnsiDTInt() As String
            Get
                Return ResourceManager.GetString("AnsiDTInt")
            End Get
        End Property

        Friend ReadOnly Property AnsiDTChar() As String
            Get
                Return ResourceManager.GetString("AnsiDTChar")
            End Get
        End Property

        Friend ReadOnly Property AnsiDTVarbinary() As String
            Get
                Return ResourceManager.GetString("AnsiDTVarbinary")
            End Get
        End Property

        Friend ReadOnly Property AnsiDTDefault() As String
            Get
                Return ResourceManager.GetString("AnsiDTDefault")
            End Get
        End Property

        Friend ReadOnly Property AMAEditUpdate() As String
            Get
                Return ResourceManager.GetString("AMAEditUpdate")
            End Get
        End Property

        Friend ReadOnly Property UnzipMessage1() As String
            Get
                Return ResourceManager.GetString("UnzipMessage1")
            End Get
        End Property

        Friend ReadOnly Property UnzipMessage2() As String
            Get
                Return ResourceManager.GetString("UnzipMessage2")
            End Get
        End Property

        Friend ReadOnly Property UnzipMessage3() As String
            Get
                Return ResourceManager.GetString("UnzipMessage3")
            End Get
        End Property

        Friend ReadOnly Property ZipFromMissing() As String
            Get
                Return ResourceManager.GetString("ZipFromMissing")
            End Get
        End Property

        Friend ReadOnly Property RestoreError() As String
            Get
                Return ResourceManager.GetString("RestoreError")
            End Get
        End Property

    End Module

End Namespace
