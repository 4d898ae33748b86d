Option Explicit On

Imports System.IO
Imports Xceed.Zip
Imports System.ComponentModel
Imports System.Text
Imports CSLA
Imports System.Data.OleDb
Imports System.Text.RegularExpressions
Imports DevExpress.XtraEditors
Imports CMLibrary.Messaging
Imports RCMLicense
Imports System.Management
Imports System.Net


''' <summary>
''' Holds the application's one license state: the registration record, the machine activation, the
''' hardware fingerprint, the per-practice subscription and the first-run date. FindLicense (silent)
''' or GetLicense (interactive) must run before most properties give meaningful answers. Both load
''' the registration, then the activation, in that order; GetLicense then also loads the
''' subscription. Each comes from a pair of files checked against a stored hash and written by the
''' matching Save method. Web calls refresh the registration and subscription, and the fake-license
''' path fills the same fields in memory without touching disk.
''' </summary>
Public Class License

#Region " Member Variables "

  Private mytest As String = ""
  Private mRegistration As New Registration
  Private mActivation As New Activation
  Private mPrint As New FingerPrint
  ''' <summary>
  ''' First-run date, read or created by FindVirgin. It starts the 31-day trial window and seeds
  ''' default subscription expiry dates. It holds the Date minimum until FindVirgin runs.
  ''' </summary>
  Private mVirginity As Date = Nothing

  ''' <summary>
  ''' Code page 437 encoding, assigned at the start of FindLicense and GetLicense. The web-call
  ''' methods use it to build the four-byte FAIL placeholder when a post throws.
  ''' </summary>
  Private Encoding As Encoding

  ''' <summary>
  ''' Scratch buffers reused by every Load method. The key holds the stored hash file's bytes and
  ''' the data holds the serialized payload, so each load overwrites what the previous one left.
  ''' </summary>
  Private crypRegKey As New Crypto.Data
  Private crypRegData As New Crypto.Data

  Private mSubscription As New RCMLicense.Subscription

  ''' <summary>
  ''' Boxed Boolean read through CBool. GetFakeLicense sets it True, which makes IsFake true,
  ''' PaymentsOnly false and SubscriptionActive true, and makes WarnExpire and SubscriptionExpired
  ''' return early.
  ''' </summary>
  Private mIsFakeLicense As Object = False

#End Region

#Region " Public Properties "

  ''' <summary>
  ''' Shared single instance; the constructor is private, so callers go through this field.
  ''' </summary>
  Public Shared ReadOnly Instance As New License

  Public Property Registration() As Registration
    Get
      Return mRegistration
    End Get
    Set(ByVal Value As Registration)
      mRegistration = Value
    End Set
  End Property

  Public Property Activation() As Activation
    Get
      Return mActivation
    End Get
    Set(ByVal Value As Activation)
      mActivation = Value
    End Set
  End Property

  Public Property Print() As FingerPrint
    Get
      Return mPrint
    End Get
    Set(ByVal Value As FingerPrint)
      mPrint = Value
    End Set
  End Property

  Public ReadOnly Property SerialNumber() As String
    Get
      Return mRegistration.SerialNumber
    End Get
  End Property

  Public ReadOnly Property ActivationCode() As String
    Get
      Return mActivation.Key
    End Get
  End Property

  Public ReadOnly Property RegisteredName() As String
    Get
      Return mRegistration.Company
    End Get
  End Property

  Public ReadOnly Property Contact() As String
    Get
      ' The two names are joined with a space and trimmed, so a missing first or last name leaves
      ' no stray space, and both missing give an empty string.
      Return (mRegistration.ContactFirst & " " & mRegistration.ContactLast).Trim
    End Get
  End Property

  Public ReadOnly Property Street1() As String
    Get
      Return mRegistration.Address
    End Get
  End Property

  Public ReadOnly Property Street2() As String
    Get
      Return mRegistration.Address2
    End Get
  End Property

  Public ReadOnly Property City() As String
    Get
      Return mRegistration.City
    End Get
  End Property

  Public ReadOnly Property State() As String
    Get
      Return mRegistration.State
    End Get
  End Property

  Public ReadOnly Property Zip() As String
    Get
      Return mRegistration.Zip
    End Get
  End Property

  Public ReadOnly Property Phone() As String
    Get
      Return mRegistration.Phone
    End Get
  End Property

  Public ReadOnly Property Fax() As String
    Get
      Return mRegistration.Fax
    End Get
  End Property

  Public ReadOnly Property Email() As String
    Get
      Return mRegistration.Email
    End Get
  End Property

  Public ReadOnly Property PMSName() As String
    Get
      Return CMRegistry.Instance.PMSName
    End Get
  End Property

  Public ReadOnly Property PMSVersion() As String
    Get
      ' Maps stored version codes to the names used in folder paths: XP becomes LY09, and GD or CB
      ' (either case of the b) become 2003. Any other code passes through unchanged. FindVirgin
      ' and SaveVirgin build the first-run file path from this value, so changing a mapping moves
      ' where that file is looked for.
      Dim temp As String = CMRegistry.Instance.PMSVersion
      If temp = "XP" Then temp = "LY09"
      If temp = "GD" Then temp = "2003"
      If temp = "CB" Then temp = "2003"
      If temp = "Cb" Then temp = "2003"
      Return temp
    End Get
  End Property

  Public ReadOnly Property Signature() As String
    Get
      Return mActivation.Key
    End Get
  End Property

  Public ReadOnly Property InstalledDate() As Date
    Get
      ' Re-runs FindVirgin on every read. Reading this property can therefore show the tamper
      ' message, or create a first-run file dated now when none exists.
      Call Me.FindVirgin()
      Return mVirginity
    End Get
  End Property

  Public ReadOnly Property Trial() As Boolean
    Get
      ' True when the registration is inactive or has no serial number; the same test guards most
      ' of the properties below.
      If mRegistration.Active = False OrElse String.IsNullOrEmpty(mRegistration.SerialNumber) Then
        Return True
      Else
        Return False
      End If
    End Get
  End Property

  Public ReadOnly Property Expiration() As Date
    Get
      Return mRegistration.Expiration
    End Get
  End Property

  Public ReadOnly Property Standard() As Boolean
    Get
      If mRegistration.Active = False OrElse String.IsNullOrEmpty(mRegistration.SerialNumber) Then
        Return True
      Else
        ' The edition is read from the third character of the serial, where 3 means Standard. An
        ' unregistered copy also counts as Standard. The serial needs at least three characters,
        ' or Substring throws.
        If mRegistration.SerialNumber.Substring(2, 1) = "3" Then
          Return True
        Else
          Return False
        End If
      End If
    End Get
  End Property

  Public ReadOnly Property IsFake() As Boolean
    Get
      Return CBool(mIsFakeLicense)
    End Get
  End Property

  Public ReadOnly Property Pro() As Boolean
    Get
      If mRegistration.Active = False OrElse String.IsNullOrEmpty(mRegistration.SerialNumber) Then
        Return False
      Else
        ' A 9 in the third serial character means Pro; unlike Standard, an unregistered copy is
        ' never Pro.
        If mRegistration.SerialNumber.Substring(2, 1) = "9" Then
          Return True
        Else
          Return False
        End If
      End If
    End Get
  End Property

  Public ReadOnly Property PaymentsOnly() As Boolean
    Get
      If CBool(mIsFakeLicense) Then Return False
      If mRegistration.Active = False OrElse String.IsNullOrEmpty(mRegistration.SerialNumber) Then
        Return False
      Else
        ' Looks the serial up in the full product list on every read. ProductForSerial must return
        ' a product for any active serial, because IsPaymaster is read from its result without a
        ' Nothing test.
        Dim ps As Products = Products.FetchAll
        Dim prod As Product = ps.ProductForSerial(mRegistration.SerialNumber)
        If prod.IsPaymaster Then Return True
        Return False
      End If
    End Get
  End Property

  Public ReadOnly Property NumberOfPractices() As Integer
    Get
      If mRegistration.Active = False OrElse String.IsNullOrEmpty(mRegistration.SerialNumber) Then
        Return 1
      Else
        ' Unregistered copies get 1. Otherwise the third serial character decides, and CInt must
        ' be able to parse it as a digit. A 9 gives Int32.MaxValue as an effectively unlimited
        ' count, and any other digit gives 2; for example, a third character of 3 returns 2.
        Dim digit As Integer = CInt(mRegistration.SerialNumber.Substring(2, 1))
        If digit = 9 Then
          Return Int32.MaxValue
        Else
          Return 2
        End If
      End If
    End Get
  End Property

  Public Property Subscription() As Subscription
    Get
      Return mSubscription
    End Get
    Set(ByVal Value As Subscription)
      mSubscription = Value
    End Set
  End Property

  Public ReadOnly Property ActiveSubPractice() As SubPractice
    Get
      ' Finds the current practice's subscription entry by Id only; returns Nothing when no
      ' practice is selected or no entry matches.
      If practice Is Nothing Then Return Nothing
      Dim temp As SubPractice = mylicense.Subscription.Practices.Practice(practice.Id)
      Return temp
    End Get
  End Property

  Public ReadOnly Property SubscriptionActive() As Boolean
    Get
      ' Fake licenses always count as subscribed. Otherwise the current practice's entry is looked
      ' up by Id, then by PMSID, because entries may be keyed by either. No entry at all means not
      ' subscribed.
      If CBool(mIsFakeLicense) Then Return True
      If practice Is Nothing Then Return False
      Dim sp As SubPractice = mylicense.Subscription.Practices.Practice(practice.Id)
      If sp Is Nothing Then
        sp = mylicense.Subscription.Practices.Practice(practice.PMSID)
        If sp Is Nothing Then Return False
        Return sp.Active
      End If
      Return sp.Active
    End Get
  End Property


  Public ReadOnly Property HasConEd() As Boolean
    Get
      If mRegistration.Active = False OrElse String.IsNullOrEmpty(mRegistration.SerialNumber) Then
        Return False
      Else
        Return mRegistration.HasConEd
      End If
    End Get
  End Property

  Public ReadOnly Property Connections() As ConnList
    Get
      Return mRegistration.Connections
    End Get
  End Property

  Public ReadOnly Property HasEli() As Boolean
    Get
      If mRegistration.Active = False OrElse String.IsNullOrEmpty(mRegistration.SerialNumber) Then
        Return False
      Else
        Return mRegistration.HasEli
      End If
    End Get
  End Property

  Public ReadOnly Property EliExpire() As Date
    Get
      ' Like the three date properties after it, an unregistered copy gets a fixed early date
      ' instead of the stored one, so expiry comparisons see the feature as long past.
      If mRegistration.Active = False OrElse String.IsNullOrEmpty(mRegistration.SerialNumber) Then
        Return Date.Parse("1/1/2000")
      Else
        Return mRegistration.EliExpire
      End If
    End Get
  End Property

  Public ReadOnly Property EliBilled() As Date
    Get
      If mRegistration.Active = False OrElse String.IsNullOrEmpty(mRegistration.SerialNumber) Then
        Return Date.Parse("1/1/2000")
      Else
        Return mRegistration.EliBilled
      End If
    End Get
  End Property

  Public ReadOnly Property ConnEdExpire() As Date
    Get
      If mRegistration.Active = False OrElse String.IsNullOrEmpty(mRegistration.SerialNumber) Then
        Return Date.Parse("1/1/2000")
      Else
        Return mRegistration.ConnEdExpire
      End If
    End Get
  End Property

  Public ReadOnly Property ConnEdBilled() As Date
    Get
      If mRegistration.Active = False OrElse String.IsNullOrEmpty(mRegistration.SerialNumber) Then
        Return Date.Parse("1/1/2000")
      Else
        Return mRegistration.ConnEdBilled
      End If
    End Get
  End Property

  Public ReadOnly Property Screens() As ScreenList
    Get
      Return mRegistration.Screens
    End Get
  End Property

#End Region

  ''' <summary>
  ''' File names of the first-run marker. KillLicense deletes both, and FindVirgin uses the first
  ''' for the older Program Files location.
  ''' </summary>
  Private Const VIRGIN_FILENAME As String = "msmgr.log"
  Private Const VIRGIN_FILENAME_OLD As String = "msmgmsrv 32a.dll"

  ''' <summary>
  ''' Private, so the shared Instance is the only object.
  ''' </summary>
  Private Sub New()
  End Sub

  ''' <summary>
  ''' Silent license check with no dialogs. It finds the first-run date, then requires an active,
  ''' serialed and unexpired registration. An active registration also needs a stored activation or
  ''' a successful online Activate, and ValidateActivation must pass. It returns False at the first
  ''' failing step and does not load the subscription.
  ''' </summary>
  Public Function FindLicense() As Boolean

    Encoding = System.Text.Encoding.GetEncoding(437)

    mRegistration = New Registration

    If Not Me.FindVirgin() Then

      Return False

    End If

    mRegistration.Expiration = mVirginity.AddDays(31)
    mRegistration.Active = False

    ' No readable, hash-matching registration file means no license at all on this silent path.
    If LoadRegistration() = False Then

      Return False

    Else

      ' An inactive registration, a blank serial or a registration past its expiration all fail.
      ' Date.Now.Date compares dates only, so the expiration day itself still passes.
      If mRegistration.Active = False OrElse mRegistration.SerialNumber.Trim.Length = 0 Then

        Return False

      ElseIf Date.Now.Date > mRegistration.Expiration Then

        Return False

      End If

    End If

    ' A fresh activation object, so a stale one from an earlier call is never validated.
    mActivation = New Activation

    If mRegistration.Active Then

      ' Reads the saved activation. The machine is activated online only when none loads, and
      ' Activate saves its result for the next start.
      If Not LoadActivation() Then

        If Not Activate() Then

          Return False

        End If

      End If

      If Not ValidateActivation() Then

        Return False

      End If

    End If

    Return True

  End Function

  ''' <summary>
  ''' Interactive form of FindLicense. It shows the registration dialog when no registration file
  ''' loads, when the registration is inactive or has no serial, or when it has expired, but at most
  ''' once per call. After activation it moves the first-run date back to the registration date when
  ''' that is earlier, then loads or creates the subscription. Most refusals are explained by a
  ''' message or a log line.
  ''' </summary>
  Public Function GetLicense() As Boolean

    Dim fResult As DialogResult

    Encoding = System.Text.Encoding.GetEncoding(437)

    mRegistration = New Registration

    If Not Me.FindVirgin() Then
      Utilities.WriteLog("cannot find virgin")
      Return False

    End If
    ' Records that the registration dialog has already been shown during this call, so later
    ' branches do not show it a second time.
    Dim registered As Boolean = False
    mRegistration.Active = False
    If LoadRegistration() = False Then

      registered = True

      Dim rd As New RegDialog
      ' The checks after the dialog read mRegistration again, so whatever the dialog changes on
      ' that object decides the outcome; the expiry shown is the end of the 31-day trial.
      rd.Registration = mRegistration
      rd.Expiration = mVirginity.AddDays(31)

      Call rd.ShowDialog()
      fResult = rd.Result

      If fResult <> DialogResult.OK Then
        Utilities.WriteLog("RegDialog canceled")
        Return False
      End If

    End If

    ' Still unregistered after any dialog: the copy runs as a trial only within 31 days of the
    ' first-run date, so on day 32 it refuses.
    If mRegistration.Active = False OrElse mRegistration.SerialNumber.Trim.Length = 0 Then

      If registered = False Then
        registered = True
        Dim rd As New RegDialog
        rd.Registration = mRegistration
        rd.Expiration = mVirginity.AddDays(31)

        Call rd.ShowDialog()
        fResult = rd.Result

        If fResult <> DialogResult.OK Then
          Utilities.WriteLog("RegDialog canceled")
          Return False
        End If
      End If

      If Date.Now.Date > mVirginity.AddDays(31) Then

        XtraMessageBox.Show("Program files missing or corrupt - contact GARMEVEL (-5)", "CareManager")
        Return False

      End If

    Else

      ' Registered but past expiry: the method warns, offers the dialog if it has not been shown
      ' yet, and continues only if the registration is still active afterwards. The expiry date is
      ' not rechecked here, so renewal is judged by Active alone.
      If Date.Now.Date > mRegistration.Expiration Then
        XtraMessageBox.Show("Your CareManager registration has expired, please renew your registration.", "CareManager")

        If registered = False Then
          registered = True
          Dim rd As New RegDialog
          rd.Registration = mRegistration
          rd.Expiration = mRegistration.Expiration

          Call rd.ShowDialog()
          fResult = rd.Result

          If fResult <> DialogResult.OK Then
            Utilities.WriteLog("declined")
            Return False
          End If
        End If
        If mRegistration.Active = False Then
          Utilities.WriteLog("not active")
          Return False
        End If
      End If

    End If

    If mRegistration.SerialNumber = "RCMBED30-A269C4F20BE4ED48" Then
      KillLicense()
      XtraMessageBox.Show("This version of CareManager has expired and will no longer operate.", "CareManager")
    End If

    mActivation = New Activation

    If mRegistration.Active Then

      If Not LoadActivation() Then

        If Not Activate() Then

          Return False

        End If

      End If

      If Not ValidateActivation() Then
        Return False

      End If


      ' Only the date parts are compared. The earlier of the registration date and the first-run
      ' file date becomes the start date for default subscription expiries.
      If mRegistration.Registered.Date < mVirginity.Date Then mVirginity = mRegistration.Registered

      ' When the subscription does not load, a default one is built with an entry per practice and
      ' saved.
      If Not LoadSubscription() Then CreateSubscription()

    End If

    Return True

  End Function

  ''' <summary>
  ''' Sends the current registration to the registration web service inside a Package. On a valid
  ''' reply it replaces the registration and saves it. A reply of 20 bytes or fewer, an unopenable
  ''' package, empty contents or a non-Registration payload returns False without changing anything.
  ''' </summary>
  Public Function ForceCheckRegistration() As Boolean
    Dim rc As New RegWeb.Activation
    Dim comment As String = "User: " & Format(Date.Now, "mm/dd/yyyy H:mm")
    Dim args As System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
    Dim ms As New MemoryStream
    args = New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
    ' BinaryFormatter is used on both ends, so the reply must deserialize to the same Registration
    ' type the client has.
    args.Serialize(ms, mRegistration)
    Dim cData As New Crypto.Data(ms.ToArray)

    Dim pkg As New Package
    Dim mData() As Byte
    Try
      mData = rc.Post(pkg.ClosePkg(comment, cData).Bytes)
    Catch ex As Exception
      ' Post failures are written to the Windows event log under the application domain's name,
      ' and the check counts as failed.
      EventLog.WriteEntry(AppDomain.CurrentDomain.FriendlyName, Environment.NewLine & "ForceCheckRegistration: " & ex.ToString, EventLogEntryType.Error)
      mData = Me.Encoding.GetBytes("FAIL")
      Return False
    End Try

    If mData.Length > 20 Then
      If pkg.Open(New Crypto.Data(mData)) = True Then
        If pkg.Contents Is Nothing Then Return False
        ms = New MemoryStream(pkg.Contents.Bytes)
        args = New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
        Dim regObj As Object = args.Deserialize(ms)
        If Not TypeOf regObj Is RCMLicense.Registration Then
          Return False
        Else
          Dim am As Registration = CType(regObj, Registration)
          ' The reply is stored on mylicense before the Response test. A FAIL reply therefore
          ' still replaces the in-memory registration; only the write to disk is skipped.
          mylicense.Registration = am
          If am.Response = "FAIL" Then
            Return False
          Else
            ' The result of the check is the result of writing data.sst and key.dll.
            If SaveRegistration() Then Return True Else Return False
          End If
        End If
      Else
        Return False
      End If
    Else
      Return False
    End If

  End Function

  ''' <summary>
  ''' Contacts the server at most once per day, when LastCheckin is before today. A failed contact
  ''' is tolerated while LastCheckin plus 10 days is still after today: a check-in 9 days ago
  ''' passes, and one 10 days ago fails. Expiry warnings run whatever the outcome.
  ''' </summary>
  Public Function CheckRegistration() As Boolean
    Dim success As Boolean = True
    If mRegistration.LastCheckin < Date.Today Then
      If ForceCheckRegistration() Then
        success = True
      Else
        If mRegistration.LastCheckin.AddDays(10) > Date.Today Then
          success = True
        Else
          success = False
        End If
      End If
    End If

    CheckExpirations()

    Return success
  End Function

  ''' <summary>
  ''' Builds one message listing everything that expires within 60 days: the main license, ELI,
  ''' Connection/EducateOnline, each active screen and each active connection. Inside 30 days an
  ''' item is listed if the last warning date is before today, so at most daily. Between 30 and 60
  ''' days it is listed only if the last warning predates the start of the main license's 60-day
  ''' window. Showing the message records today as the last warning date, which is shared by all
  ''' items.
  ''' </summary>
  Private Sub CheckExpirations()
    ' No serial means there is nothing to warn about.
    If String.IsNullOrEmpty(mylicense.SerialNumber) Then Exit Sub
    Dim summ As String = ""
    ' Example: an expiration 45 days away falls in the 30 to 60 day band. Expiration minus 60 is
    ' 15 days ago, so it is listed only if ExpirationWarning is older than that, giving one
    ' warning for the whole band.
    If mRegistration.Expiration < Date.Today.AddDays(60) Then
      If mRegistration.Expiration < Date.Today.AddDays(30) Then
        If CMRegistry.Instance.ExpirationWarning < Date.Today Then
          summ &= "Your license will expire " & String.Format("{0:dd, yyyy}", mRegistration.Expiration) & ControlChars.NewLine
        End If
      Else
        If CMRegistry.Instance.ExpirationWarning < mRegistration.Expiration.AddDays(-60) Then
          summ &= "Your license will expire " & String.Format("{0:dd, yyyy}", mRegistration.Expiration) & ControlChars.NewLine
        End If
      End If
    End If

    If mRegistration.HasEli Then
      If mRegistration.EliExpire < Date.Today.AddDays(60) Then
        If mRegistration.EliExpire < Date.Today.AddDays(30) Then
          If CMRegistry.Instance.ExpirationWarning < Date.Today Then
            summ &= "Your ELI registry license will expire " & String.Format("{0:dd, yyyy}", mRegistration.EliExpire) & ControlChars.NewLine
          End If
        Else
          If CMRegistry.Instance.ExpirationWarning < mRegistration.Expiration.AddDays(-60) Then
            summ &= "Your ELI registry license will expire " & String.Format("{0:dd, yyyy}", mRegistration.EliExpire) & ControlChars.NewLine
          End If
        End If
      End If
    End If

    If mRegistration.HasConEd Then
      If mRegistration.ConnEdExpire < Date.Today.AddDays(60) Then
        If mRegistration.ConnEdExpire < Date.Today.AddDays(30) Then
          If CMRegistry.Instance.ExpirationWarning < Date.Today Then
            summ &= "Your Connection/EducateOnline license will expire " & String.Format("{0:dd, yyyy}", mRegistration.ConnEdExpire) & ControlChars.NewLine
          End If
        Else
          If CMRegistry.Instance.ExpirationWarning < mRegistration.Expiration.AddDays(-60) Then
            summ &= "Your Connection/EducateOnline license will expire " & String.Format("{0:dd, yyyy}", mRegistration.ConnEdExpire) & ControlChars.NewLine
          End If
        End If
      End If
    End If

    Dim screen As RCMLicense.Screen
    For Each screen In mRegistration.Screens
      If screen.Active Then
        If screen.ExpireDate < Date.Today.AddDays(60) Then
          If screen.ExpireDate < Date.Today.AddDays(30) Then
            If CMRegistry.Instance.ExpirationWarning < Date.Today Then
              summ &= screen.Name & " will expire " & String.Format("{0:dd, yyyy}", screen.ExpireDate) & ControlChars.NewLine
            End If
          Else
            If CMRegistry.Instance.ExpirationWarning < mRegistration.Expiration.AddDays(-60) Then
              summ &= screen.Name & " will expire " & String.Format("{0:dd, yyyy}", screen.ExpireDate) & ControlChars.NewLine
            End If
          End If
        End If
      End If
    Next

    Dim conn As Connection
    For Each conn In mRegistration.Connections
      If conn.Active Then
        If conn.ExpireDate < Date.Today.AddDays(60) Then
          If conn.ExpireDate < Date.Today.AddDays(30) Then
            If CMRegistry.Instance.ExpirationWarning < Date.Today Then
              summ &= conn.Name & " will expire " & String.Format("{0:dd, yyyy}", conn.ExpireDate) & ControlChars.NewLine
            End If
          Else
            If CMRegistry.Instance.ExpirationWarning < mRegistration.Expiration.AddDays(-60) Then
              summ &= conn.Name & " will expire " & String.Format("{0:dd, yyyy}", conn.ExpireDate) & ControlChars.NewLine
            End If
          End If
        End If
      End If
    Next

    If Not String.IsNullOrEmpty(summ) Then
      summ = summ.TrimEnd(","c, ControlChars.Lf)
      summ &= ControlChars.NewLine & "(call GARMEVEL for help)"
      XtraMessageBox.Show(summ, "CareManager", MessageBoxButtons.OK, MessageBoxIcon.Information)
      ' Persisted through CMRegistry, so the once-a-day and once-per-window rules above hold
      ' across restarts.
      CMRegistry.Instance.SetExpirationWarning(Date.Today)
    End If
  End Sub

  ''' <summary>
  ''' Reads data.sst (the serialized Registration) and key.dll (its SHA512 hash) from the root data
  ''' path. The path is joined by plain concatenation, so it must end with a separator. The hash of
  ''' data.sst must match key.dll, or a corruption message appears, and the payload must then
  ''' deserialize to a Registration. Any missing path or file, mismatch or bad payload returns False
  ''' and leaves mRegistration unchanged.
  ''' </summary>
  Private Function LoadRegistration() As Boolean

    If String.IsNullOrEmpty(CMRegistry.Instance.RootDataPath) Then
      Return False
    End If

    Dim bf As Runtime.Serialization.Formatters.Binary.BinaryFormatter
    Dim ms As MemoryStream
    Dim rb() As Byte
    Dim fs As FileStream
    Dim cksum() As Byte

    Try

      If Not Directory.Exists(CMRegistry.Instance.RootDataPath) Then

        Return False

      End If

    Catch Ex As Exception

      Return False

    End Try

    If Not File.Exists(CMRegistry.Instance.RootDataPath & "data.sst") Then

      Return False

    End If

    If Not File.Exists(CMRegistry.Instance.RootDataPath & "key.dll") Then

      Return False

    End If

    fs = New FileStream(CMRegistry.Instance.RootDataPath & "data.sst", FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
    ' ReDim with Length - 1 sizes the array to exactly the file length; an empty file gives a
    ' zero-length array.
    ReDim rb(fs.Length - 1)
    fs.Read(rb, 0, System.Convert.ToInt32(fs.Length))
    fs.Close()

    fs = New FileStream(CMRegistry.Instance.RootDataPath & "key.dll", FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
    ReDim cksum(fs.Length - 1)
    fs.Read(cksum, 0, System.Convert.ToInt32(fs.Length))
    fs.Close()

    crypRegKey = New Crypto.Data(cksum)
    crypRegData = New Crypto.Data(rb)

    Dim cksm As New Crypto.Hash(Crypto.Hash.Provider.SHA512)
    cksm.Calculate(crypRegData)

    ' Comparing the Base64 forms compares the raw hash bytes, because SaveRegistration writes the
    ' hash's bytes as key.dll.
    If cksm.Value.Base64 <> crypRegKey.Base64 Then
      XtraMessageBox.Show("System file is missing or corrupted - contact GARMEVEL (-1)", "CareManager", MessageBoxButtons.OK, MessageBoxIcon.Stop)
      Return False

    End If

    bf = New Runtime.Serialization.Formatters.Binary.BinaryFormatter

    Try
      ms = New MemoryStream(crypRegData.Bytes)
      Dim regObj As Object = bf.Deserialize(ms)

      If regObj Is Nothing OrElse Not TypeOf regObj Is Registration Then
        Return False
      End If

      mRegistration = CType(regObj, Registration)

    Catch ex As Exception

      Return False

    End Try
    Return True
  End Function

  ''' <summary>
  ''' Writes today's date as short-date text, encrypted with Rijndael, to the hidden first-run file.
  ''' The path and the key must match those in FindVirgin, which reads the file back and parses the
  ''' text as a date.
  ''' </summary>
  Private Function SaveVirgin() As Boolean
    Dim rootDir As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)

    Dim pn As String = Me.PMSVersion
    If Me.PMSVersion = "XP" Then
      pn = "LY09"
    ElseIf Me.PMSVersion = "GD" Then
      pn = "2003"
    End If

    Dim virginFileName As String = rootDir & "\GARMEVEL\" & Me.PMSName & "\" & pn & "\msmgr.log"

    Dim c As New Crypto.Symmetric(Crypto.Symmetric.Provider.Rijndael, True)

#If DEBUG Then
    c.Key.Text = "<debug-virgin-key>"
#Else
    c.Key.Text = "<virgin-key>"
#End If

    Dim plain As Crypto.Data
    plain = New Crypto.Data(Format(Date.Today, "d"))
    Dim cypher As Crypto.Data
    cypher = c.Encrypt(plain)

    Try

      ' Creates the PMS-specific folder on first run; any IO failure shows error -2.
      If Not Directory.Exists(Path.GetDirectoryName(virginFileName)) Then Directory.CreateDirectory(Path.GetDirectoryName(virginFileName))

      Dim fs As FileStream = New FileStream(virginFileName, FileMode.Create, FileAccess.Write, FileShare.None)
      fs.Write(cypher.Bytes, 0, cypher.Bytes.Length)
      fs.Close()

      ' The hidden attribute is set only after the stream has been written and closed.
      File.SetAttributes(virginFileName, FileAttributes.Hidden)

    Catch ex As Exception

      XtraMessageBox.Show("Program files missing or corrupt - contact GARMEVEL (-2)", "CareManager")
      Return False

    End Try

  End Function

  ''' <summary>
  ''' Counterpart of LoadRegistration: serializes mylicense.Registration, then overwrites data.sst
  ''' with it and key.dll with its SHA512 hash. Both files must stay in step, since LoadRegistration
  ''' rejects data whose hash does not match the key file. Any exception returns False, possibly
  ''' after only data.sst was replaced.
  ''' </summary>
  Public Function SaveRegistration() As Boolean
    Dim oldRootDir As String = CMRegistry.Instance.RootDataPath
    Dim bf As Runtime.Serialization.Formatters.Binary.BinaryFormatter
    Dim fs As FileStream
    Dim ms As MemoryStream
    Dim wb As Crypto.Data
    Dim wbk As Crypto.Data

    Try
      bf = New Runtime.Serialization.Formatters.Binary.BinaryFormatter
      ms = New MemoryStream
      bf.Serialize(ms, mylicense.Registration)

      wb = New Crypto.Data(ms.ToArray)
      wbk = New Crypto.Data
      Dim cksm As New Crypto.Hash(Crypto.Hash.Provider.SHA512)
      cksm.Calculate(wb)
      wbk.Base64 = cksm.Value.Base64

      fs = New FileStream(oldRootDir & "data.sst", FileMode.Create, FileAccess.Write, FileShare.None)
      fs.Write(wb.Bytes, 0, wb.Bytes.Length)
      fs.Close()

      fs = New FileStream(oldRootDir & "key.dll", FileMode.Create, FileAccess.Write, FileShare.None)
      fs.Write(wbk.Bytes, 0, wbk.Bytes.Length)
      fs.Close()

    Catch ex As Exception

      Return False

    End Try

    Return True

  End Function

  ''' <summary>
  ''' Deletes the registration pair and the first-run files that sit directly under the company
  ''' folder in common application data. File.Delete does nothing when a file is absent, but throws
  ''' when its directory is missing.
  ''' </summary>
  Public Sub KillLicense()

    File.Delete(CMRegistry.Instance.RootDataPath & "data.sst")
    File.Delete(CMRegistry.Instance.RootDataPath & "key.dll")

    Dim rootDir As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
    Dim virginFileName As String = rootDir & "\GARMEVEL\"

    File.Delete(virginFileName & VIRGIN_FILENAME)
    File.Delete(virginFileName & VIRGIN_FILENAME_OLD)

  End Sub

  ''' <summary>
  ''' Same read-and-verify scheme as LoadRegistration, applied to activate.dat and activate.kek in
  ''' the Activation folder under common application data. It uses an MD5 hash instead of SHA512 and
  ''' shows no message on a mismatch. On success it replaces mActivation; on any failure mActivation
  ''' keeps its current value.
  ''' </summary>
  Private Function LoadActivation() As Boolean

    Dim rootDir As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
    Dim acDir As String = rootDir & "\GARMEVEL\Activation\"

    Dim bf As Runtime.Serialization.Formatters.Binary.BinaryFormatter
    Dim ms As MemoryStream
    Dim rb() As Byte
    Dim fs As FileStream
    Dim cksum() As Byte

    Try

      If Not Directory.Exists(acDir) Then
        Return False
      End If

    Catch Ex As Exception

      Return False

    End Try

    If Not File.Exists(acDir & "activate.dat") Then
      Return False
    End If

    If Not File.Exists(acDir & "activate.kek") Then
      Return False
    End If

    fs = New FileStream(acDir & "activate.dat", FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
    ReDim rb(fs.Length - 1)
    fs.Read(rb, 0, System.Convert.ToInt32(fs.Length))
    fs.Close()

    fs = New FileStream(acDir & "activate.kek", FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
    ReDim cksum(fs.Length - 1)
    fs.Read(cksum, 0, System.Convert.ToInt32(fs.Length))
    fs.Close()

    crypRegKey = New Crypto.Data(cksum)
    crypRegData = New Crypto.Data(rb)

    Dim ckSumHash As New Crypto.Hash(Crypto.Hash.Provider.MD5)
    ckSumHash.Calculate(crypRegData)

    If ckSumHash.Value.Base64 <> crypRegKey.Base64 Then

      Return False

    End If

    bf = New Runtime.Serialization.Formatters.Binary.BinaryFormatter

    Try
      ms = New MemoryStream(crypRegData.Bytes)
      Dim regObj As Object = bf.Deserialize(ms)

      If regObj Is Nothing OrElse Not TypeOf regObj Is Activation Then
        Return False
      End If

      mActivation = CType(regObj, Activation)

    Catch ex As Exception

      Return False

    End Try
    Return True
  End Function

  ''' <summary>
  ''' Registers this machine online: builds an activation with the current fingerprint, posts it,
  ''' and on an OK reply stores and saves the server's activation. APP and unknown replies show a
  ''' message and return False. Transport failures, short or unopenable replies and non-Activation
  ''' payloads go through ActivateOffline, which returns False here, and leave mActivation as
  ''' Nothing.
  ''' </summary>
  Public Function Activate() As Boolean
    mActivation = BuildMachineActivation()
    mActivation.SerialNumber = mylicense.Registration.SerialNumber

    Dim rc As New RegWeb.Activation
    Dim comment As String = "User: " & Format(Date.Now, "mm/dd/yyyy H:mm")
    Dim args As System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
    Dim ms As New MemoryStream
    args = New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
    args.Serialize(ms, mActivation)
    Dim cData As New Crypto.Data(ms.ToArray)

    Dim pkg As New Package
    Dim mData() As Byte
    Try
      mData = rc.Post(pkg.ClosePkg(comment, cData).Bytes)
    Catch ex As Exception
      EventLog.WriteEntry(AppDomain.CurrentDomain.FriendlyName, Environment.NewLine & "License.Activate: " & ex.ToString, EventLogEntryType.Error)
      mData = Me.Encoding.GetBytes("FAIL")
    End Try

    ' A reply under 20 bytes counts as no connection; this includes the four-byte FAIL placeholder
    ' set when Post throws.
    If mData.Length < 20 Then
      If ActivateOffline("Connection to NCP failed") Then
        Return True
      Else
        mActivation = Nothing
        Return False
      End If
    Else
      ' Package.Open decodes the reply; when it fails, its ErrorMsg is carried into the log text.
      If pkg.Open(New Crypto.Data(mData)) = True Then
        If pkg.Contents Is Nothing Then
          If ActivateOffline("Bad return value (" & pkg.ErrorMsg) Then
            Return True
          Else
            mActivation = Nothing
            Return False
          End If
        End If
        ms = New MemoryStream(pkg.Contents.Bytes)
        args = New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
        Dim regObj As Object = args.Deserialize(ms)
        If Not TypeOf regObj Is Activation Then
          If ActivateOffline("Bad return value") Then
            Return True
          Else
            mActivation = Nothing
            Return False
          End If
        Else
          Dim am As Activation = CType(regObj, Activation)
          ' OK falls through to the save. APP means the registration is not active, and the
          ' server's comment is shown.
          Select Case am.Response
            Case "OK"
            Case "APP"
              XtraMessageBox.Show("Your CareManager Registration is not active. " & am.Comment & " (Call GARMEVEL for help)", "CareManager")
              Return False
            Case Else
              XtraMessageBox.Show("Unknown Result." & " (Call GARMEVEL for help)", "CareManager")
              Return False
          End Select

          ' The server's activation replaces the locally built one, so its Active, Key and
          ' Activated values are what ValidateActivation checks later.
          mActivation = am
          If SaveActivation() = False Then
            Return False
          Else
            Return True
          End If
        End If
      Else
        If ActivateOffline("Packaging error (" & pkg.ErrorMsg) Then
          Return True
        Else
          mActivation = Nothing
          Return False
        End If
      End If
    End If
  End Function

  ''' <summary>
  ''' Shows the trial-mode notice and logs the reason. It returns False, so every caller ends with a
  ''' failed activation.
  ''' </summary>
  Private Function ActivateOffline(ByVal msg As String) As Boolean
    XtraMessageBox.Show("Unable to validate license, CareManager will work in trial mode.  Please try again later or contact GARMEVEL for help.")
    Utilities.WriteLog(msg)
    Return False
  End Function

  ''' <summary>
  ''' Creates the Activation folder if needed, then writes the serialized activation to activate.dat
  ''' and its MD5 hash to activate.kek, matching what LoadActivation verifies. If either step fails,
  ''' it shows a permissions message and returns False.
  ''' </summary>
  Private Function SaveActivation() As Boolean

    Dim rootDir As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
    Dim acDir As String = rootDir & "\GARMEVEL\Activation\"

    Try

      If Not Directory.Exists(acDir) Then Directory.CreateDirectory(acDir)

    Catch ex As Exception

      XtraMessageBox.Show("Cannot write to " & acDir & ", check permissions?", "CareManager", MessageBoxButtons.OK, MessageBoxIcon.Stop)
      Return False

    End Try

    Try

      Dim bf As New Runtime.Serialization.Formatters.Binary.BinaryFormatter
      Dim ms As New MemoryStream
      bf.Serialize(ms, mActivation)

      Dim wb As New Crypto.Data(ms.ToArray)
      Dim wbk As New Crypto.Data
      Dim cksm As New Crypto.Hash(Crypto.Hash.Provider.MD5)
      cksm.Calculate(wb)
      wbk.Base64 = cksm.Value.Base64

      Dim fs As New FileStream(acDir & "activate.dat", FileMode.Create, FileAccess.Write, FileShare.None)
      fs.Write(wb.Bytes, 0, wb.Bytes.Length)
      fs.Close()

      fs = New FileStream(acDir & "activate.kek", FileMode.Create, FileAccess.Write, FileShare.None)
      fs.Write(wbk.Bytes, 0, wbk.Bytes.Length)
      fs.Close()

    Catch ex As Exception

      XtraMessageBox.Show("Cannot write to " & acDir & ", check permissions?", "CareManager", MessageBoxButtons.OK, MessageBoxIcon.Stop)
      Return False

    End Try
    Return True
  End Function

  ''' <summary>
  ''' Checks the activation in four steps, each with its own error message. The activation date must
  ''' not be in the future and Active must be set. The Key must equal the expected hash of serial
  ''' and date, and the fingerprint must equal this machine's.
  ''' </summary>
  Public Function ValidateActivation() As Boolean

    ' On even-numbered days of the year the activation is re-read from disk first, so a changed
    ' activate.dat is noticed; a failed reload keeps the object already in memory.
    If Date.Now.DayOfYear Mod 2 = 0 Then LoadActivation()

    If mActivation.Activated.Date > Date.Now.Date Then
      XtraMessageBox.Show("License file corrupt - contact GARMEVEL (Error -2)", "CareManager", MessageBoxButtons.OK, MessageBoxIcon.Error)
      Return False
    End If

    If mActivation.Active = False Then
      XtraMessageBox.Show("License file corrupt - contact GARMEVEL (Error -3)", "CareManager", MessageBoxButtons.OK, MessageBoxIcon.Error)
      Return False
    End If

    Dim cksum As New Crypto.Hash(Crypto.Hash.Provider.MD5)
    ' The expected key is the MD5 of the serial followed directly by Count, a space and the
    ' activation date as MM/dd/yyyy, in hex. For a serial ABC, the hashed text is ABC, then Count,
    ' then the two-digit month, two-digit day and four-digit year separated by slashes.
    cksum.Calculate(New Crypto.Data(mRegistration.SerialNumber & String.Format("Count {0:MM/dd/yyyy}", mActivation.Activated)))

    ' The key passes if it equals the hex hash exactly, or once spaces are removed from either
    ' side, so keys stored with or without spaced byte groups both match.
    If cksum.Value.Hex <> mActivation.Key AndAlso cksum.Value.Hex <> mActivation.Key.Replace(" ", "") AndAlso cksum.Value.Hex.Replace(" ", "") <> mActivation.Key Then
      XtraMessageBox.Show("License file corrupt - contact GARMEVEL (Error -4)", "CareManager", MessageBoxButtons.OK, MessageBoxIcon.Stop)
      Return False
    End If

    ' Compares the string forms of the stored fingerprint and a freshly built one. A hardware
    ' change that alters FingerPrint.ToString is reported as a move to a new machine.
    If Me.BuildMachinePrint.ToString <> mActivation.Print.ToString Then
      XtraMessageBox.Show("This license has been activated on a new machine. Please re-activate" & Microsoft.VisualBasic.vbCrLf & "your license on this machine. Contact GARMEVEL if you have any trouble." & Microsoft.VisualBasic.vbCrLf & "Sorry for the inconvenience", "CareManager", MessageBoxButtons.OK, MessageBoxIcon.Stop)
      Return False

    End If

    Return True

  End Function

  Private Function BuildMachineActivation() As Activation
    Dim mAc As New Activation

    ' The activation starts inactive; Activate stores the server's reply in its place.
    mAc.Active = False

    mAc.DataPath = CMRegistry.Instance.RootDataPath

    Dim hostname As String = Net.Dns.GetHostName
    ' Takes everything after the first dot of the host name: pc1.corp.local gives corp.local. A
    ' name without a dot gives the whole name, because IndexOf returns -1 and the substring starts
    ' at 0.
    mAc.DomainName = hostname.Substring(hostname.IndexOf(".") + 1)

    mAc.IPAddress = Net.IPAddress.Broadcast.ToString

    mAc.Print = Me.BuildMachinePrint
    mAc.SerialNumber = mRegistration.SerialNumber

    Return mAc
  End Function

  ''' <summary>
  ''' Get a single item from System.Management
  ''' </summary>
  ''' <param name="groupName">Object name in System.Management</param>
  ''' <param name="itemName">Name of the property</param>
  Private Function GetPrintItem( _
    ByVal groupName As String, _
    ByVal itemName As String _
  ) As String

    Dim outResult As String = ""
    ' Returns the named property of the first WMI instance that has it, or an empty string when no
    ' instance has that property. A property whose value is null yields Nothing.
    Using querySearch As New ManagementObjectSearcher("select * FROM " & groupName)
      Dim Found As Boolean = False
      For Each item As ManagementObject In querySearch.Get
        For Each prop As PropertyData In item.Properties
          If prop.Name = itemName Then
            outResult = CType(prop.Value, String)
            Found = True
            Exit For
          End If
        Next
        ' Found stops the outer loop as well, so later instances, such as further processors, are
        ' never read.
        If Found Then Exit For
      Next
    End Using

    Return outResult
  End Function

  ''' <summary>
  ''' Six WMI reads make up the fingerprint. ValidateActivation rebuilds it on every validation and
  ''' compares it with the one saved at activation.
  ''' </summary>
  Private Function BuildMachinePrint() As FingerPrint
    Dim mP As New FingerPrint

    mP.OSSerial = Me.GetPrintItem("Win32_OperatingSystem", "OSProductSuite")
    mP.ProcessorID = Me.GetPrintItem("Win32_Processor", "UniqueId")
    mP.Manuf = Me.GetPrintItem("Win32_ComputerSystem", "Manufacturer")
    mP.Model = Me.GetPrintItem("Win32_ComputerSystem", "Model")
    mP.BoardSerial = Me.GetPrintItem("Win32_BaseBoard", "SerialNumber")
    mP.BiosSerial = Me.GetPrintItem("Win32_BIOS", "SerialNumber")

    Return mP
  End Function

  ''' <summary>
  ''' Refreshes the registration first, then posts the local subscription and merges the reply.
  ''' LastCheckIn and NumberOfAMAEdits are copied across. Each practice in the reply updates
  ''' ExpireDate and Active on the local entry found by ID, or else by trimmed PMSID; practices only
  ''' in the reply are ignored. A short reply, unopenable package or wrong payload type exits
  ''' without changes.
  ''' </summary>
  Public Sub ForceCheckSubscription()
    ForceCheckRegistration()
    Dim rc As New RegWeb.Activation
    Dim comment As String = "User: " & Format(Date.Now, "mm/dd/yyyy H:mm")
    Dim args As System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
    Dim ms As New MemoryStream
    args = New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
    args.Serialize(ms, mSubscription)
    Dim cData As New Crypto.Data(ms.ToArray)

    Dim pkg As New Package
    Dim mData() As Byte
    Try
      mData = rc.Post(pkg.ClosePkg(comment, cData).Bytes)
    Catch ex As Exception
      EventLog.WriteEntry(AppDomain.CurrentDomain.FriendlyName, Environment.NewLine & "ForceCheckSubscription: " & ex.ToString, EventLogEntryType.Error)
      mData = Me.Encoding.GetBytes("FAIL")
    End Try

    ' Only replies over 20 bytes are opened, so the four-byte FAIL placeholder from a failed post
    ' stops here.
    If mData.Length > 20 Then
      If pkg.Open(New Crypto.Data(mData)) = True Then
        If pkg.Contents Is Nothing Then Exit Sub
        ms = New MemoryStream(pkg.Contents.Bytes)
        args = New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
        Dim regObj As Object = args.Deserialize(ms)
        If Not TypeOf regObj Is Subscription Then
          Exit Sub
        Else
          Dim saveSub As Boolean = False
          Dim asub As Subscription = CType(regObj, Subscription)
          If asub.LastCheckIn <> mylicense.Subscription.LastCheckIn Then
            mylicense.Subscription.LastCheckIn = asub.LastCheckIn
            saveSub = True
          End If
          If asub.NumberOfAMAEdits <> mylicense.Subscription.NumberOfAMAEdits Then
            mylicense.Subscription.NumberOfAMAEdits = asub.NumberOfAMAEdits
            saveSub = True
          End If

          For Each isp As SubPractice In asub.Practices.Values
            Dim tsp As SubPractice = mylicense.Subscription.Practices.Practice(isp.ID)
            ' Reply entries are matched by ID first and then by trimmed PMSID, the same two keys
            ' the local lookups use.
            If tsp Is Nothing And isp.PMSID IsNot Nothing Then tsp = mylicense.Subscription.Practices.Practice(isp.PMSID.Trim)
            If tsp IsNot Nothing Then
              If isp.ExpireDate <> tsp.ExpireDate Then
                tsp.ExpireDate = isp.ExpireDate
                saveSub = True
              End If
              If isp.Active <> tsp.Active Then
                tsp.Active = isp.Active
                saveSub = True
              End If
            End If
          Next
          ' The subscription is written after every successful merge, whether or not anything
          ' changed.
          Me.SaveSubscription()
        End If
      End If

    End If

  End Sub

  ''' <summary>
  ''' Skips the server when the current practice has no subscription entry or a check-in already
  ''' happened today, so WarnExpire can call it on every run.
  ''' </summary>
  Public Sub CheckSubscription()
    Dim sub1 As SubPractice = mylicense.ActiveSubPractice
    If sub1 Is Nothing Then Exit Sub
    If mylicense.Subscription.LastCheckIn.Date = Date.Today.Date Then
      Exit Sub
    End If
    ForceCheckSubscription()
  End Sub

  ''' <summary>
  ''' Ensures the current practice has a subscription entry, refreshes the subscription at most
  ''' daily, then warns according to state. Active and past expiry: warns at most once every 30
  ''' days, using the server's status message when there is one. Inactive and past expiry: the same
  ''' 30-day cadence with a fixed price notice. Inactive with less than 14 days left: warns once per
  ''' day.
  ''' </summary>
  Public Sub WarnExpire()
    If CBool(mIsFakeLicense) Then Exit Sub
    Dim sp As SubPractice = mylicense.Subscription.Practices.Practice(practice.Id)
    Dim msg As String
    If sp Is Nothing Then
      sp = New SubPractice
      sp.Active = False
      ' A new entry gets a one-month trial from the first-run date, but never ends before a fixed
      ' floor date; every default entry below uses the same rule.
      sp.ExpireDate = mVirginity.AddMonths(1).Date
      If sp.ExpireDate.Date < New Date(2008, 8, 31) Then sp.ExpireDate = New Date(2008, 8, 31)
      sp.ID = practice.Id
      sp.PMSID = practice.PMSID
      mylicense.Subscription.Practices.Add(sp.ID, sp)
      Me.SaveSubscription()
    End If
    CheckSubscription()

    If sp.Active Then
      If Date.Today.Date > sp.ExpireDate.Date Then

        ' When LastCheckIn is not today, the entry is fetched again by Id from the collection, and
        ' an expiry that is now later ends the check silently.
        If mylicense.Subscription.LastCheckIn.Date <> Date.Today.Date Then
          sp = mylicense.Subscription.Practices.Practice(practice.Id)
        End If
        If Date.Today.Date <= sp.ExpireDate.Date Then Exit Sub

        ' More than 30 days must have passed since the last warning: a warning 31 days ago shows
        ' it again, one 30 days ago does not.
        If (Date.Today.Date - mylicense.Subscription.LastWarn.Date).Days > 30 Then
          If Not String.IsNullOrEmpty(mylicense.Subscription.StatusMessage) Then
            XtraMessageBox.Show(mylicense.Subscription.StatusMessage & ControlChars.NewLine & "(to suppress this warning call GARMEVEL)")
          Else
            XtraMessageBox.Show("The price per practice has changed due to updated coding requirements from CMS.  Please contact GARMEVEL concerning this Price Change." & ControlChars.NewLine & "(to suppress this warning call GARMEVEL)")
          End If
          mylicense.Subscription.LastWarn = Date.Today
          Me.SaveSubscription()
        End If
      End If
    Else
      If Date.Today.Date > sp.ExpireDate.Date Then
        If (Date.Today.Date - mylicense.Subscription.LastWarn.Date).Days > 30 Then

          XtraMessageBox.Show("The price per practice has changed due to updated coding requirements from CMS.  Please contact GARMEVEL concerning this Price Change." & ControlChars.NewLine & "(to suppress this warning call GARMEVEL)")

          mylicense.Subscription.LastWarn = Date.Today
          Me.SaveSubscription()
        End If
      Else
        ' Today plus 14 is after the expiry date only when fewer than 14 days remain: 10 days left
        ' warns, exactly 14 does not.
        If Date.Today.AddDays(14) > sp.ExpireDate.Date Then
          If mylicense.Subscription.LastWarn.Date < Date.Today.Date Then
            msg = String.Format("Your subscription will expire {0}" & ControlChars.NewLine & "(to suppress this warning call GARMEVEL)", sp.ExpireDate)
            XtraMessageBox.Show(msg)
            mylicense.Subscription.LastWarn = Date.Today
            Me.SaveSubscription()

          End If
        End If
      End If
    End If
  End Sub

  ''' <summary>
  ''' True once today is past the current practice's expiry date. A practice without an entry gets a
  ''' default inactive one, saved at once, so a new practice starts in its one-month trial rather
  ''' than expired.
  ''' </summary>
  Public Function SubscriptionExpired() As Boolean
    If CBool(mIsFakeLicense) Then Return False
    Dim sp As SubPractice = mylicense.Subscription.Practices.Practice(practice.Id)
    If sp Is Nothing Then sp = mylicense.Subscription.Practices.Practice(practice.PMSID)
    If sp Is Nothing Then
      sp = New SubPractice
      sp.Active = False
      sp.ExpireDate = mVirginity.AddMonths(1).Date
      If sp.ExpireDate.Date < New Date(2008, 8, 31) Then sp.ExpireDate = New Date(2008, 8, 31)
      sp.ID = practice.Id
      sp.PMSID = practice.PMSID
      mylicense.Subscription.Practices.Add(sp.ID, sp)
      Me.SaveSubscription()
    End If
    If Date.Today.Date > sp.ExpireDate.Date Then
      Return True
    Else
      Return False
    End If
  End Function

  ''' <summary>
  ''' Builds a fresh subscription with one inactive default entry per practice in the full practice
  ''' list, keyed by practice Id. It replaces mylicense.Subscription and returns the result of the
  ''' save.
  ''' </summary>
  Private Function CreateSubscription() As Boolean
    Dim sub1 As New RCMLicense.Subscription
    Dim ps As CMPracticeList = CMPracticeList.GetList("")
    For Each p As CMPractice In ps
      Dim sp As New SubPractice
      sp.Active = False
      sp.ExpireDate = mVirginity.AddMonths(1).Date
      If sp.ExpireDate.Date < New Date(2008, 8, 31) Then sp.ExpireDate = New Date(2008, 8, 31)
      sp.ID = p.Id
      sp.PMSID = p.PMSID
      sub1.Practices.Add(sp.ID, sp)
    Next
    sub1.SerialNumber = mylicense.SerialNumber
    mylicense.Subscription = sub1
    Return SaveSubscription()
  End Function

  ''' <summary>
  ''' Same scheme as SaveRegistration, applied to sub.sst and sub.kek with SHA512. It is declared
  ''' without a type, so it returns a boxed Boolean.
  ''' </summary>
  Public Function SaveSubscription()
    Dim oldRootDir As String = CMRegistry.Instance.RootDataPath
    Dim bf As Runtime.Serialization.Formatters.Binary.BinaryFormatter
    Dim fs As FileStream
    Dim ms As MemoryStream
    Dim wb As Crypto.Data
    Dim wbk As Crypto.Data

    Try
      bf = New Runtime.Serialization.Formatters.Binary.BinaryFormatter
      ms = New MemoryStream
      bf.Serialize(ms, mylicense.Subscription)

      wb = New Crypto.Data(ms.ToArray)
      wbk = New Crypto.Data
      Dim cksm As New Crypto.Hash(Crypto.Hash.Provider.SHA512)
      cksm.Calculate(wb)
      wbk.Base64 = cksm.Value.Base64

      fs = New FileStream(oldRootDir & "sub.sst", FileMode.Create, FileAccess.Write, FileShare.None)
      fs.Write(wb.Bytes, 0, wb.Bytes.Length)
      fs.Close()

      fs = New FileStream(oldRootDir & "sub.kek", FileMode.Create, FileAccess.Write, FileShare.None)
      fs.Write(wbk.Bytes, 0, wbk.Bytes.Length)
      fs.Close()

    Catch ex As Exception

      Return False

    End Try

    Return True

  End Function

  ''' <summary>
  ''' Reads sub.sst and sub.kek the same way as LoadRegistration, then reconciles the subscription
  ''' with the current practice list. It adds default entries for practices missing under both PMSID
  ''' and Id, removes duplicate entries that share a PMSID, and warns about active entries whose
  ''' PMSID this PMS does not have. Once the file has loaded it returns True, whatever the
  ''' reconciliation finds.
  ''' </summary>
  Private Function LoadSubscription() As Boolean

    If String.IsNullOrEmpty(CMRegistry.Instance.RootDataPath) Then

      Return False
    End If

    Dim bf As Runtime.Serialization.Formatters.Binary.BinaryFormatter
    Dim ms As MemoryStream
    Dim rb() As Byte
    Dim fs As FileStream
    Dim cksum() As Byte

    Try

      If Not Directory.Exists(CMRegistry.Instance.RootDataPath) Then

        Return False

      End If

    Catch Ex As Exception

      Return False

    End Try

    If Not File.Exists(CMRegistry.Instance.RootDataPath & "sub.sst") Then

      Return False

    End If

    If Not File.Exists(CMRegistry.Instance.RootDataPath & "sub.kek") Then

      Return False

    End If

    fs = New FileStream(CMRegistry.Instance.RootDataPath & "sub.sst", FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
    ReDim rb(fs.Length - 1)
    fs.Read(rb, 0, System.Convert.ToInt32(fs.Length))
    fs.Close()

    fs = New FileStream(CMRegistry.Instance.RootDataPath & "sub.kek", FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
    ReDim cksum(fs.Length - 1)
    fs.Read(cksum, 0, System.Convert.ToInt32(fs.Length))
    fs.Close()

    crypRegKey = New Crypto.Data(cksum)
    crypRegData = New Crypto.Data(rb)

    Dim cksm As New Crypto.Hash(Crypto.Hash.Provider.SHA512)
    cksm.Calculate(crypRegData)

    If cksm.Value.Base64 <> crypRegKey.Base64 Then

      XtraMessageBox.Show("System file is missing or corrupted - contact GARMEVEL (-1)", "CareManager", MessageBoxButtons.OK, MessageBoxIcon.Stop)
      Return False

    End If

    bf = New Runtime.Serialization.Formatters.Binary.BinaryFormatter

    Try
      ms = New MemoryStream(crypRegData.Bytes)
      Dim regObj As Object = bf.Deserialize(ms)

      If regObj Is Nothing OrElse Not TypeOf regObj Is Subscription Then

        Return False
      End If

      mSubscription = CType(regObj, Subscription)

    Catch ex As Exception

      Return False

    End Try

    Dim pl As CMPracticeList = CMPracticeList.GetList("")
    For Each p As CMPractice In pl
      ' An entry counts as present when it is keyed by either PMSID or Id, since lookups elsewhere
      ' try both; new entries are keyed by Id.
      If Not mSubscription.Practices.Contains(p.PMSID) AndAlso Not mSubscription.Practices.Contains(p.Id) Then
        Dim sp As New SubPractice
        sp.Active = False
        sp.ExpireDate = mVirginity.AddMonths(1).Date
        If sp.ExpireDate.Date < New Date(2008, 8, 31) Then sp.ExpireDate = New Date(2008, 8, 31)
        sp.ID = p.Id
        sp.PMSID = p.PMSID
        mSubscription.Practices.Add(sp.ID, sp)
      End If
    Next

    ' Duplicate pass over every pair sharing a PMSID, compared case-insensitively. The inactive
    ' entry is dropped, or the higher index when both have the same Active state, and the Removed
    ' mark keeps a dropped entry from being matched again. Example: entry 0 inactive with P1 and
    ' entry 1 active with p1 mark entry 0. At i = 1, entry 0 is skipped as removed, so only index
    ' 0 is deleted.
    Dim delets As New List(Of Integer)
    For i As Integer = 0 To mSubscription.Practices.Count - 1
      If Not mSubscription.PracticeList(i).Removed Then
        For i2 As Integer = 0 To mSubscription.Practices.Count - 1
          If i2 <> i AndAlso Not mSubscription.PracticeList(i2).Removed Then
            If String.Compare(mSubscription.PracticeList(i).PMSID, mSubscription.PracticeList(i2).PMSID, True) = 0 Then
              If mSubscription.PracticeList(i).Active Then
                mSubscription.PracticeList(i2).Removed = True
                delets.Add(i2)
              Else
                If mSubscription.PracticeList(i2).Active Then
                  mSubscription.PracticeList(i).Removed = True
                  delets.Add(i)
                Else
                  mSubscription.PracticeList(i2).Removed = True
                  delets.Add(i2)
                End If
              End If
            End If
          End If
        Next
      End If
    Next
    ' Indexes are sorted and removed from the highest down, so each RemoveAt leaves the lower
    ' indexes valid; the neighbour test skips an index listed twice.
    delets.Sort()
    For i As Integer = delets.Count - 1 To 0 Step -1
      If i = delets.Count - 1 OrElse delets(i) <> delets(i + 1) Then mSubscription.Practices.RemoveAt(delets(i))
    Next

    Dim inactives As String = ""
    For Each p As SubPractice In mSubscription.Practices.Values
      ' A result of -1 from ContainsPMSID is treated as the PMSID being absent from this PMS's
      ' practice list.
      If p.Active AndAlso pl.ContainsPMSID(p.PMSID) = -1 Then
        inactives &= p.PMSID & ","
      End If
    Next
    If Not String.IsNullOrEmpty(inactives) Then
      XtraMessageBox.Show("We have noticed that " & inactives & " is not activated on this PMS.  Please set the registry entry to match.")
    End If
    Return True
  End Function

  ''' <summary>
  ''' Finds the first-run date. It reads the encrypted file in the PMS-specific folder under common
  ''' application data, or failing that the older one under Program Files. It decrypts the file with
  ''' the same Rijndael key SaveVirgin uses and parses the text as a date. A date later than now
  ''' shows a tamper message and returns False. With no readable file it takes now as the first-run
  ''' date and writes a new file; every call resets mVirginity first.
  ''' </summary>
  Private Function FindVirgin() As Boolean

    mVirginity = Nothing

    Dim virginFileName As String
    Dim cry As Crypto.Symmetric
    Dim r As Boolean = False
    Dim plain As Date
    Dim betterCypher As Crypto.Data
    Dim cypher As Object
    Dim oldRootDir As String
    Dim oldVirginFileName As String
    Dim oldActivationDat As String = ""

    Dim pn As String = Me.PMSVersion
    If Me.PMSVersion = "XP" Then
      pn = "LY09"
    ElseIf Me.PMSVersion = "GD" Then
      pn = "2003"
    End If

    Dim rootDir As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)

    virginFileName = rootDir & "\GARMEVEL\" & Me.PMSName & "\" & pn & "\msmgr.log"

    oldRootDir = Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles) & "\MS Manager\"
    oldVirginFileName = oldRootDir & VIRGIN_FILENAME

    ' The PMS-specific file wins when both exist.
    If File.Exists(virginFileName) Then
      oldActivationDat = virginFileName
    ElseIf File.Exists(oldVirginFileName) Then
      oldActivationDat = oldVirginFileName
    End If

    'First we search for the virgin file.  It is an encrypted data file containing the
    '   date this machine first ran this software...
    '   If all else fails this date is used as the start date for the software

    plain = Nothing
    cypher = Nothing
    betterCypher = New Crypto.Data

    'Read the file

    cry = New Crypto.Symmetric(Crypto.Symmetric.Provider.Rijndael, True)

#If DEBUG Then
    cry.Key.Text = "<debug-virgin-key>"
#Else
    cry.Key.Text = "<virgin-key>"
#End If

    Try

      If Not String.IsNullOrEmpty(oldActivationDat) Then
        Dim fs As New FileStream(oldActivationDat, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
        Dim rb(fs.Length - 1) As Byte
        fs.Read(rb, 0, System.Convert.ToInt32(fs.Length))
        fs.Close()
        betterCypher.Bytes = rb
        r = True

      End If

    Catch ex As Exception

      r = False

    End Try


    ' Decryption and date parsing sit outside the Try, so a file that does not decrypt to date
    ' text throws to the caller.
    If r Then

      Dim plainText As Crypto.Data
      plainText = cry.Decrypt(betterCypher)
      plain = CType(plainText.Text, Date)

    End If

    ' plain stays at the Date minimum when no file was read, so this test only fires for a stored
    ' date. Date.Now includes the time, so a file written earlier today passes.
    If plain > Date.Now Then

      XtraMessageBox.Show("Date Tamper - " & Format(plain, "dd-MMM-yyyy") & " > " & Format(Date.Now, "dd-MMM-yyyy"), "CareManager", MessageBoxButtons.OK, MessageBoxIcon.Stop)

      Return False

    End If

    ' First run: now is recorded in memory and on disk, and the save's result does not affect the
    ' return value.
    If Not r Then

      mVirginity = Date.Now
      SaveVirgin()
      Return True

    Else

      mVirginity = plain
      Return True

    End If
  End Function

  ''' <summary>
  ''' Turns a 16-character key into a regex pattern with a dash after every character, then reports
  ''' whether fullCode contains that pattern anywhere. For a key starting ABC, the pattern starts
  ''' A-B-C- and ends with a dash after the sixteenth character. Key characters are used unescaped,
  ''' so a regex symbol such as a dot matches any character.
  ''' </summary>
  Public Function KeysMatch(ByVal fullCode As String, ByVal keyCode As String) As Boolean

    Dim formatCode As String = ""

    If keyCode.Length <> 16 Then

      'key not right length
      Return False

    Else

      For x As Integer = 0 To keyCode.Length - 1

        formatCode &= keyCode.Substring(x, 1) & "-"

      Next

    End If

    If Not Regex.IsMatch(fullCode, formatCode) Then

      Return False

    End If

    Return True

  End Function


#Region " Fake License "

  ''' <summary>
  ''' Fills mRegistration in place with an active placeholder registration. Its license, ELI and
  ''' Connection/EducateOnline dates all end 10 days from today, so expiry warnings appear. Nothing
  ''' here is saved to disk.
  ''' </summary>
  Public Sub LoadFakeRegistration()
    mRegistration.Active = True
    mRegistration.Address = "100 Example Rd."
    mRegistration.Address2 = ""
    mRegistration.City = "Sampletown"
    mRegistration.Comment = "Fake Registration"
    mRegistration.Company = "Doesn't matter, you're already approved"
    mRegistration.Zip = ""
    mRegistration.ConnEdExpire = Date.Today.AddDays(10)
    mRegistration.ContactFirst = ""
    mRegistration.ContactLast = ""
    mRegistration.EliExpire = Date.Today.AddDays(10)
    mRegistration.Email = ""
    mRegistration.Expiration = Date.Today.AddDays(10)
    mRegistration.Fax = ""
    mRegistration.HasConEd = True
    mRegistration.HasEli = True
    mRegistration.LastCheckin = Date.Today
    mRegistration.SerialNumber = "FAKE2-XXXX-XXXX-XXXX"
    mRegistration.StatusMessage = ""
    mRegistration.Registered = Date.Today.AddDays(-10)
    mRegistration.Response = "FAIL"

    Dim cleans As ConnList = ConnList.FetchAll(CMRegistry.Instance.RootDataPath)
    Dim wlist As New ConnList
    Dim pa As String = ""
    Dim pb As String = ""
    ' pa names the Dental connection family that is always enabled, and pb the one excluded. For a
    ' PMS named world, descriptions containing tracker are kept and those containing online are
    ' dropped; otherwise world is kept and online is dropped. PMSName is lower-cased first, but
    ' descriptions are matched case-sensitively.
    If CMRegistry.Instance.PMSName.ToLower = "world" Then
      pa = "tracker"
      pb = "online"
    Else
      pa = "world"
      pb = "online"
    End If
    ' Dental- entries containing neither word are also enabled, while non-dental entries are
    ' enabled only when they contain both MD- and avail. Each enabled entry expires in 10 days,
    ' and only enabled entries make up the new connection list.
    For Each clean As Connection In cleans
      Dim desc As String = clean.Description
      If desc.Contains("Dental-") Then
        If desc.Contains(pa) Then
          clean.Active = True
          clean.ExpireDate = Date.Today.AddDays(10)
          wlist.Add(clean)

        Else
          If desc.Contains(pb) Then

          Else
            clean.Active = True
            clean.ExpireDate = Date.Today.AddDays(10)
            wlist.Add(clean)
          End If
        End If
      Else
        If desc.Contains("MD-") And desc.Contains("avail") Then
          clean.Active = True
          clean.ExpireDate = Date.Today.AddDays(10)
          wlist.Add(clean)
        End If
      End If
    Next
    mRegistration.Connections = wlist
  End Sub

  ''' <summary>
  ''' Builds an in-memory subscription with an inactive entry per practice, each expiring a year
  ''' from today; it is not saved.
  ''' </summary>
  Public Sub LoadFakeSubscription()
    Dim sub1 As New RCMLicense.Subscription
    Dim ps As CMPracticeList = CMPracticeList.GetList("")
    For Each p As CMPractice In ps
      Dim sp As New SubPractice
      sp.Active = False
      sp.ExpireDate = Date.Today.AddYears(1)
      sp.ID = p.Id
      sp.PMSID = p.PMSID
      sub1.Practices.Add(sp.ID, sp)
    Next
    sub1.SerialNumber = mylicense.SerialNumber
    mylicense.Subscription = sub1
  End Sub

  ''' <summary>
  ''' Switches the object into fake mode without reading or writing license files. It sets the flag,
  ''' fills the registration and subscription, clears the activation and uses now as the first-run
  ''' date. Always returns True.
  ''' </summary>
  Public Function GetFakeLicense() As Boolean
    mIsFakeLicense = True
    Me.LoadFakeRegistration()
    mActivation = Nothing
    mVirginity = Date.Now
    Me.LoadFakeSubscription()
    Return True
  End Function

#End Region

End Class
