''' <summary>
''' Single entry point from which callers reach a PMS implementation's parts, each as an
''' interface-typed property: name and abbreviation, setup wizards, editors, posting, practice
''' chooser and options, master codes, receiver sessions and the schema builder. The default Login
''' property takes a user name and password and yields an ILogin. User name, password, practice name
''' and both connection strings are read-write here. A settable CommandInterpreter property sits
''' beside GetCommandInterpreter. Five read-only strings list valid adjustment, deductible, payment,
''' provider-level and takeback types. Export and import dialogs come through VarConExporter and
''' VarConImporter.
''' </summary>
Public Interface IPMS

    ReadOnly Property PMSName As String
    ReadOnly Property PMSAbbreviation As String

    ReadOnly Property PracticeWizard As IPracticeWizard
    ReadOnly Property ConfigureWizard As IConfigureWizard
    ReadOnly Property ConnectionWizard As IConnectionWizard
    ReadOnly Property ClaimsEditor As IClaimsEditor
    Default ReadOnly Property Login(ByVal userName As String, ByVal password As String) As ILogin

    ReadOnly Property PracticeOptionsEditor() As IPracticeOptionsEditor
    ReadOnly Property PracticeEditor() As IPracticeEditor
    ReadOnly Property PayerEditor() As IPayerEditor
    ReadOnly Property PayerEditsEditor() As IPayerEditsEditor
    ReadOnly Property PayerEligibilityEditor() As IPayerEligibilityEditor
    ReadOnly Property ProviderEditor() As IProviderEditor
    ReadOnly Property ReferringProviderEditor() As IReferringProviderEditor
    ReadOnly Property PINEditor() As IPINEditor
    ReadOnly Property ReceiverEditor() As IReceiverEditor
    ReadOnly Property SessionsEditor() As ISessionsEditor
    ReadOnly Property Posting As IPosting
    ReadOnly Property PracticeChooser As IPracticeChooser
    ReadOnly Property PracticeOptions As IPracticeOptions
    ReadOnly Property MasterCode As IMasterCode
    ReadOnly Property ReceiverSessionList As IReceiverSessionList
    ReadOnly Property ComSchema As IComSchema
    Property CommandInterpreter As ICommandInterpreter
    ReadOnly Property AppointmentEditor As IAppointmentEditor
    ReadOnly Property ValidAdjustmentTypes As String
    ReadOnly Property ValidDeductibleTypes As String
    ReadOnly Property ValidPaymentTypes As String
    ReadOnly Property ValidProviderLevelTypes As String
    ReadOnly Property ValidTakebackTypes As String
    ReadOnly Property SmartScreenEditor As ISmartScreenEditor
    ReadOnly Property EVHandler As IEVHandler
    Function GetCommandInterpreter() As ICommandInterpreter

    Property UserName As String
    Property Password As String
    Property PracticeName As String
    Property PracticeConnectionString As String
    Property SharedConnectionString As String


    ReadOnly Property VarConExporter As IVarConExporter
    ReadOnly Property VarConImporter As IVarConImporter

End Interface
