''' <summary>
''' The practice-database queries ClaimDataRunner.GetClaimReferences runs for each claim row, one
''' nested class per query with its text in SQLCMD. Every query is keyed by the claim's case
''' (@CaseID is [Case].CaseCode). The runner reads most results by column position, so the column
''' order of each query is part of its contract; the columns are typed as the runner reads them.
''' The runner also declares @Rendering, @ClaimNo (@ClaimNum) and @Y with the constant values 0, 1
''' and 0; no query needs them.
''' </summary>
Public NotInheritable Class CustomSelect

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Scalar: 1 when the case names a rendering provider with both a name and an NPI, 0 when it
    ''' does not (the runner then drops the claim as one without provider details).
    ''' </summary>
    Public NotInheritable Class GetUnstructuredStringValue
        Private Sub New()
        End Sub

        Public Const SQLCMD As String = "SELECT COUNT(*) FROM [Case] c " & _
            "WHERE c.CaseCode = @CaseID AND ISNULL(c.ProviderName, '') <> '' AND ISNULL(c.ProviderNPI, '') <> ''"
    End Class

    ''' <summary>
    ''' One row of 41 columns with the signature states of the case. Status columns hold 0 (on
    ''' file), 1 (not on file, a usable one is) or 2 (none on file or usable); the date columns are
    ''' text. Columns read: 7 and 12 assignment date, 9 assignment status, 14 release date (also
    ''' read as the assignment date for status 2), 16 release status, 19 and 21 release date, 26,
    ''' 28, 31 and 33 physician signature date, 29 its status, 34, 35, 38 and 40 physician release
    ''' date, 36 its status. The other columns are empty place holders.
    ''' </summary>
    Public NotInheritable Class GetSignatureOK
        Private Sub New()
        End Sub

        Public Const SQLCMD As String = "SELECT c.CaseCode, NULL, NULL, NULL, NULL, NULL, NULL, " & _
            "c.AssignSigDate, NULL, c.AssignSigStatus, NULL, NULL, c.AssignSigDate, NULL, " & _
            "c.ReleaseSigDate, NULL, c.ReleaseSigStatus, NULL, NULL, c.ReleaseSigDate, NULL, " & _
            "c.ReleaseSigDate, NULL, NULL, NULL, NULL, c.PhysSigDate, NULL, " & _
            "c.PhysSigDate, c.PhysSigStatus, NULL, c.PhysSigDate, NULL, c.PhysSigDate, " & _
            "c.PhysReleaseDate, c.PhysReleaseDate, c.PhysReleaseStatus, NULL, c.PhysReleaseDate, NULL, " & _
            "c.PhysReleaseDate " & _
            "FROM [Case] c WHERE c.CaseCode = @CaseID"
    End Class

    ''' <summary>
    ''' One row: 0 case code, 1 group number, 2 other insured's group number, 3 employment date,
    ''' 4 and 5 the two dates the earlier of which is the ortho date, 6 ortho work employer, 7 the
    ''' number of visits of the case.
    ''' </summary>
    Public NotInheritable Class GetPolicyGroupPrimaryNumber
        Private Sub New()
        End Sub

        Public Const SQLCMD As String = "SELECT c.CaseCode, c.GroupNumber, c.OtherGroupNumber, c.EmploymentDate, " & _
            "c.OrthoDate1, c.OrthoDate2, c.OrthoWorkEmployer, " & _
            "(SELECT COUNT(*) FROM [Visit] v WHERE v.CaseId = c.CaseId) AS EncounterCount " & _
            "FROM [Case] c WHERE c.CaseCode = @CaseID"
    End Class

    ''' <summary>
    ''' One row: 0 the type of structure number of the case.
    ''' </summary>
    Public NotInheritable Class GetTypeOfStructureNumber
        Private Sub New()
        End Sub

        Public Const SQLCMD As String = "SELECT c.TypeOfStructureNumber FROM [Case] c WHERE c.CaseCode = @CaseID"
    End Class

    ''' <summary>
    ''' One row: 0 the accident insurance state of the case.
    ''' </summary>
    Public NotInheritable Class GetParticipationAgreedState
        Private Sub New()
        End Sub

        Public Const SQLCMD As String = "SELECT c.AccidentInsuranceState FROM [Case] c WHERE c.CaseCode = @CaseID"
    End Class

    ''' <summary>
    ''' Scalar: the plan identifier @Qual1 + @Qual2 (an active PlanIdentifier code such as ASB01)
    ''' with qualifiers @Qual3 and @Qual4 that the patient @PatientNo holds on the service date
    ''' @SvcDate; NULL when there is none. Always one row.
    ''' </summary>
    Public NotInheritable Class GetPolicyGroupSecondNumber
        Private Sub New()
        End Sub

        Public Const SQLCMD As String = "SELECT MAX(i.IdentifierValue) FROM PlanIdentifierValue i " & _
            "INNER JOIN PlanIdentifier p ON p.IdentifierCode = i.IdentifierCode AND p.Active = 1 " & _
            "WHERE i.IdentifierCode = @Qual1 + @Qual2 AND i.Qualifier = @Qual3 AND i.PayerQualifier = @Qual4 " & _
            "AND i.Patient = @PatientNo AND i.EffectiveDate <= @SvcDate AND (i.EndDate IS NULL OR i.EndDate >= @SvcDate)"
    End Class

    ''' <summary>
    ''' Scalar: the same plan identifier as GetPolicyGroupSecondNumber, recorded for the case
    ''' (the runner stores it as the secondary value, ASB01Sec ...); NULL when there is none.
    ''' </summary>
    Public NotInheritable Class GetSignature2OK
        Private Sub New()
        End Sub

        Public Const SQLCMD As String = "SELECT MAX(i.IdentifierValue) FROM PlanIdentifierValue i " & _
            "INNER JOIN PlanIdentifier p ON p.IdentifierCode = i.IdentifierCode AND p.Active = 1 " & _
            "INNER JOIN [Case] c ON c.CaseId = i.CaseId " & _
            "WHERE c.CaseCode = @CaseID AND i.IdentifierCode = @Qual1 + @Qual2 AND i.Qualifier = @Qual3 AND i.PayerQualifier = @Qual4"
    End Class

    ''' <summary>
    ''' Rows grouped by line: 0 code type ("0" P, "1" S, "2" A, "3" D), 1 line sequence (not 0),
    ''' 2 code value.
    ''' </summary>
    Public NotInheritable Class GetAccommType
        Private Sub New()
        End Sub

        Public Const SQLCMD As String = "SELECT l.CodeType, l.LineSequence, l.CodeValue FROM CaseLineCode l " & _
            "INNER JOIN [Case] c ON c.CaseId = l.CaseId WHERE c.CaseCode = @CaseID " & _
            "ORDER BY l.LineSequence, l.CodeType"
    End Class

    ''' <summary>
    ''' Rows: 0 provider role ("REN", "SUP" or "ORD"), 1 licence number, in role order.
    ''' </summary>
    Public NotInheritable Class GetLicenseToPracticeNumber
        Private Sub New()
        End Sub

        Public Const SQLCMD As String = "SELECT l.RoleCode, l.LicenseNumber FROM CaseProviderLicense l " & _
            "INNER JOIN [Case] c ON c.CaseId = l.CaseId WHERE c.CaseCode = @CaseID " & _
            "ORDER BY l.RoleCode, l.Sequence"
    End Class

    ''' <summary>
    ''' Rows: 0 visit id, 1 its note; one row per visit of the case that has a note.
    ''' </summary>
    Public NotInheritable Class GetAttendantLicensePracticeNumber
        Private Sub New()
        End Sub

        Public Const SQLCMD As String = "SELECT v.VisitId, v.Note FROM [Visit] v " & _
            "INNER JOIN [Case] c ON c.CaseId = v.CaseId WHERE c.CaseCode = @CaseID AND ISNULL(v.Note, '') <> '' " & _
            "ORDER BY v.VisitId"
    End Class

End Class
