''' <summary>
''' The state of a session that every part shares (missing from the tree; written from its users in
''' 016, 002, 005, 013 and 019). db is made on first use, so a Database that cannot be built fails
''' at that use and not when any other member is first touched.
''' </summary>
Public Module Declares

    Public Enum AutoArchiveAfter
        never
        Immediately
        oneHour
        twoHours
        threeHours
        fourHours
        fiveHours
        sixHours
        sevenHours
        eightHours
        nineHours
        tenHours
        elevenHours
        twelveHours
        fifteenHours
        eighteenHours
        twentyFourHours
        twoDays
        fiveDays
        sevenDays
        tenDays
        fifteenDays
        thirtyDays
        sixtyDays
        ninetyDays
        oneEightyDays
    End Enum

    Public Enum Severity
        Low
        Med
        High
    End Enum

    Public Const newLine As String = vbCrLf
    Public Const ENTER As String = vbCrLf

    Private mDb As Database
    Private mSysBusy As BusyStatusvb

    Public ReadOnly Property db() As Database
        Get
            If mDb Is Nothing Then mDb = New Database
            Return mDb
        End Get
    End Property

    ''' <summary>The busy window, made on first use.</summary>
    Public ReadOnly Property sysBusy() As BusyStatusvb
        Get
            If mSysBusy Is Nothing OrElse mSysBusy.IsDisposed Then mSysBusy = New BusyStatusvb
            Return mSysBusy
        End Get
    End Property

    Public ReadOnly Property mylicense() As License
        Get
            Return License.Instance
        End Get
    End Property

    ''' <summary>The practice the user works in.</summary>
    Public practice As CMPractice

    ''' <summary>The PMS back end the program runs over.</summary>
    Public myPMS As PMS.IPMS

    ''' <summary>True while a job runs with nobody to answer questions.</summary>
    Public unattended As Boolean = False

    Public loginUserName As String = ""
    Public loginPassword As String = ""
    Public gRMVersion As String = ""
    Public gCmdLinePracticeConnString As String = ""

    ''' <summary>The name of the user who is logged in.</summary>
    Public ReadOnly Property hi_name() As String
        Get
            Return loginUserName
        End Get
    End Property

End Module
