Imports System.Data.SqlClient
Imports Csla.Data

''' <summary>
''' The parent list of PIN: the provider IDs per practice address and payer in
''' [CustomerData].[dbo].[Payer_Address], with the address and payer names. The children are saved
''' through their Insert, Update and DeleteSelf; a new address/payer pair that PIN.Exists finds
''' already stored is refused before anything is written. PIN's roles decide who may view, add and
''' change.
''' </summary>
<Serializable()> _
Public Class PINs
    Inherits Csla.BusinessListBase(Of PINs, PIN)

#Region " Factory Methods "

    Public Shared Function GetPINs() As PINs
        Return Csla.DataPortal.Fetch(Of PINs)(New Criteria())
    End Function

    <Serializable()> _
    Private Class Criteria
    End Class

    Private Sub New()
        AllowNew = True
    End Sub

    ''' <summary>A new row of the grid: PIN.NewPIN, which refuses a user who may not add.</summary>
    Protected Overrides Function AddNewCore() As Object
        Dim item As PIN = PIN.NewPIN()
        Add(item)
        Return item
    End Function

#End Region

#Region " Data Access Portal"

    Private Overloads Sub DataPortal_Fetch(ByVal criteria As Criteria)
        RaiseListChangedEvents = False
        Using cm As New SqlCommand("SELECT pa.Addresscode, pa.Insurancecode, pa.Insurer_ID, pa.IDQualifier, " &
                                   "i.Insurancename AS insurancename, a.addressName AS addressname " &
                                   "FROM [CustomerData].[dbo].[Payer_Address] pa " &
                                   "LEFT JOIN Insurers i ON i.insurancecode = pa.Insurancecode " &
                                   "LEFT JOIN PracticeAddresses a ON a.addresscode = pa.Addresscode " &
                                   "ORDER BY pa.Addresscode, pa.Insurancecode",
                                   New SqlConnection(CMLibrary.Declares.db.PracticeConnectionString))
            cm.Connection.Open()
            Using dr As New SafeDataReader(cm.ExecuteReader)
                Do While dr.Read
                    Add(PIN.GetPIN(dr))
                Loop
            End Using
            cm.Connection.Close()
        End Using
        RaiseListChangedEvents = True
    End Sub

    Protected Overrides Sub DataPortal_Update()
        For Each child As PIN In Me
            If child.IsNew AndAlso PIN.Exists(child.AddressCode, child.InsuranceCode) Then
                Throw New InvalidOperationException(child.ToString & " already has a PIN.")
            End If
        Next
        RaiseListChangedEvents = False
        For Each childDeleted As PIN In DeletedList
            childDeleted.DeleteSelf()
        Next
        DeletedList.Clear()
        For Each child As PIN In Me
            If child.IsNew Then
                child.Insert(Me)
                PIN.FetchNames(child)
            ElseIf child.IsDirty Then
                child.Update(Me)
            End If
        Next
        RaiseListChangedEvents = True
    End Sub

#End Region

End Class
