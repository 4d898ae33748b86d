' The strongly typed access to the strings of Resources.resx (the designer file was not in the tree).
Namespace My.Resources

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then resourceMan = New Global.System.Resources.ResourceManager("LORVOMEX.Resources", GetType(Resources).Assembly)
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property AppTitle() As String
            Get
                Return ResourceManager.GetString("AppTitle")
            End Get
        End Property

        Friend ReadOnly Property CCIModifiers() As String
            Get
                Return ResourceManager.GetString("CCIModifiers")
            End Get
        End Property

    End Module

End Namespace
