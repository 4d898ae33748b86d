Imports System
Imports Csla
Imports Csla.Validation
Imports CMLibrary.Validation


Public Class DeductibleCodePickList
    Inherits NameValueListBase(Of String, String)

#Region " Factory Methods "

    Private Shared mList As DeductibleCodePickList
    Public Shared Function GetList() As DeductibleCodePickList

        ' Only the first call hits the database; later calls share the same list until
        ' InvalidateCache clears it.
        If mList Is Nothing Then
            mList = DataPortal.Fetch(Of DeductibleCodePickList)(New NameValueListBase(Of String, String).Criteria(GetType(DeductibleCodePickList)))
        End If
        Return mList

    End Function

    Public Shared Sub InvalidateCache()

        mList = Nothing

    End Sub

    Private Sub New()
        ' prevent direct creation
        ' If supporting parent child relationship,
        ' this constructor will be marked protected
    End Sub

#End Region

#Region " Data Access "

    Protected Overrides Sub DataPortal_Fetch(ByVal criteria As Object)

        Me.RaiseListChangedEvents = False
        ' The list must be writable while rows are added; it is locked again after the load.
        Me.IsReadOnly = False
        Dim cm As New System.Data.SqlClient.SqlCommand
        cm.Connection = New System.Data.SqlClient.SqlConnection(CMLibrary.Declares.db.PracticeConnectionString)
        cm.CommandType = CommandType.Text
        ' NULLIF turns a blank benefit type into NULL, and ISNULL then drops the separator,
        ' so a blank or missing type shows the code alone instead of a code with a trailing
        ' space.
        cm.CommandText = "SELECT code_number, code_number + ISNULL(' ' + NULLIF (type_of_ben, ''), '') as [Code Number] FROM ben"
        Try
            cm.Connection.Open()
            Dim dr As Csla.Data.SafeDataReader = New Csla.Data.SafeDataReader(cm.ExecuteReader)
            Try
                Do While dr.Read
                    Me.Add(New NameValuePair(dr.GetString(0), dr.GetString(1)))
                Loop
            Finally
                dr.Close()
            End Try
        Finally
            cm.Connection.Close()
            cm.Connection.Dispose()
            cm.Dispose()
        End Try
        Me.IsReadOnly = True
        Me.RaiseListChangedEvents = True

    End Sub

#End Region

End Class
