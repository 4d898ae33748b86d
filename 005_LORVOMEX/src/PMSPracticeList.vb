' Builds a read-only list of practice databases through the CSLA data portal. GetList wraps the
' filter in a Criteria object, and DataPortal.Fetch then runs DataPortal_Fetch. That method asks
' db.SetPMSDBListLocation to prepare the shared connection and reads every database name on that
' server. It drops a fixed set of system and sample names and adds one PMSPractice for each
' remaining name, using the name as the data path too. Failures are shown to the user in a message
' box rather than thrown.
Imports Csla
Imports System.Data.OleDb
Imports System.Windows.Forms
Imports DevExpress.XtraEditors
Imports CMLibrary.Declares
Imports CMLibrary

<Serializable()> _
Public Class PMSPracticeList
    Inherits ReadOnlyListBase(Of PMSPracticeList, PMSPractice)

#Region " Business Methods "

    'The criteria object represents parameters
    'needed to retrieve the object
    <Serializable()> _
    Private Class Criteria
        Private mFilter As String

        Public ReadOnly Property Filter() As String
            Get
                Return Me.mFilter
            End Get
        End Property
        Public Sub New(ByVal filter As String)
            mFilter = filter
        End Sub
    End Class

#End Region

#Region " Factory Methods "
    ''' <summary>
    ''' Always returns true, so no permission check stands in front of GetList.
    ''' </summary>
    Public Shared Function CanGetObject() As Boolean
        Return True
    End Function
    Public Shared Function GetList(ByVal filter As String) As PMSPracticeList

        Dim crit = New Criteria(filter)
        Return DataPortal.Fetch(Of PMSPracticeList)(crit)
    End Function

    Private Sub New()
        'must use factory method
    End Sub

#End Region


    ''' <summary>
    ''' Editing is allowed while loading because a read-only CSLA list refuses Add. List-change
    ''' events are switched off so bound controls are not notified once per row.
    ''' </summary>
    Protected Overrides Sub DataPortal_Fetch(ByVal criteria As Object)
        RaiseListChangedEvents = False
        IsReadOnly = False

        Try
            ' When this returns false, the message names the system from mylicense and the method
            ' leaves with an empty list. The Finally block still restores both flags.
            If Not db.SetPMSDBListLocation() Then
                XtraMessageBox.Show("No " + mylicense.PMSName + " databases are available.  Recommend that you contact " + mylicense.PMSName + " Customer Service.", "Practice Databases", MessageBoxButtons.OK, MessageBoxIcon.Error)
                IsReadOnly = True
                RaiseListChangedEvents = True
                Exit Sub
            End If

            Dim connectionValid As Boolean = False
            Dim DataSetName As String
            Using SharedConnection As New SqlClient.SqlConnection(db.SharedConnectionString)
                SharedConnection.Open()
                ' GetSchema("Databases") returns one row per database on the server, and entries
                ' are added in the order of those rows.
                Dim tables As System.Data.DataTable = SharedConnection.GetSchema("Databases")
                SharedConnection.Close()
                For Each row As System.Data.DataRow In tables.Rows
                    ' The comparisons below ignore case, so "MASTER" or "Tempdb" are skipped as
                    ' well. Every other name becomes an entry.
                    DataSetName = CStr(row("database_name"))
                    'ignore the sql system databases
                    If String.Compare(DataSetName, "master", True) <> 0 _
                        AndAlso String.Compare(DataSetName, "tempdb", True) <> 0 _
                        AndAlso String.Compare(DataSetName, "model", True) <> 0 _
                        AndAlso String.Compare(DataSetName, "msdb", True) <> 0 _
                        AndAlso String.Compare(DataSetName, "debug", True) <> 0 _
                        AndAlso String.Compare(DataSetName, "ReportServer", True) <> 0 _
                        AndAlso String.Compare(DataSetName, "ReportServerTempDB", True) <> 0 _
                        AndAlso String.Compare(DataSetName, "modeldb", True) <> 0 _
                        AndAlso String.Compare(DataSetName, "PenDefaults", True) <> 0 _
                        AndAlso String.Compare(DataSetName, "AdminPro", True) <> 0 _
                        AndAlso String.Compare(DataSetName, "TESTDB", True) <> 0 _
                        AndAlso String.Compare(DataSetName, "northwind", True) <> 0 _
                        AndAlso String.Compare(DataSetName, "pubs", True) <> 0 _
                        AndAlso String.Compare(DataSetName, "CMAC", True) <> 0 Then
                        ' The two-argument factory stores the name directly, so no extra
                        ' connection is opened to verify each database.
                        Add(PMSPractice.GetPractice(DataSetName, DataSetName))
                    End If

                Next
            End Using
        Catch Ex As System.Exception
            ' The exception is reported and not rethrown, so GetList returns normally with
            ' whatever rows were added before the failure.
            XtraMessageBox.Show(Ex.Message, "Practice Databases", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' This runs on success, on early exit and on error. An error is shown, stops loading and
            ' keeps the rows added so far.
            IsReadOnly = True
            RaiseListChangedEvents = True
        End Try
    End Sub

End Class
