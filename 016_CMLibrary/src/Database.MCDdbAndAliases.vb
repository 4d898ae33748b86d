' Builds the connection string for the nested database class, opens an Advantage connection with
' it, and loads a table/column alias map from an XML resource embedded in the assembly.
' NetConnectionString picks an OLE DB provider from an INI file beside the program folder, or uses
' the configured base string, then passes the result through AddParameters; dbConnection opens a
' new AdsConnection from it whenever the cached one is not open. dbAliasList is a Hashtable of
' dbAlias entries keyed "Table.Column", filled by its own ReadXml during deserialization. GetAlias
' looks up that key and otherwise strips "Struc" and "Work" from the name.
Imports System.Xml
Imports System.Xml.Serialization
Imports System.IO

Imports CLibrary.CMRegistry
Imports CLibrary.CMDatabase

Imports Advantage.Data.Provider

Partial Public Class Database

#Region " mcddb "

    Partial Private Class MCDdb

#Region " NetConnectionString "
        ''' <summary>
        ''' The string is rebuilt on every read and also stored in mNetConnectionString, so each
        ''' read picks up the current INI file and base string.
        ''' </summary>
        Public ReadOnly Property NetConnectionString() As String
            Get
                'this function returns the connection string to connect via used network connection.
                Dim iCaseCodeLocation As Integer
                Dim sProgramPath As String
                ' Starts empty, so when the INI file is absent none of the platform names match
                ' and the Else branch picks VIPOLEDB.
                Dim cPMSSetup As String = ""
                Dim sServerPlatform As String

                sProgramPath = CMRegistry.Instance.ProgramFolder
                ' The path is cut just before "CASECODE", so "C:\App\CASECODE\" looks for
                ' "C:\App\RCMLic.ini"; a program folder without it is taken whole.
                iCaseCodeLocation = sProgramPath.IndexOf("CASECODE")
                sProgramPath = If(iCaseCodeLocation < 0, sProgramPath, sProgramPath.Substring(0, iCaseCodeLocation))

                'if File RCMLIC.ini Exists then
                If System.IO.File.Exists(sProgramPath & "RCMLic.ini") Then
                    ReadINIFile(sProgramPath & "RCMLic.ini", "RCMLic", "Platform", cPMSSetup)
                End If

                ' Only the exact values "Windows" and "Advantage" select SQLOLEDB.1 and
                ' Advantage.OLEDB; any other Platform value falls to VIPOLEDB.
                If cPMSSetup = "Windows" Then
                    sServerPlatform = "SQLOLEDB.1"

                ElseIf cPMSSetup = "Advantage" Then
                    sServerPlatform = "Advantage.OLEDB"

                Else
                    sServerPlatform = "VIPOLEDB"

                End If
                ' A configured base string replaces the provider chosen above entirely. It gets a
                ' trailing semicolon before AddParameters, so "Data Source=X" becomes "Data
                ' Source=X;", while the provider-only form "Provider=VIPOLEDB" is passed on
                ' without one.
                If String.IsNullOrEmpty(mNetConnectionBase) Then
                    mNetConnectionString = "Provider=" & sServerPlatform & ""
                Else
                    mNetConnectionString = mNetConnectionBase
                    If (Right(mNetConnectionString, 1) <> ";") Then
                        mNetConnectionString &= ";"
                    End If
                End If
                mNetConnectionString = AddParameters(mNetConnectionString)
                Return mNetConnectionString
            End Get
        End Property
#End Region

#Region " UserName "

        Public Property UserName() As String
            Get
                Return mUserName
            End Get
            Set(ByVal value As String)
                ' The setters here and below assign only when the value differs; the outcome
                ' equals a plain assignment.
                If Not value = mUserName Then
                    mUserName = value
                End If
            End Set
        End Property
#End Region

#Region " Password "

        Public Property Password() As String
            Get
                Return mPassword
            End Get
            Set(ByVal value As String)
                If Not value = mPassword Then
                    mPassword = value
                End If
            End Set
        End Property
#End Region

#Region " ServerName "

        Public Property ServerName() As String
            Get
                Return mServername
            End Get
            Set(ByVal value As String)
                If Not value = mServername Then
                    mServername = value
                End If
            End Set
        End Property
#End Region

#Region " DataPath "

        Public Property DataPath() As String
            Get
                Return mDataPath
            End Get
            Set(ByVal value As String)
                If Not value = mDataPath Then
                    ' Trailing backslashes are removed, so "D:\Data\\" is stored as "D:\Data". The
                    ' comparison is against the already trimmed value, so setting "D:\Data\" again
                    ' still reassigns.
                    mDataPath = value.TrimEnd("\"c)
                End If
            End Set
        End Property
#End Region

#Region " dbConnection "

        Public ReadOnly Property dbConnection() As IDbConnection
            Get
                ' mNETdbConnection must already hold an object, because its State is read before
                ' anything is created. Any state other than Open, such as Closed or Broken,
                ' replaces it with a new connection built from a freshly computed
                ' NetConnectionString.
                If mNETdbConnection.State <> ConnectionState.Open Then
                    mNETdbConnection = New AdsConnection(NetConnectionString)
                    mNETdbConnection.Open()
                End If
                Return mNETdbConnection
            End Get
        End Property
#End Region
    End Class
#End Region

    ''' <summary>
    ''' Holds one dbAlias per "Table.Column" key and implements IXmlSerializable so XmlSerializer
    ''' reads and writes the entries through ReadXml and WriteXml.
    ''' </summary>
    <Serializable()> _
    Public Class dbAliasList
        Inherits Hashtable
        Implements IXmlSerializable

#Region "Load"
        Shared Function Load() As dbAliasList
            Return xmlDeserializeMe()
        End Function

#End Region

#Region " GetAlias "

        ''' <summary>
        ''' With no entry for the key, the name is stripped instead: GetAlias("PatientWork", "")
        ''' returns "Patient", and GetAlias("X", "AmountStruc") returns "Amount". The lookup with an
        ''' empty column uses the key "table.".
        ''' </summary>
        Public Function GetAlias(ByVal table As String, ByVal column As String) As String
            Dim rtn As String = ""

            If Me.Contains(table & "." & column) Then
                rtn = CType(Me.Item(table & "." & column), Database.dbAlias).ItemAlias
            ElseIf String.IsNullOrEmpty(column) Then
                rtn = table.Replace("Struc", "").Replace("Work", "")
            Else
                rtn = column.Replace("Struc", "").Replace("Work", "")
            End If

            Return rtn
        End Function

#End Region

#Region " xmlSerializeMe "

        ''' <summary>
        ''' Writes database_alias.xml to the current working directory and overwrites any existing
        ''' file; Load reads from the embedded resource, not from this file.
        ''' </summary>
        Public Sub xmlSerializeMe()
            'get new instance
            Dim serializer As New XmlSerializer(GetType(dbAliasList))

            'get the stream for the XML to write
            Dim writeFile As System.IO.StreamWriter = System.IO.File.CreateText(".\database_alias.xml")

            serializer.Serialize(writeFile, Me)

            'cleanup
            writeFile.Close()

        End Sub

#End Region

#Region " xmlDeserializeMe "

        Shared Function xmlDeserializeMe() As dbAliasList
            'get the XML serializer
            Dim serializer As New XmlSerializer(GetType(dbAliasList))
            ' The license version is used as is unless a branch below maps it. License "10.0" or
            ' registry 9.00, 9.50 or 9.12 gives "9.00"; license "8.0" or registry 8.01, 8.02 or
            ' 8.50 gives "8.00". The first branch wins, so license "8.0" with registry "9.50"
            ' gives "9.00".
            Dim myPMSVersion As String = mylicense.PMSVersion
            If mylicense.PMSVersion = "10.0" _
            OrElse (CMRegistry.Instance.PMSVersion = "9.00" _
            OrElse CMRegistry.Instance.PMSVersion = "9.50" _
            OrElse CMRegistry.Instance.PMSVersion = "9.12") Then

                myPMSVersion = "9.00"
            ElseIf mylicense.PMSVersion = "8.0" _
            OrElse (CMRegistry.Instance.PMSVersion = "8.01" _
            OrElse CMRegistry.Instance.PMSVersion = "8.02" _
            OrElse CMRegistry.Instance.PMSVersion = "8.50") Then

                myPMSVersion = "8.00"
            End If

            'get the stream for the XML to read
            Dim readFile As Stream = System.Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream("PMS." & mylicense.PMSName & "." & myPMSVersion & ".database_alias.xml")

            ' Passing a an instance of the XmlText reader returns a deserialized instance of MyDataRecord as a object
            'handle error events from serializer - not able to read some values in xml
            'ignore the values in xml that can not be read
            AddHandler serializer.UnknownNode, AddressOf serializer_UnknownNode
            AddHandler serializer.UnknownAttribute, AddressOf serializer_UnknownAttribute

            ' Deserialize creates a dbAliasList and fills it through ReadXml below.
            Dim mydbAliasList As dbAliasList = DirectCast(serializer.Deserialize(readFile), dbAliasList)

            'close the stream of the XML
            readFile.Close()
            Return mydbAliasList
        End Function
#End Region

#Region " error handlers "
        Private Shared Sub serializer_UnknownNode(ByVal sender As Object, ByVal e As System.Xml.Serialization.XmlNodeEventArgs)
            'suppress warnings of errors in serializer in from library vs file
        End Sub

        Private Shared Sub serializer_UnknownAttribute(ByVal sender As Object, ByVal e As System.Xml.Serialization.XmlAttributeEventArgs)
            'suppress
        End Sub
#End Region

#Region " IXmlSerializable Members "
        ''' <summary>
        ''' The whole current element is read into an XmlDocument and walked recursively, so Item
        ''' elements at any depth are added, whatever wraps them.
        ''' </summary>
        Public Sub ReadXml(ByVal reader As System.Xml.XmlReader) Implements System.Xml.Serialization.IXmlSerializable.ReadXml

            Dim doc As New XmlDocument
            doc.LoadXml(reader.ReadOuterXml)
            For Each node As XmlNode In doc.ChildNodes
                AddAliasNode(node)
            Next
        End Sub

        Private Sub AddAliasNode(ByVal node As XmlNode)

            ' Every Item must carry Table, Column and ItemAlias attributes; a missing one makes
            ' Attributes(...) return Nothing and the .Value read throws. A repeated Table.Column
            ' pair makes Hashtable.Add throw.
            If node.Name = "Item" Then
                Dim myAlias As New dbAlias
                myAlias.Table = node.Attributes("Table").Value
                myAlias.Column = node.Attributes("Column").Value
                myAlias.ItemAlias = node.Attributes("ItemAlias").Value
                Me.Add(myAlias.Table & "." & myAlias.Column, myAlias)
            Else
                For Each p As XmlNode In node.ChildNodes
                    AddAliasNode(p)
                Next
            End If

        End Sub

        ''' <summary>
        ''' Writes one flat Item element per value in Hashtable order, which has no defined
        ''' sequence. ReadXml reads this form back, and every value must be a dbAlias for the cast
        ''' to succeed.
        ''' </summary>
        Public Sub WriteXml(ByVal writer As System.Xml.XmlWriter) Implements System.Xml.Serialization.IXmlSerializable.WriteXml
            For Each item As Object In Me.Values

                Dim dbAlias As dbAlias = CType(item, dbAlias)
                writer.WriteStartElement("Item")
                Me.WriteMyElement(writer, dbAlias)

                writer.WriteEndElement()

            Next

        End Sub

        Private Sub WriteMyElement(ByVal writer As XmlWriter, ByVal item As dbAlias)
            writer.WriteAttributeString("Table", item.Table)
            writer.WriteAttributeString("Column", item.Column)
            writer.WriteAttributeString("ItemAlias", item.ItemAlias)
        End Sub

        ''' <summary>
        ''' Falls through and returns Nothing, so no schema is supplied.
        ''' </summary>
        Public Function GetSchema() As System.Xml.Schema.XmlSchema Implements System.Xml.Serialization.IXmlSerializable.GetSchema

        End Function
#End Region
    End Class


    ''' <summary>
    ''' One mapping from a table and column to a display alias; dbAliasList stores it under Table
    ''' &amp; "." &amp; Column.
    ''' </summary>
    <Serializable()> _
    Public Class dbAlias
        Private mTable As String
        Private mColumn As String
        Private mItemAlias As String

#Region " Properties "
        Public Property Table() As String
            Get
                Return mTable
            End Get
            Set(ByVal Value As String)
                If Not mTable = Value Then
                    mTable = Value
                End If
            End Set
        End Property

        Public Property Column() As String
            Get
                Return mColumn
            End Get
            Set(ByVal Value As String)
                If Not mColumn = Value Then
                    mColumn = Value
                End If
            End Set
        End Property
        Public Property ItemAlias() As String
            Get
                Return mItemAlias
            End Get
            Set(ByVal Value As String)
                If Not mItemAlias = Value Then
                    mItemAlias = Value
                End If
            End Set
        End Property
#End Region
    End Class
End Class
