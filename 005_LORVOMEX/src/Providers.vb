Imports System.Data.SqlClient
Imports Csla.Data

''' <summary>
''' The practice's own (rendering and billing) providers: the rows of pmPartners in the practice SQL
''' Server database, ordered by last name as ReferringPickList lists them. New rows are added at the
''' end; rows are not deleted.
''' </summary>
<Serializable()> _
Public Class Providers
    Inherits Csla.BusinessListBase(Of Providers, Provider)

#Region " Factory Methods "

    Public Shared Function GetProviders() As Providers
        Return Csla.DataPortal.Fetch(Of Providers)(New Criteria())
    End Function

    <Serializable()> _
    Private Class Criteria
    End Class

    Private Sub New()
        AllowNew = True
    End Sub

    ''' <summary>A new row of the grid: a new provider, added to the list.</summary>
    Protected Overrides Function AddNewCore() As Object
        Dim item As Provider = Provider.NewProvider()
        Add(item)
        Return item
    End Function

#End Region

#Region " Data Access Portal"

    Private Overloads Sub DataPortal_Fetch(ByVal criteria As Criteria)
        RaiseListChangedEvents = False
        Using cm As New SqlCommand("SELECT p_Auto_Key, p_lname, p_fname, p_initial FROM pmPartners ORDER BY p_lname",
                                   New SqlConnection(CMLibrary.Declares.db.PracticeConnectionString))
            cm.Connection.Open()
            Using dr As New SafeDataReader(cm.ExecuteReader)
                Do While dr.Read
                    Add(Provider.GetProvider(dr))
                Loop
            End Using
            cm.Connection.Close()
        End Using
        RaiseListChangedEvents = True
    End Sub

    Protected Overrides Sub DataPortal_Update()
        RaiseListChangedEvents = False
        For Each child As Provider In Me
            If child.IsNew Then
                child.Insert(Me)
            ElseIf child.IsDirty Then
                child.Update(Me)
            End If
        Next
        RaiseListChangedEvents = True
    End Sub

#End Region

End Class
