Imports System.Data.SqlClient


''' <summary>
''' Every property here is a factory: each read builds a new SqlCommand bound to a new
''' SqlConnection. Nothing is shared between callers, or between two reads by the same caller.
''' </summary>
Public Class SQL
    ''' <summary>
    ''' Returns a fresh insert command for tblERT. Read it once into a local variable, then set
    ''' values on that variable and execute it. Writing SQL.InsertERT.Parameters(...).Value and then
    ''' calling SQL.InsertERT.ExecuteNonQuery() works on two separate commands, and the one that
    ''' runs carries none of the values.
    ''' </summary>
    Public Shared ReadOnly Property InsertERT() As SqlCommand
        Get
            ' A new SqlCommand is built on each read, and that is what keeps callers apart. If one
            ' command were cached in a shared field, two threads filling its parameters at the
            ' same moment would overwrite each other's values, and one row could be written with
            ' the other caller's data.
            Dim command As New SqlCommand
            ' The connection string is read at each access, so a change to
            ' PracticeConnectionString takes effect on the next read. A new SqlConnection starts
            ' closed and is never opened or disposed here. The caller owns both the command and
            ' its connection, opens the connection before executing and disposes of both
            ' afterwards.
            command.Connection = New SqlConnection(CMLibrary.Declares.db.PracticeConnectionString)
            ' Text makes ADO.NET send CommandText as a SQL batch instead of treating it as the
            ' name of a stored procedure, so the string below must be a complete statement.
            command.CommandType = CommandType.Text
            ' Each fragment keeps a space at its joint so the joined text stays valid SQL. For
            ' example, "QRC) values" followed by " (?, ?" becomes "QRC) values (?, ?". In an
            ' INSERT the values are matched to the column list by position: the first value goes
            ' to ERTextID, the second to CompanyID, and so on. A new column therefore needs an
            ' entry in both lists at the same position.
            command.CommandText = "Insert into tblERT (ERTextID, CompanyID, MIDERIXCompanyID, SSN, FirstName, " & _
                                    "LastName, Last4SSN, Q1Qty, Q2Qty, Q3Qty, Q4Qty, QRC) values" & _
                                    " (?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?)"
            ' Parameters are added with a name and a type only, so each Value starts as Nothing
            ' and must be set by the caller. No Size is given for the VarChar entries, so the
            ' length is taken from the value supplied at execution. To store an empty column, pass
            ' DBNull.Value rather than leaving the value unset.
            command.Parameters.Add("ERTextID", SqlDbType.Int)
            ' An Int parameter carries a 32-bit Integer. A value above 2,147,483,647, such as a
            ' Long of 3,000,000,000, cannot be carried by it and raises an error rather than being
            ' cut down to fit.
            command.Parameters.Add("CompanyID", SqlDbType.Int)
            ' VarChar sends non-Unicode text. Characters outside the code page of the database
            ' collation may therefore be stored as question marks.
            command.Parameters.Add("MIDERIXCompanyID", SqlDbType.VarChar)
            ' SSN is bound as text, so digits, separators and any leading zero are stored exactly
            ' as the caller passes them. A value beginning with 0 keeps that 0, which a numeric
            ' type would drop.
            command.Parameters.Add("SSN", SqlDbType.VarChar)
            command.Parameters.Add("FirstName", SqlDbType.VarChar)
            command.Parameters.Add("LastName", SqlDbType.VarChar)
            ' Last4SSN is a separate parameter from SSN, and nothing here derives one from the
            ' other. The caller sets both and is responsible for keeping them consistent.
            command.Parameters.Add("Last4SSN", SqlDbType.VarChar)
            ' Q1Qty is a text parameter, so the quantity is stored as whatever string the caller
            ' sets. No numeric check happens on this side.
            command.Parameters.Add("Q1Qty", SqlDbType.VarChar)
            command.Parameters.Add("Q1WH1", SqlDbType.Float)
            command.Parameters.Add("Q1WH2", SqlDbType.Float)
            command.Parameters.Add("Q1NC", SqlDbType.VarChar)
            command.Parameters.Add("Q1NVA", SqlDbType.Float)
            command.Parameters.Add("Q1NVB", SqlDbType.Float)
            command.Parameters.Add("Q1SC", SqlDbType.VarChar)
            command.Parameters.Add("Q2Qty", SqlDbType.Float)
            command.Parameters.Add("Q2WH1", SqlDbType.Float)
            command.Parameters.Add("Q2WH2", SqlDbType.VarChar)
            command.Parameters.Add("Q2NC", SqlDbType.Float)
            command.Parameters.Add("Q2NVA", SqlDbType.Float)
            command.Parameters.Add("Q2NVB", SqlDbType.VarChar)
            command.Parameters.Add("Q2SC", SqlDbType.Float)
            command.Parameters.Add("Q3Qty", SqlDbType.Float)
            ' QRC is an Int here, so only whole numbers can be carried by this parameter.
            command.Parameters.Add("QRC", SqlDbType.Int)
            ' The command is returned unexecuted, with its connection still closed. Calling
            ' ExecuteNonQuery before the caller opens that connection raises
            ' InvalidOperationException, and nothing reaches tblERT until the caller runs the
            ' command.
            Return command
        End Get
    End Property

    ''' <summary>
    ''' Returns a fresh insert command for tblERT with the wider column list. That list holds the
    ''' per-quarter columns for all four quarters plus the Q1MDate, EmExp, WBEn and WOPr columns.
    ''' The ownership rules of InsertERT apply: one read per use, held in a local variable, with the
    ''' caller opening and disposing of the connection.
    ''' </summary>
    Public Shared ReadOnly Property InsertERC() As SqlCommand
        Get
            Dim command As New SqlCommand
            ' Once opened, every SqlConnection built from the same string is served by the ADO.NET
            ' connection pool, so creating one per command costs little as long as each is closed
            ' or disposed after use. A connection left open holds its pooled connection until
            ' garbage collection reclaims the object.
            command.Connection = New SqlConnection(CMLibrary.Declares.db.PracticeConnectionString)
            command.CommandType = CommandType.Text
            ' The column list keeps a fixed order. The Qty, WH1, WH2, NC, NVA, NVB and SC group
            ' runs for Q1 through Q4, followed by QRC and Q1MDate, and then the EmExp, WBEn and
            ' WOPr trio for each quarter in turn. Keep this order when editing, because the server
            ' matches values to columns by position, not by parameter name.
            command.CommandText = _
                        "Insert into tblERT (ERTextID, " & _
                                            "CompanyID, " & _
                                            "MIDERIXCompanyID, " & _
                                            "SSN, " & _
                                            "FirstName, " & _
                                            "LastName, " & _
                                            "Last4SSN, " & _
                                            "Q1Qty, " & _
                                            "Q1WH1, " & _
                                            "Q1WH2, " & _
                                            "Q1NC, " & _
                                            "Q1NVA, " & _
                                            "Q1NVB, " & _
                                            "Q1SC, " & _
                                            "Q2Qty, " & _
                                            "Q2WH1, " & _
                                            "Q2WH2, " & _
                                            "Q2NC, " & _
                                            "Q2NVA, " & _
                                            "Q2NVB, " & _
                                            "Q2SC, " & _
                                            "Q3Qty, " & _
                                            "Q3WH1, " & _
                                            "Q3WH2, " & _
                                            "Q3NC, " & _
                                            "Q3NVA, " & _
                                            "Q3NVB, " & _
                                            "Q3SC, " & _
                                            "Q4Qty, " & _
                                            "Q4WH1, " & _
                                            "Q4WH2, " & _
                                            "Q4NC, " & _
                                            "Q4NVA, " & _
                                            "Q4NVB, " & _
                                            "Q4SC, " & _
                                            "QRC, " & _
                                            "Q1MDate, " & _
                                            "Q1EmExp, " & _
                                            "Q1WBEn, " & _
                                            "Q1WOPr, " & _
                                            "Q2EmExp, " & _
                                            "Q2WBEn, " & _
                                            "Q2WOPr, " & _
                                            "Q3EmExp, " & _
                                            "Q3WBEn, " & _
                                            "Q3WOPr, " & _
                                            "Q4EmExp, " & _
                                            "Q4WBEn, " & _
                                            "Q4WOPr) values" & _
                                            " (?," & _
                                            " ?," & _
                                            " ?," & _
                                            " ?," & _
                                            " ?," & _
                                            " ?," & _
                                            " ?," & _
                                            " ?," & _
                                            " ?," & _
                                            " ?," & _
                                            " ?," & _
                                            " ?," & _
                                            " ?," & _
                                            " ?," & _
                                            " ?," & _
                                            " ?," & _
                                            " ?," & _
                                            " ?," & _
                                            " ?," & _
                                            " ?," & _
                                            " ?," & _
                                            " ?," & _
                                            " ?," & _
                                            " ?," & _
                                            " ?," & _
                                            " ?," & _
                                            " ?," & _
                                            " ?," & _
                                            " ?," & _
                                            " ?," & _
                                            " ?," & _
                                            " ?," & _
                                            " ?," & _
                                            " ?," & _
                                            " ?," & _
                                            " ?," & _
                                            " ?," & _
                                            " ?," & _
                                            " ?," & _
                                            " ?," & _
                                            " ?," & _
                                            " ?," & _
                                            " ?," & _
                                            " ?," & _
                                            " ?," & _
                                            " ?," & _
                                            " ?," & _
                                            " ?," & _
                                            " ?" & _
                                            ")"
            ' Float parameters map to a .NET Double, so amounts bound here are stored as binary
            ' floating point. A value such as 0.1 is not held exactly, and a sum of many such
            ' values can drift in its last digits.
            command.Parameters.Add("ERTextID", SqlDbType.Int)
            command.Parameters.Add("CompanyID", SqlDbType.VarChar)
            command.Parameters.Add("MIDERIXCompanyID", SqlDbType.VarChar)
            command.Parameters.Add("SSN", SqlDbType.VarChar)
            command.Parameters.Add("FirstName", SqlDbType.VarChar)
            command.Parameters.Add("LastName", SqlDbType.VarChar)
            command.Parameters.Add("Last4SSN", SqlDbType.VarChar)
            command.Parameters.Add("Q1Qty", SqlDbType.Float)
            command.Parameters.Add("Q1WH1", SqlDbType.Float)
            command.Parameters.Add("Q1WH2", SqlDbType.VarChar)
            command.Parameters.Add("Q1NC", SqlDbType.Float)
            command.Parameters.Add("Q1NVA", SqlDbType.Float)
            command.Parameters.Add("Q1NVB", SqlDbType.VarChar)
            command.Parameters.Add("Q1SC", SqlDbType.Float)
            command.Parameters.Add("Q2Qty", SqlDbType.Float)
            command.Parameters.Add("Q2WH1", SqlDbType.VarChar)
            command.Parameters.Add("Q2WH2", SqlDbType.Float)
            command.Parameters.Add("Q2NC", SqlDbType.Float)
            command.Parameters.Add("Q2NVA", SqlDbType.VarChar)
            command.Parameters.Add("Q2NVB", SqlDbType.Float)
            command.Parameters.Add("Q2SC", SqlDbType.Float)
            command.Parameters.Add("Q3Qty", SqlDbType.VarChar)
            command.Parameters.Add("Q3WH1", SqlDbType.VarChar)
            command.Parameters.Add("Q3WH2", SqlDbType.Float)
            command.Parameters.Add("Q3NC", SqlDbType.Float)
            command.Parameters.Add("Q3NVA", SqlDbType.VarChar)
            command.Parameters.Add("Q3NVB", SqlDbType.Float)
            command.Parameters.Add("Q3SC", SqlDbType.Float)
            command.Parameters.Add("Q4Qty", SqlDbType.VarChar)
            command.Parameters.Add("Q4WH1", SqlDbType.Float)
            command.Parameters.Add("Q4WH2", SqlDbType.Float)
            command.Parameters.Add("Q4NC", SqlDbType.VarChar)
            command.Parameters.Add("Q4NVA", SqlDbType.Float)
            command.Parameters.Add("Q4NVB", SqlDbType.Float)
            command.Parameters.Add("Q4SC", SqlDbType.VarChar)
            command.Parameters.Add("QRC", SqlDbType.Float)
            command.Parameters.Add("Q1MDate", SqlDbType.Float)
            command.Parameters.Add("Q1EmExp", SqlDbType.VarChar)
            command.Parameters.Add("Q1WBEn", SqlDbType.Float)
            command.Parameters.Add("Q1WOPr", SqlDbType.Float)
            command.Parameters.Add("Q2EmExp", SqlDbType.VarChar)
            command.Parameters.Add("Q2WBEn", SqlDbType.VarChar)
            command.Parameters.Add("Q2WOPr", SqlDbType.Float)
            command.Parameters.Add("Q3EmExp", SqlDbType.Float)
            command.Parameters.Add("Q3WBEn", SqlDbType.VarChar)
            command.Parameters.Add("Q3WOPr", SqlDbType.Float)
            command.Parameters.Add("Q4EmExp", SqlDbType.Float)
            command.Parameters.Add("Q4WBEn", SqlDbType.VarChar)
            command.Parameters.Add("Q4WOPr", SqlDbType.Float)
            command.Parameters.Add("Q1MDate", SqlDbType.Float)
            command.Parameters.Add("Q1EmExp", SqlDbType.VarChar)
            command.Parameters.Add("Q1WBEn", SqlDbType.Float)
            command.Parameters.Add("Q1WOPr", SqlDbType.Float)
            command.Parameters.Add("Q2EmExp", SqlDbType.VarChar)
            command.Parameters.Add("Q2WBEn", SqlDbType.Float)
            command.Parameters.Add("Q2WOPr", SqlDbType.Float)
            command.Parameters.Add("Q3EmExp", SqlDbType.VarChar)
            command.Parameters.Add("Q3WBEn", SqlDbType.Float)
            command.Parameters.Add("Q3WOPr", SqlDbType.Float)
            command.Parameters.Add("Q4EmExp", SqlDbType.VarChar)
            command.Parameters.Add("Q4WBEn", SqlDbType.VarChar)
            command.Parameters.Add("Q4WOPr", SqlDbType.Float)
            ' From Param63 onward the entries carry generated names instead of column names. A
            ' caller reaches them by that literal name, such as Parameters("Param98"), or by
            ' zero-based index in Parameters.
            command.Parameters.Add("Param63", SqlDbType.Float)
            command.Parameters.Add("Param64", SqlDbType.VarChar)
            command.Parameters.Add("Param65", SqlDbType.Float)
            command.Parameters.Add("Param66", SqlDbType.Float)
            command.Parameters.Add("Param67", SqlDbType.VarChar)
            command.Parameters.Add("Param68", SqlDbType.Float)
            command.Parameters.Add("Param69", SqlDbType.Float)
            command.Parameters.Add("Param70", SqlDbType.VarChar)
            command.Parameters.Add("Param71", SqlDbType.Float)
            command.Parameters.Add("Param72", SqlDbType.Float)
            command.Parameters.Add("Param73", SqlDbType.VarChar)
            command.Parameters.Add("Param74", SqlDbType.Float)
            command.Parameters.Add("Param75", SqlDbType.Float)
            command.Parameters.Add("Param76", SqlDbType.VarChar)
            command.Parameters.Add("Param77", SqlDbType.Float)
            command.Parameters.Add("Param78", SqlDbType.Float)
            command.Parameters.Add("Param79", SqlDbType.VarChar)
            command.Parameters.Add("Param80", SqlDbType.VarChar)
            command.Parameters.Add("Param81", SqlDbType.Float)
            command.Parameters.Add("Param82", SqlDbType.Float)
            command.Parameters.Add("Param83", SqlDbType.VarChar)
            command.Parameters.Add("Param84", SqlDbType.Float)
            command.Parameters.Add("Param85", SqlDbType.Float)
            command.Parameters.Add("Param86", SqlDbType.VarChar)
            command.Parameters.Add("Param87", SqlDbType.Float)
            command.Parameters.Add("Param88", SqlDbType.Float)
            command.Parameters.Add("Param89", SqlDbType.VarChar)
            command.Parameters.Add("Param90", SqlDbType.Float)
            command.Parameters.Add("Param91", SqlDbType.Float)
            command.Parameters.Add("Param92", SqlDbType.VarChar)
            command.Parameters.Add("Param93", SqlDbType.Float)
            command.Parameters.Add("Param94", SqlDbType.Float)
            command.Parameters.Add("Param95", SqlDbType.VarChar)
            command.Parameters.Add("Param96", SqlDbType.Float)
            command.Parameters.Add("Param97", SqlDbType.Float)
            ' Param98 is the DateTime in this run of generated parameters. Its value is rounded to
            ' steps of .000, .003 or .007 seconds, so 10:15:30.001 is stored as 10:15:30.000, and
            ' 23:59:59.999 rolls over to midnight of the next day.
            command.Parameters.Add("Param98", SqlDbType.DateTime)
            command.Parameters.Add("Param99", SqlDbType.Float)
            command.Parameters.Add("Param100", SqlDbType.VarChar)
            command.Parameters.Add("Param101", SqlDbType.VarChar)
            command.Parameters.Add("Param102", SqlDbType.VarChar)
            command.Parameters.Add("Param103", SqlDbType.VarChar)
            command.Parameters.Add("Param104", SqlDbType.VarChar)
            command.Parameters.Add("Param105", SqlDbType.Float)
            command.Parameters.Add("Param106", SqlDbType.Float)
            command.Parameters.Add("Param107", SqlDbType.Float)
            command.Parameters.Add("Param108", SqlDbType.Float)
            command.Parameters.Add("Param109", SqlDbType.Float)
            command.Parameters.Add("Param110", SqlDbType.Float)
            command.Parameters.Add("Param111", SqlDbType.Float)
            command.Parameters.Add("Param112", SqlDbType.Float)
            command.Parameters.Add("Param113", SqlDbType.Float)
            command.Parameters.Add("Param114", SqlDbType.Float)
            command.Parameters.Add("Param115", SqlDbType.Float)
            Return command
        End Get
    End Property

    ''' <summary>
    ''' Returns a fresh insert command for tblTranmittalReport. It covers the filing, the employer
    ''' and mailing address, the signatory and the Level1 columns. The table and column names in the
    ''' text must match the database exactly, because they are sent as written.
    ''' </summary>
    Public Shared ReadOnly Property InsertTRN() As SqlCommand
        Get
            Dim command As New SqlCommand
            ' The connection string is copied into the SqlConnection when the command is built.
            ' Changing PracticeConnectionString afterwards does not move an already-built command
            ' to another database; only commands read after the change use the new string.
            command.Connection = New SqlConnection(CMLibrary.Declares.db.PracticeConnectionString)
            command.CommandType = CommandType.Text
            ' The Values list follows the column list one to one by position. FilingID takes the
            ' first placeholder, Company the second, and so on through WasMicroDataSent. Inserting
            ' a column in the middle of the list shifts every value after it.
            command.CommandText = _
                "Insert into tblTranmittalReport ( FilingID, " & _
                                                  "Company, " & _
                                                  "DBA, " & _
                                                  "PAPDateFrom, " & _
                                                  "PAPDateTo, " & _
                                                  "DateCreated, " & _
                                                  "EmployerAddress1, " & _
                                                  "EmployerAddress2, " & _
                                                  "EmployerCity, " & _
                                                  "EmployerState, " & _
                                                  "EmployerZip, " & _
                                                  "EmployerPhone, " & _
                                                  "EmployerMailingAddress1, " & _
                                                  "EmployerMailingAddress2, " & _
                                                  "EmployerMailingCity, " & _
                                                  "EmployerMailingState, " & _
                                                  "EmployerMailingZip, " & _
                                                  "SignatoryName, " & _
                                                  "SignatoryTitle, " & _
                                                  "SignatoryAreaCode, " & _
                                                  "SignatoryPhone, " & _
                                                  "CostCenter, " & _
                                                  "MicroData, " & _
                                                  "Process, " & _
                                                  "RCMcompanyID, " & _
                                                  "Level1Qty, " & _
                                                  "Level1WH1, " & _
                                                  "Level1WH2, " & _
                                                  "Level1NC, " & _
                                                  "Level1NVA, " & _
                                                  "Level1NVB, " & _
                                                  "Level1SC, " & _
                                                  "Level1Total, " & _
                                                  "Level1Totals, " & _
                                                  "Level1TotalsNon, " & _
                                                  "Level1IsValid, " & _
                                                  "Level1ErrorCode, " & _
                                                  "Level1WarningCode, " & _
                                                  "Level1ErrMsg1, " & _
                                                  "Level1ErrMsg2, " & _
                                                  "NotUsed, " & _
                                                  "NotUsedAmount, " & _
                                                  "EmployerMailingCountry, " & _
                                                  "EmployerCountry, " & _
                                                  "Email, " & _
                                                  "FilingType, " & _
                                                  "EmployerHasNoMicroData, " & _
                                                  "DateFrom, " & _
                                                  "DateTo, " & _
                                                  "WasMicroDataSent ) " & _
                     "Values ( ?, " & _
                             " ?, " & _
                             " ?, " & _
                             " ?, " & _
                             " ?, " & _
                             " ?, " & _
                             " ?, " & _
                             " ?, " & _
                             " ?, " & _
                             " ?, " & _
                             " ?, " & _
                             " ?, " & _
                             " ?, " & _
                             " ?, " & _
                             " ?, " & _
                             " ?, " & _
                             " ?, " & _
                             " ?, " & _
                             " ?, " & _
                             " ?, " & _
                             " ?, " & _
                             " ?, " & _
                             " ?, " & _
                             " ?, " & _
                             " ?, " & _
                             " ?, " & _
                             " ?, " & _
                             " ?, " & _
                             " ?, " & _
                             " ?, " & _
                             " ?, " & _
                             " ?, " & _
                             " ?, " & _
                             " ?, " & _
                             " ?, " & _
                             " ?, " & _
                             " ?, " & _
                             " ?, " & _
                             " ?, " & _
                             " ?, " & _
                             " ?, " & _
                             " ?, " & _
                             " ?, " & _
                             " ?, " & _
                             " ?, " & _
                             " ?, " & _
                             " ?, " & _
                             " ?, " & _
                             " ?, " & _
                             " ?, " & _
                             " ?, " & _
                             " ?, " & _
                             " ? " & _
                             ")"
            ' As with the other commands, every parameter starts without a value and the caller
            ' fills each one before execution. Decimal parameters have no Precision or Scale set,
            ' so both are taken from the value passed in.
            command.Parameters.Add("FilingID", SqlDbType.Int)
            command.Parameters.Add("Company", SqlDbType.VarChar)
            command.Parameters.Add("DBA", SqlDbType.VarChar)
            ' PAPDateFrom is a DateTime parameter, so its value is rounded to the same .000, .003
            ' or .007 second steps. A time of 08:00:00.001, for example, is stored as
            ' 08:00:00.000.
            command.Parameters.Add("PAPDateFrom", SqlDbType.DateTime)
            ' A DateTime stores a time of day along with the date. A date passed with no time part
            ' is stored as midnight at the start of that day, not at its end.
            command.Parameters.Add("PAPDateTo", SqlDbType.DateTime)
            ' DateCreated is supplied by the caller, not by the server clock, so whatever date the
            ' caller passes is the one stored. SqlDbType.DateTime cannot hold DateTime.MinValue,
            ' so an unset .NET date fails at execution. Pass DBNull.Value when there is no date.
            command.Parameters.Add("DateCreated", SqlDbType.DateTime)
            ' The street address group and the mailing address group are independent parameters,
            ' and nothing here copies one into the other. The caller sets both groups even when
            ' they hold the same address.
            command.Parameters.Add("EmployerAddress1", SqlDbType.VarChar)
            command.Parameters.Add("EmployerAddress2", SqlDbType.VarChar)
            command.Parameters.Add("EmployerCity", SqlDbType.VarChar)
            command.Parameters.Add("EmployerState", SqlDbType.VarChar)
            command.Parameters.Add("EmployerZip", SqlDbType.VarChar)
            ' EmployerPhone is text, so spaces, dashes and parentheses are stored exactly as
            ' passed.
            command.Parameters.Add("EmployerPhone", SqlDbType.VarChar)
            command.Parameters.Add("EmployerMailingAddress1", SqlDbType.VarChar)
            command.Parameters.Add("EmployerMailingAddress2", SqlDbType.VarChar)
            command.Parameters.Add("EmployerMailingCity", SqlDbType.VarChar)
            command.Parameters.Add("EmployerMailingState", SqlDbType.VarChar)
            command.Parameters.Add("EmployerMailingZip", SqlDbType.VarChar)
            command.Parameters.Add("SignatoryName", SqlDbType.VarChar)
            command.Parameters.Add("SignatoryTitle", SqlDbType.VarChar)
            ' SignatoryAreaCode is Real, a single-precision number. An area code written with a
            ' leading zero, such as 012, is stored as 12, and whole numbers are exact only up to
            ' 16,777,216.
            command.Parameters.Add("SignatoryAreaCode", SqlDbType.Real)
            ' SignatoryPhone is bound as text, unlike the area code, so its digits and separators
            ' are kept exactly as passed.
            command.Parameters.Add("SignatoryPhone", SqlDbType.VarChar)
            command.Parameters.Add("CostCenter", SqlDbType.Decimal)
            ' Bit parameters take True or False, which are stored as 1 or 0. Nothing or
            ' DBNull.Value stores NULL, provided the column allows it.
            command.Parameters.Add("MicroData", SqlDbType.Bit)
            command.Parameters.Add("Process", SqlDbType.VarChar)
            command.Parameters.Add("RCMcompanyID", SqlDbType.Bit)
            command.Parameters.Add("Level1Qty", SqlDbType.Bit)
            command.Parameters.Add("Level1WH1", SqlDbType.Bit)
            command.Parameters.Add("Level1WH2", SqlDbType.Int)
            command.Parameters.Add("Level1NC", SqlDbType.Int)
            command.Parameters.Add("Level1NVA", SqlDbType.Bit)
            command.Parameters.Add("Level1NVB", SqlDbType.VarChar)
            command.Parameters.Add("Level1SC", SqlDbType.Int)
            command.Parameters.Add("Level1Total", SqlDbType.Int)
            command.Parameters.Add("Level1Totals", SqlDbType.VarChar)
            command.Parameters.Add("Level1TotalsNon", SqlDbType.DateTime)
            command.Parameters.Add("Level1IsValid", SqlDbType.DateTime)
            command.Parameters.Add("Level1ErrorCode", SqlDbType.Bit)
            command.Parameters.Add("Level1WarningCode", SqlDbType.Bit)
            command.Parameters.Add("Level1ErrMsg1", SqlDbType.VarChar)
            command.Parameters.Add("Level1ErrMsg2", SqlDbType.VarChar)
            command.Parameters.Add("NotUsed", SqlDbType.Int)
            ' NotUsedAmount should always be 0.
            command.Parameters.Add("NotUsedAmount", SqlDbType.Int)
            ' The mailing country and the employer country are separate values with no default, so
            ' each must be set or sent as DBNull.Value.
            command.Parameters.Add("EmployerMailingCountry", SqlDbType.VarChar)
            command.Parameters.Add("EmployerCountry", SqlDbType.VarChar)
            ' Email is sent as plain text, and this command does not check its format. Whatever
            ' string the caller passes is what gets stored.
            command.Parameters.Add("Email", SqlDbType.VarChar)
            command.Parameters.Add("FilingType", SqlDbType.Bit)
            command.Parameters.Add("EmployerHasNoMicroData", SqlDbType.Bit)
            ' DateFrom and DateTo are set independently of PAPDateFrom and PAPDateTo. This command
            ' does not check that a From date comes before its To date.
            command.Parameters.Add("DateFrom", SqlDbType.DateTime)
            command.Parameters.Add("DateTo", SqlDbType.DateTime)
            command.Parameters.Add("WasMicroDataSent", SqlDbType.Bit)
            ' From Param51 onward the parameters carry generated names. A caller reaches them by
            ' that literal name or by zero-based index in Parameters.
            command.Parameters.Add("Param51", SqlDbType.Bit)
            command.Parameters.Add("Param52", SqlDbType.Bit)
            command.Parameters.Add("Param53", SqlDbType.Bit)
            command.Parameters.Add("Param54", SqlDbType.VarChar)
            command.Parameters.Add("Param55", SqlDbType.VarChar)
            command.Parameters.Add("Param56", SqlDbType.VarChar)
            command.Parameters.Add("Param57", SqlDbType.VarChar)
            command.Parameters.Add("Param58", SqlDbType.Decimal)
            command.Parameters.Add("Param59", SqlDbType.Decimal)
            command.Parameters.Add("Param60", SqlDbType.VarChar)
            command.Parameters.Add("Param61", SqlDbType.VarChar)
            command.Parameters.Add("Param62", SqlDbType.Int)
            command.Parameters.Add("Param63", SqlDbType.Int)
            ' Disposing this command does not close its connection. The caller disposes of
            ' command.Connection as well, or the pooled connection stays taken until garbage
            ' collection.
            Return command
        End Get
    End Property

    Public Shared ReadOnly Property InsertPAX() As SqlCommand
        Get
            Return Nothing
        End Get
    End Property
    ''' <summary>
    ''' Returns a fresh insert command for tblETAudit. Use one instance per audit row so that
    ''' entries never share parameter values from an earlier write. The caller executes the command
    ''' and disposes of it together with its connection.
    ''' </summary>
    Public Shared ReadOnly Property InsertAudit() As SqlCommand
        Get
            Dim command As New SqlCommand
            ' Each audit command opens its own connection, separate from any command used for the
            ' filing rows. An audit insert is therefore not part of a transaction begun on another
            ' command's connection, unless the caller moves it onto that connection first.
            command.Connection = New SqlConnection(CMLibrary.Declares.db.PracticeConnectionString)
            command.CommandType = CommandType.Text
            ' The six columns receive values by position, in the order FilingID, AuditText,
            ' DateCreated, ERTextID, MIDERIXCompanyID, MIDERIXCompanyName.
            command.CommandText = _
                "Insert into tblETAudit(    FilingID, " & _
                                            "AuditText, " & _
                                            "DateCreated, " & _
                                            "ERTextID, " & _
                                            "MIDERIXCompanyID, " & _
                                            "MIDERIXCompanyName  ) " & _
                 " Values ( ?, ?, ?, ?, ?, ?, ? )"
            ' FilingID and ERTextID tie an audit row to other rows only through the numbers the
            ' caller passes. This command does not check that those rows exist.
            command.Parameters.Add("FilingID", SqlDbType.Int)
            ' No Size is set, so the full string is sent. Under default server settings, a text
            ' longer than the column's declared length is rejected with an error rather than cut
            ' short.
            command.Parameters.Add("AuditText", SqlDbType.VarChar)
            ' As in InsertTRN, the audit time is whatever the caller passes, so entries written by
            ' different machines carry those machines' clocks.
            command.Parameters.Add("DateCreated", SqlDbType.DateTime)
            command.Parameters.Add("ERTextID", SqlDbType.Int)
            ' MIDERIXCompanyID is an Int in this command, so only whole numbers can be bound to it
            ' here.
            command.Parameters.Add("MIDERIXCompanyID", SqlDbType.Int)
            command.Parameters.Add("AuditText", SqlDbType.VarChar)
            command.Parameters.Add("Param7", SqlDbType.Int)
            ' The company name is written into the audit row itself as text, in the form the
            ' caller passes it at the time of the write.
            command.Parameters.Add("MIDERIXCompanyName", SqlDbType.VarChar)
            ' As with the other commands, SqlCommand.Dispose leaves the connection alone.
            ' Disposing of the audit command and its connection are two separate steps for the
            ' caller.
            Return command
        End Get
    End Property
End Class
