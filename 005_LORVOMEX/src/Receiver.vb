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
    ''' <summary>The code of the receiver's row in tblReceiver, by which Update and DeleteSelf find it.</summary>
    Private mSavedCode As String = ""

    Public Property Code() As String
        Get
            Return mCode
        End Get
        Set(ByVal value As String)
            If mCode <> value Then
                mCode = value
                PropertyHasChanged()
            End If
        End Set
    End Property

    Public Property Name() As String
        Get
            Return mName
        End Get
        Set(ByVal value As String)
            If mName <> value Then
                mName = value
                PropertyHasChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' How the receiver returns the claim number: one of the names Posting.FormatClaimNumber
    ''' reads for responses ("Alphanumeric", "Numeric", "Numeric No Prefix 0", "Numeric No Prefix
    ''' >0") or one of R835ClaimNumberFormat for remittances.
    ''' </summary>
    Public Property ClaimNumberFormat() As String
        Get
            Return mClaimNumberFormat
        End Get
        Set(ByVal value As String)
            If mClaimNumberFormat <> value Then
                mClaimNumberFormat = value
                PropertyHasChanged()
            End If
        End Set
    End Property

    Protected Overrides Function GetIdValue() As Object
        Return mCode
    End Function

    ''' <summary>The code is required and, in the Receivers list, unique.</summary>
    Protected Overrides Sub AddBusinessRules()
        ValidationRules.AddRule(AddressOf Csla.Validation.CommonRules.StringRequired, "Code")
        ValidationRules.AddRule(AddressOf CodeIsUnique, "Code")
    End Sub

    Private Shared Function CodeIsUnique(ByVal target As Object, ByVal e As Csla.Validation.RuleArgs) As Boolean
        Dim rcvr As Receiver = CType(target, Receiver)
        Dim list As Receivers = TryCast(rcvr.Parent, Receivers)
        If list IsNot Nothing AndAlso list.Any(Function(r) r IsNot rcvr AndAlso String.Compare(Trim(r.Code), Trim(rcvr.Code), True) = 0) Then
            e.Description = "Receiver " & rcvr.Code & " already exists"
            Return False
        End If
        Return True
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

    ''' <summary>A new receiver of the Receivers list (a child, saved through the list).</summary>
    Friend Shared Function NewReceiver() As Receiver
        Return DataPortal.Create(Of Receiver)()
    End Function

    ''' <summary>A receiver of the Receivers list, read from its row.</summary>
    Friend Shared Function GetReceiver(ByVal dr As SafeDataReader) As Receiver
        Dim rcvr As New Receiver
        rcvr.MarkAsChild()
        rcvr.mCode = dr.GetString("Code").Trim
        rcvr.mName = dr.GetString("Name").Trim
        rcvr.mClaimNumberFormat = dr.GetString("ClaimNumberFormat").Trim
        rcvr.mSavedCode = rcvr.mCode
        rcvr.MarkOld()
        Return rcvr
    End Function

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

    Private Overloads Sub DataPortal_Create()
        MarkAsChild()
    End Sub

    Friend Sub Insert()
        Execute("INSERT INTO tblReceiver (Code, Name, ClaimNumberFormat) VALUES (?, ?, ?)", mCode, mName, mClaimNumberFormat)
        mSavedCode = mCode
        MarkOld()
    End Sub

    Friend Sub Update()
        Execute("UPDATE tblReceiver SET Code = ?, Name = ?, ClaimNumberFormat = ? WHERE Code = ?", mCode, mName, mClaimNumberFormat, mSavedCode)
        mSavedCode = mCode
        MarkOld()
    End Sub

    Friend Sub DeleteSelf()
        Execute("DELETE FROM tblReceiver WHERE Code = ?", mSavedCode)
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

#End Region

End Class
