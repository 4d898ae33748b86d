Imports CMLibrary

''' <summary>
''' Setup > Practice: the definition of the current practice as the CM database list holds it (its
''' name, its PMS ID, which is the catalog of its practice database, and the SQL Server and SA
''' password of that database), in one row. On opening it looks the practice database up on that
''' server (PMSPractice) and tells the result, or the error, in the status line; beside the row, it
''' lists the practice databases on the server.
''' </summary>
Public Class PracticeEditor
    Inherits EditorPart
    Implements PMS.IPracticeEditor

    Public Sub New()
        MyBase.New("Practice")
        Grid.AutoGenerateColumns = False
        AddColumn("Name", "Practice")
        AddColumn("PMSID", "PMS ID")
        AddColumn("PMSServerName", "SQL Server")
        AddColumn("PMSPassword", "SA password")
        Source.DataSource = New List(Of CMPractice) From {Declares.practice}
        FindDatabase()
        Controls.Add(mDatabases)
        mDatabases.DataSource = PMSPracticeList.GetList("")
    End Sub

    ''' <summary>The practice databases on the server (PMSPracticeList), beside the practice.</summary>
    Private ReadOnly mDatabases As New ListBox With {.Name = "Databases", .Dock = DockStyle.Right, .Width = 200, .DisplayMember = "DataSetName"}

    Private Sub AddColumn(ByVal propertyName As String, ByVal caption As String)
        Grid.Columns.Add(New DataGridViewTextBoxColumn With {.Name = propertyName, .DataPropertyName = propertyName, .HeaderText = caption})
    End Sub

    ''' <summary>Whether the server lists the practice database (the catalog named by the PMS ID).</summary>
    Private Sub FindDatabase()
        Try
            Dim found As PMSPractice = PMSPractice.GetPractice(Declares.practice.PMSID)
            If found.DataSetName = "" Then
                Status.Text = "No practice database " & Declares.practice.PMSID & " on " & Declares.practice.PMSServerName
            Else
                Status.Text = "Practice database " & found.DataSetName & " on " & Declares.practice.PMSServerName
            End If
        Catch ex As Exception
            Status.Text = "Practice databases not listed: " & ex.Message
        End Try
    End Sub

    Protected Overrides Function HasChanges() As Boolean
        Return Declares.practice.IsDirty
    End Function

    Protected Overrides Sub SaveChanges()
        Source.EndEdit()
        Declares.practice = Declares.practice.Save()
    End Sub

#Region " IPracticeEditor "

    Private ReadOnly Property Changed() As Boolean Implements PMS.IPracticeEditor.IsDirty
        Get
            Return IsDirty
        End Get
    End Property

    Private Sub SaveAll() Implements PMS.IPracticeEditor.Save
        Save()
    End Sub

    Private Function KeepOpen() As Boolean Implements PMS.IPracticeEditor.CancelClose
        Return CancelClose()
    End Function

    Private Sub CloseAll() Implements PMS.IPracticeEditor.CloseMe
        CloseMe()
    End Sub

    Private Sub HideClose() Implements PMS.IPracticeEditor.HideCloseButton
        HideCloseButton()
    End Sub

#End Region

End Class
