Imports Csla
Imports Csla.Data
Imports CMLibrary
Imports CMLibrary.Declares

''' <summary>
''' A receiver (clearing house or batch processor) that claims, status and eligibility requests
''' are sent to and inbound reports come from, kept in the practice's CM database (tblReceiver,
''' one row per Code). GetReceiver returns a new, empty receiver when no row has the code, so
''' callers test IsNew to learn that the receiver does not exist.
''' </summary>
<Serializable()> _
Public Class Receiver
    Inherits BusinessBase(Of Receiver)

#Region " Business Methods "

    Private mCode As String = ""
    Private mName As String = ""
    Private mClaimNumberFormat As String = ""
    <NonSerialized()> Private mFound As Boolean

    Public ReadOnly Property Code() As String
        Get
            Return mCode
        End Get
    End Property

    Public ReadOnly Property Name() As String
        Get
            Return mName
        End Get
    End Property

    ''' <summary>
    ''' How the receiver returns the claim number: one of the names Posting.FormatClaimNumber
    ''' reads for responses ("Alphanumeric", "Numeric", "Numeric No Prefix 0", "Numeric No Prefix
    ''' >0") or one of R835ClaimNumberFormat for remittances.
    ''' </summary>
    Public ReadOnly Property ClaimNumberFormat() As String
        Get
            Return mClaimNumberFormat
        End Get
    End Property

    Protected Overrides Function GetIdValue() As Object
        Return mCode
    End Function

#End Region

#Region " Factory Methods "

    Public Shared Function GetReceiver(ByVal code As String) As Receiver
        Dim rcvr As Receiver = DataPortal.Fetch(Of Receiver)(New Criteria(code))
        If Not rcvr.mFound Then rcvr.MarkNew()
        Return rcvr
    End Function

    Private Sub New()
    End Sub

    ''' <summary>The receiver as a one-row table "Receiver" with a column per text property.</summary>
    Public Shared Function ToDataTable(ByVal rcvr As Receiver) As MapDataTable
        Dim dt As New MapDataTable("Receiver")
        Dim row As DataRow = dt.NewRow
        For Each p As Reflection.PropertyInfo In TextProperties()
            dt.Columns.Add(p.Name, GetType(String))
            row(p.Name) = p.GetValue(rcvr, Nothing)
        Next
        dt.Rows.Add(row)
        Return dt
    End Function

    ''' <summary>Adds the receiver to a schema as an object table "Receiver" (Schema.AddObjectTable).</summary>
    Public Shared Sub AddToSchema(ByVal schema As Schema, ByVal rcvr As Object)
        schema.AddObjectTable("Receiver", "RC", rcvr)
    End Sub

    Private Shared Function TextProperties() As List(Of Reflection.PropertyInfo)
        Dim list As New List(Of Reflection.PropertyInfo)
        For Each p As Reflection.PropertyInfo In GetType(Receiver).GetProperties
            If p.PropertyType Is GetType(String) AndAlso p.DeclaringType Is GetType(Receiver) Then list.Add(p)
        Next
        Return list
    End Function

#End Region

#Region " Data Access "

    <Serializable()> _
    Private Class Criteria
        Private mCode As String
        Public ReadOnly Property Code() As String
            Get
                Return mCode
            End Get
        End Property
        Public Sub New(ByVal code As String)
            mCode = code
        End Sub
    End Class

    Private Overloads Sub DataPortal_Fetch(ByVal criteria As Criteria)
        mCode = If(criteria.Code, "")
        Using cm As Advantage.Data.Provider.AdsCommand = db.CMConnection.CreateCommand
            cm.CommandText = "SELECT Code, Name, ClaimNumberFormat FROM tblReceiver WHERE Code = ?"
            Dim p As IDataParameter = cm.CreateParameter
            p.Value = mCode
            cm.Parameters.Add(p)
            Using dr As New SafeDataReader(cm.ExecuteReader)
                If dr.Read Then
                    mCode = dr.GetString("Code").Trim
                    mName = dr.GetString("Name").Trim
                    mClaimNumberFormat = dr.GetString("ClaimNumberFormat").Trim
                    mFound = True
                End If
            End Using
        End Using
    End Sub

#End Region

End Class
