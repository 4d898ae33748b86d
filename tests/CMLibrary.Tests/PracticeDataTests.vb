Imports System.IO
Imports CMLibrary
Imports CMLibrary.Security
Imports Xunit

' The jobs over a practice's CM database and the CM database list: the practice options, CM user
' login, the batch log list, the practice-receiver aliases and the interchange and group numbers.
<Collection("CM")>
Public Class PracticeDataTests
    Private ReadOnly env As CMEnvironment

    Public Sub New(ByVal env As CMEnvironment)
        Me.env = env
    End Sub

    ' CMOptions: the practice's one row of options, read when first asked for and saved back.
    <Fact>
    Public Sub OptionsAreSavedAndReadBack()
        Dim p As CMPractice = env.CurrentPractice()
        Dim downloads As String = Path.Combine(env.Root, "downloads")
        Directory.CreateDirectory(downloads)

        CMEnvironment.Quietly(Sub()
                                  p.Options = Nothing
                                  Dim o As CMOptions = p.Options
                                  ' Every known report type gets an archive option, "Never" at first.
                                  Assert.Equal(13, o.MyArchiveOptions.Count)
                                  Assert.True(o.IsArchiveReportReady("Accident"))
                                  Assert.Equal(Declares.AutoArchiveAfter.never, o.AutoArchiveAfterAsEnum("Accident"))

                                  Dim patterns As New FolderPatterns
                                  Dim fp As New FolderFilePattern
                                  fp.FolderName = downloads
                                  fp.FilePattern = "*.835"
                                  patterns.Add(fp)
                                  o.DownLoadPatterns = patterns
                                  o.UseFeeSchedule = True
                                  o.AgeToArchiveReports = 6
                                  o.Save()

                                  p.Options = Nothing
                                  Dim again As CMOptions = p.Options
                                  Assert.True(again.UseFeeSchedule)
                                  Assert.Equal(6, again.AgeToArchiveReports)
                                  Assert.Single(again.DownLoadPatterns)
                                  Assert.Equal(downloads, again.DownLoadPatterns(0).FolderName)
                                  Assert.Equal("*.835", again.DownLoadPatterns(0).FilePattern)
                                  Assert.Equal(13, again.MyArchiveOptions.Count)
                              End Sub)
    End Sub

    ' CMPrincipal.Login checks the user against CMUsers of the practice's CM database.
    <Fact>
    Public Sub CMUserLogsInWithTheRightPasswordOnly()
        env.CurrentPractice()
        CMEnvironment.Execute(Declares.db.CMConnection, "INSERT INTO CMUsers (UserName, Password, Roles) VALUES (?, ?, ?)",
                              "nurse", CMEnvironment.Sha512Hex("s3cret"), "CentralManagement")

        Assert.False(CMPrincipal.Login("nurse", "wrong"))
        Assert.False(Csla.ApplicationContext.User.Identity.IsAuthenticated)
        Assert.False(CMPrincipal.Login("Administrator", ""))

        Assert.True(CMPrincipal.Login("nurse", "s3cret"))
        Dim user As System.Security.Principal.IPrincipal = Csla.ApplicationContext.User
        Assert.Equal("nurse", user.Identity.Name)
        Assert.True(user.IsInRole(RoleList.CentralManagement))
        Assert.False(user.IsInRole(RoleList.CMSecurityOfficer))
        Assert.True(CMOptions.CanEditObject())

        ' Roles another login grants are added to the user's own.
        DirectCast(user.Identity, CMIdentity).AddRole(New List(Of String) From {RoleList.CMSecurityOfficer})
        Assert.True(user.IsInRole(RoleList.CMSecurityOfficer))

        CMPrincipal.Logout()
        Assert.False(Csla.ApplicationContext.User.Identity.IsAuthenticated)
        Assert.False(CMPractice.CanEditObject())
    End Sub

    ' BatchLog: the batches sent, newest first, each with the practice it was sent for.
    <Fact>
    Public Sub BatchLogListsBatchesNewestFirstWithTheirPractice()
        Dim p As CMPractice = env.CurrentPractice()
        Dim list As IDbConnection = Declares.db.CMDBListConnection
        Const insert As String = "INSERT INTO Batch_log (Interchange_Number, Group_Number, Date_Created, User_Code, Receiver, Practice_ID, IG_Name, IG_Type, Outbound) VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?)"
        CMEnvironment.Execute(list, insert, 11, 21, New Date(2024, 1, 5), "ANN", "BATCHRCV", p.Id.ToString, "837P", "Claim", True)
        CMEnvironment.Execute(list, insert, 12, 22, New Date(2024, 2, 5), "BOB", "BATCHRCV", p.Id.ToString, "270", "Eligibility", False)
        CMEnvironment.Execute(list, insert, 13, 23, New Date(2024, 3, 5), "CAL", "OTHER", p.Id.ToString, "276", "Status", True)

        Dim log As BatchLog = BatchLog.GetList("Receiver = 'BATCHRCV'")

        Assert.Equal(2, log.Count)
        Assert.Equal(12, log(0).InterchangeNumber)
        Assert.Equal(22, log(0).GroupNumber)
        Assert.Equal(New Date(2024, 2, 5), log(0).DateCreated)
        Assert.False(log(0).Outbound)
        Assert.Equal(11, log(1).InterchangeNumber)
        Assert.True(log(1).Outbound)
        Assert.Equal(p.Name, log(1).Practicename)
        Assert.Equal(p.PMSID, log(1).PMSID)
        Assert.Equal(p.Id, log(1).PracticeID)
        Assert.Equal(p.CMDataPath, log(1).CMDatapath)
        Assert.True(BatchLog.GetList("").Count >= 3)
    End Sub

    ' AliasItems: the practice's names for receivers, saved without repeats and found again.
    <Fact>
    Public Sub AliasesAreSavedWithoutRepeatsAndMatched()
        Dim p As CMPractice = env.CurrentPractice()
        Dim items As New AliasItems
        items.Add(NewAlias(p.Id, "INS", "BCBS", "00123", "BC1"))
        items.Add(NewAlias(p.Id, "INS", "BCBS", "00123", "BC1"))
        items.Add(NewAlias(p.Id, "INS", "AETNA", "00456", "AE1"))
        items.Add(NewAlias(p.Id, "", "NOTYPE", "00789", "NT1"))
        items.Update()

        Dim saved As New AliasItems
        saved.Fetch()
        Assert.Equal(2, saved.Count)
        Assert.Equal("BC1", saved.Match("INS", "BCBS", "00123").InsuranceCode)
        Assert.Equal(p.Id, saved.Match("INS", "AETNA", "00456").PracticeID)
        Assert.Null(saved.Match("INS", "BCBS", "00456"))
        Assert.Equal(1, saved.MatchCount("INS", "AETNA", "00456"))
        Assert.False(saved.IsDupe(saved(0)))
    End Sub

    ' FolderPatterns: the download folders and their file patterns, stored as text and read back.
    <Fact>
    Public Sub FolderPatternsReadBackWhatTheyWrite()
        Dim reports As String = Path.Combine(env.Root, "reports")
        Directory.CreateDirectory(reports)
        Dim patterns As New FolderPatterns
        For Each entry As String() In {New String() {reports, "*.835"}, New String() {reports, "*.277"}, New String() {Path.Combine(env.Root, "gone"), "*.999"}}
            Dim fp As New FolderFilePattern
            fp.FolderName = entry(0)
            fp.FilePattern = entry(1)
            patterns.Add(fp)
        Next

        Dim read As New FolderPatterns
        read.FromString(patterns.ToString)

        ' An entry whose folder does not exist is dropped.
        Assert.Equal(2, read.Count)
        Assert.Equal(reports, read(0).FolderName)
        Assert.Equal("*.835", read(0).FilePattern)
        Assert.Equal("*.277", read(1).FilePattern)
        read.MarkOld()
        Assert.False(read.IsDirty)
        Assert.Equal("*.835;*.277", read.ToStringForFilePatternOnly)
    End Sub

    ' Database.GetNext/PeekNext/SetNext: the numbers of the interchanges and groups sent.
    <Fact>
    Public Sub InterchangeAndGroupNumbersAreHandedOutInTurn()
        Dim db As Database = Declares.db
        Dim n As Integer = db.PeekNextInterchange()
        Assert.Equal(n, db.GetNextInterchange())
        Assert.Equal(n + 1, db.GetNextInterchange())
        Assert.Equal(n + 2, db.PeekNextInterchange())
        Assert.True(db.SetNextInterchange(100))
        Assert.Equal(101, db.GetNextInterchange())

        Dim g As Integer = db.PeekNextGroup()
        Assert.Equal(g, db.GetNextGroup())
        Assert.Equal(g + 1, db.PeekNextGroup())
        Assert.True(db.SetNextGroup(500))
        Assert.Equal(501, db.GetNextGroup())
        Assert.Equal(502, db.PeekNextGroup())
    End Sub

    Private Shared Function NewAlias(ByVal practiceId As Guid, ByVal type As String, ByVal practiceAlias As String, ByVal receiverAlias As String, ByVal insurance As String) As AliasItem
        Dim a As New AliasItem
        a.PracticeID = practiceId
        a.AliasType = type
        a.Practicealias = practiceAlias
        a.Receiveralias = receiverAlias
        a.InsuranceCode = insurance
        Return a
    End Function
End Class
