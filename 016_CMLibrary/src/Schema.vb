Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary

''' <summary>
''' The catalogue of a PMS's data that the claim and eligibility runners read (missing from the
''' tree; written from its users in 016 Database.Connections/Database.Practicedb and 005): bands, the tables of each band and
''' the fields of each table, as one list of items linked by their parent ids.
''' </summary>
<Serializable()> Public Class Schema
    Inherits ComponentModel.BindingList(Of SchemaItem)

    ''' <summary>The marker before a schema name in a rule script (Scripting.FindParms): "§Claim_Case_CaseNumber".</summary>
    Public Const FieldDelimiter As String = "§"

    ''' <summary>
    ''' Adds an object (a transaction set, session or receiver) as an object table of that name in
    ''' the first band (a new band bandAlias when there is none), with one field per text property
    ''' the object's class declares, so that runners and scripts find its values by alias.
    ''' </summary>
    Public Sub AddObjectTable(ByVal name As String, ByVal bandAlias As String, ByVal obj As Object)
        Dim band As SchemaItem = Nothing
        If Bands.Count > 0 Then band = Bands(0)
        If band Is Nothing Then
            band = New SchemaItem
            band.MakeBand(ID, bandAlias, 10, True, name)
            band.ItemAlias = bandAlias
            Add(band)
        End If
        Dim sequence As Integer = 10
        For Each t As SchemaItem In Tables(band.Band)
            sequence = Math.Max(sequence, t.Sequence + 10)
        Next
        Dim table As New SchemaItem
        table.MakeTable(Guid.NewGuid, band.ID, band.Band, sequence, True, name, "")
        table.DataType = "O"
        table.ItemAlias = name
        table.IGObject = obj
        Add(table)
        sequence = 0
        For Each p As Reflection.PropertyInfo In obj.GetType.GetProperties
            If p.PropertyType Is GetType(String) AndAlso p.DeclaringType Is obj.GetType Then
                sequence += 10
                Dim field As New SchemaItem
                field.MakeField(Guid.NewGuid, table.ID, band.Band, sequence, True, p.Name, "S")
                field.ItemAlias = p.Name
                Add(field)
            End If
        Next
    End Sub

    Private mID As Guid
    Private mSchemaName As String = ""
    Private mSortString As String = ""

    Public Property ID() As Guid
        Get
            Return mID
        End Get
        Set(ByVal value As Guid)
            mID = value
        End Set
    End Property

    Public Property SchemaName() As String
        Get
            Return mSchemaName
        End Get
        Set(ByVal value As String)
            mSchemaName = value
        End Set
    End Property

    ''' <summary>The band codes the claims are sorted by, comma-separated.</summary>
    Public Property SortString() As String
        Get
            Return mSortString
        End Get
        Set(ByVal value As String)
            mSortString = value
        End Set
    End Property

    ''' <summary>The bands, in sequence order.</summary>
    Public ReadOnly Property Bands() As SchemaItems
        Get
            Return ItemsOf(SchemaItemType.Band, Nothing)
        End Get
    End Property

    ''' <summary>The band whose code is band, or Nothing.</summary>
    Public ReadOnly Property Band(ByVal bandCode As String) As SchemaItem
        Get
            For Each item As SchemaItem In Me
                If item.ItemType = SchemaItemType.Band AndAlso item.Band = bandCode Then Return item
            Next
            Return Nothing
        End Get
    End Property

    ''' <summary>Every table, in band then sequence order.</summary>
    Public ReadOnly Property Tables() As SchemaItems
        Get
            Return ItemsOf(SchemaItemType.Table, Nothing)
        End Get
    End Property

    ''' <summary>The tables of one band, in sequence order.</summary>
    Public ReadOnly Property Tables(ByVal bandCode As String) As SchemaItems
        Get
            Dim result As New SchemaItems
            For Each item As SchemaItem In ItemsOf(SchemaItemType.Table, Nothing)
                If item.Band = bandCode Then result.Add(item)
            Next
            Return result
        End Get
    End Property

    ''' <summary>The fields of the table with this id, in sequence order.</summary>
    Public ReadOnly Property Fields(ByVal tableId As Guid) As SchemaItems
        Get
            Return ItemsOf(SchemaItemType.Field, tableId)
        End Get
    End Property

    ''' <summary>A deep copy.</summary>
    Public Function Clone() As Object
        Using buffer As New MemoryStream
            Dim formatter As New BinaryFormatter
            formatter.Serialize(buffer, Me)
            buffer.Position = 0
            Return formatter.Deserialize(buffer)
        End Using
    End Function

    Private Function ItemsOf(ByVal kind As SchemaItemType, ByVal parent As Nullable(Of Guid)) As SchemaItems
        Dim result As New SchemaItems
        For Each item As SchemaItem In Me
            If item.ItemType = kind AndAlso (Not parent.HasValue OrElse item.Parent = parent.Value) Then result.Add(item)
        Next
        result.Sort(Function(a, b) If(a.Band = b.Band, a.Sequence.CompareTo(b.Sequence), String.CompareOrdinal(a.Band, b.Band)))
        Return result
    End Function

End Class

''' <summary>Items of a schema, found by their alias.</summary>
<Serializable()> Public Class SchemaItems
    Inherits List(Of SchemaItem)

    Public Function IndexOfAlias(ByVal itemAlias As String) As Integer
        Return FindIndex(Function(i) String.Compare(i.ItemAlias, itemAlias, True) = 0)
    End Function

    Public Function ContainsAlias(ByVal itemAlias As String) As Boolean
        Return IndexOfAlias(itemAlias) > -1
    End Function
End Class

Public Enum SchemaItemType
    Band
    Table
    Field
End Enum

''' <summary>The band codes of a claim's header and of its service lines.</summary>
Public NotInheritable Class SchemaBand
    Public Const Header As String = "C"
    Public Const Detail As String = "D"
End Class

''' <summary>One band, table or field of a Schema.</summary>
<Serializable()> Public Class SchemaItem
    Private mID As Guid
    Private mParent As Guid
    Private mItemType As SchemaItemType
    Private mBand As String = ""
    Private mSequence As Integer
    Private mActive As Boolean
    Private mName As String = ""
    Private mDataType As String = ""
    Private mDescription As String = ""
    Private mItemAlias As String = ""
    Private mRelation As String = ""
    Private mSQLString As String = ""
    Private mSize As Integer
    Private mControlLoop As Guid
    <NonSerialized()> Private mIGObject As Object

    Public Sub MakeBand(ByVal parent As Guid, ByVal bandCode As String, ByVal sequence As Integer, ByVal active As Boolean, ByVal description As String)
        Make(Guid.NewGuid, parent, SchemaItemType.Band, bandCode, sequence, active, bandCode)
        mDescription = description
    End Sub

    Public Sub MakeTable(ByVal id As Guid, ByVal parent As Guid, ByVal bandCode As String, ByVal sequence As Integer, ByVal active As Boolean, ByVal name As String, ByVal sql As String)
        Make(id, parent, SchemaItemType.Table, bandCode, sequence, active, name)
        mSQLString = sql
    End Sub

    Public Sub MakeField(ByVal id As Guid, ByVal parent As Guid, ByVal bandCode As String, ByVal sequence As Integer, ByVal active As Boolean, ByVal name As String, ByVal dataType As String)
        Make(id, parent, SchemaItemType.Field, bandCode, sequence, active, name)
        mDataType = dataType
    End Sub

    Private Sub Make(ByVal id As Guid, ByVal parent As Guid, ByVal kind As SchemaItemType, ByVal bandCode As String, ByVal sequence As Integer, ByVal active As Boolean, ByVal name As String)
        mID = id
        mParent = parent
        mItemType = kind
        mBand = bandCode
        mSequence = sequence
        mActive = active
        mName = name
    End Sub

    Public Property ID() As Guid
        Get
            Return mID
        End Get
        Set(ByVal value As Guid)
            mID = value
        End Set
    End Property

    Public Property Parent() As Guid
        Get
            Return mParent
        End Get
        Set(ByVal value As Guid)
            mParent = value
        End Set
    End Property

    Public Property ItemType() As SchemaItemType
        Get
            Return mItemType
        End Get
        Set(ByVal value As SchemaItemType)
            mItemType = value
        End Set
    End Property

    Public Property Band() As String
        Get
            Return mBand
        End Get
        Set(ByVal value As String)
            mBand = value
        End Set
    End Property

    Public Property Sequence() As Integer
        Get
            Return mSequence
        End Get
        Set(ByVal value As Integer)
            mSequence = value
        End Set
    End Property

    Public Property Active() As Boolean
        Get
            Return mActive
        End Get
        Set(ByVal value As Boolean)
            mActive = value
        End Set
    End Property

    Public Property Name() As String
        Get
            Return mName
        End Get
        Set(ByVal value As String)
            mName = value
        End Set
    End Property

    Public Property DataType() As String
        Get
            Return mDataType
        End Get
        Set(ByVal value As String)
            mDataType = value
        End Set
    End Property

    Public Property Description() As String
        Get
            Return mDescription
        End Get
        Set(ByVal value As String)
            mDescription = value
        End Set
    End Property

    Public Property ItemAlias() As String
        Get
            Return mItemAlias
        End Get
        Set(ByVal value As String)
            mItemAlias = value
        End Set
    End Property

    Public Property Relation() As String
        Get
            Return mRelation
        End Get
        Set(ByVal value As String)
            mRelation = value
        End Set
    End Property

    Public Property SQLString() As String
        Get
            Return mSQLString
        End Get
        Set(ByVal value As String)
            mSQLString = value
        End Set
    End Property

    Public Property Size() As Integer
        Get
            Return mSize
        End Get
        Set(ByVal value As Integer)
            mSize = value
        End Set
    End Property

    ''' <summary>The table a band loops over; Guid.Empty for a band read once.</summary>
    Public Property ControlLoop() As Guid
        Get
            Return mControlLoop
        End Get
        Set(ByVal value As Guid)
            mControlLoop = value
        End Set
    End Property

    ''' <summary>
    ''' The SQL that fills a table of the schema: its query (SQLString), then its Relation to the
    ''' bands before it, whose "@" parameters the runners fill (Scripting.FindParms).
    ''' </summary>
    Public Shared Function BuildSQL(ByVal table As SchemaItem, ByVal schema As Schema) As String
        Return (If(table.SQLString, "").Trim & " " & If(table.Relation, "").Trim).Trim
    End Function

    ''' <summary>The implementation-guide object a band is filled from, while one is attached.</summary>
    <Xml.Serialization.XmlIgnore()> Public Property IGObject() As Object
        Get
            Return mIGObject
        End Get
        Set(ByVal value As Object)
            mIGObject = value
        End Set
    End Property
End Class
