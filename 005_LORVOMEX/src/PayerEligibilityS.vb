' Loads and saves a list of payer eligibility receivers, with one PayerEligibility per payer code.
' A fetch first reads codes and receivers from the practice SQL Server database. It then reads the
' CM database's InsurancePayerCommunication 'ELIG' rows and overwrites the receiver of any list
' item with the same code, which it finds through IndexOf. Saving writes only to the CM database:
' deleted items remove themselves, then each dirty item is updated or inserted depending on
' CodeExists. SQL_Update and SQL_Insert each prepare a shared command on first use and only rebind
' values afterwards.
Imports Csla.Data
Imports CMLibrary.Hints

<Serializable()> Public Class PayerEligibilityS
    Inherits Csla.BusinessListBase(Of PayerEligibilityS, PayerEligibility)

#Region " Business Methods "
    ''' <summary>
    ''' Scans the list in order and returns the position of the first item whose Code equals the
    ''' argument under VB string equality, or -1 when none matches. The fetch's second pass depends
    ''' on -1 meaning no match.
    ''' </summary>
    Public Function IndexOf(ByVal Code As String) As Integer
        For Each item As PayerEligibility In Me
            If item.Code = Code Then
                Return MyBase.IndexOf(item)
            End If
        Next
        Return -1
    End Function
#End Region

#Region " Authorization Rules "

    ''' <summary>
    ''' Either the CLIN or the Clinicians role grants the right, and a user with neither gets False;
    ''' CanGetObject and CanEditObject follow the same rule.
    ''' </summary>
    Public Shared Function CanAddObject() As Boolean
        CanAddObject = False
        If Csla.ApplicationContext.User.IsInRole("CLIN") Then CanAddObject = True
        If Csla.ApplicationContext.User.IsInRole("Clinicians") Then CanAddObject = True
    End Function

    Public Shared Function CanGetObject() As Boolean
        CanGetObject = False
        If Csla.ApplicationContext.User.IsInRole("CLIN") Then CanGetObject = True
        If Csla.ApplicationContext.User.IsInRole("Clinicians") Then CanGetObject = True
    End Function

    Public Shared Function CanEditObject() As Boolean
        CanEditObject = False
        If Csla.ApplicationContext.User.IsInRole("CLIN") Then CanEditObject = True
        If Csla.ApplicationContext.User.IsInRole("Clinicians") Then CanEditObject = True
    End Function

    ''' <summary>
    ''' No role may delete, though DataPortal_Update still processes whatever is in DeletedList.
    ''' </summary>
    Public Shared Function CanDeleteObject() As Boolean
        Return False
    End Function

#End Region

#Region " Factory Methods "

    Public Shared Function NewPayerEligibilitys() As PayerEligibilityS
        Return New PayerEligibilityS()
    End Function

    ''' <summary>
    ''' Despite its name, SQLFilter is a payer code, not SQL, because the fetch binds it as a
    ''' parameter. An empty string, or Nothing, which VB compares equal to "", fetches every
    ''' eligibility row.
    ''' </summary>
    Public Shared Function GetPayerEligibilitys(ByVal SQLFilter As String) As PayerEligibilityS
        Return Csla.DataPortal.Fetch(Of PayerEligibilityS)(New Criteria(SQLFilter))
    End Function

    ''' <summary>
    ''' Private so that callers go through the factory methods.
    ''' </summary>
    Private Sub New()
    End Sub

#End Region

#Region " Data Access "

    Private mSQLInsurance As String = "SELECT Insurance.InsuranceCode AS Code, InsurancePayerCommunication.PayerCommunication AS EligibilityReceiver " & _
                                      "FROM Insurance " & _
                                      "LEFT JOIN InsurancePayerCommunication ON Insurance.InsuranceCode = InsurancePayerCommunication.InsuranceCode " & _
                                      "WHERE InsurancePayerCommunication.PayerTypeCode = 'ELIG' "
    Private mSQLmwins As String = "SELECT Address.AddressName AS Code, PayerCommunication.PayerCommunication AS EligibilityReceiver " & _
                                  "FROM Address " & _
                                  "LEFT JOIN PayerCommunication ON Address.AddressName = PayerCommunication.AddressName " & _
                                  "WHERE PayerCommunication.PayerTypeCode = 'ELIG'"
    Private mSQLOrderBy As String = ""

    ' used to define the criteria for retrieval
    <Serializable()> _
    Private Class Criteria
        ''' <summary>
        ''' Serializable so the data portal can carry the filter to DataPortal_Fetch; it holds only
        ''' the value, set once by the constructor.
        ''' </summary>
        Private mFilter As String
        Public ReadOnly Property Filter() As String
            Get
                Return mFilter
            End Get
        End Property
        Public Sub New(ByVal Filter As String)
            mFilter = Filter
        End Sub
    End Class

    ''' <summary>
    ''' Builds the list in two passes whose order matters: the practice-database pass creates the
    ''' items, and the CM pass can only change items that already exist, because codes with no
    ''' matching item are skipped.
    ''' </summary>
    Private Overloads Sub DataPortal_Fetch(ByVal criteria As Criteria)
        ' List-changed events are suppressed during the load so bound controls aren't notified for
        ' every Add; they are turned back on at the end.
        Me.RaiseListChangedEvents = False
        ' Holds a list index from IndexOf, not a row count; -1 means the code has no item.
        Dim numRows As Integer
        Dim cm As New SqlClient.SqlCommand
        cm.Connection = New SqlClient.SqlConnection(CMLibrary.Declares.db.PracticeConnectionString)
        cm.CommandType = CommandType.Text

        With criteria
            If .Filter = "" Then
                ' The WHERE test on PayerCommunication.PayerTypeCode drops Address rows that have
                ' no 'ELIG' communication, since a null from the LEFT JOIN never equals 'ELIG'.
                cm.CommandText = "SELECT Address.AddressName AS Code, PayerCommunication.PayerCommunication AS EligibilityReceiver " & _
                                 "FROM Address " & _
                                 "LEFT JOIN PayerCommunication ON Address.AddressName = PayerCommunication.AddressName " & _
                                 "WHERE PayerCommunication.PayerTypeCode = 'ELIG'"
            Else
                cm.CommandText = "SELECT Address.AddressName AS Code, PayerCommunication.PayerCommunication AS EligibilityReceiver " & _
                                 "FROM Address " & _
                                 "LEFT JOIN PayerCommunication ON Address.AddressName = PayerCommunication.AddressName " & _
                                 "WHERE PayerCommunication.PayerTypeCode = 'ELIG' AND Address.AddressName = @Parameter"
                ' The filter is matched against Address.AddressName, the column returned as Code.
                cm.Parameters.AddWithValue("@Parameter", criteria.Filter)
            End If
            Using New CMLibrary.StatusBusy("Selecting Eligibility Communication Identifiers.")
                ' The Using block disposes the connection when the read ends or throws.
                Using cn As SqlClient.SqlConnection = cm.Connection
                    cn.Open()
                    Using dr As New SafeDataReader(cm.ExecuteReader)
                        While dr.Read
                            ' Each row becomes one new item, and
                            ' PayerEligibility.GetPayerEligibility reads its fields from the
                            ' reader.
                            Me.Add(PayerEligibility.GetPayerEligibility(dr))
                        End While
                        dr.Close()
                    End Using
                    cm.Connection.Close()
                End Using
            End Using
            ' The second pass runs on the shared CM connection rather than on the practice
            ' connection used above.
            Dim fcmd As Advantage.Data.Provider.AdsCommand = CMLibrary.Declares.db.CMConnection.CreateCommand
            fcmd.CommandType = CommandType.Text
            If .Filter = "" Then
                fcmd.CommandText = "SELECT Insurance.InsuranceCode AS Code, InsurancePayerCommunication.PayerCommunication AS EligibilityReceiver " & _
                                   "FROM Insurance " & _
                                   "LEFT JOIN InsurancePayerCommunication ON Insurance.InsuranceCode = InsurancePayerCommunication.InsuranceCode " & _
                                   "WHERE InsurancePayerCommunication.PayerTypeCode = 'ELIG' "
            Else
                fcmd.CommandText = "SELECT Insurance.InsuranceCode AS Code, InsurancePayerCommunication.PayerCommunication AS EligibilityReceiver " & _
                                   "FROM Insurance " & _
                                   "LEFT JOIN InsurancePayerCommunication ON Insurance.InsuranceCode = InsurancePayerCommunication.InsuranceCode " & _
                                   "WHERE InsurancePayerCommunication.PayerTypeCode = 'ELIG' AND Insurance.InsuranceCode = @mwins"
                ' Filtered the same way as the first pass but on Insurance.InsuranceCode. For
                ' example, filter 'ABC' reads only the 'ELIG' rows for code 'ABC' from each
                ' database.
                fcmd.Parameters.Add("@mwins", criteria.Filter)
            End If

            Using insdr As New SafeDataReader(fcmd.ExecuteReader)
            numRows = -1
            While insdr.Read
                ' For example, if the first pass loaded codes 'A' and 'B', a CM row with code 'B'
                ' gets index 1 and replaces item 1's receiver. A CM row with code 'C' gets -1 and
                ' is ignored.
                numRows = IndexOf(insdr.GetString("Code"))
                If numRows > -1 Then
                    Me.Item(numRows).EligibilityReceiver = insdr.GetString("EligibilityReceiver")
                    ' MarkMeOld comes after the receiver is set, so whatever state it sets is the
                    ' last change made to the item during the load.
                    Me.Item(numRows).MarkMeOld()
                End If
            End While
            End Using
            fcmd.Dispose()
            cm.Dispose()
        End With
        Me.RaiseListChangedEvents = True

    End Sub

    ''' <summary>
    ''' Prepares the command only on its first call, when it has no parameters; later calls reuse it
    ''' and change only the code value. Returns False when ExecuteScalar gives Nothing, which
    ''' happens when no row matches, or gives DBNull, and True for any other value.
    ''' </summary>
    Private Function CodeExists(ByRef cmd As Advantage.Data.Provider.AdsCommand, ByVal sCode As String) As Boolean
        Dim bRet As Boolean = False
        Dim obj As Object

        If cmd.Parameters.Count = 0 Then
            cmd.CommandType = CommandType.Text
            cmd.CommandText = "Select null From InsurancePayerCommunication Where PayerTypeCode = 'ELIG' AND InsuranceCode = @Code"
            cmd.Parameters.Add("@Code", DbType.String)
        End If
        cmd.Parameters(0).Value = sCode
        obj = cmd.ExecuteScalar()
        If obj Is System.DBNull.Value OrElse obj Is Nothing Then
            bRet = False
        Else
            bRet = True
        End If
        CodeExists = bRet
    End Function

    ''' <summary>
    ''' Like CodeExists, this sets up the command once and then only rebinds values. Index 0 is the
    ''' code and index 1 the receiver, following the order the parameters were added rather than
    ''' their order in the SQL text.
    ''' </summary>
    Private Sub SQL_Update(ByRef cmd As Advantage.Data.Provider.AdsCommand, ByVal item As PayerEligibility)
        If cmd.Parameters.Count = 0 Then
            Dim strSQL As String = "UPDATE InsurancePayerCommunication SET PayerCommunication = @ProviderID " & _
                                    "WHERE PayerTypeCode = 'ELIG' AND InsuranceCode = @Code"
            cmd.CommandType = CommandType.Text
            cmd.CommandText = strSQL
            cmd.Parameters.Add("@Code", DbType.String)
            cmd.Parameters.Add("@ProviderID", DbType.String)
        End If
        cmd.Parameters(0).Value = item.Code
        cmd.Parameters(1).Value = item.EligibilityReceiver
        cmd.ExecuteNonQuery()

    End Sub

    ''' <summary>
    ''' Uses the same one-time preparation. The ten values are bound by index in the order the
    ''' parameters were added, and UserRule is stored as its ToString text.
    ''' </summary>
    Private Sub SQL_Insert(ByRef cmd As Advantage.Data.Provider.AdsCommand, ByVal item As PayerEligibility)
        If cmd.Parameters.Count = 0 Then
            Dim strSQL As String = "Insert Into InsurancePayerCommunication (PayerTypeCode, InsuranceCode, UseMCD, ValidateProcs, ValidateDiags, " & _
                                   "UseGlobals, UseCCI, UseCommon, UseCustom, UsersRule, PayerCommunication) " & _
                         "Values ('ELIG', @Code, @UseMCD, @Procedures, @Diags, @Globals, @CCI, @Common, @Custom, @UsersRule, @ProviderID)"
            cmd.CommandType = CommandType.Text
            cmd.CommandText = strSQL
            cmd.Parameters.Add("@Code", DbType.String)
            cmd.Parameters.Add("@UseMCD", DbType.Boolean)
            cmd.Parameters.Add("@Procedures", DbType.Boolean)
            cmd.Parameters.Add("@Diags", DbType.Boolean)
            cmd.Parameters.Add("@Globals", DbType.Boolean)
            cmd.Parameters.Add("@CCI", DbType.Boolean)
            cmd.Parameters.Add("@Common", DbType.Boolean)
            cmd.Parameters.Add("@Custom", DbType.Boolean)
            cmd.Parameters.Add("@UsersRule", DbType.String)
            cmd.Parameters.Add("@ProviderID", DbType.String)
        End If
        cmd.Parameters(0).Value = item.Code
        cmd.Parameters(1).Value = item.UseMCD
        cmd.Parameters(2).Value = item.ValidateProcs
        cmd.Parameters(3).Value = item.ValidateDiags
        cmd.Parameters(4).Value = item.UseGlobals
        cmd.Parameters(5).Value = item.UseCCI
        cmd.Parameters(6).Value = item.UseCommon
        cmd.Parameters(7).Value = item.UseCustom
        cmd.Parameters(8).Value = item.UserRule.ToString
        cmd.Parameters(9).Value = item.EligibilityReceiver
        cmd.ExecuteNonQuery()
        ' The payer's row of the CM database's Insurance table, through which the fetch's second
        ' pass reads the new 'ELIG' row.
        Using ins As Advantage.Data.Provider.AdsCommand = CMLibrary.Declares.db.CMConnection.CreateCommand
            ' This command is created and disposed on every insert rather than shared between
            ' items.
            ins.CommandText = "INSERT INTO Insurance (InsuranceCode) VALUES (@Code)"
            ins.Parameters.Add("@Code", item.Code)
            ins.ExecuteNonQuery()
        End Using

    End Sub

    ''' <summary>
    ''' Deletes run before inserts and updates. The three commands are created once per save and
    ''' passed to the helpers, so each is prepared only for its first item.
    ''' </summary>
    Protected Overrides Sub DataPortal_Update()
        Me.RaiseListChangedEvents = False
        Using w As New CMLibrary.ProgressWorking
            For Each item As PayerEligibility In Me.DeletedList
                item.DeleteSelf()
                w.Tick()
            Next
            ' Clearing DeletedList after the deletes keeps the same items from being deleted again
            ' on the next save.
            DeletedList.Clear()
            w.Tick()

            Dim existscmd As Advantage.Data.Provider.AdsCommand = CMLibrary.Declares.db.CMConnection.CreateCommand
            Dim updatecmd As Advantage.Data.Provider.AdsCommand = CMLibrary.Declares.db.CMConnection.CreateCommand
            Dim insertcmd As Advantage.Data.Provider.AdsCommand = CMLibrary.Declares.db.CMConnection.CreateCommand
            For Each item As PayerEligibility In Me
                ' Clean items are skipped. A dirty item is updated when CodeExists reports its
                ' code, and inserted otherwise.
                If item.IsDirty Then
                    If CodeExists(existscmd, item.Code) Then
                        SQL_Update(updatecmd, item)
                    Else
                        SQL_Insert(insertcmd, item)
                    End If
                End If
                ' Runs for every item, dirty or not, after any write for that item.
                item.MarkMeOld()
            Next
        End Using
        Me.RaiseListChangedEvents = True
    End Sub
#End Region
End Class
