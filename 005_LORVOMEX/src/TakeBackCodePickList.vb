' Loads reversal codes and their descriptions from the practice database into a read-only
' key/value list through the CSLA data portal. GetList runs a fresh fetch on each call and stores
' the result in a shared field, and InvalidateCache sets that field to Nothing.
Imports System.Data.SqlClient
Imports Csla
Imports Csla.Data

Public Class TakeBackCodePickList
    Inherits NameValueListBase(Of String, String)

#Region " Business Methods "

    Private Shared mList As TakeBackCodePickList

#End Region

#Region " Factory Methods "

    Public Shared Function GetList() As TakeBackCodePickList

        mList = DataPortal.Fetch(Of TakeBackCodePickList)(New Criteria(GetType(TakeBackCodePickList)))
        Return mList

    End Function

    Public Shared Sub InvalidateCache()

        mList = Nothing

    End Sub

    Private Sub New()
        ' prevent direct creation
    End Sub

#End Region

#Region " Data Access "

    Protected Overrides Sub DataPortal_Fetch(ByVal criteria As Object)

        ' Editing and change events are turned off while rows are added and turned back on
        ' afterwards, so callers get a read-only list and no per-row notifications.
        RaiseListChangedEvents = False
        IsReadOnly = False
        Dim cmd As New SqlCommand
        Dim dr As SafeDataReader = Nothing
        Try
            cmd.Connection = New SqlConnection(CMLibrary.Declares.db.PracticeConnectionString)
            cmd.CommandType = CommandType.Text
            cmd.CommandText = "SELECT DISTINCT ReversalCode, Description FROM Reversal ORDER  BY ReversalCode"
            cmd.Connection.Open()
            dr = New SafeDataReader(cmd.ExecuteReader)
            While dr.Read
                ' The code becomes the key and the description the value. DISTINCT covers both
                ' columns, so one code with two descriptions yields two pairs.
                Me.Add(New NameValuePair(dr.GetString(0), dr.GetString(1)))
            End While
        Finally
            If dr IsNot Nothing Then dr.Close()
            If cmd.Connection IsNot Nothing Then cmd.Connection.Close()

            cmd.Dispose()
        End Try
        IsReadOnly = True
        RaiseListChangedEvents = True

    End Sub

#End Region

End Class
