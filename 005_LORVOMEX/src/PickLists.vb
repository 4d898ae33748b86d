Imports System
''' <summary>
''' Holds a fixed mapping of insurance type codes 0–9 to names. The list is built once and then
''' cached in a shared field, and code 5 has an empty name.
''' </summary>
<Serializable()> _
Public Class InsuranceTypePickList
    Inherits Csla.NameValueListBase(Of Integer, String)

#Region " Business Methods "

    Private Shared mList As InsuranceTypePickList

    Public Shared Function GetList() As InsuranceTypePickList

        If mList Is Nothing Then
            mList = Csla.DataPortal.Fetch(Of InsuranceTypePickList)(New Csla.NameValueListBase(Of Integer, String).Criteria(GetType(InsuranceTypePickList)))
        End If

        Return mList

    End Function

#End Region

#Region " Data Access "

    Private Sub New()
        ' Prevent direct creation.
    End Sub
    ''' <summary>
    ''' Change events are suppressed and read-only is lifted while the pairs are added. Both are
    ''' then restored, so callers receive a read-only list.
    ''' </summary>
    Protected Overrides Sub DataPortal_Fetch(ByVal criteria As Object)
        RaiseListChangedEvents = False
        IsReadOnly = False


        Add(New NameValuePair(0, "Primary"))
        Add(New NameValuePair(1, "Secondary"))
        Add(New NameValuePair(2, "Tertiary"))
        Add(New NameValuePair(3, "Workers Compensation"))
        Add(New NameValuePair(4, "Auto"))
        Add(New NameValuePair(5, ""))
        Add(New NameValuePair(6, "Patient"))
        Add(New NameValuePair(7, "Capitation"))
        Add(New NameValuePair(8, "Civilian"))
        Add(New NameValuePair(9, "Military"))

        RaiseListChangedEvents = True
        IsReadOnly = True
        RaiseListChangedEvents = True

    End Sub

#End Region

End Class

''' <summary>
''' Lists license IDs from pmslicenses, with each ID serving as both key and display value.
''' </summary>
<Serializable()> _
Public Class LocationPickList
    Inherits Csla.NameValueListBase(Of String, String)

#Region " Business Methods "

    Private Shared mList As LocationPickList

    Public Shared Function GetList() As LocationPickList

        ' Every call refetches from the database and overwrites the shared field. InvalidateCache
        ' only clears that field.
        mList = Csla.DataPortal.Fetch(Of LocationPickList)(New Csla.NameValueListBase(Of String, String).Criteria(GetType(LocationPickList)))

        Return mList

    End Function

    Public Shared Sub InvalidateCache()

        mList = Nothing

    End Sub

#End Region

#Region " Data Access "

    Private Sub New()
        ' Prevent direct creation.
    End Sub
    ''' <summary>
    ''' The connection uses db.PracticeConnectionString as it stands at fetch time, so it reflects
    ''' whatever Login last set. Csla's SafeDataReader returns empty strings for null columns
    ''' instead of throwing.
    ''' </summary>
    Protected Overrides Sub DataPortal_Fetch(ByVal criteria As Object)
        Dim cmd As New SqlClient.SqlCommand
        Dim dr As Csla.Data.SafeDataReader
        'use license ID to compile picklist
        RaiseListChangedEvents = False
        IsReadOnly = False
        cmd.Connection = New SqlClient.SqlConnection(CMLibrary.Declares.db.PracticeConnectionString)
        cmd.CommandType = CommandType.Text
        cmd.CommandText = "select licenseid, licenseid from pmslicenses"
        cmd.Connection.Open()
        dr = New Csla.Data.SafeDataReader(cmd.ExecuteReader)
        While dr.Read()
            Add(New NameValuePair(dr.GetString(0), dr.GetString(1)))
        End While
        cmd.Connection.Close()
        dr.Close()
        cmd.Dispose()

        IsReadOnly = True
        RaiseListChangedEvents = True

    End Sub

#End Region

End Class
