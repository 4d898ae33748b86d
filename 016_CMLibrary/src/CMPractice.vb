Imports Csla
Imports Csla.Data

''' <summary>
''' A practice the program serves (missing from the tree; written from its users in 016, 005, 013
''' and 019): a row of the Practices table of the CM database list (CMDBList), where its CM data
''' folder and its PMS data are named. Its options are the CMOptions row of its CM database, read
''' when first asked for.
''' </summary>
<Serializable()> Public Class CMPractice
    Inherits BusinessBase(Of CMPractice)

    Private mId As Guid
    Private mName As String = ""
    Private mPMSID As String = ""
    Private mCMDataPath As String = ""
    Private mPMSServerName As String = ""
    Private mPMSPassword As String = ""
    Private mUseImmediateFolder As Boolean = False
    Private mActiveRequest As New EVRequest
    <NonSerialized()> Private mOptions As CMOptions

    Protected Overrides Function GetIdValue() As Object
        Return mId
    End Function

    Public ReadOnly Property Id() As Guid
        Get
            Return mId
        End Get
    End Property

    Public Property Name() As String
        Get
            Return mName
        End Get
        Set(ByVal value As String)
            If mName <> value Then
                mName = value
                PropertyHasChanged()
            End If
        End Set
    End Property

    ''' <summary>The practice's id in the PMS.</summary>
    Public Property PMSID() As String
        Get
            Return mPMSID
        End Get
        Set(ByVal value As String)
            If mPMSID <> value Then
                mPMSID = value
                PropertyHasChanged()
            End If
        End Set
    End Property

    ''' <summary>The folder of the practice's CM database and files.</summary>
    Public Property CMDataPath() As String
        Get
            Return mCMDataPath
        End Get
        Set(ByVal value As String)
            If mCMDataPath <> value Then
                mCMDataPath = value
                PropertyHasChanged()
            End If
        End Set
    End Property

    Public Property PMSServerName() As String
        Get
            Return mPMSServerName
        End Get
        Set(ByVal value As String)
            If mPMSServerName <> value Then
                mPMSServerName = value
                PropertyHasChanged()
            End If
        End Set
    End Property

    Public Property PMSPassword() As String
        Get
            Return mPMSPassword
        End Get
        Set(ByVal value As String)
            If mPMSPassword <> value Then
                mPMSPassword = value
                PropertyHasChanged()
            End If
        End Set
    End Property

    ''' <summary>Reports arrive in the download folder and are read from the report folder.</summary>
    Public ReadOnly Property ActiveDownloadFolder() As String
        Get
            Return Folder("Downloads")
        End Get
    End Property

    Public ReadOnly Property ActiveReportFolder() As String
        Get
            Return Folder("Reports")
        End Get
    End Property

    ''' <summary>The report archive folder of the options, else the Archives folder of the practice.</summary>
    Public ReadOnly Property ActiveArchiveFolder() As String
        Get
            If Not String.IsNullOrEmpty(Options.ReportArchiveFolder) Then Return Options.ReportArchiveFolder.TrimEnd("\"c) & "\"
            Return Folder("Archives")
        End Get
    End Property

    ''' <summary>Set while answers to a request sent now are awaited.</summary>
    Public Property UseImmediateFolder() As Boolean
        Get
            Return mUseImmediateFolder
        End Get
        Set(ByVal value As Boolean)
            mUseImmediateFolder = value
        End Set
    End Property

    ''' <summary>The eligibility request being worked on; one with no patient when there is none.</summary>
    Public Property ActiveRequest() As EVRequest
        Get
            Return mActiveRequest
        End Get
        Set(ByVal value As EVRequest)
            mActiveRequest = value
        End Set
    End Property

    ''' <summary>The practice options; set to Nothing to read them again.</summary>
    Public Property Options() As CMOptions
        Get
            If mOptions Is Nothing Then mOptions = CMOptions.GetCMOptions(mId)
            Return mOptions
        End Get
        Set(ByVal value As CMOptions)
            mOptions = value
        End Set
    End Property

    ''' <summary>A folder of the practice's CM folder, made when it is not there yet.</summary>
    Private Function Folder(ByVal name As String) As String
        Dim path As String = mCMDataPath.TrimEnd("\"c) & "\" & name & "\"
        IO.Directory.CreateDirectory(path)
        Return path
    End Function

    Protected Overrides Sub AddAuthorizationRules()
    End Sub

    Protected Overrides Sub AddBusinessRules()
    End Sub

    ''' <summary>Practices are set up by users of the central-management roles.</summary>
    Public Shared Function CanEditObject() As Boolean
        Return ApplicationContext.User IsNot Nothing AndAlso
            (ApplicationContext.User.IsInRole(RoleList.CentralManagement) OrElse ApplicationContext.User.IsInRole(RoleList.CMSecurityOfficer))
    End Function

    Private Sub New()
    End Sub

    ''' <summary>A practice read from a row of Practices (CMPracticeList).</summary>
    Friend Shared Function GetPractice(ByVal dr As SafeDataReader) As CMPractice
        Dim p As New CMPractice
        p.mId = dr.GetGuidString("Practice_Code")
        p.mName = dr.GetString("Practice_Name")
        p.mPMSID = dr.GetString("PM_System_ID")
        p.mCMDataPath = dr.GetString("CM_Datapath")
        p.mPMSServerName = dr.GetString("PM_ServerName")
        p.mPMSPassword = dr.GetString("PM_Password")
        p.MarkOld()
        Return p
    End Function

    Protected Overrides Sub DataPortal_Update()
        Using cmd As IDbCommand = db.CMDBListConnection.CreateCommand
            cmd.CommandText = "UPDATE Practices SET CM_Datapath = ?, Practice_Name = ?, PM_System_ID = ?, PM_ServerName = ?, PM_Password = ? WHERE Practice_Code = ?"
            AddParameter(cmd, mCMDataPath)
            AddParameter(cmd, mName)
            AddParameter(cmd, mPMSID)
            AddParameter(cmd, mPMSServerName)
            AddParameter(cmd, mPMSPassword)
            AddParameter(cmd, mId.ToString)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>Adds a positional (?) parameter; also used by RuleSet.</summary>
    Friend Shared Sub AddParameter(ByVal cmd As IDbCommand, ByVal value As Object)
        Dim p As IDbDataParameter = cmd.CreateParameter
        p.Value = value
        cmd.Parameters.Add(p)
    End Sub

End Class

''' <summary>
''' The practices listed in the CM database list (CMDBList), in name order.
''' </summary>
<Serializable()> Public Class CMPracticeList
    Inherits ReadOnlyListBase(Of CMPracticeList, CMPractice)

    <Serializable()> Private Class FilterCriteria
        Public ReadOnly Filter As String

        Public Sub New(ByVal filter As String)
            Me.Filter = filter
        End Sub
    End Class

    ''' <summary>filter is the text of a WHERE clause over Practices; "" lists them all.</summary>
    Public Shared Function GetList(ByVal filter As String) As CMPracticeList
        Return DataPortal.Fetch(Of CMPracticeList)(New FilterCriteria(filter))
    End Function

    Private Sub New()
    End Sub

    ''' <summary>The index of the practice whose CM data folder is path, or -1.</summary>
    Public Function ContainsPath(ByVal path As String) As Integer
        For i As Integer = 0 To Count - 1
            If String.Compare(Me(i).CMDataPath.TrimEnd("\"c, "/"c), path.TrimEnd("\"c, "/"c), True) = 0 Then Return i
        Next
        Return -1
    End Function

    ''' <summary>The index of the practice with this PMS id, or -1.</summary>
    Public Function ContainsPMSID(ByVal pmsId As String) As Integer
        For i As Integer = 0 To Count - 1
            If String.Compare(Me(i).PMSID, pmsId, True) = 0 Then Return i
        Next
        Return -1
    End Function

    Private Overloads Sub DataPortal_Fetch(ByVal criteria As FilterCriteria)
        RaiseListChangedEvents = False
        IsReadOnly = False
        Using cmd As IDbCommand = db.CMDBListConnection.CreateCommand
            cmd.CommandText = "SELECT * FROM Practices" & If(String.IsNullOrEmpty(criteria.Filter), "", " WHERE " & criteria.Filter) & " ORDER BY Practice_Name"
            Using dr As New SafeDataReader(cmd.ExecuteReader)
                While dr.Read
                    Add(CMPractice.GetPractice(dr))
                End While
            End Using
        End Using
        IsReadOnly = True
        RaiseListChangedEvents = True
    End Sub

End Class
