''' <summary>
''' Loads screen definitions and their field rows, ordered by SortOrder, from the practice database,
''' inserts and deletes those rows, and moves one screen to and from a binary file.
''' SmartScreens.Fetch reads every ScreenID and then calls SmartScreen.Fetch for each one, which
''' fills Details by calling ScreenDetail.Fetch for each reader row. SmartScreen.Save builds one
''' stored-procedure command, gives each field a free FieldID and hands the command to
''' ScreenDetail.Save, which opens and closes the connection around each insert. The screen's
''' SelectedOnly flag, together with each detail's Selected flag, decides which fields DeleteSelf
''' removes and Export writes. Import lets through only the screen, detail, Guid and detail-list
''' types that its private binder is asked about.
''' </summary>
<Serializable()> _
Public Class SmartScreens
    Inherits System.ComponentModel.BindingList(Of SmartScreen)

    ''' <summary>
    ''' Gathers all IDs into a list and closes the reader and connection before any per-screen
    ''' fetch, so only one connection is open at a time. Each SmartScreen.Fetch then opens its own
    ''' connection. An empty Screens table returns an empty list.
    ''' </summary>
    Public Shared Function Fetch() As SmartScreens
        Dim sl As New SmartScreens
        Dim myIDs As New List(Of Integer)

        Using cmSCREENS As New SqlClient.SqlCommand
            cmSCREENS.Connection = New SqlClient.SqlConnection(CMLibrary.Declares.db.PracticeConnectionString)
            cmSCREENS.CommandType = CommandType.Text
            cmSCREENS.CommandText = "Select ScreenID from Screens"
            cmSCREENS.Connection.Open()

            Using dr As New Csla.Data.SafeDataReader(cmSCREENS.ExecuteReader)
                Do While dr.Read
                    myIDs.Add(dr.GetInt32("ScreenID"))
                Loop
                dr.Close()
            End Using
            cmSCREENS.Connection.Close()
        End Using

        For Each myID As Integer In myIDs
            sl.Add(SmartScreen.Fetch(myID))
        Next

        Return sl
    End Function

    ''' <summary>
    ''' Compares names with ignoreCase set to True, so "patient dialog" matches "Patient Dialog".
    ''' Screens whose ID has no case in SmartScreen.Fetch keep an empty Description.
    ''' </summary>
    Public Function ContainsName(ByVal screenName As String) As Boolean
        Dim bo As Boolean = False
        For Each s As SmartScreen In Me
            If String.Compare(s.Description, screenName, True) = 0 Then
                bo = True
                Exit For
            End If
        Next
        Return bo
    End Function

    ''' <summary>
    ''' Removes at most one screen, the first whose Description matches case-insensitively. An
    ''' unmatched name leaves the list unchanged.
    ''' </summary>
    Public Sub RemoveName(ByVal screenName As String)
        Dim s As SmartScreen = Nothing
        For Each sc As SmartScreen In Me
            If String.Compare(sc.Description, screenName, True) = 0 Then
                s = sc
                Exit For
            End If
        Next
        If s IsNot Nothing Then
            Me.Remove(s)
        End If
    End Sub

    ''' <summary>
    ''' Private, so a list can only be built through Fetch.
    ''' </summary>
    Private Sub New()

    End Sub

End Class
''' <summary>
''' Holds one screen's ID, display name and field rows, plus the flags and serial used by delete,
''' export and import.
''' </summary>
<Serializable()> _
Public Class SmartScreen
    Private mScreenID As Integer = 0
    Private mDescription As String = ""
    ''' <summary>
    ''' Starts as an empty list so Fetch can add rows without a null check.
    ''' </summary>
    Private mDetails As List(Of ScreenDetail) = New List(Of ScreenDetail)
    ''' <summary>
    ''' Export fills this from the current license when branding is asked for, and Import compares
    ''' it against the local license.
    ''' </summary>
    Private mSerialNumber As String = ""
    ''' <summary>
    ''' When True, DeleteSelf and Export act only on details whose Selected flag is set. Otherwise
    ''' they act on all details.
    ''' </summary>
    Private mSelectedOnly As Boolean = False
    Private mScreenItemID As Guid = Guid.Empty

    Public Property ScreenID() As Integer
        Get
            Return mScreenID
        End Get
        Set(ByVal value As Integer)
            mScreenID = value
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

    Public Property Details() As List(Of ScreenDetail)
        Get
            Return mDetails
        End Get
        Set(ByVal value As List(Of ScreenDetail))
            mDetails = value
        End Set
    End Property

    Public Property SerialNumber() As String
        Get
            Return mSerialNumber
        End Get
        Set(ByVal value As String)
            mSerialNumber = value
        End Set
    End Property

    Public Property SelectedOnly() As Boolean
        Get
            Return mSelectedOnly
        End Get
        Set(ByVal value As Boolean)
            mSelectedOnly = value
        End Set
    End Property

    Public Property ScreenItemID() As Guid
        Get
            Return mScreenItemID
        End Get
        Set(ByVal value As Guid)
            mScreenItemID = value
        End Set
    End Property

    ''' <summary>
    ''' The Description comes from a fixed table of IDs 0 to 5, for example 3 gives "I.D. Numbers
    ''' Dialog". Any other ID keeps an empty Description. The fields are then read in SortOrder
    ''' order through a parameterized query.
    ''' </summary>
    Public Shared Function Fetch(ByVal screenID As Integer) As SmartScreen
        Dim s As New SmartScreen
        s.ScreenID = screenID

        Select Case screenID
            Case 0
                s.Description = "Default - Custom Fields"
            Case 1
                s.Description = "Patient Dialog"
            Case 2
                s.Description = "Diagnosis Dialog"
            Case 3
                s.Description = "I.D. Numbers Dialog"
            Case 4
                s.Description = "Insurance Dialog"
            Case 5
                s.Description = "Default Dialog"
        End Select


        Using cm As New SqlClient.SqlCommand
            cm.Connection = New SqlClient.SqlConnection(CMLibrary.Declares.db.PracticeConnectionString)
            cm.CommandType = CommandType.Text
            cm.CommandText = "Select * from ScreenFields where ScreenID = @ScreenID order by SortOrder;"
            cm.Parameters.AddWithValue("@ScreenID", s.ScreenID)
            cm.Connection.Open()
            Using dr As New Csla.Data.SafeDataReader(cm.ExecuteReader)
                Do While dr.Read
                    s.Details.Add(ScreenDetail.Fetch(dr))
                Loop
                dr.Close()
            End Using
            cm.Connection.Close()
        End Using

        Return s
    End Function

    ''' <summary>
    ''' Inserts every detail as a new row. Any FieldID that already exists in ScreenFields is
    ''' replaced with an unused one, and the new ID is written back onto the detail object that the
    ''' caller holds.
    ''' </summary>
    Public Shared Sub Save(ByVal screen As SmartScreen)
        Using cmINSERT As New SqlClient.SqlCommand
            cmINSERT.Connection = New SqlClient.SqlConnection(CMLibrary.Declares.db.PracticeConnectionString)
            cmINSERT.CommandType = CommandType.StoredProcedure

            Dim cmCHECK As New SqlClient.SqlCommand
            cmCHECK.Connection = New SqlClient.SqlConnection(CMLibrary.Declares.db.PracticeConnectionString)
            cmCHECK.CommandType = CommandType.Text
            ' An empty table returns DBNull, so the counter then starts at 1.
            cmCHECK.CommandText = "select max(FieldID) from ScreenFields"
            Dim i As Object
            cmCHECK.Connection.Open()
            i = cmCHECK.ExecuteScalar
            cmCHECK.Connection.Close()

            Dim myMax As Integer
            If (i Is Nothing) OrElse IsDBNull(i) Then
                myMax = 1
            Else
                myMax = CInt(i)
            End If

            Dim t As Integer = 0


            ' The same command is reused with a new text so that each field ID can be checked for
            ' existing rows.
            cmCHECK.CommandText = "select Count(*) from screenfields where FieldID = @fldID"
            cmCHECK.Parameters.Add("@fldID", SqlDbType.Int)


            ' The nine parameters are declared once here. ScreenDetail.Save fills them by name for
            ' each row, so their names must match the ones it sets.
            cmINSERT.CommandText = "dbo.sp_InsertScreenFields"
            cmINSERT.Parameters.Add("@ScreenID", SqlDbType.Int)
            cmINSERT.Parameters.Add("@FieldID", SqlDbType.Int)
            cmINSERT.Parameters.Add("@TableType", SqlDbType.Int)
            cmINSERT.Parameters.Add("@SortOrder", SqlDbType.Int)
            cmINSERT.Parameters.Add("@Name", SqlDbType.VarChar)
            cmINSERT.Parameters.Add("@Type", SqlDbType.Int)
            cmINSERT.Parameters.Add("@Length", SqlDbType.Int)
            cmINSERT.Parameters.Add("@Valid", SqlDbType.VarChar)
            cmINSERT.Parameters.Add("@Prompt", SqlDbType.VarChar)

            For Each sf As ScreenDetail In screen.Details
                cmCHECK.Parameters("@fldID").Value = sf.FieldID
                cmCHECK.Connection.Open()
                ' Tries candidate IDs from myMax upward until one has no rows. Example: max is 7
                ' and a field has ID 3, which exists. The field takes 7, which exists, then 8,
                ' which is free, and myMax is left at 9 for the next collision. A field whose ID
                ' is not in the table keeps its ID.
                Do While CInt(cmCHECK.ExecuteScalar) > 0
                    sf.FieldID = myMax
                    cmCHECK.Parameters("@fldID").Value = myMax
                    myMax += 1
                Loop
                cmCHECK.Connection.Close()

                ' The screen's ID is passed separately, so it overrides any ScreenID stored on the
                ' detail.
                ScreenDetail.Save(screen.ScreenID, cmINSERT, sf)

            Next
        End Using
    End Sub

    ''' <summary>
    ''' Deletes rows by FieldID only, one statement per detail, opening and closing the connection
    ''' each time. Details that are never found in the table are skipped without error.
    ''' </summary>
    Public Shared Sub DeleteSelf(ByVal screen As SmartScreen)
        Using cmDELETE As New SqlClient.SqlCommand
            cmDELETE.Connection = New SqlClient.SqlConnection(CMLibrary.Declares.db.PracticeConnectionString)
            cmDELETE.CommandType = CommandType.Text
            cmDELETE.CommandText = "Delete from ScreenFields where FieldID = @fldID;"
            cmDELETE.Parameters.Add("@fldID", SqlDbType.Int)

            For Each s As ScreenDetail In screen.Details
                ' Example: with SelectedOnly True, only details with Selected True are deleted.
                ' With SelectedOnly False, every detail is deleted whatever its Selected value.
                If screen.SelectedOnly = False OrElse (screen.SelectedOnly And s.Selected) Then
                    cmDELETE.Parameters("@fldID").Value = s.FieldID
                    cmDELETE.Connection.Open()
                    cmDELETE.ExecuteNonQuery()
                    cmDELETE.Connection.Close()
                End If
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Throws before writing if the screen is Nothing or the target folder does not exist.
    ''' </summary>
    Public Shared Sub Export(ByVal screen As SmartScreen, ByVal fileName As String, ByVal brand As Boolean)
        If screen Is Nothing OrElse Not System.IO.Directory.Exists(System.IO.Path.GetDirectoryName(fileName)) Then
            Throw New ApplicationException("Can't seem to save.  Is that a valid filename or path?")
        End If

        Dim sc As SmartScreen
        ' A filtered copy carries the ScreenID and shares the selected detail objects, but not the
        ' Description. Without filtering, the caller's own screen is written.
        If screen.SelectedOnly = True Then
            sc = New SmartScreen
            sc.ScreenID = screen.ScreenID
            For Each s As ScreenDetail In screen.Details
                If s.Selected = True Then
                    sc.Details.Add(s)
                End If
            Next
        Else
            sc = screen
        End If

        ' When no filtered copy was made, this also stamps the serial onto the caller's screen
        ' object.
        If brand = True Then
            sc.SerialNumber = CMLibrary.Declares.mylicense.SerialNumber
        End If

        ' Any existing file at the path is replaced rather than appended to.
        If System.IO.File.Exists(fileName) Then
            System.IO.File.Delete(fileName)
        End If

        Using fs As System.IO.FileStream = System.IO.File.Create(fileName)
            Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
            bf.Serialize(fs, sc)
        End Using

    End Sub

    ''' <summary>
    ''' Throws if the file is missing, if the binder meets an unexpected type, or if a branded
    ''' file's serial differs from this license.
    ''' </summary>
    Public Shared Function Import(ByVal fileName As String, ByVal checkBrand As Boolean) As SmartScreen
        If Not System.IO.File.Exists(fileName) Then
            Throw New ApplicationException("Could not find file to import from.")
        End If

        Dim sf As SmartScreen
        Using fs As System.IO.FileStream = System.IO.File.OpenRead(fileName)
            Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
            ' The binder must be set before Deserialize is called, or the type check would not
            ' take effect.
            bf.Binder = New ImportBinder
            sf = CType(bf.Deserialize(fs), SmartScreen)

            ' Files with an empty serial import under any license. Files with a serial import only
            ' when it equals the local license serial. The check is skipped entirely when
            ' checkBrand is False.
            If checkBrand = True AndAlso Not String.IsNullOrEmpty(sf.SerialNumber) AndAlso sf.SerialNumber <> CMLibrary.Declares.mylicense.SerialNumber Then
                sf = New SmartScreen
                Throw New ApplicationException("This Smart Screen Field was created under a different license, and is not compatible with your system.")
            End If

        End Using

        Return sf
    End Function

    ''' <summary>
    ''' Returning Nothing lets the formatter resolve the type itself. Any type name not listed makes
    ''' the import fail.
    ''' </summary>
    Private NotInheritable Class ImportBinder
        Inherits System.Runtime.Serialization.SerializationBinder

        Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
            ' A generic list is matched by the prefix of its full name, up to the ScreenDetail
            ' type name and the comma that follows it, so the assembly details after the comma are
            ' not compared.
            If typeName = GetType(SmartScreen).FullName OrElse typeName = GetType(ScreenDetail).FullName OrElse typeName = GetType(Guid).FullName OrElse typeName.StartsWith("System.Collections.Generic.List`1[[" & GetType(ScreenDetail).FullName & ",", StringComparison.Ordinal) Then
                Return Nothing
            End If
            Throw New System.Runtime.Serialization.SerializationException("Unexpected type in import file.")
        End Function
    End Class

End Class
''' <summary>
''' One field row of a screen, mirroring a ScreenFields row. Selected exists only in memory and
''' marks rows for DeleteSelf and Export.
''' </summary>
<Serializable()> _
Public Class ScreenDetail
    Private mScreenID As Integer = 0
    Private mFieldID As Integer = 0
    Private mTableType As Integer = 0
    Private mSortOrder As Integer = 0
    Private mName As String = ""
    Private mType As Integer = 0
    Private mLength As Integer = 0
    Private mValid As String = ""
    Private mPrompt As String = ""
    Private mSelected As Boolean = False

    Public Property ScreenID() As Integer
        Get
            Return mScreenID
        End Get
        Set(ByVal value As Integer)
            mScreenID = value
        End Set
    End Property

    Public Property FieldID() As Integer
        Get
            Return mFieldID
        End Get
        Set(ByVal value As Integer)
            mFieldID = value
        End Set
    End Property

    Public Property TableType() As Integer
        Get
            Return mTableType
        End Get
        Set(ByVal value As Integer)
            mTableType = value
        End Set
    End Property

    Public Property SortOrder() As Integer
        Get
            Return mSortOrder
        End Get
        Set(ByVal value As Integer)
            mSortOrder = value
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

    Public Property Type() As Integer
        Get
            Return mType
        End Get
        Set(ByVal value As Integer)
            mType = value
        End Set
    End Property

    Public Property Length() As Integer
        Get
            Return mLength
        End Get
        Set(ByVal Value As Integer)
            mLength = Value
        End Set
    End Property

    Public Property Valid() As String
        Get
            Return mValid
        End Get
        Set(ByVal Value As String)
            mValid = Value
        End Set
    End Property

    Public Property Prompt() As String
        Get
            Return mPrompt
        End Get
        Set(ByVal Value As String)
            mPrompt = Value
        End Set
    End Property

    Public Property Selected() As Boolean
        Get
            Return mSelected
        End Get
        Set(ByVal Value As Boolean)
            mSelected = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads only the reader's current row. The caller must call Read first and advance it between
    ''' calls. Selected always starts False.
    ''' </summary>
    Public Shared Function Fetch(ByVal dr As Csla.Data.SafeDataReader) As ScreenDetail
        Dim sf As New ScreenDetail
        sf.ScreenID = dr.GetInt32("ScreenID")
        sf.FieldID = dr.GetInt32("FieldID")
        sf.TableType = dr.GetInt32("Tabletype")
        sf.SortOrder = dr.GetInt32("SortOrder")
        sf.Name = dr.GetString("Name")
        sf.Type = dr.GetInt32("Type")
        sf.Length = dr.GetInt32("Length")
        sf.Valid = dr.GetString("Valid")
        sf.Prompt = dr.GetString("Prompt")
        sf.Selected = False

        Return sf
    End Function

    ''' <summary>
    ''' Expects a command that already carries the nine named parameters, as set up in
    ''' SmartScreen.Save. It opens the connection when needed and closes it after each insert, so
    ''' the same command can be reused across rows.
    ''' </summary>
    Public Shared Sub Save(ByVal screenID As Integer, ByVal cm As SqlClient.SqlCommand, ByVal myDetail As ScreenDetail)
        If cm.Connection.State <> ConnectionState.Open Then
            cm.Connection.Open()
        End If

        cm.Parameters("@ScreenID").Value = screenID
        cm.Parameters("@FieldID").Value = myDetail.FieldID
        cm.Parameters("@TableType").Value = myDetail.TableType
        cm.Parameters("@SortOrder").Value = myDetail.SortOrder
        cm.Parameters("@Name").Value = myDetail.Name
        cm.Parameters("@Type").Value = myDetail.Type
        cm.Parameters("@Length").Value = myDetail.Length
        cm.Parameters("@Valid").Value = myDetail.Valid
        cm.Parameters("@Prompt").Value = myDetail.Prompt

        cm.ExecuteNonQuery()
        cm.Connection.Close()
    End Sub

End Class
