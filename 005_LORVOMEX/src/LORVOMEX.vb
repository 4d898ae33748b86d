' Builds two read-only name/value pick lists from the practice database through the CSLA data
' portal. Each class can be created only through its shared GetList, which calls DataPortal.Fetch
' and lands in the class's DataPortal_Fetch override. That override unlocks the list and reads
' rows with a SafeDataReader, adding one pair per row. It then locks the list again and turns
' list-changed events back on.
Imports CMLibrary
Imports Csla
Imports Csla.Data
Imports System.Data.SqlClient


<Serializable()> Public Class ReceiverSentList
    Inherits Csla.NameValueListBase(Of String, String)

#Region " Business Methods "

    Private Shared mList As ReceiverSentList

    ''' <summary>
    ''' Fetches from the database on every call; mList just holds the most recent result.
    ''' </summary>
    Public Shared Function GetList() As ReceiverSentList
        mList = DataPortal.Fetch(Of ReceiverSentList)(New Criteria(GetType(ReceiverSentList)))
        Return mList
    End Function


#End Region

#Region " Constructor "

    Private Sub New()

        ' force use of shared GetList method.
        ' you can add other factory methods as needed.
    End Sub

#End Region

#Region " Data Access "

    Protected Overrides Sub DataPortal_Fetch(ByVal criteria As Object)
        ' Events are suppressed and the read-only lock lifted so Add can run during loading; both
        ' are restored once all rows are added.
        RaiseListChangedEvents = False
        IsReadOnly = False

        Dim cm As New SqlClient.SqlCommand
        cm.Connection = New SqlConnection(Declares.db.PracticeConnectionString)

        cm.CommandType = CommandType.Text
        cm.CommandText = "SELECT DISTINCT sd_letterSendTo FROM seModelDocs WHERE sd_letterSendTo IS NOT NULL ORDER BY sd_letterSendTo"

        Dim dr As SafeDataReader = Nothing
        Dim item As String

        Try
        cm.Connection.Open()
        dr = New SafeDataReader(cm.ExecuteReader)
        While dr.Read
            item = dr.GetString(0).Trim
            ' The trimmed check skips empty or whitespace-only values, but the pair stores the
            ' untrimmed text as both key and value.
            If Not String.IsNullOrEmpty(item) Then Add(New NameValuePair(dr.GetString(0), dr.GetString(0)))
        End While

        Finally
        ' The finally block releases the connection, reader and command even if the query throws.
        cm.Connection.Close()
        If dr IsNot Nothing Then dr.Close()
        cm.Dispose()
        End Try

        IsReadOnly = True
        RaiseListChangedEvents = True
    End Sub

#End Region

End Class


<Serializable()> Public Class ReferringPickList
    Inherits Csla.NameValueListBase(Of String, String)

#Region " Business Methods "

    Private Shared mList As ReferringPickList

    Public Shared Function GetList() As ReferringPickList
        mList = DataPortal.Fetch(Of ReferringPickList)(New Criteria(GetType(ReferringPickList)))
        Return mList
    End Function

    ''' <summary>
    ''' Clears the stored list; GetList still goes to the database on its next call either way.
    ''' </summary>
    Public Shared Sub InvalidateCache()
        mList = Nothing
    End Sub

#End Region

#Region " Constructor "

    Private Sub New()

        ' force use of shared GetList method.
        ' you can add other factory methods as needed.
    End Sub

#End Region

#Region " Data Access "

    Protected Overrides Sub DataPortal_Fetch(ByVal criteria As Object)
        RaiseListChangedEvents = False
        IsReadOnly = False

        Dim connection As New SqlClient.SqlCommand
        connection.Connection = New SqlConnection(Declares.db.PracticeConnectionString)

        connection.CommandType = CommandType.Text
        ' isnull turns missing name parts into empty text, so a partner with only the first name
        ' Ann shows as ", Ann " under its p_Auto_Key.
        connection.CommandText = "SELECT p_Auto_Key, isnull(p_lname,'') + ', ' + " _
        & "isnull(p_fname,'') + ' ' + isnull(p_initial,'') " _
        & "FROM pmPartners ORDER BY p_lname"

        Dim dr As SafeDataReader

        connection.Connection.Open()
        dr = New SafeDataReader(connection.ExecuteReader)
        While dr.Read
            Add(New NameValuePair(dr.GetString(0), dr.GetString(1)))
        End While

        connection.Connection.Close()
        dr.Close()
        connection.Dispose()

        IsReadOnly = True
        RaiseListChangedEvents = True
    End Sub

#End Region

End Class
