Imports System.ComponentModel
Imports Csla.Data
Imports CMLibrary
Imports CMLibrary.Declares

''' <summary>
''' The communication sessions kept in the practice's CM database (tblSession, one row per ID), as
''' an editable list. It remembers what the table held when it was read or last saved, so IsDirty
''' compares with that and Save writes only the sessions removed, added or changed since.
''' </summary>
Public Class Sessions
    Inherits BindingList(Of Session)

    ''' <summary>The stored sessions by ID: Name, Receiver, Address and UserName.</summary>
    Private ReadOnly mSaved As New Dictionary(Of Guid, String())

    Private Sub New()
    End Sub

    Public Shared Function GetList() As Sessions
        Dim list As New Sessions
        Using cm As Advantage.Data.Provider.AdsCommand = db.CMConnection.CreateCommand
            cm.CommandText = "SELECT ID, Name, Receiver, Address, UserName FROM tblSession ORDER BY Receiver, Name"
            Using dr As New SafeDataReader(cm.ExecuteReader)
                While dr.Read
                    Dim s As New Session With {.ID = New Guid(dr.GetString("ID").Trim), .Name = dr.GetString("Name").Trim,
                        .Receiver = dr.GetString("Receiver").Trim, .Address = dr.GetString("Address").Trim, .UserName = dr.GetString("UserName").Trim}
                    list.Add(s)
                    list.mSaved(s.ID) = Values(s)
                End While
            End Using
        End Using
        Return list
    End Function

    Private Shared Function Values(ByVal s As Session) As String()
        Return {If(s.Name, ""), If(s.Receiver, ""), If(s.Address, ""), If(s.UserName, "")}
    End Function

    Public ReadOnly Property IsDirty() As Boolean
        Get
            Return Count <> mSaved.Count OrElse Me.Any(Function(s) Not mSaved.ContainsKey(s.ID) OrElse Not mSaved(s.ID).SequenceEqual(Values(s)))
        End Get
    End Property

    Public Sub Save()
        Dim ids As New HashSet(Of Guid)(Me.Select(Function(s) s.ID))
        For Each id As Guid In mSaved.Keys.Where(Function(k) Not ids.Contains(k)).ToList
            Execute("DELETE FROM tblSession WHERE ID = ?", id.ToString)
            mSaved.Remove(id)
        Next
        For Each s As Session In Me
            Dim v() As String = Values(s)
            If Not mSaved.ContainsKey(s.ID) Then
                Execute("INSERT INTO tblSession (ID, Name, Receiver, Address, UserName) VALUES (?, ?, ?, ?, ?)", s.ID.ToString, v(0), v(1), v(2), v(3))
            ElseIf Not mSaved(s.ID).SequenceEqual(v) Then
                Execute("UPDATE tblSession SET Name = ?, Receiver = ?, Address = ?, UserName = ? WHERE ID = ?", v(0), v(1), v(2), v(3), s.ID.ToString)
            End If
            mSaved(s.ID) = v
        Next
    End Sub

    Private Shared Sub Execute(ByVal sql As String, ByVal ParamArray values() As Object)
        Using cm As Advantage.Data.Provider.AdsCommand = db.CMConnection.CreateCommand
            cm.CommandText = sql
            For Each value As Object In values
                Dim p As IDataParameter = cm.CreateParameter
                p.Value = value
                cm.Parameters.Add(p)
            Next
            cm.ExecuteNonQuery()
        End Using
    End Sub

End Class
