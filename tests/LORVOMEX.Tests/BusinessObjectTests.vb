Imports System.IO
Imports CMLibrary
Imports Xunit

' The set-up objects of the back end, fetched from and saved to the practice database (SQL
' Server) and the practice's CM database (Advantage), as their editors use them.
<Collection("CM")>
Public Class BusinessObjectTests

    Public Sub New(ByVal env As CMEnvironment)
        env.CurrentPractice()
        PracticeData.Execute("DELETE FROM referring_provider", "DELETE FROM Address", "DELETE FROM PayerCommunication",
                             "DELETE FROM ScreenFields", "DELETE FROM Screens", "DELETE FROM [CustomerData].[dbo].[Payer_Address]")
    End Sub

    <Fact>
    Public Sub PracticeOptionsAreReadAndSaved()
        CMEnvironment.Execute(Declares.db.CMConnection, "DELETE FROM PRACTICE_OPTIONS")
        CMEnvironment.Execute(Declares.db.CMConnection, "INSERT INTO PRACTICE_OPTIONS (AUTO_CHECK_CLAIMS) VALUES (?)", False)
        Dim options As LORVOMEX.PracticeOptions = LORVOMEX.PracticeOptions.GetPracticeOptions()
        Assert.False(options.AutoCheckClaims)
        options.AutoCheckClaims = True
        options.Save()
        Assert.True(LORVOMEX.PracticeOptions.GetPracticeOptions().AutoCheckClaims)
    End Sub

    <Fact>
    Public Sub AnEligibilityReceiverIsKeptPerPayer()
        PracticeData.Execute("INSERT INTO Address (AddressName) VALUES ('ACME')",
                             "INSERT INTO PayerCommunication (AddressName, PayerTypeCode, PayerCommunication) VALUES ('ACME', 'ELIG', 'RCV1')")
        CMEnvironment.Execute(Declares.db.CMConnection, "DELETE FROM InsurancePayerCommunication")
        CMEnvironment.Execute(Declares.db.CMConnection, "DELETE FROM Insurance")
        Dim list As LORVOMEX.PayerEligibilityS = LORVOMEX.PayerEligibilityS.GetPayerEligibilitys("")
        Assert.Equal(1, list.Count)
        Assert.Equal("RCV1", LORVOMEX.PayerEligibility.GetPayerEligibility("ACME").EligibilityReceiver)

        list(0).EligibilityReceiver = "RCV2"
        list.Save()
        Assert.Equal("RCV2", LORVOMEX.PayerEligibility.GetPayerEligibility("ACME").EligibilityReceiver)
    End Sub

    <Fact>
    Public Sub ReferringProvidersAreListedAndChanged()
        PracticeData.Execute("INSERT INTO referring_provider (rp_id, name, last_name, first_name, status) VALUES (7, 'WELBY, MARCUS', 'WELBY', 'MARCUS', 'ACTIVE')",
                             "INSERT INTO referring_provider (rp_id, name, last_name, first_name, status) VALUES (8, 'KILDARE, JAMES', 'KILDARE', 'JAMES', 'RETIRED')")
        Dim list As LORVOMEX.ReferringProviders = LORVOMEX.ReferringProviders.GetReferringProviders("")
        Assert.Equal(1, list.Count)
        Assert.Equal("WELBY", list(0).LastName)
        list(0).NPI = "1234567893"
        list.Save()
        Assert.Equal("1234567893", PracticeData.Scalar("SELECT NPI FROM referring_provider WHERE rp_id = 7"))
    End Sub

    <Fact>
    Public Sub AProviderIDIsFoundByAddressAndPayer()
        PracticeData.Execute("INSERT INTO [CustomerData].[dbo].[Payer_Address] (Addresscode, Insurancecode, Insurer_ID) VALUES ('MAIN', 'ACME', 'P123')")
        Assert.True(LORVOMEX.PIN.Exists("MAIN", "ACME"))
        Assert.False(LORVOMEX.PIN.Exists("MAIN", "OTHER"))
    End Sub

    <Fact>
    Public Sub ASmartScreenIsExportedImportedAndDeleted()
        PracticeData.Execute("INSERT INTO Screens (ScreenID) VALUES (1)",
                             "INSERT INTO ScreenFields (ScreenID, FieldID, SortOrder, Name, Type, Length, Prompt) VALUES (1, 11, 2, 'Employer', 1, 30, 'Employer')",
                             "INSERT INTO ScreenFields (ScreenID, FieldID, SortOrder, Name, Type, Length, Prompt) VALUES (1, 10, 1, 'Nickname', 1, 20, 'Nickname')")
        Dim screens As LORVOMEX.SmartScreens = LORVOMEX.SmartScreens.Fetch()
        Assert.True(screens.ContainsName("Patient Dialog"))
        Dim screen As LORVOMEX.SmartScreen = screens(0)
        Assert.Equal({"Nickname", "Employer"}, screen.Details.Select(Function(d) d.Name))

        Dim file As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N") & ".scr")
        LORVOMEX.SmartScreen.Export(screen, file, False)
        Dim back As LORVOMEX.SmartScreen = LORVOMEX.SmartScreen.Import(file, False)
        IO.File.Delete(file)
        Assert.Equal({"Nickname", "Employer"}, back.Details.Select(Function(d) d.Name))

        LORVOMEX.SmartScreen.DeleteSelf(screen)
        Assert.Equal(0, CInt(PracticeData.Scalar("SELECT COUNT(*) FROM ScreenFields")))
    End Sub

End Class
