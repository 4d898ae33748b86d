Option Strict On

Imports Csla
Imports LORVOMEX.PayerEdit

''' <summary>
''' Keeps a list of payer edit settings: the payer list itself comes from the practice database, and
''' the validation flags for each payer come from the local Insur table. GetPayerEdits sends a
''' filter through DataPortal to DataPortal_Fetch, which first fills the list from the practice
''' payers and then copies the Insur flags onto items whose Code matches the row's carid.
''' DataPortal_Update deletes removed items, then writes each dirty item as either an UPDATE or an
''' INSERT, depending on whether its code already exists in Insur. The Can* methods gate access by
''' the current user's roles.
''' </summary>
<Serializable()> _
Public Class PayerEdits
    Inherits BusinessListBase(Of PayerEdits, PayerEdit)

#Region " SQL "

    ''' <summary>
    ''' The isnull defaults turn NULL flags into 0 and a NULL UserRuleId into an empty string, so
    ''' the typed reader getters in DataPortal_Fetch get a value for every row.
    ''' </summary>
    Private mSQLInsurance As String = "select insName, LocPayerID, carid, UseMCD1500, isnull(globals,0) as globals, " & _
                     "isnull(CCI,0) as cci, " & _
                     "isnull(common,0) as common, " & _
                     "isnull(custom,0) as custom, isnull(UserRuleId,'') as UserRuleId, " & _
"isnull(ValidateDiag,0) as ValidateDiag, isnull(ValidateProc,0) as ValidateProc from insur " & _
                     "where hidden=0 "

    ''' <summary>
    ''' PayerID is aliased twice, as carid and as LocPayerID, and PAYERNAME as insName, so the
    ''' practice rows carry the same column names as mSQLInsurance.
    ''' </summary>
    Private mSQLpmsins As String = "SELECT PayerID as carid, PAYERNAME as insName, PayerID as LocPayerID " & _
                    "from PMS$.dbo.payers "
    ''' <summary>
    ''' The leading space keeps the clause separate from whatever text comes before it when the
    ''' strings are joined.
    ''' </summary>
    Private mSQLOrderBy As String = " order by insname"

#End Region

#Region " Business Methods "

    ''' <summary>
    ''' Finds an item by a linear scan and returns its position from the base list, or -1 when no
    ''' item matches. For example, with items whose codes are "A" and "B", IndexOf("B") returns 1.
    ''' If codes repeat, the first match wins.
    ''' </summary>
    Public Overloads Function IndexOf(ByVal Code As String) As Integer

        For Each item As PayerEdit In Me
            If item.Code = Code Then
                Return MyBase.IndexOf(item)
            End If
        Next

        Return -1

    End Function

#End Region ' Business Methods

#Region " Shared Factory Methods "

    ''' <summary>
    ''' Each Can* check returns True if the user holds the specific role or the PayerEditAdmin role;
    ''' holding both gives the same result.
    ''' </summary>
    Public Shared Function CanAddObject() As Boolean

        Dim result As Boolean = False
        If ApplicationContext.User.IsInRole(BORoles.AddPayerEdit) Then
            result = True
        End If
        If ApplicationContext.User.IsInRole(BORoles.PayerEditAdmin) Then
            result = True
        End If
        Return result

    End Function

    Public Shared Function CanGetObject() As Boolean

        Dim result As Boolean = False
        If ApplicationContext.User.IsInRole(BORoles.ViewPayerEdit) Then
            result = True
        End If
        If ApplicationContext.User.IsInRole(BORoles.PayerEditAdmin) Then
            result = True
        End If
        Return result

    End Function

    Public Shared Function CanEditObject() As Boolean

        Dim result As Boolean = False
        If ApplicationContext.User.IsInRole(BORoles.ChangePayerEdit) Then
            result = True
        End If
        If ApplicationContext.User.IsInRole(BORoles.PayerEditAdmin) Then
            result = True
        End If
        Return result

    End Function

    ''' <summary>
    ''' Deleting is never permitted through this check, whatever roles the user has.
    ''' </summary>
    Public Shared Function CanDeleteObject() As Boolean

        Return False

    End Function

    Public Shared Function NewPayerEdits() As PayerEdits

        Return New PayerEdits

    End Function

    ''' <summary>
    ''' The filter is appended after " where " as raw SQL text, so it must be a valid condition over
    ''' the queried columns; an empty string loads every row.
    ''' </summary>
    Public Shared Function GetPayerEdits(ByVal SQLFilter As String) As PayerEdits

        Return DataPortal.Fetch(Of PayerEdits)(New Criteria(SQLFilter))

    End Function

    Private Sub New()

        ' require use of factory methods
    End Sub

#End Region

#Region " Data Access "

    ' called to load data from the underlying database
    ' this should be implemented to load all child ojbects
    Private Overloads Sub DataPortal_Fetch(ByVal criteria As Criteria)

        ' Turning off change notifications stops bound controls from refreshing once per added
        ' item during the bulk load; they are turned back on at the end of the method.
        Me.RaiseListChangedEvents = False

        'First do the practice payers and attach any ids now, practice payers have strings for ids
        Dim cmp As New SqlClient.SqlCommand
        cmp.Connection = New SqlClient.SqlConnection(CMLibrary.Declares.db.PracticeConnectionString)
        cmp.CommandType = CommandType.Text
        With criteria
            If .Filter = "" Then
                cmp.CommandText = Me.mSQLpmsins & _
                " " & mSQLOrderBy
            Else
                cmp.CommandText = mSQLpmsins & _
                                " where " & .Filter & _
                                " " & mSQLOrderBy
            End If
        End With

        Using StatusBusy As New CMLibrary.StatusBusy("Working ...")
            cmp.Connection.Open()
            Dim dr As Csla.Data.SafeDataReader = New Csla.Data.SafeDataReader(cmp.ExecuteReader)
            While dr.Read
                ' Each practice payer row becomes one child item, so the list holds exactly the
                ' payers returned by this first query, in insName order.
                Me.Add(PayerEdit.GetPayerEdit(dr))
            End While
            cmp.Connection.Close()
            dr.Close()
        End Using

        ' The second query reads from the CM connection, which the code uses without opening it
        ' here.
        Dim cm_comm As Advantage.Data.Provider.AdsCommand = CMLibrary.Declares.db.CMConnection.CreateCommand
        cm_comm.CommandType = CommandType.Text
        With criteria
            If .Filter = "" Then
                cm_comm.CommandText = mSQLInsurance & _
                " " & mSQLOrderBy
            Else
                cm_comm.CommandText = mSQLInsurance & _
                                " where " & .Filter & _
                                " " & mSQLOrderBy
            End If
        End With
        Dim dr1 As Csla.Data.SafeDataReader = New Csla.Data.SafeDataReader(cm_comm.ExecuteReader())
        ' From here, rows in Insur only update items that are already in the list; a carid with no
        ' matching practice payer is skipped and never added.
        Dim iIndex As Integer = -1


        While dr1.Read
            ' The match is made on the carid string against each item's Code, compared exactly, so
            ' differences in case or spacing give -1.
            iIndex = IndexOf(dr1.GetString("carid"))
            If iIndex > -1 Then
                Me.Item(iIndex).UseMCD = dr1.GetBoolean("UseMCD1500")
                Me.Item(iIndex).ValidateDiags = dr1.GetBoolean("validateDiag")
                Me.Item(iIndex).ValidateProcs = dr1.GetBoolean("validateProc")
                Me.Item(iIndex).UseGlobals = dr1.GetBoolean("globals")
                Me.Item(iIndex).UseCCI = dr1.GetBoolean("cci")
                Me.Item(iIndex).UseCommon = dr1.GetBoolean("common")
                Me.Item(iIndex).UseCustom = dr1.GetBoolean("custom")
                Me.Item(iIndex).UserRule = dr1.GetGuidString("UserRuleId")
                ' MarkMeOld is called after every property setter, so it is the last state change
                ' applied to a loaded item.
                Me.Item(iIndex).MarkMeOld()
            End If
        End While

        cmp.Dispose()
        Me.RaiseListChangedEvents = True

    End Sub

    ''' <summary>
    ''' The command is set up on the first call only, when it has no parameters; later calls just
    ''' change the single value. That lets DataPortal_Update reuse one prepared lookup for every
    ''' item.
    ''' </summary>
    Private Function CodeExists(ByRef cmd As Advantage.Data.Provider.AdsCommand, _
                                ByVal sCode As String) As Boolean

        Dim result As Boolean = False
        If cmd.Parameters.Count = 0 Then
            cmd.CommandType = CommandType.Text
            cmd.CommandText = "SELECT Insur.CarId FROM Insur " & _
            "WHERE Insur.CarId = ?"
            cmd.Parameters.Add("?", DbType.String)
        End If
        cmd.Parameters(0).Value = sCode

        Dim obj As Object = cmd.ExecuteScalar

        ' When no row matches, ExecuteScalar returns Nothing; a row with a NULL CarId returns
        ' DBNull; both count as not found.
        If obj IsNot DBNull.Value AndAlso obj IsNot Nothing Then
            result = True
        End If

        Return result

    End Function

    ''' <summary>
    ''' Values are bound by position, so each assignment below must keep the same order as the ?
    ''' placeholders. Code fills both the new Code value and the CarId key, so the row is looked up
    ''' by the item's code.
    ''' </summary>
    Private Sub SQL_Update(ByRef cmd As Advantage.Data.Provider.AdsCommand, ByVal item As PayerEdit)

        If cmd.Parameters.Count = 0 Then
            Dim strSQL As String = "UPDATE Insur SET " & _
                                       "Insur.Code = ?, " & _
                                       "Insur.UseMCD1500 = ?, " & _
                                       "Insur.ValidateProc = ?, " & _
                                       "Insur.ValidateDiag = ?, " & _
                                       "Insur.Globals = ?, " & _
                                       "Insur.CCI = ?, " & _
                                       "Insur.Common = ?, " & _
                                       "Insur.Custom = ?, " & _
                                       "Insur.UserRuleId = ? " & _
                                       "WHERE Insur.CarId = ?"
            cmd.CommandType = CommandType.Text
            cmd.CommandText = strSQL
            cmd.Parameters.Add("?", DbType.String)
            cmd.Parameters.Add("?", DbType.Boolean)
            cmd.Parameters.Add("?", DbType.Boolean)
            cmd.Parameters.Add("?", DbType.Boolean)
            cmd.Parameters.Add("?", DbType.Boolean)
            cmd.Parameters.Add("?", DbType.Boolean)
            cmd.Parameters.Add("?", DbType.Boolean)
            cmd.Parameters.Add("?", DbType.Boolean)
            cmd.Parameters.Add("?", DbType.String)
            cmd.Parameters.Add("?", DbType.String)
        End If
        cmd.Parameters(0).Value = item.Code
        cmd.Parameters(1).Value = item.UseMCD
        cmd.Parameters(2).Value = item.ValidateProcs
        cmd.Parameters(3).Value = item.ValidateDiags
        cmd.Parameters(4).Value = item.UseGlobals
        cmd.Parameters(5).Value = item.UseCCI
        cmd.Parameters(6).Value = item.UseCommon
        cmd.Parameters(7).Value = item.UseCustom
        ' UserRule is stored as its string form in a String parameter.
        cmd.Parameters(8).Value = item.UserRule.ToString
        cmd.Parameters(9).Value = item.Code

        cmd.ExecuteNonQuery()

    End Sub

    ''' <summary>
    ''' The ten positional values must follow the column list order. CarId and Code both receive the
    ''' item's code, which keeps the row findable by CodeExists and SQL_Update later.
    ''' </summary>
    Private Sub SQL_Insert(ByRef cmd As Advantage.Data.Provider.AdsCommand, ByVal item As PayerEdit)

        If cmd.Parameters.Count = 0 Then
            Dim strSQL As String = "INSERT INTO Insur " & _
                                   "(Insur.CarId, Insur.Code, Insur.UseMCD1500, Insur.ValidateProc, Insur.ValidateDiag, " & _
                                         "Insur.Globals, Insur.CCI, Insur.Common, Insur.Custom, Insur.UserRuleId) " & _
                                   "VALUES (?,?,?,?,?,?,?,?,?,?)"
            cmd.CommandType = CommandType.Text
            cmd.CommandText = strSQL
            cmd.Parameters.Add("?", DbType.String)
            cmd.Parameters.Add("?", DbType.String)
            cmd.Parameters.Add("?", DbType.Boolean)
            cmd.Parameters.Add("?", DbType.Boolean)
            cmd.Parameters.Add("?", DbType.Boolean)
            cmd.Parameters.Add("?", DbType.Boolean)
            cmd.Parameters.Add("?", DbType.Boolean)
            cmd.Parameters.Add("?", DbType.Boolean)
            cmd.Parameters.Add("?", DbType.Boolean)
            cmd.Parameters.Add("?", DbType.String)
        End If
        cmd.Parameters(0).Value = item.Code
        cmd.Parameters(1).Value = item.Code
        cmd.Parameters(2).Value = item.UseMCD
        cmd.Parameters(3).Value = item.ValidateProcs
        cmd.Parameters(4).Value = item.ValidateDiags
        cmd.Parameters(5).Value = item.UseGlobals
        cmd.Parameters(6).Value = item.UseCCI
        cmd.Parameters(7).Value = item.UseCommon
        cmd.Parameters(8).Value = item.UseCustom
        cmd.Parameters(9).Value = item.UserRule.ToString

        cmd.ExecuteNonQuery()

    End Sub

    ' called to save changes to the underlying database
    Protected Overrides Sub DataPortal_Update()

        ' Deletes are run before the upserts, and DeletedList is cleared afterward, so a removed
        ' item is not written again on a later save.
        Me.RaiseListChangedEvents = False

        Using prg As New CMLibrary.ProgressWorking
            ' loop through all deleted child objects and have them update the database
            For Each item As PayerEdit In Me.DeletedList
                item.DeleteSelf()
                prg.Tick()
            Next

            ' now that they are deleted, remove them from memory too
            Me.DeletedList.Clear()
            prg.Tick()
            ' Three separate commands are needed because each helper builds its SQL only when its
            ' command has no parameters. If the helpers shared one command, the text prepared by
            ' the first call would be reused for the other kinds of statement.
            Dim cm As Advantage.Data.Provider.AdsCommand = CMLibrary.Declares.db.CMConnection.CreateCommand
            Dim cmupd As Advantage.Data.Provider.AdsCommand = CMLibrary.Declares.db.CMConnection.CreateCommand
            Dim cmins As Advantage.Data.Provider.AdsCommand = CMLibrary.Declares.db.CMConnection.CreateCommand

            ' add/update any current child objects
            For Each item As PayerEdit In Me
                ' Only dirty items reach the database. Each one is an upsert: UPDATE when Insur
                ' already has its code, otherwise INSERT.
                If item.IsDirty Then
                    ' Make new
                    If CodeExists(cm, item.Code) Then
                        SQL_Update(cmupd, item)
                    Else
                        SQL_Insert(cmins, item)
                    End If
                End If
                ' Every item is marked old, clean or dirty, after the loop has handled it.
                item.MarkMeOld()
            Next
        End Using
        Me.RaiseListChangedEvents = True

    End Sub

#End Region

#Region "Criteria"

    ''' <summary>
    ''' Carries the filter string through DataPortal to DataPortal_Fetch, so it is marked
    ''' Serializable.
    ''' </summary>
    <Serializable()> _
    Private Class Criteria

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

#End Region

End Class
