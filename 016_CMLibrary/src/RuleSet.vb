Imports System.IO
Imports Csla
Imports Csla.Data

''' <summary>
''' The sets of claim-edit rules (missing from the tree; written from their users in 016
''' Database.Versions and 005 ClaimEditRunner), kept in the RuleSets and Rules tables of the CM database
''' list (CMDBList). A rule's text is the script the claim editor compiles.
''' </summary>
<Serializable()> Public Class RuleSets
    Inherits BusinessListBase(Of RuleSets, RuleSet)

    Private Sub New()
    End Sub

    Public Shared Function NewRuleSets() As RuleSets
        Return New RuleSets
    End Function

    ''' <summary>filter is the text of a WHERE clause over RuleSets; "" lists them all.</summary>
    Public Shared Function GetRuleSets(ByVal filter As String) As RuleSets
        Return DataPortal.Fetch(Of RuleSets)(filter)
    End Function

    ''' <summary>The set with this ID (a Guid) or description (a String), or Nothing.</summary>
    Public Function GetItem(ByVal key As Object) As RuleSet
        For Each rs As RuleSet In Me
            If TypeOf key Is Guid Then
                If rs.ID = CType(key, Guid) Then Return rs
            ElseIf String.Compare(rs.Description, CStr(key), True) = 0 Then
                Return rs
            End If
        Next
        Return Nothing
    End Function

    Private Sub DataPortal_Fetch(ByVal filter As String)
        RaiseListChangedEvents = False
        Using cmd As IDbCommand = db.CMDBListConnection.CreateCommand
            cmd.CommandText = "SELECT * FROM RuleSets" & If(String.IsNullOrEmpty(filter), "", " WHERE " & filter)
            Using dr As New SafeDataReader(cmd.ExecuteReader)
                While dr.Read
                    Add(RuleSet.GetRuleSet(dr))
                End While
            End Using
        End Using
        For Each rs As RuleSet In Me
            rs.FetchRules()
        Next
        RaiseListChangedEvents = True
    End Sub

    Protected Overrides Sub DataPortal_Update()
        RaiseListChangedEvents = False
        For Each rs As RuleSet In DeletedList
            rs.DeleteSelf()
        Next
        DeletedList.Clear()
        For Each rs As RuleSet In Me
            If rs.IsNew Then
                rs.Insert()
            ElseIf rs.IsDirty Then
                rs.Update()
            End If
        Next
        RaiseListChangedEvents = True
    End Sub

End Class

''' <summary>A named set of rules.</summary>
<Serializable()> Public Class RuleSet
    Inherits BusinessBase(Of RuleSet)

    Private mID As Guid = Guid.NewGuid
    Private mDescription As String = ""
    Private ReadOnly mRules As New List(Of Rule)

    Protected Overrides Function GetIdValue() As Object
        Return mID
    End Function

    Public Property ID() As Guid
        Get
            Return mID
        End Get
        Set(ByVal value As Guid)
            mID = value
            PropertyHasChanged()
        End Set
    End Property

    Public Property Description() As String
        Get
            Return mDescription
        End Get
        Set(ByVal value As String)
            mDescription = value
            PropertyHasChanged()
        End Set
    End Property

    Public ReadOnly Property myRules() As List(Of Rule)
        Get
            Return mRules
        End Get
    End Property

    Public Sub MarkMeNew()
        MarkNew()
    End Sub

    Private Sub New()
        MarkAsChild()
    End Sub

    ''' <summary>
    ''' A set read from a rule-set file: the first line is the set's description; each rule starts
    ''' with a line "[Rule] description" and its script is the lines up to the next rule.
    ''' Nothing when the file holds no set.
    ''' </summary>
    Public Shared Function ImportFromFile(ByVal fileName As String) As RuleSet
        Dim lines As String() = File.ReadAllLines(fileName)
        If lines.Length = 0 Then Return Nothing
        Dim rs As New RuleSet
        rs.mDescription = lines(0).Trim
        Dim current As Rule = Nothing
        For i As Integer = 1 To lines.Length - 1
            If lines(i).StartsWith("[Rule]") Then
                current = New Rule(Guid.NewGuid, lines(i).Substring(6).Trim, "")
                rs.mRules.Add(current)
            ElseIf current IsNot Nothing Then
                current.Script &= If(current.Script = "", "", vbCrLf) & lines(i)
            End If
        Next
        Return rs
    End Function

    Friend Shared Function GetRuleSet(ByVal dr As SafeDataReader) As RuleSet
        Dim rs As New RuleSet
        rs.mID = dr.GetGuidString("RuleSet_ID")
        rs.mDescription = dr.GetString("Description")
        rs.MarkOld()
        Return rs
    End Function

    Friend Sub FetchRules()
        Using cmd As IDbCommand = db.CMDBListConnection.CreateCommand
            cmd.CommandText = "SELECT * FROM Rules WHERE RuleSet_ID = ?"
            CMPractice.AddParameter(cmd, mID.ToString)
            Using dr As New SafeDataReader(cmd.ExecuteReader)
                While dr.Read
                    mRules.Add(New Rule(dr.GetGuidString("Rule_ID"), dr.GetString("Description"), dr.GetString("Script")))
                End While
            End Using
        End Using
    End Sub

    Friend Sub Insert()
        Using cmd As IDbCommand = db.CMDBListConnection.CreateCommand
            cmd.CommandText = "INSERT INTO RuleSets (RuleSet_ID, Description) VALUES (?, ?)"
            CMPractice.AddParameter(cmd, mID.ToString)
            CMPractice.AddParameter(cmd, mDescription)
            cmd.ExecuteNonQuery()
        End Using
        SaveRules()
        MarkOld()
    End Sub

    Friend Sub Update()
        Using cmd As IDbCommand = db.CMDBListConnection.CreateCommand
            cmd.CommandText = "UPDATE RuleSets SET Description = ? WHERE RuleSet_ID = ?"
            CMPractice.AddParameter(cmd, mDescription)
            CMPractice.AddParameter(cmd, mID.ToString)
            cmd.ExecuteNonQuery()
        End Using
        SaveRules()
        MarkOld()
    End Sub

    Friend Sub DeleteSelf()
        DeleteRules()
        Using cmd As IDbCommand = db.CMDBListConnection.CreateCommand
            cmd.CommandText = "DELETE FROM RuleSets WHERE RuleSet_ID = ?"
            CMPractice.AddParameter(cmd, mID.ToString)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Private Sub SaveRules()
        DeleteRules()
        For Each r As Rule In mRules
            Using cmd As IDbCommand = db.CMDBListConnection.CreateCommand
                cmd.CommandText = "INSERT INTO Rules (Rule_ID, RuleSet_ID, Description, Script) VALUES (?, ?, ?, ?)"
                CMPractice.AddParameter(cmd, r.ID.ToString)
                CMPractice.AddParameter(cmd, mID.ToString)
                CMPractice.AddParameter(cmd, r.Description)
                CMPractice.AddParameter(cmd, r.Script)
                cmd.ExecuteNonQuery()
            End Using
        Next
    End Sub

    Private Sub DeleteRules()
        Using cmd As IDbCommand = db.CMDBListConnection.CreateCommand
            cmd.CommandText = "DELETE FROM Rules WHERE RuleSet_ID = ?"
            CMPractice.AddParameter(cmd, mID.ToString)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

End Class

''' <summary>One rule: a description and the script that checks a claim.</summary>
<Serializable()> Public Class Rule
    Private ReadOnly mID As Guid
    Private ReadOnly mDescription As String
    Friend Script As String

    Friend Sub New(ByVal id As Guid, ByVal description As String, ByVal script As String)
        mID = id
        mDescription = description
        Me.Script = script
    End Sub

    Public ReadOnly Property ID() As Guid
        Get
            Return mID
        End Get
    End Property

    Public ReadOnly Property Description() As String
        Get
            Return mDescription
        End Get
    End Property

    ''' <summary>The rule's script.</summary>
    Public Overrides Function ToString() As String
        Return Script
    End Function
End Class
