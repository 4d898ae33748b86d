' Implements IPMS as the entry point to this practice-management module. It holds session values
' (user code, password, practice name, connection strings), returns a fixed system name,
' abbreviation and code lists, and hands out editors, wizards and helpers. Most getters build a
' new object on every read, so two reads never share an instance. PracticeOptions and
' ReceiverSessionList go through those classes' factory methods instead. The command interpreter
' is kept in a field, created with the object and replaceable through its setter, while
' GetCommandInterpreter builds a fresh one on each call.
Imports PMS

Public Class myPMS
    Implements IPMS

#Region " PMS Info "
    ''' <summary>
    ''' Written both by the UserName setter and by a successful Login read, so whichever happens
    ''' last determines the value.
    ''' </summary>
    Private mUserCode As String = ""
    ''' <summary>
    ''' Changed only through the Password property; Login does not store the password it checks.
    ''' </summary>
    Private mPassword As String = ""
    Private mPracticeName As String = ""
    ''' <summary>
    ''' Both connection strings are stored exactly as given; nothing in this class validates or
    ''' opens them.
    ''' </summary>
    Private mPracticeConnectionString As String = ""
    Private mSharedConnectionString As String = ""
    Property SharedConnectionString() As String _
        Implements PMS.IPMS.SharedConnectionString
        Get
            Return mSharedConnectionString
        End Get
        Set(ByVal Value As String)
            mSharedConnectionString = Value
        End Set
    End Property

    Property PracticeConnectionString() As String _
        Implements PMS.IPMS.PracticeConnectionString
        Get
            Return mPracticeConnectionString
        End Get
        Set(ByVal Value As String)
            mPracticeConnectionString = Value
        End Set
    End Property

    Property PracticeName() As String _
        Implements PMS.IPMS.PracticeName
        Get
            Return mPracticeName
        End Get
        Set(ByVal Value As String)
            mPracticeName = Value
        End Set
    End Property

    Public ReadOnly Property PMSName() As String _
    Implements PMS.IPMS.PMSName
        Get
            ' Returned as a constant, independent of which practice is connected.
            Return "LORVOMEX"
        End Get
    End Property

    Public ReadOnly Property PMSAbbreviation() As String _
    Implements PMS.IPMS.PMSAbbreviation
        Get
            Return "LY"
        End Get
    End Property


#End Region

#Region " Property Getters "
    Public ReadOnly Property PracticeWizard() As PMS.IPracticeWizard _
    Implements PMS.IPMS.PracticeWizard
        Get
            ' Each read creates a new dialog, so reading the property twice yields two separate
            ' wizards.
            Return New AddPracticeDialog()
        End Get
    End Property

    Public ReadOnly Property ConfigureWizard() As PMS.IConfigureWizard _
    Implements PMS.IPMS.ConfigureWizard
        Get
            Return New ConfigureWizard()
        End Get
    End Property

    Public ReadOnly Property ConnectionWizard() As PMS.IConnectionWizard _
    Implements PMS.IPMS.ConnectionWizard
        Get
            Return New ConnectionWizard()
        End Get
    End Property

    Public ReadOnly Property ClaimsEditor() As PMS.IClaimsEditor _
    Implements PMS.IPMS.ClaimsEditor
        Get
            Return New ClaimsEditor
        End Get
    End Property

    ''' <summary>
    ''' Reading this property performs authentication. On success the stored user code becomes
    ''' userName, and on failure the previous user code is kept. The Login object is returned either
    ''' way, so callers must check IsAuthenticated themselves.
    ''' </summary>
    Public ReadOnly Property Login(ByVal userName As String, _
    ByVal password As String) As PMS.ILogin _
    Implements PMS.IPMS.Login
        Get
            Dim pmsLogin As New Login(userName, password)
            If pmsLogin.IsAuthenticated Then mUserCode = userName
            Return pmsLogin
        End Get
    End Property

    Public ReadOnly Property PracticeOptionsEditor() As PMS.IPracticeOptionsEditor _
    Implements PMS.IPMS.PracticeOptionsEditor
        Get
            Return New PracticeOptionsEditor()
        End Get
    End Property

    Public ReadOnly Property PracticeEditor() As PMS.IPracticeEditor _
    Implements PMS.IPMS.PracticeEditor
        Get
            Return New PracticeEditor()
        End Get
    End Property

    Public ReadOnly Property PayerEditor() As PMS.IPayerEditor _
    Implements PMS.IPMS.PayerEditor
        Get
            Return New PayerEditor()
        End Get
    End Property

    Public ReadOnly Property PayerEditsEditor() As PMS.IPayerEditsEditor _
    Implements PMS.IPMS.PayerEditsEditor
        Get
            Return New PayerEditsEditor()
        End Get
    End Property

    Public ReadOnly Property PayerEligibilityEditor() As PMS.IPayerEligibilityEditor Implements PMS.IPMS.PayerEligibilityEditor
        Get
            Return New PayerEligibilityEditor()
        End Get
    End Property


    Public ReadOnly Property ProviderEditor() As PMS.IProviderEditor _
    Implements PMS.IPMS.ProviderEditor
        Get
            Return New ProviderEditor()
        End Get
    End Property

    Public ReadOnly Property ReferringProviderEditor() As PMS.IReferringProviderEditor _
    Implements PMS.IPMS.ReferringProviderEditor
        Get
            Return New ReferringProviderEditor()
        End Get
    End Property

    Public ReadOnly Property PINEditor() As PMS.IPINEditor _
    Implements PMS.IPMS.PINEditor
        Get
            Return New PINEditor()
        End Get
    End Property

    Public ReadOnly Property ReceiverEditor() As PMS.IReceiverEditor _
    Implements PMS.IPMS.ReceiverEditor
        Get
            Return New ReceiverEditor()
        End Get
    End Property

    Public ReadOnly Property SessionsEditor() As PMS.ISessionsEditor _
    Implements PMS.IPMS.SessionsEditor
        Get
            Return New SessionsEditor()
        End Get
    End Property

    Public ReadOnly Property Posting() As PMS.IPosting _
    Implements PMS.IPMS.Posting
        Get
            Return New Posting()
        End Get
    End Property

    Public ReadOnly Property PracticeChooser() As PMS.IPracticeChooser _
    Implements PMS.IPMS.PracticeChooser
        Get
            Return New PracticeChooser()
        End Get
    End Property

    Public ReadOnly Property PracticeOptions() As PMS.IPracticeOptions _
    Implements PMS.IPMS.PracticeOptions
        Get
            ' The root namespace qualifier makes this resolve to the PracticeOptions class rather
            ' than this property of the same name.
            Return LORVOMEX.PracticeOptions.GetPracticeOptions()
        End Get
    End Property

    Public ReadOnly Property MasterCode() As PMS.IMasterCode _
    Implements PMS.IPMS.MasterCode
        Get
            Return New MasterCode()
        End Get
    End Property

    Public ReadOnly Property ReceiverSessionList() As PMS.IReceiverSessionList _
    Implements PMS.IPMS.ReceiverSessionList
        Get
            ' Qualified the same way as above, and the list comes from its GetList factory rather
            ' than a constructor.
            Return LORVOMEX.ReceiverSessionList.GetList()
        End Get
    End Property

    Public ReadOnly Property ComSchema() As PMS.IComSchema _
        Implements PMS.IPMS.ComSchema
        Get
            Return New ComSchema()
        End Get
    End Property

    ''' <summary>
    ''' Returns the shared field instead of building a new interpreter, so every reader sees the
    ''' same instance until a caller assigns a new one. Overridable lets a subclass supply its own.
    ''' </summary>
    Public Overridable Property CommandInterpreter() As PMS.ICommandInterpreter _
        Implements PMS.IPMS.CommandInterpreter
        Get
            Return mCommandInterpreter
        End Get
        Set(ByVal Value As PMS.ICommandInterpreter)
            mCommandInterpreter = Value
        End Set
    End Property
    Public ReadOnly Property AppointmentEditor() As PMS.IAppointmentEditor _
    Implements PMS.IPMS.AppointmentEditor
        Get
            Return New AppointmentEditor()
        End Get
    End Property

    Public ReadOnly Property SmartScreenEditor() As PMS.ISmartScreenEditor _
        Implements PMS.IPMS.SmartScreenEditor
        Get
            Return New SmartScreenEditor
        End Get
    End Property
    ''' <summary>
    ''' Each code list is a fixed string of two-letter codes separated by the pipe character,
    ''' returned unchanged on every read.
    ''' </summary>
    Public ReadOnly Property ValidAdjustmentTypes() As String _
        Implements PMS.IPMS.ValidAdjustmentTypes
        Get
            Return "AD|CM|AR"
        End Get
    End Property

    Public ReadOnly Property ValidDeductibleTypes() As String _
        Implements PMS.IPMS.ValidDeductibleTypes
        Get
            Return "DE|DG|CN"
        End Get
    End Property

    Public ReadOnly Property ValidPaymentTypes() As String _
        Implements PMS.IPMS.ValidPaymentTypes
        Get
            Return "CL|RI|OP"
        End Get
    End Property

    Public ReadOnly Property ValidProviderLevelTypes() As String _
        Implements PMS.IPMS.ValidProviderLevelTypes
        Get
            Return "AT|IN|OU"
        End Get
    End Property

    Public ReadOnly Property ValidTakebackTypes() As String _
        Implements PMS.IPMS.ValidTakebackTypes
        Get
            ' Unlike the other lists of three, this one holds five codes.
            Return "VD|VA|VM|RC|PC"
        End Get
    End Property

    Public ReadOnly Property EVHandler() As PMS.IEVHandler Implements PMS.IPMS.EVHandler
        Get
            Return New EVHandler()

        End Get
    End Property

#End Region

#Region "Property Setters"
    ''' <summary>
    ''' Shares mUserCode with Login, so setting this and logging in overwrite each other.
    ''' </summary>
    Property UserName() As String Implements PMS.IPMS.UserName
        Get
            Return mUserCode
        End Get
        Set(ByVal Value As String)
            mUserCode = Value
        End Set
    End Property

    Property Password() As String Implements PMS.IPMS.Password
        Get
            Return mPassword
        End Get
        Set(ByVal Value As String)
            mPassword = Value
        End Set
    End Property
    Public ReadOnly Property VarConExporter() As PMS.IVarConExporter _
   Implements PMS.IPMS.VarConExporter
        Get
            ' A new exporter is created on every read, like the editors above.
            Return New VarConnExporter()
        End Get
    End Property

    Public ReadOnly Property VarConImporter() As PMS.IVarConImporter _
    Implements PMS.IPMS.VarConImporter
        Get
            Return New VarConnImporter()
        End Get
    End Property
#End Region

#Region "Command Interpreters"
    ''' <summary>
    ''' Builds a separate interpreter on each call, distinct from mCommandInterpreter, so state set
    ''' on one does not reach the other.
    ''' </summary>
    Function GetCommandInterpreter() As PMS.ICommandInterpreter Implements PMS.IPMS.GetCommandInterpreter

        Return New CommandInterpreter
    End Function
    ''' <summary>
    ''' Initialized when myPMS is constructed, so CommandInterpreter returns an object until a
    ''' caller assigns Nothing.
    ''' </summary>
    Protected mCommandInterpreter As PMS.ICommandInterpreter = New CommandInterpreter()

#End Region

End Class
