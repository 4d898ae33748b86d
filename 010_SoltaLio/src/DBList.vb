' Stores the practice and shared connection strings behind IDBList, and SetPMSLocation confirms
' that the practice database can be reached by opening a connection to it.
Imports PMSData

Public Class DBList

    Implements IDBList

    ''' <summary>
    ''' Both strings start empty rather than Nothing, so the getters return "" until a value is set.
    ''' </summary>
    Private mPracticeConnectionString As String = ""
    Private mSharedConnectionString As String = ""

    Public Property PracticeConnectionString() As String Implements IDBList.PracticeConnectionString
        Get
            Return mPracticeConnectionString
        End Get
        Set(ByVal Value As String)
            mPracticeConnectionString = Value
        End Set
    End Property

    Public Property SharedConnectionString() As String Implements IDBList.SharedConnectionString
        Get
            Return mSharedConnectionString
        End Get
        Set(ByVal Value As String)
            mSharedConnectionString = Value
        End Set
    End Property
    Public Function SetPMSLocation(ByVal UniqueID As String) As Boolean
        ' Using closes the connection as Return leaves the block, and a failed Open throws rather
        ' than returning False.
        Using LFPracConnection As New Data.SqlClient.SqlConnection(mPracticeConnectionString)
            LFPracConnection.Open()
            Return True
        End Using

    End Function
End Class
