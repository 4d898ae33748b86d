' Represents one read-only practice entry, identified by its database name, that callers can only
' get through the two Friend factory methods. Each factory method calls a private constructor,
' which calls the matching Fetch overload. The one-argument path connects to SQL Server and reads
' the server's database list. It keeps the name only if a database with exactly that name exists.
' The two-argument path stores both values without any check.
Imports Csla
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports CMLibrary

<Serializable()> _
Public Class PMSPractice
    Inherits ReadOnlyBase(Of PMSPractice)

#Region " Business Methods "


    ''' <summary>
    ''' Stays empty when the one-argument lookup finds no match, so ToString and GetIdValue then
    ''' return an empty string.
    ''' </summary>
    Private mDataSetName As String = ""
    Private mDataPath As String = ""
    Public ReadOnly Property DataSetName() As String
        Get
            Return mDataSetName
        End Get
    End Property

    Public ReadOnly Property DataPath() As String
        Get
            Return mDataPath
        End Get
    End Property

    ''' <summary>
    ''' The database name serves as the identity value CSLA uses for this object.
    ''' </summary>
    Protected Overrides Function GetIdValue() As Object
        Return mDataSetName
    End Function

    Public Overrides Function ToString() As String
        Return mDataSetName
    End Function

#End Region

#Region " Factory Methods "

    Friend Shared Function GetPractice(ByVal DataSetName As String) As PMSPractice
        Return New PMSPractice(DataSetName)
    End Function
    Friend Shared Function GetPractice(ByVal DataSetName As String, ByVal dataPath As String) As PMSPractice
        Return New PMSPractice(DataSetName, dataPath)
    End Function

#End Region

#Region " Constructor "
    Private Sub New()


    End Sub
    Private Sub New(ByVal DataSetName As String)
        ' require use of factory method
        Fetch(DataSetName)
    End Sub
    Private Sub New(ByVal DataSetName As String, ByVal dataPath As String)
        ' require use of factory method
        Fetch(DataSetName, dataPath)
    End Sub
#End Region

#Region " Data Access "

    Private Sub Fetch(ByVal dataSetName As String, ByVal dataPath As String)
        mDataSetName = dataSetName
        mDataPath = dataPath
    End Sub
    ''' <summary>
    ''' Server and password come from Declares.practice. An exception from Open is not caught here,
    ''' so it reaches the caller of GetPractice.
    ''' </summary>
    Private Sub Fetch(ByVal DataSetName As String)
        'verifying connection
        Dim CSBuilder As New System.Data.SqlClient.SqlConnectionStringBuilder

        CSBuilder.DataSource = Declares.practice.PMSServerName
        CSBuilder.Password = Declares.practice.PMSPassword
        CSBuilder.UserID = "SA"
        CSBuilder.PersistSecurityInfo = True
        Dim connectionValid As Boolean = False
        Using Connection As New SqlConnection(CSBuilder.ConnectionString)
            Connection.Open()
            ' The schema rows are copied into a DataTable, so the loop below can still read them
            ' after Close.
            Dim tables As System.Data.DataTable = Connection.GetSchema("Databases")
            Connection.Close()
            For Each row As System.Data.DataRow In tables.Rows
                ' The comparison is case-sensitive, so "Clinic" does not match a database named
                ' "clinic".
                If CStr(row("database_name")) = DataSetName Then
                    connectionValid = True
                    Exit For
                End If
            Next
        End Using
        If connectionValid Then
            Me.mDataSetName = DataSetName
            ' The data path is set to the name itself, the same pair PMSPracticeList passes to the
            ' two-argument factory.
            Me.mDataPath = DataSetName
        End If
    End Sub
#End Region


End Class
