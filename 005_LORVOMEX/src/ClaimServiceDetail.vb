Imports Csla.Data

''' <summary>
''' Read-only item of ClaimServiceDetails: one row of vw_OBTreeDetails, identified by its
''' DetailNumber under the tree header's ClaimServiceNumber.
''' </summary>
<Serializable()> _
Public Class ClaimServiceDetail
    Inherits Csla.ReadOnlyBase(Of ClaimServiceDetail)

#Region " Business Methods "

    Private mClaimServiceNumber As Integer
    Private mDetailNumber As Integer

    Public ReadOnly Property ClaimServiceNumber() As Integer
        Get
            Return mClaimServiceNumber
        End Get
    End Property

    Public ReadOnly Property DetailNumber() As Integer
        Get
            Return mDetailNumber
        End Get
    End Property

    Protected Overrides Function GetIdValue() As Object
        Return mDetailNumber
    End Function

#End Region

#Region " Factory Methods "

    Friend Shared Function GetClaimServiceDetail(ByVal dr As SafeDataReader) As ClaimServiceDetail
        Return New ClaimServiceDetail(dr)
    End Function

    Private Sub New(ByVal dr As SafeDataReader)
        Fetch(dr)
    End Sub

#End Region

#Region " Data Access "

    Private Sub Fetch(ByVal dr As SafeDataReader)
        mClaimServiceNumber = dr.GetInt32("ClaimServiceNumber")
        mDetailNumber = dr.GetInt32("DetailNumber")
    End Sub

#End Region

End Class
