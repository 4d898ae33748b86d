' Fills a band-structured MapDataSet from SQL Server and moves row cursors through it for a
' schema-driven map. AddTables builds one table per schema table, named "bandAlias.tableAlias",
' and every Execute and MoveNext helper later finds tables by that name. RunPreProcess, RunHeader
' and PrepareClaims fill the fixed bands in that order, and MoveNext then advances band by band.
' Shared state is the one reused SqlCommand, the dataset's RowIndex cursors (-1 means not yet
' positioned or empty) and mClaimHasRun. Set dataset and schema first, then call AddTables before
' any Run method.
Imports CMLibrary

Public Class ClaimEligibilityRunner
    Implements IDataRunner
#Region " Declarations "
    ''' <summary>
    ''' Every query shares this command, so each execution clears its parameters afterwards to keep
    ''' values from one call out of the next.
    ''' </summary>
    Private mCommand As New SqlClient.SqlCommand
    Private mReader As Csla.Data.SafeDataReader
    Private mDataset As MapDataSet
    Public Property dataset() As CMLibrary.MapDataSet Implements CMLibrary.IDataRunner.dataset
        Get
            Return mDataset
        End Get
        Set(ByVal Value As MapDataSet)
            mDataset = Value
        End Set
    End Property
    Private mSchema As Schema
    Public Property schema() As CMLibrary.Schema Implements CMLibrary.IDataRunner.schema
        Get
            Return mSchema
        End Get
        Set(ByVal Value As Schema)
            mSchema = Value
        End Set
    End Property
    ''' <summary>
    ''' Set once the current "3010" row has been handed out by MoveNextClaimBand. MoveNextClaimBand
    ''' and MoveNextSelectBand read it to choose between advancing "3010" and only running the child
    ''' tables of the row already positioned.
    ''' </summary>
    Private mClaimHasRun As Boolean = False
#End Region
#Region " Constructors "
    ''' <summary>
    ''' The connection is created here but not opened; each execution opens and closes it. A
    ''' CommandTimeout of 0 lets commands run with no time limit.
    ''' </summary>
    Public Sub New()
        mCommand.Connection = New SqlClient.SqlConnection(db.PracticeConnectionString)
        mCommand.CommandType = CommandType.Text
        mCommand.CommandTimeout = 0
    End Sub
#End Region
#Region " Functions "
    ''' <summary>
    ''' Schema tables typed "O" get no table here. The receiver table and the two EOB tables at the
    ''' end are built from their own types. The dataset must already hold "EDI278ClaimIDs" with a
    ''' valid cursor, or the lookup below fails.
    ''' </summary>
    Public Sub AddTables() Implements CMLibrary.IDataRunner.AddTables
        If mDataset Is Nothing Then Exit Sub
        If mSchema Is Nothing Then Exit Sub
        For Each band As SchemaItem In mSchema.Bands
            For Each table As SchemaItem In mSchema.Tables(band.Band)
                If table.DataType <> "O" Then
                    mDataset.AddTable(CreateDataTable(band, table, mSchema))
                End If
            Next
        Next
        ' The receiver is chosen by the "Value" column of the current EDI278ClaimIDs row.
        Dim edi278ID As String = mDataset.Tables("EDI278ClaimIDs").Rows(mDataset.RowIndex("EDI278ClaimIDs"))("Value").ToString
        mDataset.AddTable(Receiver.ToDataTable(Receiver.GetReceiver(edi278ID)))
        Dim claimEOB As EOB = New EOB
        ' The two EOB tables differ only in the ClaimEOB flag, one for claim level and one for
        ' service level.
        claimEOB.ClaimEOB = True
        mDataset.AddTable(EOB.ToDataTable(claimEOB))
        Dim serviceEOB As EOB = New EOB
        serviceEOB.ClaimEOB = False
        mDataset.AddTable(EOB.ToDataTable(serviceEOB))
    End Sub
    ''' <summary>
    ''' The name "bandAlias.tableAlias" is the key later code uses to find this table, so aliases
    ''' must be unique across the schema. Parameters are the "§"-marked names FindParms finds in the
    ''' generated SQL.
    ''' </summary>
    Private Shared Function CreateDataTable(ByVal band As SchemaItem, ByVal table As SchemaItem, ByVal schema As Schema) As MapDataTable
        Dim mdt As New MapDataTable
        mdt.TableName = band.ItemAlias & "." & table.ItemAlias
        mdt.SQL = SchemaItem.BuildSQL(table, schema)
        mdt.Parms = Scripting.FindParms(mdt.SQL, "§")
        For Each field As SchemaItem In schema.Fields(table.ID)
            Dim dc As New DataColumn
            dc.ColumnName = field.ItemAlias
            dc.DataType = FieldType(field.DataType)
            ' Only string columns get a MaxLength, taken from the field's Size.
            If field.DataType = "S" Then dc.MaxLength = field.Size
            mdt.Columns.Add(dc)
        Next
        Return mdt
    End Function
    ''' <summary>
    ''' Maps single-letter type codes to CLR types. Any other code is treated as a type name for
    ''' System.Type.GetType, which returns Nothing when it cannot resolve the name.
    ''' </summary>
    Private Shared Function FieldType(ByVal code As String) As System.Type
        Select Case code
            Case "C"
                Return GetType(Decimal)
            Case "D"
                Return GetType(Date)
            Case "I"
                Return GetType(Integer)
            Case "L"
                Return GetType(Double)
            Case "S"
                Return GetType(String)
        End Select
        Return System.Type.GetType(code)
    End Function
    ''' <summary>
    ''' Runs bands "A", "B" and "1" once each, in that order, before the header.
    ''' </summary>
    Public Sub RunPreProcess() Implements CMLibrary.IDataRunner.RunPreProcess
        If mDataset Is Nothing Then Exit Sub
        If mSchema Is Nothing Then Exit Sub
        RunBand("A")
        RunBand("B")
        RunBand("1")
    End Sub
    Public Sub RunHeader() Implements CMLibrary.IDataRunner.RunHeader
        If mDataset Is Nothing Then Exit Sub
        If mSchema Is Nothing Then Exit Sub
        RunBand("2")
    End Sub
    ''' <summary>
    ''' Sorts the "3010" view and resets cursors. It then sets the owner text, refreshes the
    ''' non-driving tables of "5010" and runs bands 5010 to 5030, so the first MoveNext on "3010"
    ''' finds everything ready.
    ''' </summary>
    Public Sub PrepareClaims() Implements CMLibrary.IDataRunner.PrepareClaims
        If mDataset Is Nothing Then Exit Sub
        If mSchema Is Nothing Then Exit Sub
        GetClaimReferences(mDataset, mSchema)
        Dim dr As DataRow = mDataset.Tables("EDI278ClaimIDs").Rows(mDataset.RowIndex("EDI278ClaimIDs"))
        Dim rec As Receiver = Receiver.GetReceiver(dr("Value"))
        Dim table As CMLibrary.MapDataTable = Receiver.ToDataTable(rec)
        ' Both cursors go back to the first row, so SetOwner and the first MoveNextClaimBand start
        ' at the top.
        mDataset.RowIndex("3010") = 0
        mDataset.RowIndex("3012") = 0
        SetOwner()
        ' RunChildBand skips table 0; the loop below runs band 5010 in full, driving table
        ' included.
        RunChildBand("5010")
        Dim band As String = "5010"
        ' This is a string comparison, and with four-digit codes it matches numeric order: the
        ' loop visits 5010, 5020 and 5030, then stops at "5040".
        While band <= "5030"
            RunBand(band)
            ' For a band with a control loop, the driving table's cursor is reset to -1 so the
            ' first MoveNext on it reruns the band rather than stepping.
            If mSchema.Band(band) IsNot Nothing AndAlso mSchema.Band(band).ControlLoop <> Guid.Empty Then
                mDataset.RowIndex(mSchema.Band(band).ItemAlias & "." & mSchema.Tables(band)(0).ItemAlias) = -1
            End If
            band = (CInt(band) + 10).ToString
        End While
        ' The "6025" cursor starts on row 0 only when there is at least one claim row, otherwise
        ' at -1.
        If mDataset.Tables("3010").Rows.Count > 0 Then
            mDataset.RowIndex("6025") = 0
        Else
            mDataset.RowIndex("6025") = -1
        End If
    End Sub
    ''' <summary>
    ''' Runs no query; it sets the sort of the "3010" default view from the schema's SortString. For
    ''' example, "3220,3010" gives "ChartNumber, ServiceDate". Unknown codes are ignored, and an
    ''' empty list gives no sort. SetOwner reads this view, so the sort decides which patient name
    ''' it shows.
    ''' </summary>
    Private Sub GetClaimReferences(ByVal ds As DataSet, ByVal schema As Schema)
        Dim mdt As MapDataTable = ds.Tables("3010")
        mCommand.Parameters.Clear()
        sysBusy.Message2 = "Fetching claims..."
        mCommand.Parameters.Clear()
        Dim srt() As String = schema.SortString.Split(",")
        Dim qual As String = ""
        For Each s As String In srt
            Select Case s
                Case "3010"
                    qual = qual & "ServiceDate, "
                Case "3220"
                    qual = qual & "ChartNumber, "
                Case "5010"
                    qual = qual & "InsuranceDisplaySequence, "
                Case "5020"
                    qual = qual & "PatientDisplaySequence, "
                Case "5030"
                    qual = qual & "ChargeNumber, "
                Case "6010"
                    qual = qual & "ChargeLineNumber, "
                Case "6020"
                    qual = qual & "DrugLineNumber, "
            End Select
        Next
        ' TrimEnd drops the trailing ", " left by the last appended column.
        mdt.DefaultView.Sort = qual.TrimEnd(","c, " "c)
        mdt.DefaultView.RowFilter = ""
        mdt.AcceptChanges()
    End Sub
    Public Sub MoveFirst(ByVal band As String) Implements IDataRunner.MoveFirst
    End Sub
    ''' <summary>
    ''' Runs every table of the band in schema order: "U" and "S" go to SQL, "O" to the object fill,
    ''' and other types are skipped.
    ''' </summary>
    Public Sub RunBand(ByVal band As String) Implements CMLibrary.IDataRunner.RunBand
        If mDataset Is Nothing Then Exit Sub
        If mSchema Is Nothing Then Exit Sub
        Dim i As Int32
        For i = 0 To mSchema.Tables(band).Count - 1
            Dim table As SchemaItem = mSchema.Tables(band)(i)
            If table.DataType = "U" OrElse table.DataType = "S" Then
                ExecuteItem(table, mDataset, mSchema)
            ElseIf table.DataType = "O" Then
                ExecuteObject(table, mDataset, mSchema)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Steps one character code at a time from "2" to "F" inclusive, rerunning only bands that have
    ''' no control loop so they follow the new claim row.
    ''' </summary>
    Private Sub RunUnlinkedSelectBands()
        If mDataset Is Nothing Then Exit Sub
        If mSchema Is Nothing Then Exit Sub
        Dim band As String = "2"
        While band <= "F"
            If mSchema.Band(band).ControlLoop = Guid.Empty Then RunBand(band)
            band = Chr(Asc(band) + 1)
        End While
    End Sub
    ''' <summary>
    ''' Starts at index 1 because table 0 is the band's driving table, whose cursor the MoveNext
    ''' helpers manage; the remaining tables are refetched for the driving row now current.
    ''' </summary>
    Private Sub RunChildBand(ByVal band As String)
        If mDataset Is Nothing Then Exit Sub
        If mSchema Is Nothing Then Exit Sub
        Dim i As Int32
        For i = 1 To mSchema.Tables(band).Count - 1
            Dim table As SchemaItem = mSchema.Tables(band)(i)
            If table.DataType = "U" OrElse table.DataType = "S" Then
                ExecuteItem(table, mDataset, mSchema)
            ElseIf table.DataType = "O" Then
                ExecuteObject(table, mDataset, mSchema)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Select Case string ranges compare as text, so "3010", "3220" and "5010" would also fall
    ''' inside "2" To "F". The exact cases must stay above that range, and a code such as "5020"
    ''' reaches MoveNextSelectBand. An empty band name, "A" to "C", "6000" and "6020" to "6070"
    ''' return True without moving.
    ''' </summary>
    Public Function MoveNext(ByVal band As String) As Boolean Implements CMLibrary.IDataRunner.MoveNext
        If mDataset Is Nothing Then Exit Function
        If mSchema Is Nothing Then Exit Function
        If String.IsNullOrEmpty(band) Then Return True
        Dim result As Boolean = True
        Select Case band
            Case "A" To "C"
                'nothing to iterate - doesn't happen
            Case "3010"
                Return MoveNextClaimBand(band)
            Case "3220"
                Return MoveNextChargeBand(band)
            Case "5010"
                Return MoveNextDrugBand(band)
            Case "6000"
                'only one drug per record - but iterate for the form display
            Case "6020" To "6070"
                'not ever going to iterate these only one at a time - setup for form display
            Case "2" To "F"
                Return MoveNextSelectBand(band)
        End Select
        Return result
    End Function
    ''' <summary>
    ''' Each call resets the "3010" band's driving cursor. The first call (cursor -1) runs the band
    ''' and, if it returns rows, appends chart and service-date lines to Owner. Later calls step the
    ''' cursor, cut Owner back to its first line (the patient line from SetOwner), add the lines
    ''' again for the current "3010" row and refresh the child tables.
    ''' </summary>
    Private Function MoveNextChargeBand(ByVal band As String) As Boolean ' 3220
        mDataset.RowIndex(mSchema.Band("3010").ItemAlias & "." & mSchema.Tables("3010")(0).ItemAlias) = -1
        Dim key As String = mSchema.Band(band).ItemAlias & "." & mSchema.Tables(band)(0).ItemAlias
        Dim crlf As String = System.Environment.NewLine
        If mDataset.RowIndex(key) = -1 Then
            RunBand(band)
            If mDataset.RowIndex(key) > -1 Then
                Dim dr As DataRow = mDataset.Tables("3010").Rows(mDataset.RowIndex("3010"))
                Dim newOwner As String = mDataset.Owner & crlf & "Chart §" & dr("CR_ChartNumber").ToString
                newOwner &= vbCrLf & "Service Date/Time " & Format(dr("TX_DateTime"), "Short Date")
                mDataset.Owner = newOwner
                Return True
            Else
                Return False
            End If
        Else
            If mDataset.MoveNext(key) Then
                'test for end of parent
                If mDataset.Owner.Contains(crlf) Then
                    ' Cutting at the first newline removes the chart and date lines from the
                    ' previous row, so they are not appended twice.
                    mDataset.Owner = mDataset.Owner.Substring(0, mDataset.Owner.IndexOf(crlf))
                End If
                Dim dr As DataRow = mDataset.Tables("3010").Rows(mDataset.RowIndex("3010"))
                Dim newOwner As String = mDataset.Owner & crlf & "Chart §" & dr("CR_ChartNumber").ToString
                newOwner &= vbCrLf & "Service Date/Time " & Format(dr("TX_DateTime"), "Short Date")
                mDataset.Owner = newOwner
                RunChildBand(band)
                Return True
            Else
                If mDataset.Owner.Contains(crlf) Then
                    mDataset.Owner = mDataset.Owner.Substring(0, mDataset.Owner.IndexOf(crlf))
                End If
                Return False
            End If
        End If
    End Function
    ''' <summary>
    ''' The first call runs the whole band and reports whether its driving table has rows. Later
    ''' calls step that cursor and refresh the child tables. When neither branch returns, the
    ''' function gives the default False.
    ''' </summary>
    Private Function MoveNextDrugBand(ByVal band As String) As Boolean
        Dim key As String = mSchema.Band(band).ItemAlias & "." & mSchema.Tables(band)(0).ItemAlias
        If mDataset.RowIndex(key) = -1 Then
            RunBand(band)
            If mDataset.RowIndex(key) > -1 Then Return True
        Else
            If mDataset.MoveNext(key) Then
                RunChildBand(band)
                Return True
            End If
        End If
    End Function
    ''' <summary>
    ''' When the cursor is -1, it positions on row 0 of rows already fetched without rerunning.
    ''' Otherwise, once a claim has been handed out, it checks that each lower control-loop band
    ''' keeps its parameters on the next claim row. It then advances "3010" and refreshes dependent
    ''' bands. Finally it reruns this band and reports whether it has rows.
    ''' </summary>
    Private Function MoveNextSelectBand(ByVal band As String) As Boolean
        Dim key As String = mSchema.Band(band).ItemAlias & "." & mSchema.Tables(band)(0).ItemAlias
        If mDataset.RowIndex(key) = -1 Then
            If mDataset.Tables(key).Rows.Count > 0 Then
                mDataset.RowIndex(key) = 0
                Return True
            Else
                Return False
            End If
        End If
        If mClaimHasRun Then
            ' Walks down by character code to "A": for band "C" it checks "B" and then "A", while
            ' for "2" the first candidate "1" sorts below "A" and nothing is checked.
            Dim priorBand As String = Chr(Asc(band) - 1)
            While priorBand >= "A"
                If mSchema.Band(priorBand).ControlLoop <> Guid.Empty Then
                    If Not CompareNextParms(priorBand) Then Return False
                End If
                priorBand = Chr(Asc(priorBand) - 1)
            End While
            If mDataset.MoveNext("3010") Then
                mClaimHasRun = False
                RunChildBand("5010")
                RunUnlinkedSelectBands()
                ' Reset so the next MoveNext on the "3010" band's driving table reruns it for the
                ' new claim.
                mDataset.RowIndex(mSchema.Band("3010").ItemAlias & "." & mSchema.Tables("3010")(0).ItemAlias) = -1
                SetOwner()
            Else
                Return False
            End If
        End If
        RunBand(band)
        SetOwner()
        If mDataset.RowIndex(key) > -1 Then Return True
    End Function
    ''' <summary>
    ''' Reads the patient name from the sorted default view at the "1" cursor, or from its first row
    ''' when that cursor is -1. With no claim rows, the owner text becomes "No Patient".
    ''' </summary>
    Private Sub SetOwner()
        If mDataset.Tables("3010").Rows.Count > 0 Then
            Dim dv As DataRowView
            If mDataset.RowIndex("1") = -1 Then
                dv = CType(mDataset.Tables("3010").DefaultView(0), DataRowView)
            Else
                dv = CType(mDataset.Tables("3010").DefaultView(mDataset.RowIndex("1")), DataRowView)
            End If
            mDataset.Owner = "Patient " & dv("PT_FullName").ToString()
        Else
            mDataset.Owner = "No Patient"
        End If
    End Sub
    ''' <summary>
    ''' Resetting the "3220" cursor makes the next charge MoveNext rerun charges for this claim. The
    ''' first call after PrepareClaims (cursor 0, flag clear) returns True without moving, because
    ''' PrepareClaims already ran the children. A cursor of -1 with rows moves to row 0. At the last
    ''' row after running, it returns False.
    ''' </summary>
    Private Function MoveNextClaimBand(ByVal band As String) As Boolean 'claim band
        mDataset.RowIndex(mSchema.Band("3220").ItemAlias & "." & mSchema.Tables("3220")(0).ItemAlias) = -1
        If Not mClaimHasRun AndAlso mDataset.RowIndex("3010") = 0 Then
            mClaimHasRun = True
            Return True
        Else
            If mDataset.RowIndex("3010") = -1 Then
                If mDataset.Tables("3010").Rows.Count > 0 Then
                    mDataset.RowIndex("3010") = 0
                    mClaimHasRun = True
                    Return True
                Else
                    Return False
                End If
            ElseIf mDataset.RowIndex("3010") = mDataset.Tables("3010").Rows.Count - 1 AndAlso mClaimHasRun Then
                Return False
            End If
            If mClaimHasRun Then
                Dim priorBand As String = Chr(Asc(band) - 1)
                While priorBand >= "A"
                    If mSchema.Band(priorBand).ControlLoop <> Guid.Empty Then
                        If Not CompareNextParms(priorBand) Then Return False
                    End If
                    priorBand = Chr(Asc(priorBand) - 1)
                End While
                If mDataset.MoveNext("3010") Then
                    SetOwner()
                    RunChildBand(band)
                    RunUnlinkedSelectBands()
                    Return True
                Else
                    Return False
                End If
            Else
                ' A positioned row that has not run yet gets its child tables run here instead of
                ' advancing.
                RunChildBand(band)
                mClaimHasRun = True
                Return True
            End If
        End If
    End Function
    ''' <summary>
    ''' Table names listed in db.CustomTableNames use the sequence/value path. Parameter values come
    ''' fresh from AnsiRunner before each run, so they follow the current cursors. SELECT and EXEC
    ''' text fills the table of the same name and sets its cursor to 0 or -1; other text runs as a
    ''' non-query. Tables not marked IsUsed are left untouched.
    ''' </summary>
    Private Sub ExecuteItem(ByVal item As SchemaItem, ByVal ds As MapDataSet, ByVal schema As Schema)
        If db.CustomTableNames.Contains(item.Name) Then
            ExecuteCustomItem(item, ds, schema)
            Exit Sub
        End If
        Dim t As MapDataTable = CType(ds.Tables(schema.Band(item.Band).ItemAlias & "." & item.ItemAlias), MapDataTable)
        If t.IsUsed Then
            If t.Parms.Count > 0 Then
                For Each p As CMLibrary.ScriptParm In t.Parms
                    p.Value = db.AnsiRunner.GetParmValue(p.Name)
                Next
            End If
            If t.SQL.StartsWith("SELECT", System.StringComparison.InvariantCultureIgnoreCase) OrElse t.SQL.StartsWith("EXEC ", System.StringComparison.InvariantCultureIgnoreCase) Then
                t.Clear()
                t.AcceptChanges()
                mCommand.CommandText = t.SQL
                mCommand.Parameters.Clear()
                For Each p As ScriptParm In t.Parms
                    mCommand.Parameters.AddWithValue(p.Name, p.Value)
                Next
                Try
                    mCommand.Connection.Open()
                    Using adp As New SqlClient.SqlDataAdapter(mCommand)
                        ' Fill targets mDataset by t.TableName, so result columns land in this
                        ' table's columns by name.
                        adp.Fill(mDataset, t.TableName)
                    End Using
                    mCommand.Connection.Close()
                Catch ex As SqlClient.SqlException
                    ' A SqlException is logged with the command text and raised again. The Finally
                    ' block still closes the connection and clears parameters.
                    CMLibrary.Utilities.WriteLog("Practice_Data_Sql_RunSQL: command text = " & mCommand.CommandText & vbCrLf & ex.ToString)
                    Throw ex
                Finally
                    mCommand.Connection.Close()
                    mCommand.Parameters.Clear()
                End Try
                If t.Rows.Count > 0 Then
                    t.RowIndex = 0
                Else
                    t.RowIndex = -1
                End If
            Else
                mCommand.CommandText = t.SQL
                mCommand.Parameters.Clear()
                For Each p As ScriptParm In t.Parms
                    mCommand.Parameters.AddWithValue(p.Name, p.Value)
                Next
                mCommand.Connection.Open()
                Try
                    mCommand.ExecuteNonQuery()
                Finally
                    mCommand.Connection.Close()
                    mCommand.Parameters.Clear()
                End Try
            End If
        End If
    End Sub
    ''' <summary>
    ''' Builds a single row from a result of Sequence/Value pairs. Each Sequence goes to the field
    ''' whose SQLString holds that number, converted by its type code. For example, Sequence 3 with
    ''' Value "12.5" fills a type "C" field with SQLString "3" as 12.5. Values that fail conversion
    ''' leave the column at its default, and unmatched sequences are ignored.
    ''' </summary>
    Private Sub ExecuteCustomItem(ByVal item As SchemaItem, ByVal ds As MapDataSet, ByVal schema As Schema)
        Dim t As MapDataTable = CType(ds.Tables(schema.Band(item.Band).ItemAlias & "." & item.ItemAlias), MapDataTable)
        If t.IsUsed Then
            If t.Parms.Count > 0 Then
                For Each p As CMLibrary.ScriptParm In t.Parms
                    p.Value = db.AnsiRunner.GetParmValue(p.Name)
                Next
            End If
            t.Clear()
            t.AcceptChanges()
            ' The row is added before reading, so the table always has exactly one row and its
            ' cursor ends at 0.
            Dim dr As DataRow = t.NewRow
            t.Rows.Add(dr)
            mCommand.CommandText = item.SQLString & " " & item.Relation
            mCommand.Parameters.Clear()
            For Each p As ScriptParm In t.Parms
                mCommand.Parameters.AddWithValue(p.Name, p.Value)
            Next
            mCommand.Connection.Open()
            Try
            Using reader As New Csla.Data.SafeDataReader(mCommand.ExecuteReader)
                While reader.Read
                    Dim ID As Integer = reader.GetInt32("Sequence")
                    For Each field As SchemaItem In schema.Fields(item.ID)
                        If CInt(field.SQLString) = ID Then
                            Try
                                Select Case field.DataType
                                    Case "C"
                                        dr(field.ItemAlias) = CDec(reader.GetString("Value"))
                                    Case "D"
                                        dr(field.ItemAlias) = CDate(reader.GetString("Value"))
                                    Case "I"
                                        dr(field.ItemAlias) = CInt(reader.GetString("Value"))
                                    Case "L"
                                        dr(field.ItemAlias) = CDbl(reader.GetString("Value"))
                                    Case "S"
                                        dr(field.ItemAlias) = reader.GetString("Value")
                                End Select
                            Catch ex As Exception
                                'don't sweat the error
                            End Try
                            Exit For
                        End If
                    Next
                End While
            End Using
            Finally
                mCommand.Connection.Close()
                mCommand.Parameters.Clear()
            End Try
            If t.Rows.Count > 0 Then
                t.RowIndex = 0
            Else
                t.RowIndex = -1
            End If
        End If
    End Sub
    ''' <summary>
    ''' Acts only on a table aliased "Open" in bands aliased "8000A" or "8000B", refilling it from a
    ''' new EOB. A missing or unused table is skipped.
    ''' </summary>
    Private Sub ExecuteObject(ByVal item As SchemaItem, ByVal ds As MapDataSet, ByVal schema As Schema)
        Dim t As MapDataTable = CType(ds.Tables(schema.Band(item.Band).ItemAlias & "." & item.ItemAlias), MapDataTable)
        If Not t Is Nothing Then
            If t.IsUsed Then
                If item.ItemAlias = "Open" Then
                    t.Clear()
                    t.AcceptChanges()
                    Select Case schema.Band(item.Band).ItemAlias
                        Case "8000A"
                            EOB.ToDataTable(t, FetchClaimEOB)
                        Case "8000B"
                            EOB.ToDataTable(t, FetchServiceEOB)
                    End Select
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Takes the parameters of the band's first table at the current "3010" row, moves "3010"
    ''' forward, takes them again and compares them as strings. It then moves back. It returns True
    ''' when there are no parameters or all values match, and False at the last row or on any
    ''' difference.
    ''' </summary>
    Private Function CompareNextParms(ByVal band As String) As Boolean
        Dim table As SchemaItem = mSchema.Tables(band)(0)
        Dim p, n As ScriptParm
        Dim qual As String = ""
        Dim parms As ArrayList = Scripting.FindParms(table.SQLString & table.Relation, "§")
        If parms.Count > 0 Then
            For Each p In parms
                p.Value = db.AnsiRunner.GetParmValue(p.Name)
            Next
        Else
            Return True
        End If
        If Not mDataset.MoveNext("3010") Then Return False
        Dim nextparms As ArrayList = Scripting.FindParms(table.SQLString & table.Relation, "§")
        If nextparms.Count > 0 Then
            For Each n In nextparms
                n.Value = db.AnsiRunner.GetParmValue(n.Name)
            Next
        End If
        ' Both lists come from the same SQL text, so they have the same length and order and can
        ' be paired by index.
        For i As Integer = 0 To parms.Count - 1
            p = CType(parms(i), ScriptParm)
            n = CType(nextparms(i), ScriptParm)
            If p.Value.ToString <> n.Value.ToString Then
                mDataset.MovePrevious("3010")
                Return False
            End If
        Next
        mDataset.MovePrevious("3010")
        Return True
    End Function
    ''' <summary>
    ''' Runs the table's SQL with the parameter values it already holds; unlike ExecuteItem, it does
    ''' not refresh them from AnsiRunner. The cursor is set to 0 even when nothing comes back.
    ''' </summary>
    Public Sub FetchTable(ByVal table As MapDataTable) Implements IDataRunner.FetchTable
        mCommand.CommandText = table.SQL
        For Each p As ScriptParm In table.Parms
            mCommand.Parameters.AddWithValue(p.Name, p.Value)
        Next
        mCommand.Connection.Open()
        Dim adp As New SqlClient.SqlDataAdapter(mCommand)
        Try
            adp.Fill(mDataset, table.TableName)
        Finally
            mCommand.Connection.Close()
            adp.Dispose()
            mCommand.Parameters.Clear()
        End Try
        mDataset.RowIndex(table.TableName) = 0
    End Sub

    ''' <summary>
    ''' Both return a new, empty EOB. The claim/service split comes only from which band alias
    ''' ExecuteObject matched.
    ''' </summary>
    Private Function FetchClaimEOB() As EOB
        Return New EOB
    End Function
    Private Function FetchServiceEOB() As EOB
        Return New EOB
    End Function
#End Region

End Class
