' Loads and saves the application's per-user settings in the current-user registry, through a
' shared instance whose constructor does all the reading. Construction first moves values out of
' an older product key. It then opens or creates the company\product key, seeding a new key from
' the same path under the local machine. It caches the root data path, program folder, check
' dates, last practice and PMS name and version in fields, then probes older installation keys to
' decide whether an upgrade is pending. Properties return the cached fields, Set methods write
' through the open key, and Dispose saves the current practice and closes the key.
Imports Microsoft.Win32
Imports System.Windows.Forms

Public Class CMRegistry
    Implements IDisposable

    ''' <summary>
    ''' Created when the class is first used, so the constructor's registry reads and writes happen
    ''' at that moment; the constructor is Public, so further instances can still be made.
    ''' </summary>
    Public Shared ReadOnly Instance As New CMRegistry

    Private mRootDataPath As String
    Private mRootDataPath_Last As String
    Private mRootDataPath_Last_CM4 As String
    Private mLastPractice As String
    Private mPMSName As String
    Private mPMSVersion As String   ' PROMPT write version
    Private mPMSupgFor5010 As String
    ''' <summary>
    ''' Kept open with write access for the object's lifetime; every Set method writes through it
    ''' and Dispose closes it.
    ''' </summary>
    Private mRegKey As RegistryKey
    Private mUsingHKCU As Boolean = False

    ''' <summary>
    ''' The trailing backslash lets mCompany &amp; mProduct form a nested subkey path, for example
    ''' company\CMCM.
    ''' </summary>
    Private mCompany As String = "BriraVio\"
    Private mProduct_Old As String = "Contact Manager"
    Private mProduct As String = "CMCM"
    ''' <summary>
    ''' Checked by CheckVersionUpgrade as the previous product's key; mProduct_CM4 below is a
    ''' top-level current-user key read by HasCM4Data.
    ''' </summary>
    Private mProduct_Last As String = "CMCM5"
    Private mProduct_CM4 As String = "CM4"
    Private mLastUpdateCheck As Date
    Private mLastEditCheck As Date
    Private mLastRegCheck As Date
    Private mProgramFolder As String
    Private mExpirationWarning As Date
    Private mVersionUpgrade As Boolean
    Private mCM4Upgrade As Boolean
    Private mUpgradeFrom As String = ""

    Private disposedValue As Boolean = False        ' To detect redundant calls

    Public Sub New()

        ' Runs before the main key is opened; it copies into a reseller subkey, not into the
        ' mCompany & mProduct key used below.
        UpdateOldRegistry()

        mUsingHKCU = False
        mRegKey = Registry.CurrentUser.OpenSubKey(mCompany & mProduct, True)
        If mRegKey Is Nothing Then
            ' Parent and child are created in turn, their returned handles closed at once, and the
            ' child reopened writable.
            Registry.CurrentUser.CreateSubKey(mCompany).Close()
            Registry.CurrentUser.CreateSubKey(mCompany & mProduct).Close()
            mRegKey = Registry.CurrentUser.OpenSubKey(mCompany & mProduct, True)
            ' Seeding from the local machine happens only when this user has no key yet; the
            ' GetValue defaults fill in names missing there.
            Dim oReg As Microsoft.Win32.RegistryKey = Registry.LocalMachine.OpenSubKey(mCompany & mProduct, False)
            If Not oReg Is Nothing Then
                mRegKey.SetValue("RootDataPath", oReg.GetValue("RootDataPath", ""))
                mRegKey.SetValue("LastUpdate", oReg.GetValue("LastUpdate", Date.MinValue))
                mRegKey.SetValue("LastRegCheck", oReg.GetValue("LastRegCheck", Date.MinValue))
                mRegKey.SetValue("LastPractice", oReg.GetValue("LastPractice", ""))
                mRegKey.SetValue("PMS", oReg.GetValue("PMS", "ADS"))
                mRegKey.SetValue("PMSVersion", oReg.GetValue("PMSVersion", "5.10"))
                mRegKey.SetValue("ProgramFolder", oReg.GetValue("ProgramFolder", My.Application.Info.DirectoryPath))
                oReg.Close()
            End If
            mUsingHKCU = True
        Else
            mUsingHKCU = True
        End If
        ' Trailing backslashes are trimmed so callers can append "\name"; for example "C:\Data\"
        ' becomes "C:\Data".
        mRootDataPath = CStr(mRegKey.GetValue("RootDataPath", ""))
        mRootDataPath = mRootDataPath.TrimEnd(New Char() {"\"c})

        mProgramFolder = CStr(mRegKey.GetValue("ProgramFolder", ""))
        mProgramFolder = mProgramFolder.TrimEnd(New Char() {"\"c})

        ' Anything IsDate rejects, such as an empty or unparsable string, leaves the field at
        ' Date.MinValue instead of throwing in CDate.
        Dim vResult As Object = mRegKey.GetValue("LastUpdateCheck", Date.MinValue)
        If IsDate(vResult) Then
            mLastUpdateCheck = CDate(vResult)
        Else
            mLastUpdateCheck = Date.MinValue
        End If

        vResult = mRegKey.GetValue("LastRegCheck", Date.MinValue)
        If IsDate(vResult) Then
            mLastRegCheck = CDate(vResult)
        Else
            mLastRegCheck = Date.MinValue
        End If

        vResult = mRegKey.GetValue("ExpirationWarning", Date.MinValue)
        If IsDate(vResult) Then
            mExpirationWarning = CDate(vResult)
        Else
            mExpirationWarning = Date.MinValue
        End If

        mLastPractice = CStr(mRegKey.GetValue("LastPractice", ""))
        ' The version is read from PMSwriteVersion, while the seeding code and the fallback below
        ' write PMSVersion.
        mPMSVersion = CStr(mRegKey.GetValue("PMSwriteVersion", ""))
        mPMSupgFor5010 = CStr(mRegKey.GetValue("PMSupgFor5010", ""))
        ' Only a detected version of exactly "5.10" overwrites the stored write version, and only
        ' when it differs; any other detected value leaves the stored one alone.
        Dim PMSVer As String = Utilities.GetPMSVersion()
        If PMSVer = "5.10" Then
            If Not PMSVer Is Nothing Then
                If PMSVer <> mPMSVersion Then
                    mRegKey.SetValue("PMSwriteVersion", PMSVer)
                    mPMSVersion = PMSVer
                End If
            End If
        End If

        ' With no stored write version, the detected version is used and saved under PMSVersion.
        If String.IsNullOrEmpty(mPMSVersion) Then
            mPMSVersion = Utilities.GetPMSVersion()
            If mUsingHKCU Then mRegKey.SetValue("PMSVersion", mPMSVersion)
        End If

        ' When no PMS name is stored, it is derived from the version just settled above, so this
        ' step must follow it.
        mPMSName = CStr(mRegKey.GetValue("PMS", ""))
        If String.IsNullOrEmpty(mPMSName) Then
            mPMSName = Utilities.GetPMSNameFromVersion(mPMSVersion)
            If mUsingHKCU Then mRegKey.SetValue("PMS", mPMSName)
        End If

        Dim strTest As String = CStr(mRegKey.GetValue("ProgramFolder", ""))
        ' And binds tighter than OrElse, so the stored folder is replaced when it is empty, or
        ' when it differs from the running directory while the assembly is CMCM5. Only the
        ' registry value changes here; mProgramFolder keeps what was read earlier.
        If String.IsNullOrEmpty(strTest) OrElse strTest <> My.Application.Info.DirectoryPath And My.Application.Info.AssemblyName = "CMCM5" Then
            strTest = My.Application.Info.DirectoryPath
            If mUsingHKCU Then mRegKey.SetValue("ProgramFolder", strTest)
        End If
        ' Besides its result, CheckVersionUpgrade fills mRootDataPath_Last, mUpgradeFrom and
        ' mCM4Upgrade, which the upgrade properties report; it needs mRegKey already open.
        mVersionUpgrade = CheckVersionUpgrade()

        ' Rootpath Correction
        Dim strTest2 As String = GetRootPath("Software\Advanced Digital Systems\Contact Manager")
        Dim strMinor As String = Utilities.GetMinorVersionPart(mPMSVersion, mPMSName)

        ' ADS
        If Not String.IsNullOrEmpty(strTest2) AndAlso Not mRegKey Is Nothing And mRootDataPath = "" Then                                'setroots
            mRootDataPath = strTest2
            mRegKey.SetValue("RootDataPath", mRootDataPath)
            If mPMSName = "ADS" Then
                mProgramFolder = GetRegistryValue("Software\Advanced Digital Systems\Contact Manager", "DIR")
                mRegKey.SetValue("ProgramFolder", mProgramFolder)
            End If
        End If

    End Sub


    ''' <summary>
    ''' Copies the old product key's values into a reseller subkey, then blanks them in the old key.
    ''' Because Product becomes empty, the Contains test fails on later runs, so the copy happens
    ''' once.
    ''' </summary>
    Private Sub UpdateOldRegistry()
        ' Update REgistry for new productname
        Dim aRegkey As RegistryKey = Registry.CurrentUser.OpenSubKey(mCompany & mProduct_Old, True)
        If Not aRegkey Is Nothing Then
            Dim MyProduct As String = CStr(aRegkey.GetValue("Product", ""))
            Dim Resellername As String = String.Empty

            ' Either of two reseller names in Product leads to the same reseller subkey.
            If MyProduct.Trim.Contains("Northgate Resale") Or MyProduct.Trim.Contains("Lakeview Partners") Then
                Resellername = "Northgate Resale\"
                Dim aNewRegkey As RegistryKey = Registry.CurrentUser.OpenSubKey(mCompany & Resellername, True)
                If aNewRegkey Is Nothing Then
                    Registry.CurrentUser.CreateSubKey(mCompany).Close()
                    Registry.CurrentUser.CreateSubKey(mCompany & Resellername).Close()
                    aNewRegkey = Registry.CurrentUser.OpenSubKey(mCompany & Resellername, True)
                End If
                aNewRegkey.SetValue("Product", aRegkey.GetValue("Product", String.Empty))
                aNewRegkey.SetValue("ProgramFolder", aRegkey.GetValue("ProgramFolder", My.Application.Info.DirectoryPath))
                aNewRegkey.SetValue("RootDataPath", aRegkey.GetValue("RootDataPath", ":Regkey oas data path not found"))
                aNewRegkey.SetValue("PMS", aRegkey.GetValue("PMS", ""))
                aNewRegkey.SetValue("PMSVersion", aRegkey.GetValue("PMSVersion", ""))
                aNewRegkey.SetValue("LastUpdateCheck", aRegkey.GetValue("LastUpdateCheck", Date.MinValue))
                aNewRegkey.SetValue("LastRegCheck", aRegkey.GetValue("LastRegCheck", Date.MinValue))
                aNewRegkey.SetValue("LastPractice", aRegkey.GetValue("LastPractice", String.Empty))
                aNewRegkey.Close()


                aRegkey.SetValue("Product", String.Empty)
                aRegkey.SetValue("ProgramFolder", String.Empty)
                aRegkey.SetValue("RootDataPath", String.Empty)
                aRegkey.SetValue("PMS", String.Empty)
                aRegkey.SetValue("PMSVersion", String.Empty)
                aRegkey.SetValue("LastUpdateCheck", String.Empty)
                aRegkey.SetValue("LastRegCheck", String.Empty)
                aRegkey.SetValue("LastPractice", String.Empty)
            End If
            aRegkey.Close()
        End If

    End Sub

    ''' <summary>
    ''' Saves the current practice from Globals before closing the key; disposedValue makes repeated
    ''' calls do nothing.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                If Not Globals.Instance.CurrentPractice = "" Then mRegKey.SetValue("LastPractice", Globals.Instance.CurrentPractice)
                If Not mRegKey Is Nothing Then mRegKey.Close()
            End If
        End If
        Me.disposedValue = True
    End Sub

    ''' <summary>
    ''' The order decides the result: a root path under the previous product key means no upgrade.
    ''' Otherwise three older keys are tried in turn and the first with a root path wins, with its
    ''' version label. For example, a path found only under the 4.2 key returns True with "5.01".
    ''' The CM4 practice folder is the last fallback.
    ''' </summary>
    Private Function CheckVersionUpgrade() As Boolean
        Dim hasCM4Data As Boolean = False

        If mRegKey Is Nothing Then Return False
        mRootDataPath_Last = String.Empty

        ' check version last
        hasCM4Data = Me.HasCM4Data()
        mRootDataPath_Last = GetRootPath("Software\BriraVio\" & mProduct_Last)
        ' Returning False here still leaves mRootDataPath_Last holding that path, so
        ' UpgradeRootDataPath reports it.
        If Not String.IsNullOrEmpty(mRootDataPath_Last) Then Return False

        ' check lower versions
        mRootDataPath_Last = GetRootPath("Software\Advanced Digital Systems\Contact Management 3.0")
        If Not String.IsNullOrEmpty(mRootDataPath_Last) Then
            mUpgradeFrom = "5.00"
            Return True
        End If

        mRootDataPath_Last = GetRootPath("Software\Advanced Digital Systems\Contact Management 4.2")
        If Not String.IsNullOrEmpty(mRootDataPath_Last) Then
            mUpgradeFrom = "5.01"
            Return True
        End If
        mRootDataPath_Last = GetRootPath("Software\Advanced Digital Systems\Contact Management")
        If Not String.IsNullOrEmpty(mRootDataPath_Last) Then
            mUpgradeFrom = "5.10"
            Return True
        End If

        If hasCM4Data Then
            mRootDataPath_Last = mRootDataPath_Last_CM4
            mCM4Upgrade = True
            mUpgradeFrom = "4.20"
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' True only when the CM4 key exists and its PracticeDir0 value is a non-empty string; that
    ''' string is kept as the CM4 root path either way.
    ''' </summary>
    Private Function HasCM4Data() As Boolean
        mRootDataPath_Last_CM4 = String.Empty
        Dim tKey As RegistryKey
        Dim bResult As Boolean = False

        tKey = Registry.CurrentUser.OpenSubKey(mProduct_CM4, True)
        If Not tKey Is Nothing Then
            Dim tObject As Object = tKey.GetValue("PracticeDir0")
            If Not tObject Is Nothing Then
                bResult = tObject.ToString <> String.Empty
                mRootDataPath_Last_CM4 = tObject.ToString
            End If
            tKey.Close()
        End If

        Return bResult

    End Function

    Private Function GetRootPath(ByVal sRegPath As String) As String
        Return GetRegistryValue(sRegPath, "RootDataPath")
    End Function

    ''' <summary>
    ''' Returns "" when either the current-user key or the value is missing; otherwise the value's
    ''' ToString text.
    ''' </summary>
    Private Function GetRegistryValue(ByVal sRegPath As String, ByVal sValue As String) As String

        Dim tKey As RegistryKey
        Dim sResult As String = ""

        tKey = Registry.CurrentUser.OpenSubKey(sRegPath, True)
        If Not tKey Is Nothing Then
            Dim tObject As Object = tKey.GetValue(sValue)
            If Not tObject Is Nothing Then
                sResult = tObject.ToString
            End If
            tKey.Close()
        End If

        Return sResult

    End Function
#Region " IDisposable Support "
    ' Do not change or add Overridable to these methods.
    ' Put cleanup code in Dispose(ByVal disposing As Boolean).
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region


    ' -----------------------------------------------------------
#Region " Properties "
    ' -----------------------------------------------------------

    Public ReadOnly Property RootDataPath() As String
        Get
            Return mRootDataPath
        End Get
    End Property
    Public ReadOnly Property UpgradeRootDataPath() As String
        Get
            Return mRootDataPath_Last
        End Get
    End Property
    Public ReadOnly Property ProgramFolder() As String
        Get
            Return mProgramFolder
        End Get
    End Property
    ''' <summary>
    ''' Read fresh from the registry on each call rather than cached. The name is matched
    ''' case-insensitively: "ads" reads DIR under the local machine, "mb" reads Dir under the
    ''' current user, and other names give "".
    ''' </summary>
    Public ReadOnly Property PMSPath() As String
        Get
            Dim sLower As String = mPMSName.ToLower
            Dim mPMSRegKey As RegistryKey
            Dim mPath As String = String.Empty
            Select Case sLower
                Case "ads"
                    mPMSRegKey = Registry.LocalMachine.OpenSubKey("Software\Advanced Digital Systems\Contact Management", False)
                    If Not mPMSRegKey Is Nothing Then mPath = CStr(mPMSRegKey.GetValue("DIR", ""))
                Case "mb"
                    mPMSRegKey = Registry.CurrentUser.OpenSubKey("Software\MedicalPMS.Sys\Bluefin", False)
                    If Not mPMSRegKey Is Nothing Then mPath = CStr(mPMSRegKey.GetValue("Dir", ""))
            End Select
            If mPMSRegKey IsNot Nothing Then mPMSRegKey.Close()
            Return mPath
        End Get
    End Property
    Public ReadOnly Property LastPractice() As String
        Get
            Return mLastPractice
        End Get
    End Property
    Public ReadOnly Property LastUpdateCheck() As Date
        Get
            Return mLastUpdateCheck
        End Get
    End Property

    Public ReadOnly Property LastRegCheck() As Date
        Get
            Return mLastRegCheck
        End Get
    End Property

    Public ReadOnly Property ExpirationWarning() As Date
        Get
            Return mExpirationWarning
        End Get
    End Property

    Public ReadOnly Property PMSName() As String
        Get
            Return mPMSName
        End Get
    End Property

    Public ReadOnly Property PMSVersion() As String
        Get
            Return mPMSVersion
        End Get
    End Property


    Public ReadOnly Property PMSupgFor5010() As String
        Get
            Return mPMSupgFor5010
        End Get
    End Property

    ''' <summary>
    ''' The flag is returned as text, "True" or "False", through CStr; IsCM4Upgrade works the same
    ''' way.
    ''' </summary>
    Public ReadOnly Property VersionUpgrade() As String
        Get
            Return CStr(mVersionUpgrade)
        End Get
    End Property
    Public ReadOnly Property IsCM4Upgrade() As String
        Get
            Return CStr(mCM4Upgrade)
        End Get
    End Property
    Public ReadOnly Property UpgradeFromVersion() As String
        Get
            Return mUpgradeFrom
        End Get
    End Property
#End Region

#Region " Methods "

    ''' <summary>
    ''' Returns "" when the key exists but the value is missing, and Nothing when the key itself is
    ''' missing, so callers can tell the two apart.
    ''' </summary>
    Public Function GetUserKey(ByVal KeyName As String, ByVal ValueName As String) As Object
        Using Key As RegistryKey = Registry.CurrentUser.OpenSubKey(KeyName, False)
            If Not Key Is Nothing Then
                Return Key.GetValue(ValueName, "")
            End If
        End Using
        Return Nothing
    End Function

    Public Function GetMachineKey(ByVal KeyName As String, ByVal ValueName As String) As Object
        Using Key As RegistryKey = Registry.LocalMachine.OpenSubKey(KeyName)
            If Not Key Is Nothing Then
                Return Key.GetValue(ValueName, "")
            End If
        End Using
        Return Nothing
    End Function

    ''' <summary>
    ''' Walks the path one segment at a time: "A\B\C" opens or creates "A", then "A\B", then
    ''' "A\B\C", and finally reopens the full path writable to set the value. Registry exceptions
    ''' are not caught here.
    ''' </summary>
    Public Sub SetUserKey(ByVal KeyName As String, ByVal ValueName As String, ByVal ValueObject As Object)
        Dim Key As RegistryKey
        Dim SubKey() As String = KeyName.Split("\".ToCharArray)
        Dim Parent As String = ""

        For Each s As String In SubKey
            Key = Registry.CurrentUser.OpenSubKey(Parent & s, True)
            If Key Is Nothing Then
                Key = Registry.CurrentUser.CreateSubKey(Parent & s)
            End If
            If Parent = "" Then
                Parent = s & "\"
            Else
                Parent = Parent & s & "\"
            End If
            Key.Close()
        Next
        Key = Registry.CurrentUser.OpenSubKey(KeyName, True)
        Key.SetValue(ValueName, ValueObject)
        Key.Close()
    End Sub

    ''' <summary>
    ''' Same walk as SetUserKey but under the local machine, which normally needs administrative
    ''' rights; failures propagate to the caller.
    ''' </summary>
    Public Sub SetMachineKey(ByVal KeyName As String, ByVal ValueName As String, ByVal ValueObject As Object)
        Dim Key As RegistryKey
        Dim SubKey() As String = KeyName.Split("\".ToCharArray)
        Dim Parent As String = ""

        For Each s As String In SubKey
            Key = Registry.LocalMachine.OpenSubKey(Parent & s, True)
            If Key Is Nothing Then
                Key = Registry.LocalMachine.CreateSubKey(Parent & s)
            End If
            If Parent = "" Then
                Parent = s & "\"
            Else
                Parent = Parent & s & "\"
            End If
            Key.Close()
        Next
        Key = Registry.LocalMachine.OpenSubKey(KeyName, True)
        Key.SetValue(ValueName, ValueObject)
        Key.Close()
    End Sub

    ''' <summary>
    ''' The field changes before the write, so RootDataPath returns the new path even if the write
    ''' fails and the warning is shown.
    ''' </summary>
    Public Sub SetRootDataPath(ByVal Pathname As String)
        mRootDataPath = Pathname
        Try
            mRegKey.SetValue("RootDataPath", mRootDataPath)
        Catch ex As Exception
            DevExpress.XtraEditors.XtraMessageBox.Show("Registry file is damaged. Re-install program to correct the problem." & "This message will not appear on any future executions but the program will not allow you to modify any data fields." _
                , "Contact Manager", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Stored as the Guid's standard string form, the same text LastPractice then returns.
    ''' </summary>
    Public Sub SetLastPractice(ByVal PracticeID As Guid)
        mLastPractice = PracticeID.ToString
        Try
            mRegKey.SetValue("LastPractice", mLastPractice)
        Catch ex As Exception
            DevExpress.XtraEditors.XtraMessageBox.Show("Registry file is damaged. Re-install program to correct the problem." & "This message will not appear on any future executions but the program may not update user information correctly." _
                 , "Contact Manager", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Only the registry value changes; LastUpdateCheck keeps returning the date read at
    ''' construction until a new instance is made.
    ''' </summary>
    Public Sub SetLastUpdate(ByVal checkDate As Date)
        Try
            mRegKey.SetValue("LastUpdateCheck", checkDate)
        Catch ex As Exception
            DevExpress.XtraEditors.XtraMessageBox.Show("Registry file is damaged. Re-install program to correct the problem." & "This message will not appear on any future executions but the program will not allow you to modify any data fields." _
                , "Contact Manager", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub


    ''' <summary>
    ''' Reopens the main key if it is Nothing before marking "5.10"; mPMSupgFor5010 is not updated,
    ''' so PMSupgFor5010 shows the change only after reconstruction.
    ''' </summary>
    Public Sub SetPMSUpgradedFor5010()
        Try
            If mRegKey Is Nothing Then
                mRegKey = Registry.CurrentUser.OpenSubKey(mCompany & mProduct, True)
            End If
            mRegKey.SetValue("PMSupgFor5010", "5.10")
        Catch ex As Exception
            DevExpress.XtraEditors.XtraMessageBox.Show("Registry file is damaged. Re-install program to correct the problem." & "This message will not appear on any future executions but the program may not update user information correctly." _
                , "Contact Manager", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Like SetLastUpdate, this writes only the registry; LastRegCheck keeps the date read at
    ''' construction.
    ''' </summary>
    Public Sub SetLastRegCheck(ByVal checkDate As Date)
        Try
            mRegKey.SetValue("LastRegCheck", checkDate)
        Catch ex As Exception
            DevExpress.XtraEditors.XtraMessageBox.Show("Registry file is damaged. Re-install program to correct the problem." & "This message will not appear on any future executions but the program will not allow you to modify any data fields." _
                , "Contact Manager", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Writes only the registry; ExpirationWarning keeps the date read at construction.
    ''' </summary>
    Public Sub SetExpirationWarning(ByVal warnDate As Date)
        Try
            mRegKey.SetValue("ExpirationWarning", warnDate)
        Catch ex As Exception
            DevExpress.XtraEditors.XtraMessageBox.Show("Registry file is damaged. Re-install program to correct the problem. This message will not appear on any future executions but the program will not allow you to modify any data fields." _
                , "Contact Manager", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Clears only the in-memory flag; nothing is written, so the next construction recomputes it
    ''' from the registry.
    ''' </summary>
    Public Sub ResetVersionUpgradeFlag()
        mVersionUpgrade = False
    End Sub

#End Region

End Class
