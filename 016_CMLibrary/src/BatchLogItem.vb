#Region " Imports "

Imports System.Data.SqlClient
Imports CSLA
Imports Csla.Data

#End Region

''' <summary>
''' One immutable row of the batch log. It is created only from a data reader, by BatchLog during a
''' fetch.
''' </summary>
<Serializable()> _
Public Class BatchLogItem

    Inherits ReadOnlyBase(Of BatchLogItem)

#Region " Business Methods "

    Private mInterchangeNumber As Integer = 0
    Private mGroupNumber As Integer = 0
    ''' <summary>
    ''' Nothing assigned to a Date gives Date.MinValue.
    ''' </summary>
    Private mDateCreated As Date = Nothing
    Private mUserCode As String = ""
    Private mReceiver As String = ""
    Private mPMSID As String = ""
    Private mPracticeName As String = ""
    Private mPracticeID As Guid = Guid.Empty
    Private mCMDataPath As String = ""
    Private mPMSDatapath As String = ""
    Private mIGName As String = ""
    Private mIGType As String = ""
    Private mOutbound As Boolean = False

    ''' <summary>
    ''' The base class uses this value as the object's identity, so two items with the same
    ''' interchange number are treated as the same object.
    ''' </summary>
    Protected Overrides Function GetIdValue() As Object

        Return mInterchangeNumber

    End Function

    Public ReadOnly Property InterchangeNumber() As Integer
        Get
            Return mInterchangeNumber
        End Get
    End Property

    Public ReadOnly Property GroupNumber() As Integer
        Get
            Return mGroupNumber
        End Get
    End Property

    Public ReadOnly Property DateCreated() As Date
        Get
            Return mDateCreated
        End Get
    End Property

    Public ReadOnly Property UserCode() As String
        Get
            Return mUserCode
        End Get
    End Property


    Public ReadOnly Property Receiver() As String
        Get
            Return mReceiver
        End Get
    End Property
    Public ReadOnly Property PMSID() As String
        Get
            Return mPMSID
        End Get
    End Property


    Public ReadOnly Property Practicename() As String
        Get
            Return mPracticeName
        End Get
    End Property

    Public ReadOnly Property PracticeID() As Guid
        Get
            Return mPracticeID
        End Get
    End Property


    Public ReadOnly Property PMSDatapath() As String
        Get
            Return mPMSDatapath
        End Get
    End Property

    Public ReadOnly Property CMDatapath() As String
        Get
            Return mCMDataPath
        End Get
    End Property

    Public ReadOnly Property IGName() As String
        Get
            Return mIGName
        End Get
    End Property

    Public ReadOnly Property IGType() As String
        Get
            Return mIGType
        End Get
    End Property

    Public ReadOnly Property Outbound() As Boolean
        Get
            Return mOutbound
        End Get
    End Property

#End Region

#Region " Data Access "

    ''' <summary>
    ''' Called once per reader row by BatchLog.DataPortal_Fetch. The reader must already be
    ''' positioned on that row.
    ''' </summary>
    Friend Shared Function GetItem(ByVal dr As SafeDataReader) As BatchLogItem

        Return New BatchLogItem(dr)

    End Function

#End Region

#Region " Factory Methods "

    ''' <summary>
    ''' The private constructors mean that outside code can obtain items only through
    ''' BatchLog.GetList.
    ''' </summary>
    Private Sub New()
        ' cannot create new of this internal class
    End Sub

    Private Sub New(ByVal dr As SafeDataReader)

        Fetch(dr)

    End Sub

#End Region

#Region " Data Access Methods "

    ''' <summary>
    ''' SafeDataReader returns default values instead of DBNull, so null columns become 0, "", False
    ''' or Date.MinValue rather than throwing. A column name that is missing from BatchLog's select
    ''' list throws at this point.
    ''' </summary>
    Private Sub Fetch(ByVal dr As SafeDataReader)

        mInterchangeNumber = dr.GetInt32("Interchange_Number")
        mGroupNumber = dr.GetInt32("Group_Number")
        mDateCreated = dr.GetDateTime("Date_Created")
        mUserCode = dr.GetString("User_Code")
        mReceiver = dr.GetString("Receiver")
        mPMSID = dr.GetString("PM_System_ID")
        mPracticeName = dr.GetString("Practice_Name")
        ' Practice_ID is read through the reader's GUID helper into a Guid. The join condition in
        ' BatchLog compares this column with Practice_Code.
        mPracticeID = dr.GetGuidString("Practice_ID")
        mCMDataPath = dr.GetString("CM_Datapath")
        mPMSDatapath = dr.GetString("PM_Datapath")
        mIGName = dr.GetString("IG_Name")
        mIGType = dr.GetString("IG_Type")
        mOutbound = dr.GetBoolean("Outbound")


    End Sub

#End Region

End Class
