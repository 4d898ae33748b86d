Imports Microsoft.Win32

''' <summary>
''' The members of CMRegistry that its users name and CMRegistry.vb lacks (missing from the tree).
''' </summary>
Partial Public Class CMRegistry

    ''' <summary>The PMS types the About box compares the PMS version with (019 AboutScreen.cs).</summary>
    Public NotInheritable Class PmsType
        Public Const HSISQL3 As String = "HSISQL3"
        Public Const LNKQLFO3OLE As String = "LNKQLFO3OLE"
        Public Const LNKQL4X As String = "LNKQL4X"
        Public Const LY14 As String = "LY14"
        Public Const LORVOMEX As String = "LORVOMEX"
    End Class

    ''' <summary>
    ''' The folder of the PMS's own practice database (PRACTICE1.mdb), where the practice and list
    ''' schemas are read: the "COASFolder" value of this program's registry key, "" when unset.
    ''' </summary>
    Public Shared ReadOnly Property COASFolder() As String
        Get
            Return CStr(Instance.mRegKey.GetValue("COASFolder", "")).TrimEnd("\"c)
        End Get
    End Property

End Class
