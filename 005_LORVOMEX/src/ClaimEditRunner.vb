' Runs a batch of claim edits over the claims mapped in a MapDataSet and records the outcome of
' each claim in a history table. RunEdits builds the shared state first: the dataset, rule sets, a
' command on the coverage database, a command on the practice database and a compiled script
' index. EditClaims then walks the "Payer" rows and, for each claim, calls the checks its payer
' settings enable: common and custom scripted rules, CCI bundling, diagnosis and procedure
' validation, LCD coverage and global-period overlap. Each check appends ClaimEdit entries and may
' set a one-letter EditStatus on a service. The commands in _cmd, _Pcmd and _Hcmd are reused, so
' each routine sets its own CommandText and parameters, and PrepDiags must fill _ICD9s before
' CheckDiags reads it. When _cmd is Nothing, every check that needs the coverage database is
' skipped.
Imports CMLibrary
Imports CMANSI
Imports System.Text.RegularExpressions
Imports Advantage.Data.Provider
Imports System.Text
Imports DevExpress.XtraEditors
Imports System.Data.SqlClient
Imports Csla.Data

Public Class ClaimEditRunner

    ''' <summary>
    ''' Claim collection searched by mapped claim id in EditClaims; it is replaced on each RunEdits
    ''' call.
    ''' </summary>
    Private _claims As Claims
    ''' <summary>
    ''' The same dataset is handed to the data runner, and GetParmValue reads script parameter
    ''' values from its current rows.
    ''' </summary>
    Private _ds As MapDataSet
    ''' <summary>
    ''' Command on the coverage connection, shared by the diagnosis, procedure, LCD, globals and CCI
    ''' checks. Each of them overwrites CommandText and parameters. A value of Nothing disables all
    ''' of those checks for the run.
    ''' </summary>
    Private _cmd As AdsCommand
    ''' <summary>
    ''' History insert command, built once by PrepareHistoryCommand and executed once per edited
    ''' claim by UpdateHistory.
    ''' </summary>
    Private _Hcmd As AdsCommand
    ''' <summary>
    ''' Practice-database command used by PrepDiags. Its connection is opened just before each
    ''' lookup and closed right after.
    ''' </summary>
    Private _Pcmd As SqlCommand
    ''' <summary>
    ''' Compiled scripts keyed by rule ID. MarkUsedTables fills each script's MaxBand, and RunCommon
    ''' and RunUser use that value to choose when a script runs.
    ''' </summary>
    Private _editScript As ScriptIndex
    Private _ruleSets As RuleSets
    ''' <summary>
    ''' Custom rule set for the current payer. It is recomputed only when the PayerID changes
    ''' between consecutive rows.
    ''' </summary>
    Private _currentRuleSet As RuleSet
    ''' <summary>
    ''' The rule set named "Common". It may be Nothing, and RunCommon then does nothing.
    ''' </summary>
    Private _commonRuleSet As RuleSet
    ''' <summary>
    ''' Edit settings of the current payer, cached across consecutive rows that share a PayerID.
    ''' </summary>
    Private _payerEdit As PayerEdit
    ''' <summary>
    ''' Concatenated verbatim into the LCD query's IN list, so it must already be a quoted,
    ''' comma-separated SQL list such as "'ALL'".
    ''' </summary>
    Private _contractors As String
    ''' <summary>
    ''' Concatenated verbatim after IN, parentheses included, as in the default "(19,29)".
    ''' </summary>
    Private _coverageTopics As String
    ''' <summary>
    ''' An empty value disables the CCI check; EditClaims tests it again before calling RunCCI.
    ''' </summary>
    Private _cciType As String

    ''' <summary>
    ''' Starts True and is cleared only when ed_PopGlb throws. The globals check runs only while it
    ''' is True.
    ''' </summary>
    Private _globalsPopulated As Boolean = True

    ''' <summary>
    ''' Default diagnosis table name, replaced by the result of DiagnosisTableName when the coverage
    ''' connection opens.
    ''' </summary>
    Private _diagTableName As String = "EdDiag"

    ''' <summary>
    ''' Groups services by their full DateFrom value, built by CCIgetSvcDetails. Two times on the
    ''' same day are separate keys.
    ''' </summary>
    Private Class dos
        Inherits Dictionary(Of Date, svcs)
    End Class

    ''' <summary>
    ''' List of svc rows with helpers for the date span and for looking up a code.
    ''' </summary>
    Private Class svcs
        Inherits List(Of svc)

        ''' <summary>
        ''' Earliest ServiceDate in the list. An empty list yields Date.MaxValue.
        ''' </summary>
        Public ReadOnly Property DateFrom() As Date
            Get
                Dim returnValue As Date = Date.MaxValue
                For Each item As svc In Me
                    If item.ServiceDate < returnValue Then
                        returnValue = item.ServiceDate
                    End If
                Next
                Return returnValue
            End Get
        End Property

        ''' <summary>
        ''' Latest ServiceDate in the list. An empty list yields Date.MinValue.
        ''' </summary>
        Public ReadOnly Property DateTo() As Date
            Get
                Dim returnValue As Date = Date.MinValue
                For Each item As svc In Me
                    If item.ServiceDate > returnValue Then
                        returnValue = item.ServiceDate
                    End If
                Next
                Return returnValue
            End Get
        End Property

        ''' <summary>
        ''' Linear scan that returns the index of the first row whose Code equals code, or -1. A
        ''' later row with the same code is never returned.
        ''' </summary>
        Public Function IndexOfCode(ByVal code As String) As Integer
            For ix As Integer = 0 To Count - 1
                If Me(ix).Code = code Then
                    Return ix
                End If
            Next
            Return -1
        End Function

    End Class

    ''' <summary>
    ''' Working row shared by the globals and CCI checks. Service points back to the claim line so a
    ''' check can set its EditStatus.
    ''' </summary>
    Private Class svc

        Public Code As String = ""
        Public ServiceDate As Date = Nothing
        Public StartDate As Date = Nothing
        Public EndDate As Date = Nothing
        Public M1 As String = ""
        Public M2 As String = ""
        Public M3 As String = ""
        Public M4 As String = ""
        ''' <summary>
        ''' Nothing for rows loaded from the database. Only rows built from the claim's own services
        ''' carry it.
        ''' </summary>
        Public Service As ClaimService = Nothing
        ''' <summary>
        ''' Stays empty when the code has no listed global period; RunGlobals drops such rows.
        ''' </summary>
        Public GlobalPeriod As String = ""
        ''' <summary>
        ''' Matches ClaimService.UniqueID for claim lines and the stored id for history rows, so
        ''' RunGlobals can skip comparing a line with itself. The default is -1.
        ''' </summary>
        Public ServiceID As Integer = -1

    End Class

    ''' <summary>
    ''' Entry point for a batch. It prepares connections, options, the schema and compiled scripts,
    ''' runs EditClaims, then disposes its commands. If the scripts cannot be prepared or compiled,
    ''' it reports the error and returns without editing any claim.
    ''' </summary>
    Public Sub RunEdits(ByVal claimList As Claims, ByVal ds As MapDataSet)
        sysBusy.Message2 = "Preparaing for Custom Edits"
        Application.DoEvents()
        ' The data runner must point at this dataset before AddTables, MoveNext and the parameter
        ' lookups run against it.
        db.PMSDataRunner.dataset = ds
        _ds = ds
        ' Every rule set loaded here is compiled by CompileRules, including sets that no payer in
        ' the batch uses.
        _ruleSets = RuleSets.GetRuleSets("")
        _claims = claimList

        sysBusy.Message2 = "Opening Connection"
        Application.DoEvents()

        Try
            ' A missing connection, a closed connection and an exception all show the same message
            ' and leave _cmd as Nothing. The run continues without the coverage-database checks.
            If db.MCDConnection Is Nothing OrElse db.MCDConnection.State <> ConnectionState.Open Then
                sysBusy.Pause()
                XtraMessageBox.Show("Failed to establish a connection to the National Coverage Database." & Environment.NewLine _
                    & "Check connectivity to the National Coverage Database and retry.  MCD based edits will be omitted.", My.Resources.AppTitle _
                    , MessageBoxButtons.OK, MessageBoxIcon.Error)
                sysBusy.Restart()
            Else
                _cmd = DirectCast(db.MCDConnection.CreateCommand(), AdsCommand)
                _cmd.CommandType = CommandType.Text
                ' Probes the coverage database once per run to choose the diagnosis table that
                ' CheckDiags will query.
                _diagTableName = DiagnosisTableName()
            End If
        Catch ex As Exception
            sysBusy.Pause()
            XtraMessageBox.Show("Failed to establish a connection to the National Coverage Database." & Environment.NewLine _
                & "Check connectivity to the National Coverage Database and retry.  MCD based edits will be omitted.", My.Resources.AppTitle _
                , MessageBoxButtons.OK, MessageBoxIcon.Error)
            sysBusy.Restart()
        End Try

        ' Created even without a coverage connection. PrepDiags, its only user, runs only when
        ' _cmd exists.
        _Pcmd = New SqlCommand
        _Pcmd.Connection = New SqlConnection(db.PracticeConnectionString)
        _Pcmd.CommandType = CommandType.Text
        ' A timeout of 0 lets practice queries run without a time limit.
        _Pcmd.CommandTimeout = 0
        ' ed_PopGlb runs through the coverage command. If it fails, only the globals check is
        ' disabled; the other checks still run.
        Dim sql As String = "EXECUTE ed_PopGlb"
        If _cmd IsNot Nothing Then
            _cmd.CommandText = sql
            _cmd.Parameters.Clear()
            Try
                _cmd.ExecuteScalar()
            Catch ex As Exception
                _globalsPopulated = False
            End Try
        End If

        ' All three options must be non-empty to reach LetsGo with _cmd intact. If any one is
        ' empty, _cmd is set to Nothing, and every coverage-database check is skipped for the
        ' whole run.
        If Not String.IsNullOrEmpty(practice.Options.Contractors) Then
            If Not String.IsNullOrEmpty(practice.Options.CoverageTopics) Then
                If Not String.IsNullOrEmpty(practice.Options.CCIType) Then
                    GoTo LetsGo
                End If
            End If
        End If
        _cmd = Nothing

LetsGo:
        ' Missing options are reported and replaced with defaults whose text already has the SQL
        ' form the LCD query concatenates.
        _contractors = practice.Options.Contractors
        If String.IsNullOrEmpty(_contractors) Then
            sysBusy.Pause()
            XtraMessageBox.Show("Contractors not set, using 'ALL'", My.Resources.AppTitle _
                , MessageBoxButtons.OK, MessageBoxIcon.Error)
            _contractors = "'ALL'"
            sysBusy.Restart()
        End If

        _coverageTopics = practice.Options.CoverageTopics
        If String.IsNullOrEmpty(_coverageTopics) Then
            sysBusy.Pause()
            XtraMessageBox.Show("Coverage Topics not set, using '(19,29)'", My.Resources.AppTitle _
                , MessageBoxButtons.OK, MessageBoxIcon.Error)
            _coverageTopics = "(19,29)"
            sysBusy.Restart()
        End If

        ' A missing CCI type only warns here; the CCI check itself is skipped per claim in
        ' EditClaims.
        _cciType = practice.Options.CCIType
        If String.IsNullOrEmpty(_cciType) Then
            sysBusy.Pause()
            XtraMessageBox.Show("CCI Type not set, CCI Edit skipped.", My.Resources.AppTitle _
                , MessageBoxButtons.OK, MessageBoxIcon.Error)
            sysBusy.Restart()
        End If

        sysBusy.Message2 = "Creating Schema"
        Application.DoEvents()
        ' The runner gets its own clone of the schema. SetParameters and MarkUsedTables resolve
        ' script parameters against this runner schema.
        Dim thisSchema As Schema = CType(db.PMSSchema.Clone(), Schema)
        db.PMSDataRunner.schema = thisSchema

        sysBusy.Message2 = "Preparing and compiling Edit Scripts"
        Application.DoEvents()
        ' CompileRules returns CompilerResults Nothing when any rule's parameters fail to resolve.
        ' Compile errors are reported separately below.
        _editScript = CompileRules()
        If _editScript.CompilerResults Is Nothing Then
            sysBusy.Pause()
            XtraMessageBox.Show("Unknown error preparing Edit Scripts." & Environment.NewLine _
                & "Check Script Builder rule set, correct problem and retry.", My.Resources.AppTitle _
                , MessageBoxButtons.OK, MessageBoxIcon.Error)
            sysBusy.Restart()
            ' Failure cleanup releases the same resources as the normal exit at the end of the
            ' method.
            If _cmd IsNot Nothing Then
                _cmd.Dispose()
            End If
            db.CloseMCD()
            _Pcmd.Dispose()
            Exit Sub
        End If

        If _editScript.CompilerResults.Errors.Count > 0 Then
            sysBusy.Pause()
            XtraMessageBox.Show("Uable to compile Edit Scripts, check Script Builder rule set.", My.Resources.AppTitle _
                , MessageBoxButtons.OK, MessageBoxIcon.Error)
            sysBusy.Restart()
            If _cmd IsNot Nothing Then
                _cmd.Dispose()
            End If
            db.CloseMCD()
            _Pcmd.Dispose()
            Exit Sub
        End If

        ' The script assembly is initialized with its host before any RunScript call, because
        ' RunEditScript reads each script's outcome from that host.
        _editScript.Assembly.Initialize(_editScript.Host)
        _commonRuleSet = _ruleSets.GetItem("Common")
        sysBusy.Message2 = "Preparing Edits"
        Application.DoEvents()
        ' The order matters. Tables are added, MarkUsedTables flags the tables scripts need and
        ' sets each script's MaxBand, the runner fills temp tables, claims and header values, the
        ' history command is prepared, and only then are claims edited.
        db.PMSDataRunner.AddTables()
        MarkUsedTables()
        sysBusy.Message2 = "Populating Temp Tables"
        db.PMSDataRunner.RunPreProcess()
        db.PMSDataRunner.PrepareClaims()
        sysBusy.Message2 = "Populating Control Header Values"
        db.PMSDataRunner.RunHeader()
        PrepareHistoryCommand()
        EditClaims()

        ' Dispose and close after the batch. _editScript is dropped so the compiled assembly is no
        ' longer referenced.
        If _cmd IsNot Nothing Then
            _cmd.Dispose()
        End If
        db.CloseMCD()
        _editScript = Nothing
        If _Hcmd IsNot Nothing Then
            _Hcmd.Dispose()
        End If
        If _Pcmd IsNot Nothing Then
            _Pcmd.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Walks every Payer row of the data runner and edits the claim whose id equals the row's phid.
    ''' A row with no matching claim gets no edits and no history entry.
    ''' </summary>
    Private Sub EditClaims()
        Dim thisMappedClaimId As Integer
        Dim hdr As DataRow
        Dim lastPayerId As String = ""

        Do While db.PMSDataRunner.MoveNext("Payer")
            hdr = _ds.Tables("Payer").Rows(_ds.RowIndex("Payer"))
            thisMappedClaimId = CType(hdr("phid"), Integer)
            sysBusy.Message2 = "Editing Mapped Claim Id " & CStr(thisMappedClaimId)
            Application.DoEvents()
            Dim thisClaim As Claim = _claims.GetClaim(thisMappedClaimId)
            If thisClaim IsNot Nothing Then
                ' Edits from an earlier run are discarded so each claim's list reflects only this
                ' pass.
                thisClaim.Edits.Clear()
                ' Payer settings are reloaded only when the PayerID differs from the previous row.
                ' For example, rows for payers A, A, B, A load the settings three times.
                If CType(hdr("PayerID"), String) <> lastPayerId Then
                    _payerEdit = PayerEdit.GetPayerEdit(CType(hdr("PayerID"), String))
                    ' A custom rule set is used only when the payer enables custom edits and names
                    ' a non-empty rule Guid; otherwise custom edits are skipped.
                    If _payerEdit.UseCustom AndAlso _payerEdit.UserRule <> Guid.Empty Then
                        _currentRuleSet = _ruleSets.GetItem(_payerEdit.UserRule)
                    Else
                        _currentRuleSet = Nothing
                    End If
                    lastPayerId = CType(hdr("PayerID"), String)
                End If

                ' Common scripted edits need no coverage connection, so they run even when _cmd is
                ' Nothing.
                If _payerEdit.UseCommon Then
                    sysBusy.Message3 = "Running Common Edits"
                    RunCommon(thisClaim)
                End If

                ' Every check in this block queries the coverage database. PrepDiags runs first
                ' because CheckDiags reads the _ICD9s list it builds.
                If _cmd IsNot Nothing Then
                    PrepDiags(thisClaim)
                    If _payerEdit.UseCCI Then
                        If Not String.IsNullOrEmpty(_cciType) Then
                            sysBusy.Message3 = "Running CCI Edits"
                            RunCCI(thisClaim)
                        End If
                    End If

                    If _payerEdit.ValidateDiags Then
                        sysBusy.Message3 = "Validating Diagnosis Codes"
                        CheckDiags(thisClaim)
                    End If
                    If _payerEdit.ValidateProcs Then
                        sysBusy.Message3 = "Validating Procedure Codes"
                        CheckProcs(thisClaim)
                    End If
                    If _payerEdit.UseMCD Then
                        sysBusy.Message3 = "Running MCD Edits"
                        RunMCD(thisClaim)
                    End If
                    ' Global-period checks also require ed_PopGlb to have succeeded earlier in the
                    ' run.
                    If _payerEdit.UseGlobals And _globalsPopulated Then
                        sysBusy.Message3 = "Running Globals Edits"
                        RunGlobals(thisClaim)
                    End If
                End If

                If _currentRuleSet IsNot Nothing Then
                    sysBusy.Message3 = "Running Custom Edits"
                    RunUser(thisClaim)
                End If
                ' The claim is marked edited before UpdateHistory, which reads EditsPassed and the
                ' edit list to write the history row.
                thisClaim.SetEdited()
                UpdateHistory(thisClaim)

            End If
        Loop
    End Sub

    ''' <summary>
    ''' Twelve positional diagnosis entries for the current claim, with "" for empty slots.
    ''' PrepDiags sets the list and CheckDiags reads it.
    ''' </summary>
    Private _ICD9s As List(Of String)

    ''' <summary>
    ''' Converts a comma seperated list of icd9 diagnosis codes into a List(Of String)
    ''' </summary>
    ''' <param name="thisClaim"></param>
    ''' <remarks></remarks>
    Private Sub PrepDiags(ByVal thisClaim As Claim)

        ' Always ends with twelve entries; entry k-1 holds slot k.
        Dim result As New List(Of String)
        Dim ix As Integer
        Dim joinedDiags As String = ""
        Dim dx As String = String.Empty
        Dim dxFix As String = String.Empty
        Dim effectiveDate As Date

        ' Stays Date.MinValue except for ICD10 claims whose primary code has a fromDate in the
        ' practice codes table.
        effectiveDate = GetICD10EffectiveDate(thisClaim)

        ' With a code set, slots are read late-bound from DiagnosisCode1 to DiagnosisCode12 and
        ' each non-empty one becomes a named parameter. For example, codes only in slots 1 and 3
        ' give "@Dx1,@Dx3," with parameters @Dx1 and @Dx3.
        If Not thisClaim.DiagnosisCodeSet = "" Then
            _Pcmd.Parameters.Clear()
            For ix = 1 To 12
                dxFix = String.Format("DiagnosisCode{0}", ix)
                dx = CStr(CallByName(thisClaim, dxFix, CallType.Get))
                If Not String.IsNullOrEmpty(dx) Then
                    joinedDiags &= "@Dx" & CStr(ix) & ","
                    _Pcmd.Parameters.AddWithValue("@Dx" & CStr(ix), dx)
                    result.Add(dx)
                Else
                    result.Add("")
                End If
            Next
        Else
            ' Without a code set, PrimaryCodeS1 to PrimaryCodeS12 are read, and no lookup is
            ' built, so these values are kept as read.
            For ix = 1 To 12
                dxFix = String.Format("PrimaryCodeS{0}", ix)
                dx = CStr(CallByName(thisClaim, dxFix, CallType.Get))
                If Not String.IsNullOrEmpty(dx) Then
                    result.Add(dx)
                Else
                    result.Add("")
                End If
            Next
        End If

        ' joinedDiags can be non-empty only in the code-set branch, and only when at least one
        ' slot held a code.
        If Not String.IsNullOrEmpty(joinedDiags.TrimEnd(","c)) Then

            ' The IN list holds only parameter names, so the diagnosis values themselves are not
            ' placed in the SQL text.
            _Pcmd.CommandText = String.Format("select * from dbo.PracticeCodes where ICD9 in ({0})", joinedDiags.TrimEnd(","c))

            _Pcmd.Connection.Open()
            Using dr As New SafeDataReader(_Pcmd.ExecuteReader)

                Dim returnedLookup As String = ""
                Dim effectiveLookup As Integer

                While dr.Read

                    ' Finds the first slot equal to column 0 of the returned row. If the same code
                    ' sits in two slots, only the first one is rewritten.
                    effectiveLookup = result.IndexOf(dr.GetString(0))

                    If effectiveLookup > -1 Then

                        ' Columns 1 and 2 of the row are passed as the ICD-9 and ICD-10
                        ' candidates. GetEffectiveDiagnosisCode chooses between them using the
                        ' claim's code set and dates.
                        returnedLookup = GetEffectiveDiagnosisCode(thisClaim.DiagnosisCodeSet, dr.GetString(0), _
                                                               dr.GetString(1), dr.GetString(2), effectiveDate, thisClaim.ServiceFrom)

                        ' Only rewritten slots go through FixDiag; slots without a returned row
                        ' keep their original text.
                        result(effectiveLookup) = CMLibrary.Utilities.FixDiag(returnedLookup)

                    End If
                End While
            End Using

            _Pcmd.Connection.Close()

        End If

        _ICD9s = result

    End Sub

    ''' <summary>
    ''' Chooses which code form to report. An empty or missing code set returns Code1, "ICD9"
    ''' returns icd9Code, and "ICD10" returns icd10Code unless a cutoff date is set and the service
    ''' falls before it. Any other code set returns "".
    ''' </summary>
    Private Function GetEffectiveDiagnosisCode(ByVal codeSet As String _
                                               , ByVal Code1 As String _
                                               , ByVal icd9Code As String _
                                               , ByVal icd10Code As String _
                                               , ByVal effDate As Date _
                                               , ByVal serviceDate As Date) As String

        Dim returnValue As String = ""

        If codeSet = "" Or codeSet Is Nothing Then
            returnValue = Code1
        ElseIf codeSet = "ICD9" Then
            returnValue = icd9Code
        ElseIf codeSet = "ICD10" Then
            ' Date.MinValue means no cutoff was found, so ICD-10 is used. For example, with a
            ' cutoff on day D, a service on D-1 gets icd9Code and a service on D gets icd10Code.
            If effDate <> Date.MinValue Then
                If serviceDate >= effDate Then
                    returnValue = icd10Code
                Else
                    returnValue = icd9Code
                End If
            Else
                returnValue = icd10Code
            End If
        End If

        Return returnValue

    End Function


    ''' <summary>
    ''' For ICD10 claims, reads the fromDate of the practice code matching the claim's PrimaryCode.
    ''' Other claims, null dates and any query failure all yield Date.MinValue.
    ''' </summary>
    Private Function GetICD10EffectiveDate(ByVal thisClaim As Claim) As Date

        Dim returnValue As Date = Date.MinValue
        Dim icd9 As String
        Dim vdate As Object

        If thisClaim.DiagnosisCodeSet = "ICD10" Then

            icd9 = thisClaim.PrimaryCode

            Using cmd As New SqlCommand

                cmd.Connection = New SqlConnection(db.PracticeConnectionString)
                cmd.CommandType = CommandType.Text

                Dim sql As String = "select fromDate from dbo.PracticeCodes " _
               & "where code = @Code"

                cmd.CommandText = sql
                cmd.Parameters.Clear()
                ' The parameter is typed Char, so the value is sent to SQL Server as a
                ' fixed-length string.
                cmd.Parameters.Add("@Code", SqlDbType.Char)
                cmd.Parameters("@Code").Value = icd9

                cmd.Connection.Open()
                Try
                    vdate = cmd.ExecuteScalar
                    cmd.Connection.Close()

                    If Not IsDBNull(vdate) Then
                        returnValue = CDate(vdate)
                    Else
                        returnValue = Date.MinValue
                    End If

                    cmd.Parameters.Clear()

                Catch ex As Exception
                    returnValue = Date.MinValue
                Finally
                    ' The Finally block closes the connection again, so the early Close in the Try
                    ' block does not leave it open on an exception.
                    cmd.Connection.Close()
                End Try

            End Using

        End If

        Return returnValue

    End Function

    ''' <summary>
    ''' Checks each prepared diagnosis against the coverage diagnosis table through _cmd. An unknown
    ''' code is cross-walked through the practice codes table to the other code set and validated
    ''' again. Edits are raised only for codes that are still unknown.
    ''' </summary>
    Private Sub CheckDiags(ByVal thisClaim As Claim)

        ' ok turns False as soon as any slot holds a code. The closing "primary diagnosis not
        ' supplied" edit is therefore added only when all twelve entries are empty.
        Dim ok As Boolean = True
        ' The table name comes from DiagnosisTableName and is concatenated; the code itself is
        ' passed as the @Code parameter that ValidateDxCode fills.
        _cmd.CommandText = "select count(*) from " & _diagTableName & " where Code = @Code"
        _cmd.Parameters.Clear()
        _cmd.Parameters.Add("@Code", DbType.String)

        Dim Pcmd As New SqlCommand
        Pcmd.Connection = New SqlConnection(db.PracticeConnectionString)
        Pcmd.CommandType = CommandType.Text
        Pcmd.CommandTimeout = 0

        Pcmd.Parameters.Add("@Code", SqlDbType.Char)
        Dim sql As String
        Dim diag As ClaimEdit
        Dim result As String

        Pcmd.Connection.Open()
        Try
        For Each thisDiag As String In _ICD9s
            If Not String.IsNullOrEmpty(thisDiag) Then
                ' A trailing dot is dropped before lookup, so "250." is checked as "250".
                If thisDiag.EndsWith(".") Then
                    thisDiag = thisDiag.Substring(0, thisDiag.LastIndexOf("."))
                End If
                ok = False
                ' ValidateDxCode returns an edit only when the count is zero, so a non-Nothing
                ' diag means the code is unknown.
                diag = ValidateDxCode(thisDiag)

                If Not diag Is Nothing Then

                    ' ValidateDxCode always sets Source to "DiagCodes", so every unknown code is
                    ' retried. Dots are removed, the mapped code is looked up, and if that code
                    ' validates, diag becomes Nothing and no edit is raised.
                    If diag.Source = "DiagCodes" Then

                        'validate icd-10 code
                        thisDiag = thisDiag.Replace(".", "")
                        ' ICD9 claims look for an ICD-10 equivalent; every other code set looks
                        ' for an ICD-9 equivalent.
                        If thisClaim.DiagnosisCodeSet = "ICD9" Then

                            sql = "select icd10 from PracticeCodes where ICD9 = @Code"

                        Else

                            sql = "select icd9 from PracticeCodes where ICD10 = @Code"

                        End If

                        Pcmd.CommandText = sql
                        Pcmd.Parameters("@Code").Value = thisDiag

                        result = CStr(Pcmd.ExecuteScalar)
                        ' When no mapping row exists the scalar is Nothing, and the original
                        ' unknown-code edit is kept.
                        If result IsNot Nothing Then
                            diag = ValidateDxCode(result)
                        End If
                    End If

                End If

                If diag IsNot Nothing Then
                    thisClaim.Edits.Add(diag)
                End If

            End If
        Next
        Finally
        Pcmd.Connection.Close()
        Pcmd.Dispose()
        End Try
        ' Clearing the parameters leaves _cmd empty for the next check, which adds its own.
        _cmd.Parameters.Clear()

        If ok = False Then
            Return
        End If

        Dim edit As New ClaimEdit
        edit.Message = "A primary diagnosis code was not supplied. PMS, by default, uses the first medical" _
            & "record number assigned to the patient."
        edit.Severity = Severity.High
        edit.Source = "Dx, NCD, local"
        thisClaim.Edits.Add(edit)
    End Sub

    ''' <summary>
    ''' Runs "select * from EdDiag" on the coverage connection. If the query throws, it returns
    ''' "EdDiagNotImported"; otherwise it returns "EdDiag".
    ''' </summary>
    Private Function DiagnosisTableName() As String

        'check for advanced script based diagnosis table

        Using cmd As AdsCommand = DirectCast(db.MCDConnection.CreateCommand, AdsCommand)

            cmd.CommandType = CommandType.Text
            cmd.CommandText = "select * from EdDiag"

            Dim sql As String = "select Code from EdDiag where Code = 'V72.85'"

            Try
                cmd.ExecuteScalar()

            Catch ex As Exception
                Return "EdDiagNotImported"
            End Try

        End Using

        Return "EdDiag"

    End Function

    Private Function ValidateDxCode(ByVal diag As String) As ClaimEdit

        Dim result As Integer

        Dim edit As ClaimEdit = Nothing

        _cmd.Parameters("@Code").Value = diag

        result = CInt(_cmd.ExecuteScalar)

        If result = 0 Then
            edit = New ClaimEdit()
            edit.Source = "DiagCodes"
            edit.Severity = Severity.High
            edit.Message = "Undefined Diagnosis: (" & diag & ") does not exist."
            edit.Reference = ""
        End If

        Return edit

    End Function

    Private Sub CheckProcs(ByVal thisClaim As Claim)
        Dim edit As ClaimEdit
        _cmd.CommandText = "select count(*) from procs where proc = @Proc"
        For Each svc As ClaimService In thisClaim.Services
            edit = ValidateProc(svc.CPTCode)
            If edit IsNot Nothing Then
                thisClaim.Edits.Add(edit)
                svc.EditStatus = "B"
            End If
        Next
        _cmd.Parameters.Clear()

    End Sub

    Private Function ValidateProc(ByVal code As String) As ClaimEdit
        Dim result As Integer
        Dim edit As ClaimEdit = Nothing
        _cmd.Parameters.Clear()
        _cmd.Parameters.Add(New AdsParameter("@Proc", code))

        result = CInt(_cmd.ExecuteScalar)

        If result = 0 Then
            edit = New ClaimEdit()
            edit.Source = "ClinicalCodes"
            edit.Severity = Severity.High
            edit.Message = "Undefined Procedure: (" & code & ") does not exist."
            edit.Reference = ""
        End If

        Return edit
    End Function

    ''' <summary>
    ''' The coverage-database check consists only of the LCD lookup.
    ''' </summary>
    Private Sub RunMCD(ByVal thisClaim As Claim)
        MCDcheckLCD(thisClaim)
    End Sub

    ''' <summary>
    ''' For each service line, the claim diagnoses linked to it are collected, and LCDs covering its
    ''' CPT code are found within the configured contractors and topics. For each LCD, diagnosis
    ''' bridge rows are checked for an inclusion of the CPT; without one, a non-coverage count
    ''' decides between an exclusion edit ("E") and a not-listed warning ("F").
    ''' </summary>
    Private Sub MCDcheckLCD(ByVal thisClaim As Claim)
        Dim diag As ClaimEdit
        ' _cmd's reader stays open while the loop runs, so the nested per-LCD queries use their
        ' own commands on the same connection. Both are disposed in the outer Finally block.
        Dim cmd As IDbCommand = db.MCDConnection.CreateCommand()
        Dim cmd1 As IDbCommand = db.MCDConnection.CreateCommand()
        Try
        cmd.CommandType = CommandType.Text
        cmd1.CommandType = CommandType.Text
        ' Contractors and topics are concatenated from practice options, while the CPT value is
        ' bound through @CPT.
        _cmd.CommandText = "select distinct LocalCoverageDeterminations.LocalCoverageDeterminationID," &
                           " LocalCoverageDeterminations.ContractorNumber, LocalCoverageDeterminations.LocalCoverageDeterminationNumber," &
                           " LocalCoverageDeterminations.CoverageTopicCategory, LocalCoverageDeterminations.DocumentTitle  AS description_lcd, CPTHCPC.DescriptionNarrative" _
                        & "  from LocalCoverageDeterminations inner join LocalCoverageDeterminationCoverageToContractBridge" _
                        & " on LocalCoverageDeterminations.LocalCoverageDeterminationID = LocalCoverageDeterminationCoverageToContractBridge.LocalCoverageDeterminationID" _
                        & " inner join CoverageTopics" _
                        & " on LocalCoverageDeterminations.LocalCoverageDeterminationID = CoverageTopics.CoverageTopicAssociatedWithDocumentID" _
                        & " Left Join GeographicLocation" _
                        & " on LocalCoverageDeterminationCoverageToContractBridge.LocalCoverageDeterminationID = GeographicLocation.LocalCoverageDeterminationID" _
                        & " Left Join LCDHCPCSAnatomicTherapeuticChemicalCodeBridge" _
                        & " on LocalCoverageDeterminations.LocalCoverageDeterminationID = LCDHCPCSAnatomicTherapeuticChemicalCodeBridge.LocalCoverageDeterminationID" _
                        & " Left Join CPTHCPC" _
                        & " on LCDHCPCSAnatomicTherapeuticChemicalCodeBridge.IdentifierAssociatedWithLcdHcpcsAtcCoveragePolicyId = CPTHCPC.CPTHCPCId" _
                        & " where LocalCoverageDeterminations.ContractorNumber in (" & _contractors & ")" _
                        & " and LocalCoverageDeterminations.CoverageTopicCategory in " & _coverageTopics _
                        & " and  DescriptionNarrative = @CPT"

        ' {0} is filled by GetSQLForLCDLookUp with @Code0, @Code1 and so on, one per linked
        ' diagnosis.
        Dim sql1 As String = "select distinct LCDDiagnosisCodeBridge.CodeId, LCDDiagnosisCodeBridge.CodeSystem  from LocalCoverageDeterminations " &
                             "inner join LCDDiagnosisCodeBridge  on LocalCoverageDeterminations.LocalCoverageDeterminationID = LCDDiagnosisCodeBridge.LocalCoverageDeterminationID " &
                             "where LCDDiagnosisCodeBridge.CodeId in ( {0} ) and LocalCoverageDeterminations.LocalCoverageDeterminationID = @CDID"

        Dim sql2 As String = "select count(*)" _
                            & " from LocalCoverageDeterminations inner join LocalCoverageDeterminationNonCoverageCodeBridge" _
                            & " on LocalCoverageDeterminations.LocalCoverageDeterminationID = LocalCoverageDeterminationNonCoverageCodeBridge.LocalCoverageDeterminationID" _
                            & " inner join LCDDiagnosisCodeBridge" _
                            & " on LocalCoverageDeterminations.LocalCoverageDeterminationID = LCDDiagnosisCodeBridge.LocalCoverageDeterminationID" _
                            & " where LCDDiagnosisCodeBridge.Codeid in ( {0} )" _
                            & " and LocalCoverageDeterminations.LocalCoverageDeterminationID = @CDID"

        For Each svc As ClaimService In thisClaim.Services
            Dim thisDiags As ArrayList = MCDgetDxCodes(thisClaim, svc) ' list of diags for EACH line
            ' A line with no linked diagnosis gets a High edit and status "D" and skips the LCD
            ' lookup.
            If thisDiags.Count = 0 Then    ' NO DIAGNOSES SUPPLIED
                diag = New ClaimEdit()
                diag.Source = "MCD.Local Coverage Determinations"
                diag.Severity = Severity.High
                diag.Message = "No supporting diagnosis was identified."
                diag.Reference = ""
                thisClaim.Edits.Add(diag)
                svc.EditStatus = "D"
                Continue For
            End If

            _cmd.Parameters.Clear()
            _cmd.Parameters.Add(New AdsParameter("@CPT", svc.CPTCode))

            ' CdReader is closed in the Finally block below even if a nested query throws.
            Dim CdReader As SafeDataReader = New SafeDataReader(_cmd.ExecuteReader)

            Dim CPTmatchFound As Boolean = False
            Dim noCoverageFound As Boolean = False
            Dim thereWasARowFound As Boolean = False
            Dim valueFound As Integer
            ' One edit object per line. Its Reference is overwritten for each LCD row, so it names
            ' the last LCD read.
            diag = New ClaimEdit()

            Try
            While CdReader.Read

                thereWasARowFound = True

                ' Column 0 is the LocalCoverageDeterminationID, which binds @CDID in both nested
                ' queries.
                valueFound = CInt(CdReader(0))
                diag.Reference = "NCD Coverage: " & CStr(valueFound) & " NCD"

                cmd.CommandText = GetSQLForLCDLookUp(sql1, thisDiags)
                cmd.Parameters.Clear()
                cmd.Parameters.Add(New AdsParameter("@CDID", valueFound))
                Dim count As Integer

                If thisDiags.Count > 0 Then
                    For count = 0 To thisDiags.Count - 1
                        cmd.Parameters.Add(New AdsParameter(String.Format("@Code{0}", count), CStr(thisDiags(count))))
                    Next
                End If

                Using reader2 As New SafeDataReader(cmd.ExecuteReader)

                    ' idToFind becomes False when any returned bridge row's CodeSystem does not
                    ' match the CPT pattern. After the loop that counts as a match.
                    Dim idToFind As Boolean = True

                    While reader2.Read ' this should get INCLUDED DIAG CODES for the NCD 
                        ' Only rows whose CodeSystem looks like CPT text are searched for the
                        ' line's code; the first hit ends the loop.
                        If ContainsCPT(reader2.GetString("CodeSystem")) Then
                            If CPTMatches(svc.CPTCode, reader2.GetString("CodeId")) Then
                                CPTmatchFound = True
                                Exit While

                            End If
                        Else
                            idToFind = False

                        End If
                    End While
                    If idToFind = False Then
                        CPTmatchFound = True
                    End If
                    reader2.Close()
                End Using

                ' CPTmatchFound is never reset between LCD rows. Once one LCD matches, later LCDs
                ' for this line skip the non-coverage query.
                If CPTmatchFound = False Then  ' we are still within the LCD we matched to, but without a cpt 'match' case
                    ' ----------------------------------------NON COVERAGE QUERY(ies)===============================================
                    cmd1.CommandText = GetSQLForLCDLookUp(sql2, thisDiags)
                    cmd1.Parameters.Clear()
                    cmd1.Parameters.Add(New AdsParameter("@CDID", valueFound))

                    Dim count1 As Integer
                    ' Always true here, because lines with no diagnoses were skipped earlier.
                    If thisDiags.Count > 0 Then

                        For count1 = 0 To thisDiags.Count - 1
                            cmd1.Parameters.Add(New AdsParameter(String.Format("@Code{0}", count1), CStr(thisDiags(count1))))
                        Next
                        Dim thisCount As Integer = CInt(cmd1.ExecuteScalar)
                        ' A positive count means the LCD lists these diagnoses together with
                        ' non-coverage codes, so the line is treated as excluded.
                        If thisCount > 0 Then ' CPT WAS 'NONCOVERAGE', RAISE CPT attempt to claim on incorrect DX
                            noCoverageFound = True
                        End If
                    End If
                End If

            End While
            Finally
            CdReader.Close()
            End Try

            ' No LCD row means the CPT has no LCD in scope, and the line gets no LCD edit.
            If thereWasARowFound = True Then
                If CPTmatchFound = False Then  ' DX IS FOR THIS LCD, BUT CPT WAS NOT AN INCLUDED CODE
                    If noCoverageFound = True Then
                        diag.Source = "MCD.Local Coverage Determinations"
                        diag.Severity = Severity.High
                        diag.Message = "CPT Code is specifically excluded by LCD for these" & _
                            " diagnoses or their ICD-10 equivalent code: " & svc.CPTCode
                        thisClaim.Edits.Add(diag)
                        svc.EditStatus = "E"
                    Else
                        ' The not-listed warning can be turned off in practice options; the
                        ' exclusion edit cannot.
                        If Not practice.Options.SuppressUnlistedDxWarnings Then
                            diag.Source = "MCD.Local Coverage Determinations"
                            diag.Severity = Severity.Med
                            diag.Message = "CPT Code is not listed in LCD for these" & _
                                " diagnoses or their ICD-10 equivalent code: " & svc.CPTCode
                            thisClaim.Edits.Add(diag)
                            svc.EditStatus = "F"
                        End If
                    End If
                End If
            End If

        Next
        _cmd.Parameters.Clear()
        Finally
            cmd1.Dispose()
            cmd.Dispose()
        End Try
    End Sub

    Private Function GetSQLForLCDLookUp(ByVal sql As String, ByVal diags As ArrayList) As String
        Dim count As Integer
        Dim result As String = ""
        Dim dParmList As String = ""
        Dim dRef As New StringBuilder

        count = 0
        For count = 0 To diags.Count - 1
            dRef.AppendFormat("@Code{0}", count)  'Start collecting multiple diagnosis codes into list for Diagnosis IN (111,222,333,444,555)
            If count < diags.Count - 1 Then dRef.Append(",")
        Next

        dParmList = dRef.ToString

        result = String.Format(sql, dParmList)

        Return result
    End Function

    ''' <summary>
    ''' Tests whether a bridge row's CodeSystem text matches the CPT pattern from rxLib.
    ''' </summary>
    Private Function ContainsCPT(ByVal paragraph As String) As Boolean
        Return Regex.IsMatch(paragraph, CMLibrary.rxLib.CPT)
    End Function

    ''' <summary>
    ''' The code itself is first used as a regular expression against the text. After that, each
    ''' range match is split into its first and last five characters and compared as strings. For
    ''' example, "99201-99205" contains "99203" because "99201" &lt; "99203" and "99205" &gt;
    ''' "99203"; the range test excludes endpoints, which only the direct match can catch.
    ''' </summary>
    Private Function CPTMatches(ByVal code As String, ByVal paragraph As String) As Boolean

        If Regex.IsMatch(paragraph, code) Then
            Return True
        End If

        Dim matchs As MatchCollection = Regex.Matches(paragraph, CMLibrary.rxLib.CPTRange)
        Dim prename As String
        Dim postname As String

        If matchs.Count = 0 Then
            Return False
        End If

        For Each m As Match In matchs
            prename = m.Value.Substring(0, 5)
            postname = m.Value.Substring(m.Value.Length - 5, 5)
            If prename < code AndAlso postname > code Then
                Return True
            End If

        Next

        Return False

    End Function

    ''' <summary>
    ''' Returns the claim diagnosis codes, in slot order 1 to 12, that appear among the line's four
    ''' diagnosis pointers. Each code is tested against the comma-joined pointer text with a
    ''' trailing comma, so pointers "250.00,401.9," select a claim code "401.9". A code held in two
    ''' slots is added twice.
    ''' </summary>
    Private Function MCDgetDxCodes(ByVal thisClaim As Claim, ByVal thisSvc As ClaimService) As ArrayList

        Dim result As New ArrayList ' list of dx codes 
        Dim linkedDiag As String = ""

        If Not String.IsNullOrEmpty(thisSvc.Diagnosis1) Then
            linkedDiag &= thisSvc.Diagnosis1 & ","
        End If
        If Not String.IsNullOrEmpty(thisSvc.Diagnosis2) Then
            linkedDiag &= thisSvc.Diagnosis2 & ","
        End If
        If Not String.IsNullOrEmpty(thisSvc.Diagnosis3) Then
            linkedDiag &= thisSvc.Diagnosis3 & ","
        End If
        If Not String.IsNullOrEmpty(thisSvc.Diagnosis4) Then
            linkedDiag &= thisSvc.Diagnosis4 & ","
        End If

        If Not String.IsNullOrEmpty(thisClaim.DiagnosisCode1) Then
            If linkedDiag.Contains(thisClaim.DiagnosisCode1 & ",") Then
                result.Add(CStr(thisClaim.DiagnosisCode1))
            End If
        End If
        If Not String.IsNullOrEmpty(thisClaim.DiagnosisCode2) Then
            If linkedDiag.Contains(thisClaim.DiagnosisCode2 & ",") Then
                result.Add(CStr(thisClaim.DiagnosisCode2))
            End If
        End If
        If Not String.IsNullOrEmpty(thisClaim.DiagnosisCode3) Then
            If linkedDiag.Contains(thisClaim.DiagnosisCode3 & ",") Then
                result.Add(CStr(thisClaim.DiagnosisCode3))
            End If
        End If
        If Not String.IsNullOrEmpty(thisClaim.DiagnosisCode4) Then
            If linkedDiag.Contains(thisClaim.DiagnosisCode4 & ",") Then
                result.Add(CStr(thisClaim.DiagnosisCode4))
            End If
        End If
        If Not String.IsNullOrEmpty(thisClaim.DiagnosisCode5) Then
            If linkedDiag.Contains(thisClaim.DiagnosisCode5 & ",") Then
                result.Add(CStr(thisClaim.DiagnosisCode5))
            End If
        End If
        If Not String.IsNullOrEmpty(thisClaim.DiagnosisCode6) Then
            If linkedDiag.Contains(thisClaim.DiagnosisCode6 & ",") Then
                result.Add(CStr(thisClaim.DiagnosisCode6))
            End If
        End If
        If Not String.IsNullOrEmpty(thisClaim.DiagnosisCode7) Then
            If linkedDiag.Contains(thisClaim.DiagnosisCode7 & ",") Then
                result.Add(CStr(thisClaim.DiagnosisCode7))
            End If
        End If
        If Not String.IsNullOrEmpty(thisClaim.DiagnosisCode8) Then
            If linkedDiag.Contains(thisClaim.DiagnosisCode8 & ",") Then
                result.Add(CStr(thisClaim.DiagnosisCode8))
            End If
        End If
        If Not String.IsNullOrEmpty(thisClaim.DiagnosisCode9) Then
            If linkedDiag.Contains(thisClaim.DiagnosisCode9 & ",") Then
                result.Add(CStr(thisClaim.DiagnosisCode9))
            End If
        End If
        If Not String.IsNullOrEmpty(thisClaim.DiagnosisCode10) Then
            If linkedDiag.Contains(thisClaim.DiagnosisCode10 & ",") Then
                result.Add(CStr(thisClaim.DiagnosisCode10))
            End If
        End If
        If Not String.IsNullOrEmpty(thisClaim.DiagnosisCode11) Then
            If linkedDiag.Contains(thisClaim.DiagnosisCode11 & ",") Then
                result.Add(CStr(thisClaim.DiagnosisCode11))
            End If
        End If
        If Not String.IsNullOrEmpty(thisClaim.DiagnosisCode12) Then
            If linkedDiag.Contains(thisClaim.DiagnosisCode12 & ",") Then
                result.Add(CStr(thisClaim.DiagnosisCode12))
            End If
        End If

        Return result

    End Function


    ''' <summary>
    ''' Loads the patient's services from the practice Globals table for a window around the claim's
    ''' dates, then reads each code's global period from the coverage proc table. It works out each
    ''' service's period window and flags every claim line that falls inside another service's
    ''' window.
    ''' </summary>
    Private Sub RunGlobals(ByVal thisClaim As Claim)
        Dim sql As String = "select * from dbo.Globals where ChartNumber = @Chart and ServiceDate between @DateFrom and @DateTO"
        Dim claimSvcs As svcs = GlobalsGetServiceDetails(thisClaim)
        Dim patientSvcs As New svcs

        ' The window runs from 91 days before the earliest claim line to one day after the latest.
        ' It is wide enough for a 90-day period, which starts a day before its service.
        Dim dateFrom As Date = claimSvcs.DateFrom.AddDays(-91) ' *** not sure that this will take a holiday into account
        Dim dateTo As Date = claimSvcs.DateTo.AddDays(+1) ' *** not sure that this will take a holiday into account?
        Dim row As svc

        ' get all the patient's tx within range
        Using selectcmd As New SqlCommand
            selectcmd.Connection = New SqlConnection(db.PracticeConnectionString)
            selectcmd.CommandTimeout = 0
            selectcmd.CommandType = CommandType.Text
            selectcmd.Parameters.AddWithValue("@Chart", thisClaim.Chart)
            selectcmd.Parameters.AddWithValue("@DateFrom", dateFrom)
            selectcmd.Parameters.AddWithValue("@DateTO", dateTo)
            selectcmd.CommandText = sql
            selectcmd.Connection.Open()
            Using dr As New SafeDataReader(selectcmd.ExecuteReader())
                While dr.Read
                    row = New svc()
                    ' Columns are read by position: code, four modifiers, service date, then
                    ' service id.
                    row.Code = dr.GetString(0)
                    row.M1 = dr.GetString(1)
                    row.M2 = dr.GetString(2)
                    row.M3 = dr.GetString(3)
                    row.M4 = dr.GetString(4)
                    row.ServiceDate = dr.GetDateTime(5)
                    row.ServiceID = dr.GetInt32(6)
                    patientSvcs.Add(row)
                End While
            End Using
            selectcmd.Connection.Close()
        End Using

        ' _cmd is cleared before the @G parameters are added; each one maps to a patient service
        ' in order.
        _cmd.Parameters.Clear()

        ' line, using the svc(row), we need to know how the line matches up based on modifiers/startdate/enddate/globalperriod

        Dim parms As String = "("
        Dim parmIx As Integer = 0
        For Each thisSvc As svc In patientSvcs
            parms &= "@G" & CStr(parmIx) & ","
            _cmd.Parameters.Add(New AdsParameter("@G" & CStr(parmIx), thisSvc.Code))
            parmIx += 1
        Next
        ' With no patient services in range there is nothing to compare, and the method returns
        ' without edits.
        If parmIx = 0 Then
            Return
        End If
        parms = parms.Substring(0, parms.Length - 1)
        ' proc columns are read by position: code, first modifier, global period.
        sql = String.Format("select * from proc where proc in {0})", parms)
        _cmd.CommandText = sql
        Dim globalSvcs As New svcs
        Using dr As New SafeDataReader(_cmd.ExecuteReader)

            While dr.Read
                row = New svc()
                row.Code = dr.GetString(0)
                row.M1 = dr.GetString(1)
                row.GlobalPeriod = dr.GetString(2)
                globalSvcs.Add(row)
            End While
        End Using

        ' calculate the start and eend dates, see if 'date from ' != 'date to'
        For Each thisSvc As svc In patientSvcs
            Dim lkupIx As Integer = globalSvcs.IndexOfCode(thisSvc.Code)
            If lkupIx > -1 Then

                thisSvc.GlobalPeriod = globalSvcs(lkupIx).GlobalPeriod

                ' Only "0", "010" and "090" set a window. For a service on day D, "0" gives D to
                ' D, "010" gives D to D+10 and "090" gives D-1 to D+90. Other period values leave
                ' both dates at their defaults.
                Select Case thisSvc.GlobalPeriod

                    Case "0"
                        thisSvc.EndDate = thisSvc.ServiceDate
                        thisSvc.StartDate = thisSvc.ServiceDate
                    Case "010"
                        thisSvc.EndDate = thisSvc.ServiceDate.AddDays(10)
                        thisSvc.StartDate = thisSvc.ServiceDate
                    Case "090"
                        thisSvc.EndDate = thisSvc.ServiceDate.AddDays(90)
                        thisSvc.StartDate = thisSvc.ServiceDate.AddDays(-1)

                End Select
            End If
        Next

        ' Removal runs backwards so indexes stay valid. It drops services with no period and
        ' services whose window ends before dateFrom, which includes any service whose period
        ' value set no window.
        For x As Integer = patientSvcs.Count - 1 To 0 Step -1
            If String.IsNullOrEmpty(patientSvcs(x).GlobalPeriod) Then
                patientSvcs.RemoveAt(x)
            Else
                If patientSvcs(x).EndDate < dateFrom Then
                    patientSvcs.RemoveAt(x)
                End If
            End If
        Next


        'now check if this can be billed

        Dim result As ClaimEdit

        For Each thisSvc As svc In claimSvcs
            For Each pSvc As svc In patientSvcs
                ' A claim line is not compared with its own history row.
                If pSvc.ServiceID = thisSvc.ServiceID Then
                    Continue For
                End If

                ' The window is inclusive at both ends, so a service on the window's last day
                ' still overlaps.
                If pSvc.EndDate >= thisSvc.ServiceDate AndAlso pSvc.StartDate <= thisSvc.ServiceDate Then
                    result = New ClaimEdit()
                    result.Source = "Globals"
                    result.Severity = Severity.High
                    result.Message = String.Format("Global Period for CPT Code {0} " _
                                                   & "would overlap with this service date, {1}, for this patient." _
                                                   , pSvc.Code, pSvc.ServiceDate)

                    result.Reference = ""
                    If Not String.IsNullOrEmpty(thisSvc.M1) Then
                        ' Only the line's first modifier is checked. One of the listed values
                        ' lowers the edit to Low, but the line still gets status "G".
                        If Array.IndexOf("24,25,57,58,59,78,X33,X34,X35,XU".Split(","c), thisSvc.M1) > -1 Then
                            result.Severity = Severity.Low
                            result.Message = String.Format("Global Period for CPT Code {0} " _
                                                          & "would overlap with this service date, {1}, for this patient, " _
                                                          & "but it is reported with a modifier indicating it is " _
                                                          & "separately identifiable or payer is non-reactive.", pSvc.Code, pSvc.ServiceDate)

                        End If
                    End If
                    thisClaim.Edits.Add(result)
                    thisSvc.Service.EditStatus = "G"
                End If
            Next
        Next

    End Sub

    ''' <summary>
    ''' Turns each claim service into an svc row that keeps the service, its CPT, its first service
    ''' date, its four modifiers and its UniqueID.
    ''' </summary>
    Private Function GlobalsGetServiceDetails(ByVal thisClaim As Claim) As svcs


        Dim returnValue As New svcs
        Dim row As svc

        For Each service As ClaimService In thisClaim.Services
            row = New svc
            row.Service = service
            row.Code = service.CPTCode
            row.ServiceDate = service.DateFrom
            row.M1 = service.Modifier1
            row.M2 = service.Modifier2
            row.M3 = service.Modifier3
            row.M4 = service.Modifier4
            row.ServiceID = service.UniqueID
            returnValue.Add(row)
        Next

        Return returnValue

    End Function

    ''' <summary>
    ''' Groups claim lines by service date and, for each date with two or more lines, runs two pair
    ''' queries against the CCI and PTP tables. CCICheckCodes turns each returned pair into edits.
    ''' </summary>
    Private Sub RunCCI(ByVal thisClaim As Claim)
        Dim cmd1 As String
        Dim cmd2 As String
        Dim dc As dos

        ' The third column is read by position in CCICheckCodes and compared with the edit type
        ' name.
        cmd1 = "Select distinct ExcludeCode1, ExcludeCode2, BugleModifer 'Dic10' " _
            & "From CCIEdit_v1 where Excludecode1 in ({0}) and ExcludeCode2 in ({1})" _
            & " and Bundle_CCI_Edit = 1 and Deletion_date is null"

        cmd2 = "Select distinct ExcludeCode1, ExcludeCode2, BugleModifer 'Dic10' " _
            & "From PTPEdit_v1 where Excludecode1 in({0}) and ExcludeCode2 in ({1})" _
            & " and Bundle_PTP_Edit = 1 and Deletion_date is null"

        _cmd.Parameters.Clear()

        dc = CCIgetSvcDetails(thisClaim) ' a collection of services for each date

        'check that there are 2 or more services of this CPT
        Dim codes As String
        For Each tsvcdate As svcs In dc.Values
            If tsvcdate.Count > 1 Then
                codes = ""
                For Each thisSvc As svc In tsvcdate
                    ' Single quotes inside a code are doubled before quoting. Codes 11042 and
                    ' 97597 give "'11042','97597'", used for both IN lists so pairs are found in
                    ' either direction.
                    codes &= ",'" & Replace(thisSvc.Code, "'", "''") & "'"
                Next
                codes = codes.TrimStart(","c)
                _cmd.CommandText = String.Format(cmd1, codes, codes)
                CCICheckCodes(thisClaim, tsvcdate, "Bundle_CCI_Edit")

                'codes can cause possible duplicate edits with this command, since the commands are similar
                _cmd.CommandText = String.Format(cmd2, codes, codes)
                CCICheckCodes(thisClaim, tsvcdate, "Bundle_PTP_Edit")
            End If
        Next

    End Sub

    ''' <summary>
    ''' Reads pairs from the query already placed in _cmd. Each service whose code equals the pair's
    ''' second code (column 1) gets a High edit with status "H", unless the pair's third column
    ''' equals editType and one of the service's modifiers is found in the CCIModifiers resource.
    ''' </summary>
    Private Sub CCICheckCodes(ByVal thisClaim As Claim, ByVal theseSvcs As svcs, ByVal editType As String)
        'check the entire service collection against the sql specified above 
        Dim ndc As String = My.Resources.CCIModifiers
        Dim dr As SafeDataReader = New SafeDataReader(_cmd.ExecuteReader)

        Dim result As Boolean = False
        Dim cciCheck As Boolean = False

        Dim edit As ClaimEdit
        Dim addition As String = ""

        While dr.Read
            For Each thisSvc As svc In theseSvcs
                ' Only the second code of a pair is flagged; the service matching the first code
                ' is left unchanged by this row.
                If thisSvc.Code = CType(dr(1), String) Then
                    result = False
                    cciCheck = False

                    ' cciCheck is set afresh for each matching row.
                    If CType(dr(2), String) = editType Then
                        cciCheck = True
                    End If
                    If cciCheck Then

                        ' Each non-empty modifier is searched for as a substring of the resource
                        ' text. For example, with "59" in the resource, a line with modifier 59 is
                        ' not flagged for a pair of this edit type.
                        If (Not String.IsNullOrEmpty(thisSvc.M1) AndAlso ndc.Contains(thisSvc.M1)) _
                            OrElse (Not String.IsNullOrEmpty(thisSvc.M2) AndAlso ndc.Contains(thisSvc.M2)) _
                            OrElse (Not String.IsNullOrEmpty(thisSvc.M3) AndAlso ndc.Contains(thisSvc.M3)) _
                            OrElse (Not String.IsNullOrEmpty(thisSvc.M4) AndAlso ndc.Contains(thisSvc.M4)) Then
                            result = True
                        End If

                    End If

                    If result Then
                        Continue For
                    End If
                    edit = New ClaimEdit()
                    edit.Source = "CCI"
                    edit.Severity = Severity.High
                    ' The message says the line lacks an allowed modifier when the edit type
                    ' matched, and otherwise calls it a unit of service by definition.
                    If cciCheck Then
                        addition = " was not appropriately modified"
                    Else
                        addition = " is considered a unit of service by definition"
                    End If
                    edit.Message = thisSvc.Code & addition & " and is considered a component of another service"
                    edit.Reference = ""
                    thisClaim.Edits.Add(edit)
                    thisSvc.Service.EditStatus = "H"

                End If
            Next

        End While
        dr.Close()
    End Sub

    ''' <summary>
    ''' Builds the date-to-services map for RunCCI. The first service on a date creates that date's
    ''' list, and later ones are appended to it.
    ''' </summary>
    Private Function CCIgetSvcDetails(ByVal thisClaim As Claim) As dos
        Dim returnValue As New dos
        Dim dateSvcs As svcs
        Dim row As svc

        For Each service As ClaimService In thisClaim.Services
            row = New svc
            row.Service = service
            row.Code = service.CPTCode
            row.M1 = service.Modifier1
            row.M2 = service.Modifier2
            row.M3 = service.Modifier3
            row.M4 = service.Modifier4
            If returnValue.ContainsKey(service.DateFrom) Then
                dateSvcs = returnValue(service.DateFrom)
                dateSvcs.Add(row)
            Else
                dateSvcs = New svcs
                dateSvcs.Add(row)
                returnValue.Add(service.DateFrom, dateSvcs)
            End If
        Next
        Return returnValue

    End Function

    ''' <summary>
    ''' Runs the Common rule set in two phases. Header-level scripts run once per claim;
    ''' detail-level scripts run once per Services row of the current header and mark a matching
    ''' claim line. Nothing runs if the set is missing or empty, or if the claim has no services.
    ''' </summary>
    Private Sub RunCommon(ByVal thisClaim As Claim)

        If _commonRuleSet Is Nothing Then
            Return
        End If

        If _commonRuleSet.myRules.Count = 0 Then
            Return
        End If

        If thisClaim.Services.Count = 0 Then
            Return
        End If

        Dim thisEdit As ClaimEdit = Nothing
        Dim thisScript As ScriptItem

        For Each thisRule As CMLibrary.Rule In _commonRuleSet.myRules
            thisScript = CType(_editScript.Item(thisRule.ID), ScriptItem)
            ' Scripts whose MaxBand, set by MarkUsedTables, is at or below the header band use
            ' only claim-level data, so one run per claim is enough.
            If thisScript.MaxBand <= CMLibrary.SchemaBand.Header Then
                thisEdit = RunEditScript(thisScript, thisClaim)
                If thisEdit IsNot Nothing Then
                    thisClaim.Edits.Add(thisEdit)
                End If
            End If
        Next

        Dim procCode As String = ""
        Dim dateFrom As Date = Nothing
        Dim modifier1 As String = ""
        Dim modifier2 As String = ""
        Dim modifier3 As String = ""
        Dim modifier4 As String = ""
        Dim serviceToEdit As ClaimService

        ' The runner is reset to the current header, and each MoveNext loads the next Services row
        ' that GetParmValue reads.
        db.PMSDataRunner.MoveFirst("Header")
        Do While db.PMSDataRunner.MoveNext("Services")
            procCode = CStr(CMLibrary.Scripting.GetParmValue("Procedure", _ds, db.PMSSchema).ToString)
            procCode = Utilities.GetDefaultCPTCode(procCode)
            dateFrom = CDate(CMLibrary.Scripting.GetParmValue("DateFrom", _ds, db.PMSSchema))
            modifier1 = CMLibrary.Scripting.GetParmValue("Modifier1", _ds, db.PMSSchema).ToString
            modifier2 = CMLibrary.Scripting.GetParmValue("Modifier2", _ds, db.PMSSchema).ToString
            modifier3 = CMLibrary.Scripting.GetParmValue("Modifier3", _ds, db.PMSSchema).ToString
            modifier4 = CMLibrary.Scripting.GetParmValue("Modifier4", _ds, db.PMSSchema).ToString

            serviceToEdit = Nothing
            ' The line to mark must match CPT, service day (time ignored) and all four modifiers;
            ' the first such line wins.
            For Each svc As ClaimService In thisClaim.Services
                If svc.CPTCode = procCode Then
                    If svc.DateFrom.Date = dateFrom.Date Then
                        If svc.Modifier1 = modifier1 Then
                            If svc.Modifier2 = modifier2 Then
                                If svc.Modifier3 = modifier3 Then
                                    If svc.Modifier4 = modifier4 Then
                                        serviceToEdit = svc
                                        Exit For
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            Next

            ' If no line matches, the first claim line is marked. The earlier Services.Count check
            ' ensures it exists.
            If serviceToEdit Is Nothing Then
                serviceToEdit = thisClaim.Services(0)
            End If

            For Each thisRule As CMLibrary.Rule In _commonRuleSet.myRules
                thisScript = CType(_editScript.Item(thisRule.ID), ScriptItem)
                If thisScript.MaxBand = CMLibrary.SchemaBand.Detail Then
                    thisEdit = RunEditScript(thisScript, thisClaim)
                    If thisEdit IsNot Nothing Then
                        thisClaim.Edits.Add(thisEdit)
                        ' Detail edits from common rules mark the line "I" for High, "J" for Low
                        ' and "K" for Med.
                        Select Case thisEdit.Severity
                            Case Severity.High
                                serviceToEdit.EditStatus = "I"
                            Case Severity.Low
                                serviceToEdit.EditStatus = "J"
                            Case Severity.Med
                                serviceToEdit.EditStatus = "K"
                        End Select
                    End If
                End If
            Next
        Loop


    End Sub

    ''' <summary>
    ''' Runs one compiled script against the current dataset rows. Parameter values are gathered in
    ''' the order of the script's Parms, and the host result is reset first so no outcome carries
    ''' over from the previous script. An error beats a warning, which beats a message; with none of
    ''' them, Nothing is returned.
    ''' </summary>
    Private Function RunEditScript(ByVal thisScript As ScriptItem, ByVal thisClaim As Claim) As ClaimEdit

        Dim thisEdit As ClaimEdit = Nothing

        ' The method name must equal the Name CompileRules gave the script: "RunScript." plus the
        ' rule Guid in "D" format.
        Dim method As String = "RunScript." & thisScript.ID.ToString("D")
        Dim parms As New ArrayList
        Dim thisParm As ScriptParm

        For Each thisParm In thisScript.Parms
            parms.Add(CMLibrary.Scripting.GetParmValue(thisParm.Name, _ds, db.PMSSchema))
        Next

        _editScript.Host.Result.InitMap()
        _editScript.Assembly.RunScript(method, parms)

        If Not String.IsNullOrEmpty(_editScript.Host.Result.ErrorMsg) Then
            thisEdit = New ClaimEdit

            thisEdit.Source = "CustomErrorCheck"
            thisEdit.Severity = Severity.High
            thisEdit.Message = _editScript.Host.Result.ErrorMsg
            thisEdit.Reference = ""
        ElseIf Not String.IsNullOrEmpty(_editScript.Host.Result.Warning) Then
            thisEdit = New ClaimEdit

            thisEdit.Source = "CustomWarningCheck"
            thisEdit.Severity = Severity.Med
            thisEdit.Message = _editScript.Host.Result.Warning
            thisEdit.Reference = ""
        ElseIf Not String.IsNullOrEmpty(_editScript.Host.Result.Message) Then
            thisEdit = New ClaimEdit
            thisEdit.Source = "CustomMessageCheck"
            thisEdit.Severity = Severity.Low
            thisEdit.Message = _editScript.Host.Result.Message
            thisEdit.Reference = ""
        End If

        Return thisEdit


    End Function


    ''' <summary>
    ''' Same two-phase run as RunCommon, but with the payer's custom rule set and different status
    ''' rules.
    ''' </summary>
    Private Sub RunUser(ByVal thisClaim As Claim)

        If _currentRuleSet Is Nothing Then
            Return
        End If

        If _currentRuleSet.myRules.Count = 0 Then
            Return
        End If


        Dim thisEdit As ClaimEdit = Nothing
        Dim thisScript As ScriptItem
        For Each thisRule As CMLibrary.Rule In _currentRuleSet.myRules
            thisScript = CType(_editScript.Item(thisRule.ID), ScriptItem)
            If thisScript.MaxBand <= CMLibrary.SchemaBand.Header Then
                thisEdit = RunEditScript(thisScript, thisClaim)
                If thisEdit IsNot Nothing Then
                    thisClaim.Edits.Add(thisEdit)
                End If
            End If

        Next

        Dim procCode As String = ""
        Dim dateFrom As Date = Nothing
        Dim modifier1 As String = ""
        Dim modifier2 As String = ""
        Dim modifier3 As String = ""
        Dim modifier4 As String = ""
        Dim serviceToEdit As ClaimService

        db.PMSDataRunner.MoveFirst("Header")
        Do While db.PMSDataRunner.MoveNext("Services")
            procCode = CStr(CMLibrary.Scripting.GetParmValue("Procedure", _ds, db.PMSSchema).ToString)
            procCode = Utilities.GetDefaultCPTCode(procCode)
            dateFrom = CDate(CMLibrary.Scripting.GetParmValue("DateFrom", _ds, db.PMSSchema))
            modifier1 = CMLibrary.Scripting.GetParmValue("Modifier1", _ds, db.PMSSchema).ToString
            modifier2 = CMLibrary.Scripting.GetParmValue("Modifier2", _ds, db.PMSSchema).ToString
            modifier3 = CMLibrary.Scripting.GetParmValue("Modifier3", _ds, db.PMSSchema).ToString
            modifier4 = CMLibrary.Scripting.GetParmValue("Modifier4", _ds, db.PMSSchema).ToString

            serviceToEdit = Nothing
            For Each svc As ClaimService In thisClaim.Services
                If svc.CPTCode = procCode Then
                    If svc.DateFrom.Date = dateFrom.Date Then
                        If svc.Modifier1 = modifier1 Then
                            If svc.Modifier2 = modifier2 Then
                                If svc.Modifier3 = modifier3 Then
                                    If svc.Modifier4 = modifier4 Then
                                        serviceToEdit = svc
                                        Exit For
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            Next

            If serviceToEdit Is Nothing Then
                serviceToEdit = thisClaim.Services(0)
            End If

            For Each thisRule As CMLibrary.Rule In _currentRuleSet.myRules
                thisScript = CType(_editScript.Item(thisRule.ID), ScriptItem)
                If thisScript.MaxBand = CMLibrary.SchemaBand.Detail Then
                    thisEdit = RunEditScript(thisScript, thisClaim)
                    If thisEdit IsNot Nothing Then
                        thisClaim.Edits.Add(thisEdit)
                        ' High always sets "L". Low sets "M" only over status "N", and Med sets
                        ' "O" only over "Z" or "Y"; any other status is left unchanged.
                        Select Case thisEdit.Severity
                            Case Severity.High
                                serviceToEdit.EditStatus = "L"
                            Case Severity.Low
                                If serviceToEdit.EditStatus = "N" Then
                                    serviceToEdit.EditStatus = "M"
                                End If
                            Case Severity.Med
                                If serviceToEdit.EditStatus = "Z" OrElse serviceToEdit.EditStatus = "Y" Then
                                    serviceToEdit.EditStatus = "O"
                                End If
                        End Select

                    End If
                End If

            Next
        Loop
    End Sub


    ' ********************************************
    '          Move to Class
    ' ********************************************

    Private Function CompileRules() As ScriptIndex
        ' Turns every rule of every loaded rule set into a Boolean script and compiles them
        ' together as one class. If any rule's parameters fail to resolve, the index is returned
        ' with CompilerResults Nothing and nothing is compiled.
        Dim si As New ScriptIndex
        Dim fError As Boolean = False
        Dim thisScript As ScriptItem
        For Each thisSet As CMLibrary.RuleSet In _ruleSets
            For Each thisRule As CMLibrary.Rule In thisSet.myRules
                thisScript = New ScriptItem
                thisScript.Name = "RunScript." & thisRule.ID.ToString("D")
                thisScript.ItemAlias = "Rule: " & thisRule.Description
                thisScript.ID = thisRule.ID
                ' The rule's ToString output is the script source, and parameter names are
                ' extracted from it in SetParameters.
                thisScript.SourceCode = thisRule.ToString()
                thisScript.Type = "Boolean"
                SetParameters(thisScript)
                If thisScript.CompileOK Then
                    si.Add(thisScript.ID, thisScript)
                Else
                    fError = True
                End If
            Next
        Next
        If fError Then
            si.CompilerResults = Nothing
            Return si
        End If
        ' All valid scripts are wrapped into one class and compiled together, so a compile error
        ' in any rule blocks the whole batch in RunEdits.
        si.CompilerResults = Scripting.CompileClass(Scripting.WrapClass(si, New List(Of String)))
        Return si
    End Function

    ''' <summary>
    ''' Extracts parameter names from the script source using the schema field delimiter and
    ''' resolves them against the runner schema. Any unresolved name marks the script as not
    ''' compilable and records the names, each followed by ", ".
    ''' </summary>
    Private Sub SetParameters(ByVal thisScript As ScriptItem)
        thisScript.Parms = Scripting.FindParms(thisScript.SourceCode, Schema.FieldDelimiter)
        Dim bad As ArrayList = Scripting.AssignParmItems(thisScript.Parms, Nothing, db.PMSDataRunner.schema)
        Dim errors As String
        If bad.Count > 0 Then
            errors = ""
            For Each item As Object In bad
                errors &= CType(item, String) & ", "
            Next
            thisScript.CompileOK = False
            thisScript.Errors = errors

        Else
            thisScript.CompileOK = True
        End If
    End Sub


#Region " Runtime Methods "

    ''' <summary>
    ''' For each script, finds the highest schema band its parameters reference and records each
    ''' band and table alias pair it uses. The matching dataset tables are then flagged as used. In
    ''' every band that has a used table, the first table found in that band is flagged as well.
    ''' </summary>
    Private Sub MarkUsedTables()
        ' find the highest band used in the scipts
        ' mark the mapped dataset tables
        Dim thisScript As ScriptItem
        Dim thisParm As ScriptParm
        Dim bands As New Generic.Dictionary(Of String, String)
        Dim ix As Integer
        Dim maxName As String
        Dim thisTable As MapDataTable
        Dim parmName As String
        Dim parts() As String
        Dim thisSchema As Schema
        Dim thisSchemaItem As SchemaItem

        thisSchema = db.PMSDataRunner.schema
        ' get list of tables needed
        For Each thisScript In _editScript.Values
            maxName = ""
            For Each thisParm In thisScript.Parms
                parmName = thisParm.Name
                ' A name beginning with m_ or c_ loses that prefix. The band
                ' alias is then taken before the first underscore, and parts(1) must exist
                ' whenever that alias is found.
                If parmName.StartsWith("m_", StringComparison.Ordinal) OrElse parmName.StartsWith("c_", StringComparison.Ordinal) Then
                    ' remove the m_ or c_
                    parmName = parmName.Substring(2)
                End If
                ' For example, "m_Svc_Proc" loses "m_" and splits into "Svc" and "Proc". If "Svc"
                ' is a band alias and "Proc" a table alias in that band, the key "Svc.Proc" is
                ' recorded.
                parts = parmName.Split("_"c)
                ix = thisSchema.Bands.IndexOfAlias(parts(0))
                If ix > -1 Then
                    thisSchemaItem = thisSchema.Bands.Item(ix)
                    ' Band names are compared as strings, so MaxBand is the highest band name in
                    ' string order. It stays "" when no parameter names a known band.
                    If thisSchemaItem.Band > maxName Then
                        maxName = thisSchemaItem.Band
                    End If
                    If thisSchema.Tables(thisSchemaItem.Band).ContainsAlias(parts(1)) Then
                        If Not bands.ContainsKey(parts(0) & "." & parts(1)) Then
                            bands.Add(parts(0) & "." & parts(1), "")
                        End If
                    End If
                End If
            Next
            thisScript.MaxBand = maxName
        Next

        ' mark the tables used in scripts as used
        For Each tableName As String In bands.Keys
            ' A key with no matching dataset table returns Nothing and is skipped.
            thisTable = CType(_ds.Tables(tableName), MapDataTable)
            If thisTable IsNot Nothing Then
                thisTable.IsUsed = True
            End If
        Next

        Dim skipTable As String = ""
        Dim bandUsed As Boolean

        ' mark the score tables as used if any dependent tables were marked as used
        For Each thisChild As SchemaItem In db.PMSDataRunner.schema.Bands
            bandUsed = False
            For Each thisTableItem As SchemaItem In db.PMSDataRunner.schema.Tables(thisChild.Band)
                thisTable = CType(db.PMSDataRunner.dataset.Tables(thisChild.Name & "_" & thisTableItem.Name), MapDataTable)
                If thisTable IsNot Nothing Then
                    ' skipTable keeps the first existing table of this band and is reset for each
                    ' band.
                    If skipTable = "" Then    ' this is the table that needed to be skipped, if there are multiple
                        skipTable = thisTable.TableName
                    End If
                    If thisTable.IsUsed Then
                        bandUsed = True
                        Exit For
                    End If
                End If
            Next
            ' The first table of a band is flagged only when some table in the same band is
            ' already in use.
            If bandUsed AndAlso skipTable <> "" Then
                thisTable = CType(db.PMSDataRunner.dataset.Tables(skipTable), MapDataTable)
                thisTable.IsUsed = True
            End If
            skipTable = ""
        Next

    End Sub

    Private Sub PrepareHistoryCommand()

        _Hcmd = db.CMConnection.CreateCommand()
        _Hcmd.CommandType = CommandType.Text

        _Hcmd.CommandText = "insert into History (HistoryDate, Billing, ClientId, ClientType, Activity, Notes, ClaimId, UserId, Taxonomy, Description) " _
                & "values (@ActivityDate, @Billing, @ClientId, @ClientType, @Activity, @Notes, @ClaimId, @UserId, @Taxonomy, @Description)"

        _Hcmd.Parameters.Add("@ActivityDate", Now)
        _Hcmd.Parameters.Add("@Billing", DbType.Int32)
        _Hcmd.Parameters.Add("@ClientId", DbType.Int32)
        _Hcmd.Parameters.Add("@ClientType", "")
        _Hcmd.Parameters.Add("@Activity", "")
        _Hcmd.Parameters.Add("@ClaimId", 0)
        _Hcmd.Parameters.Add("@UserId", DbType.String)
        ' The login user name is bound to the @Taxonomy parameter.
        _Hcmd.Parameters.Add("@Taxonomy", loginUserName)
        _Hcmd.Parameters.Add("@Notes", "")
        _Hcmd.Parameters.Add("@Description", "")

    End Sub

    ''' <summary>
    ''' Fills the per-claim values and inserts one history row. Activity records whether the claim
    ''' passed, and Notes holds the text form of its edit list.
    ''' </summary>
    Private Sub UpdateHistory(ByVal thisClaim As Claim)
        _Hcmd.Parameters("@Billing").Value = thisClaim.Billing
        If thisClaim.EditsPassed Then
            _Hcmd.Parameters("@Activity").Value = HistoryActivityType.ClaimPassedEdits
        Else
            _Hcmd.Parameters("@Activity").Value = HistoryActivityType.ClaimFailedEdits
        End If
        _Hcmd.Parameters("@Notes").Value = thisClaim.Edits.ToString
        _Hcmd.ExecuteNonQuery()
    End Sub

#End Region

End Class
