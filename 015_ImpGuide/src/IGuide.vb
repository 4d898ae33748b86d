Imports System.IO
Imports System.Xml.Serialization

''' <summary>
''' An implementation guide: which transaction set it writes (ST01, GS01, the version in GS08 and
''' ST03) and its loops, each a list of segment templates. A template is a segment written with "*"
''' and ":", where {name} stands for the value GetParmValue gives for name and {name:D8} formats a
''' date as CCYYMMDD (TM: HHMM). Guides are kept as XML files in the Guides folder of the CM data
''' root.
''' </summary>
<Serializable()> Public Class IGuide

    Private mName As String = ""
    Private mTransactionSetID As String = "270"
    Private mFunctionalID As String = "HS"
    Private mVersion As String = "005010X279A1"
    Private ReadOnly mLoops As New List(Of IGLoop)
    <NonSerialized()> Private mFileName As String = ""

    Public Property Name() As String
        Get
            Return mName
        End Get
        Set(ByVal value As String)
            mName = value
        End Set
    End Property

    Public Property TransactionSetID() As String
        Get
            Return mTransactionSetID
        End Get
        Set(ByVal value As String)
            mTransactionSetID = value
        End Set
    End Property

    ''' <summary>GS01: HS for a 270.</summary>
    Public Property FunctionalID() As String
        Get
            Return mFunctionalID
        End Get
        Set(ByVal value As String)
            mFunctionalID = value
        End Set
    End Property

    Public Property Version() As String
        Get
            Return mVersion
        End Get
        Set(ByVal value As String)
            mVersion = value
        End Set
    End Property

    Public ReadOnly Property Loops() As List(Of IGLoop)
        Get
            Return mLoops
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return mName
    End Function

    ''' <summary>The folder the guides are kept in.</summary>
    Public Shared ReadOnly Property Folder() As String
        Get
            Return Path.Combine(CMLibrary.CMRegistry.Instance.RootDataPath, "Guides")
        End Get
    End Property

    ''' <summary>Every guide kept in folder, by name.</summary>
    Public Shared Function GetGuides(ByVal folder As String) As List(Of IGuide)
        Dim result As New List(Of IGuide)
        If Directory.Exists(folder) Then
            For Each file As String In Directory.GetFiles(folder, "*.xml")
                Using reader As New StreamReader(file)
                    Dim guide As IGuide = CType(New XmlSerializer(GetType(IGuide)).Deserialize(reader), IGuide)
                    guide.mFileName = file
                    result.Add(guide)
                End Using
            Next
        End If
        result.Sort(Function(a, b) String.Compare(a.Name, b.Name, True))
        Return result
    End Function

    ''' <summary>Writes the guide to folder under its name, removing the file of its old name.</summary>
    Public Sub Save(ByVal folder As String)
        If mName.Trim = "" Then Throw New InvalidOperationException("A guide needs a name.")
        Directory.CreateDirectory(folder)
        Dim file As String = Path.Combine(folder, String.Join("_", mName.Split(Path.GetInvalidFileNameChars)) & ".xml")
        Using writer As New StreamWriter(file)
            Dim xs As New XmlSerializer(GetType(IGuide))
            xs.Serialize(writer, Me)
        End Using
        If mFileName <> "" AndAlso mFileName <> file AndAlso IO.File.Exists(mFileName) Then IO.File.Delete(mFileName)
        mFileName = file
    End Sub

    ''' <summary>Removes the guide's file, if it has one.</summary>
    Public Sub Delete()
        If mFileName <> "" AndAlso File.Exists(mFileName) Then File.Delete(mFileName)
        mFileName = ""
    End Sub

    ''' <summary>
    ''' The standard 270 request (005010X279A1): the information source (payer), the information
    ''' receiver (provider) and one subscriber loop for each row the data runner moves to in band
    ''' 3010, the claim band of the eligibility data runner.
    ''' </summary>
    Public Shared Function Eligibility270() As IGuide
        Dim guide As New IGuide
        guide.Name = "270 Eligibility 5010"
        guide.Loops.Add(New IGLoop("Header", "", "BHT*0022*13*{InterchangeNumber}*{Now:D8}*{Now:TM}"))
        guide.Loops.Add(New IGLoop("2000A", "", "HL***20", "NM1*PR*2*{PayerName}*****PI*{PayerID}"))
        guide.Loops.Add(New IGLoop("2000B", "", "HL***21", "NM1*1P*2*{ProviderName}*****XX*{ProviderNPI}"))
        guide.Loops.Add(New IGLoop("2000C", "3010", "HL***22", "TRN*1*{ClaimID}*{SubmitterID}",
                                   "NM1*IL*1*{PatientLastName}*{PatientFirstName}****MI*{InsuredID}",
                                   "DMG*D8*{PatientBirthDate:D8}", "DTP*291*D8*{ServiceDate:D8}", "EQ*30"))
        Return guide
    End Function

End Class

''' <summary>
''' A loop of a guide: its ID, the band whose rows it repeats over ("" for once) and its segment
''' templates.
''' </summary>
<Serializable()> Public Class IGLoop

    Private mLoopID As String = ""
    Private mBand As String = ""
    Private ReadOnly mSegments As New List(Of String)

    Public Sub New()
    End Sub

    Public Sub New(ByVal loopID As String, ByVal band As String, ByVal ParamArray segments() As String)
        mLoopID = loopID
        mBand = band
        mSegments.AddRange(segments)
    End Sub

    Public Property LoopID() As String
        Get
            Return mLoopID
        End Get
        Set(ByVal value As String)
            mLoopID = value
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

    Public ReadOnly Property Segments() As List(Of String)
        Get
            Return mSegments
        End Get
    End Property

End Class
