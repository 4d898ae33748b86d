' Keeps a list of alias rows, each pairing a practice alias with a receiver alias under an alias
' type together with practice, receiver and insurance details, and loads and saves that list
' against the Aliases table. Fetch rebuilds the list from the table. Update first prunes duplicate
' and incomplete entries, then replaces the whole table with what is left inside one transaction.
' Duplicate detection uses AliasItem.Matches. MatchCount and Match use a narrower three-field key
' for lookups.
Option Explicit On 

Imports System.Text
Imports System.ComponentModel
Imports Csla
Imports Csla.Data
Imports Advantage.Data.Provider

''' <summary>
''' Items can be bound to UI controls through BindingList, and their order in the list decides which
''' copy of a duplicate survives RemoveDupes.
''' </summary>
Public Class AliasItems
    Inherits BindingList(Of AliasItem)

    ''' <summary>
    ''' Returns True in every state, so any caller that saves only when dirty will always save.
    ''' </summary>
    Public ReadOnly Property IsDirty() As Boolean
        Get
            Return (True)

        End Get
    End Property

    ''' <summary>
    ''' True when more than one entry matches the given item under
    ''' AliasItem.Matches. An item that is already in the list counts itself, so one other match
    ''' is enough.
    ''' </summary>
    ReadOnly Property IsDupe(ByVal myAlias As AliasItem) As Boolean
        Get
            Dim x As Integer
            Dim matches As Integer = 0
            For x = 0 To Count - 1
                If AliasItem.Matches(Me(x), myAlias) Then
                    matches += 1
                End If
                ' Stops scanning as soon as a second match is seen, so large lists with an early
                ' duplicate return quickly.
                If matches > 1 Then
                    Return True
                End If
            Next
            Return (False)
        End Get
    End Property

    ''' <summary>
    ''' Compares only AliasType, Practicealias and Receiveralias, ignoring PracticeID and
    ''' InsuranceCode. It can therefore count entries that IsDupe and Matches treat as distinct; for
    ''' example, two rows differing only in InsuranceCode give a count of 2 here.
    ''' </summary>
    Public Function MatchCount(ByVal aliasType As String, ByVal practiceAlias As String, ByVal receiverAlias As String) As Integer
        Dim x As Integer
        Dim matches As Integer = 0
        For x = 0 To Count - 1
            If Me(x).AliasType = aliasType AndAlso Me(x).Practicealias = practiceAlias AndAlso Me(x).Receiveralias = receiverAlias Then
                matches += 1
            End If
        Next
        Return matches
    End Function

    ''' <summary>
    ''' Uses the same three-field key as MatchCount and returns the lowest-index hit, or Nothing
    ''' when no entry has that key.
    ''' </summary>
    Public Function Match(ByVal aliasType As String, ByVal practiceAlias As String, ByVal receiverAlias As String) As AliasItem
        Dim x As Integer
        For x = 0 To Count - 1
            If Me(x).AliasType = aliasType AndAlso Me(x).Practicealias = practiceAlias AndAlso Me(x).Receiveralias = receiverAlias Then
                Return Me(x)
            End If
        Next
        Return Nothing
    End Function


    Public Sub New()

    End Sub
    Public Sub Fetch()

        ' Clearing first makes a repeated Fetch replace the list rather than append to it.
        Clear()
        Using cmd As AdsCommand = db.CMDBListConnection.CreateCommand
            cmd.CommandType = CommandType.Text
            cmd.CommandText = "Select PracticeID, AliasType, " & _
                "Practicealias, PracticeName, " & _
                "Receiveralias, ReceiverCode, ReceiverName, InsuranceCode, InsuranceName " & _
                "from aliases order by aliasType, receiveralias"
            ' Csla's SafeDataReader yields empty strings for null text columns, so loaded items
            ' keep the non-Nothing string defaults that AliasItem starts with.
            Using SafeDR As New SafeDataReader(cmd.ExecuteReader)
                While SafeDR.Read
                    Dim ali As New AliasItem
                    ali.AliasType = SafeDR.GetString("AliasType")
                    ali.Practicealias = SafeDR.GetString("Practicealias")
                    ali.PracticeID = SafeDR.GetGuidString("PracticeID")
                    ali.PracticeName = SafeDR.GetString("PracticeName")
                    ali.Receiveralias = SafeDR.GetString("Receiveralias")
                    ali.ReceiverCode = SafeDR.GetString("ReceiverCode")
                    ali.ReceiverName = SafeDR.GetString("ReceiverName")
                    ali.InsuranceCode = SafeDR.GetString("InsuranceCode")
                    ali.InsuranceName = SafeDR.GetString("InsuranceName")
                    Me.Add(ali)
                End While
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Saving is a full replace, not a diff: every existing row is deleted and the pruned list is
    ''' inserted, so rows absent from the list are gone after a commit.
    ''' </summary>
    Public Sub Update()
        ' Runs before the transaction opens, so the in-memory list itself shrinks even if the save
        ' later fails and rolls back.
        RemoveDupes()
        Dim trans As AdsTransaction = db.CMDBListConnection.BeginTransaction
        Try
        Using cmd As AdsCommand = db.CMDBListConnection.CreateCommand
            cmd.CommandType = CommandType.Text
            cmd.Transaction = trans
            ' Runs in the same transaction as the inserts, so a failed insert also restores the
            ' deleted rows.
            cmd.CommandText = "Delete from Aliases"
            cmd.ExecuteNonQuery()
            ' Each row gets a fresh ID from NewID() on every save, so row IDs are not stable
            ' across saves.
            cmd.CommandText = "Insert into Aliases (ID, " & _
                "PracticeId, AliasType, Practicealias, PracticeName, " & _
                "Receiveralias, ReceiverCode, ReceiverName, InsuranceCode, InsuranceName) " & _
                "Values (NewID(), @PracticeID, @AliasType, @Practicealias, @PracticeName, " & _
                "                  @Receiveralias, @ReceiverCode, @ReceiverName, @InsuranceCode, @InsuranceName)"
            ' The parameters are added once and only their values change per item, so one command
            ' object serves all the inserts.
            cmd.Parameters.Add("PracticeID", DbType.String)
            cmd.Parameters.Add("AliasType", DbType.String)
            cmd.Parameters.Add("Practicealias", DbType.String)
            cmd.Parameters.Add("PracticeName", DbType.String)
            cmd.Parameters.Add("Receiveralias", DbType.String)
            cmd.Parameters.Add("ReceiverCode", DbType.String)
            cmd.Parameters.Add("ReceiverName", DbType.String)
            cmd.Parameters.Add("InsuranceCode", DbType.String)
            cmd.Parameters.Add("InsuranceName", DbType.String)
            Dim x As Integer
            For x = 0 To Count - 1
                cmd.Parameters.Item("PracticeID").Value = Me(x).PracticeID
                cmd.Parameters.Item("AliasType").Value = Me(x).AliasType
                cmd.Parameters.Item("Practicealias").Value = Me(x).Practicealias
                cmd.Parameters.Item("PracticeName").Value = Me(x).PracticeName
                cmd.Parameters.Item("Receiveralias").Value = Me(x).Receiveralias
                cmd.Parameters.Item("ReceiverCode").Value = Me(x).ReceiverCode
                cmd.Parameters.Item("ReceiverName").Value = Me(x).ReceiverName
                cmd.Parameters.Item("InsuranceCode").Value = Me(x).InsuranceCode
                cmd.Parameters.Item("InsuranceName").Value = Me(x).InsuranceName
                cmd.ExecuteNonQuery()
            Next
        End Using
            trans.Commit()
        Catch
            ' Any failure undoes both the delete and all inserts done so far, and the exception is
            ' rethrown to the caller.
            trans.Rollback()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Walks backwards so that RemoveAt only shifts entries already visited. For two matching items
    ''' at indices 0 and 1, index 1 is checked first, sees 2 matches and is removed, and index 0
    ''' then sees only itself and stays, so the earliest copy is kept.
    ''' </summary>
    Private Sub RemoveDupes()
        Dim x As Integer
        For x = Count - 1 To 0 Step -1
            If IsDupe(Me(x)) Then
                RemoveAt(x)
            End If
        Next
        For x = Count - 1 To 0 Step -1
            ' VB gives And higher precedence than OrElse, so an item is dropped when AliasType is
            ' empty, or when Practicealias and Receiveralias are both empty. An item with only one
            ' of the two aliases empty is kept.
            If String.IsNullOrEmpty(Me(x).AliasType) OrElse String.IsNullOrEmpty(Me(x).Practicealias) And String.IsNullOrEmpty(Me(x).Receiveralias) Then
                RemoveAt(x)
            End If
        Next
    End Sub

End Class


''' <summary>
''' Each property is a plain backing-field wrapper. The strings start as empty text rather than
''' Nothing.
''' </summary>
Public Class AliasItem
    Implements PMS.IAliasItem

    ''' <summary>
    ''' A new item gets its own random PracticeID unless one is assigned, so two fresh items never
    ''' satisfy Matches with each other.
    ''' </summary>
    Private mPracticeID As Guid = Guid.NewGuid
    Public Property PracticeID() As Guid Implements PMS.IAliasItem.PracticeID
        Get
            Return mPracticeID
        End Get
        Set(ByVal value As Guid)
            mPracticeID = value
        End Set
    End Property
    Private mPracticeName As String = ""
    Public Property PracticeName() As String Implements PMS.IAliasItem.PracticeName
        Get
            Return mPracticeName
        End Get
        Set(ByVal value As String)
            mPracticeName = value
        End Set
    End Property
    Private mAliasType As String = ""

    Public Property AliasType() As String Implements PMS.IAliasItem.AliasType
        Get
            Return mAliasType
        End Get
        Set(ByVal value As String)
            mAliasType = value
        End Set
    End Property
    Private mPracticealias As String = ""

    Public Property Practicealias() As String Implements PMS.IAliasItem.Practicealias
        Get
            Return mPracticealias
        End Get
        Set(ByVal value As String)
            mPracticealias = value
        End Set
    End Property
    Private mReceiveralias As String = ""

    Public Property Receiveralias() As String Implements PMS.IAliasItem.Receiveralias
        Get
            Return mReceiveralias
        End Get
        Set(ByVal value As String)
            mReceiveralias = value
        End Set
    End Property
    Private mReceiverCode As String = ""

    Public Property ReceiverCode() As String Implements PMS.IAliasItem.ReceiverCode
        Get
            Return mReceiverCode
        End Get
        Set(ByVal value As String)
            mReceiverCode = value
        End Set
    End Property
    Private mReceiverName As String = ""

    Public Property ReceiverName() As String Implements PMS.IAliasItem.ReceiverName
        Get
            Return mReceiverName
        End Get
        Set(ByVal value As String)
            mReceiverName = value
        End Set
    End Property
    Private mInsuranceCode As String = ""

    Public Property InsuranceCode() As String Implements PMS.IAliasItem.InsuranceCode
        Get
            Return mInsuranceCode
        End Get
        Set(ByVal value As String)
            mInsuranceCode = value
        End Set
    End Property
    Private mInsuranceName As String = ""

    Public Property InsuranceName() As String Implements PMS.IAliasItem.InsuranceName
        Get
            Return mInsuranceName
        End Get
        Set(ByVal value As String)
            mInsuranceName = value
        End Set
    End Property

    Private mSelected As PMS.IAliasItem
    ''' <summary>
    ''' Equality for duplicate detection covers PracticeID, AliasType, Practicealias, Receiveralias
    ''' and InsuranceCode only. Names and ReceiverCode are ignored, so rows differing only in them
    ''' count as duplicates. Both arguments must be non-Nothing, since their properties are read
    ''' directly.
    ''' </summary>
    Public Shared Function Matches(ByVal aliasOne As PMS.IAliasItem, ByVal aliasTwo As PMS.IAliasItem) As Boolean
        If aliasOne.PracticeID = aliasTwo.PracticeID AndAlso aliasOne.AliasType = aliasTwo.AliasType AndAlso _
        aliasOne.Practicealias = aliasTwo.Practicealias AndAlso aliasOne.Receiveralias = aliasTwo.Receiveralias _
        AndAlso aliasOne.InsuranceCode = aliasTwo.InsuranceCode Then
            Return True
        Else
            Return False
        End If
    End Function

End Class
