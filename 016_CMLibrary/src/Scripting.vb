Imports System.CodeDom.Compiler
Imports System.Text
Imports System.Text.RegularExpressions

''' <summary>
''' The parameters of SQL and script text and the compiling of rule scripts (missing from the
''' tree; written from its users in 005's claim runners and claim edit runner). A parameter is a
''' name written after a marker: "@" in SQL, Schema.FieldDelimiter in a rule script. Quoted text
''' ('...' or "...") holds no parameters. A name of the schema is "BandAlias_TableAlias_FieldAlias"
''' or a field alias alone. Rule scripts are C# method bodies: all the rules become the methods of
''' one class that implements IScript, compiled by the C# CodeDom provider (mcs under Mono).
''' </summary>
Public NotInheritable Class Scripting

    ''' <summary>The full name of the class WrapClass writes.</summary>
    Friend Const ClassName As String = "CMScripts.RuleScripts"

    Private Sub New()
    End Sub

    ''' <summary>
    ''' The parameters named in the text after the marker ("" is "@"), each name once, in the order
    ''' they first appear, without their marker. "@@" names and e-mail addresses are not parameters.
    ''' </summary>
    Public Shared Function FindParms(ByVal text As String, ByVal marker As String) As ArrayList
        Dim result As New ArrayList
        Dim seen As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        For Each m As Match In ParmPattern(marker).Matches(If(text, ""))
            If m.Groups(1).Success AndAlso seen.Add(m.Groups(1).Value) Then result.Add(New ScriptParm(m.Groups(1).Value))
        Next
        Return result
    End Function

    ''' <summary>
    ''' Links each parameter to its field of the schema (ScriptParm.Item). A name the schema lacks
    ''' still counts when a table of ds (if given) has a column of that name. Returns the names of
    ''' the parameters that could not be assigned.
    ''' </summary>
    Public Shared Function AssignParmItems(ByVal parms As ArrayList, ByVal ds As DataSet, ByVal schema As Schema) As ArrayList
        Dim unassigned As New ArrayList
        If parms Is Nothing Then Return unassigned
        For Each parm As ScriptParm In parms
            parm.Item = FieldOf(parm.Name, schema)
            If parm.Item Is Nothing AndAlso TableWithColumn(ds, parm.Name) Is Nothing Then unassigned.Add(parm.Name)
        Next
        Return unassigned
    End Function

    ''' <summary>
    ''' The value of a schema name in the data set: the field's column in the current row of its
    ''' table (named band alias and table alias joined by ".", "#" or "_"), or the property of an
    ''' object table's object. A name the schema lacks is read from the first table holding a
    ''' column of that name. A database null stays DBNull; Nothing when there is no such name or row.
    ''' </summary>
    Public Shared Function GetParmValue(ByVal name As String, ByVal ds As DataSet, ByVal schema As Schema) As Object
        Dim field As SchemaItem = FieldOf(name, schema)
        Dim column As String = name
        Dim table As DataTable = Nothing
        If field IsNot Nothing Then
            column = field.ItemAlias
            Dim owner As SchemaItem = schema.Tables.Find(Function(t) t.ID = field.Parent)
            Dim band As SchemaItem = schema.Band(field.Band)
            If owner IsNot Nothing AndAlso owner.IGObject IsNot Nothing Then Return CallByName(owner.IGObject, field.Name, CallType.Get)
            If owner IsNot Nothing AndAlso band IsNot Nothing AndAlso ds IsNot Nothing Then
                For Each separator As String In New String() {".", "#", "_"}
                    table = ds.Tables(band.ItemAlias & separator & owner.ItemAlias)
                    If table IsNot Nothing AndAlso table.Columns.Contains(column) Then Exit For
                    table = Nothing
                Next
            End If
        End If
        If table Is Nothing Then table = TableWithColumn(ds, column)
        If table Is Nothing Then Return Nothing
        Dim index As Integer = If(TypeOf table Is MapDataTable, CType(table, MapDataTable).RowIndex, 0)
        If index < 0 OrElse index >= table.DefaultView.Count Then Return Nothing
        Return table.DefaultView(index)(column)
    End Function

    ''' <summary>The label put before a key of the band in a data set's owner text: its alias and a space.</summary>
    Public Shared Function PrekeyAlias(ByVal schema As Schema, ByVal band As String) As String
        Dim item As SchemaItem = If(schema Is Nothing, Nothing, schema.Band(band))
        If item Is Nothing Then Return ""
        Return item.ItemAlias & " "
    End Function

    ''' <summary>
    ''' The C# source of one class (ClassName, implementing IScript) holding every script of the
    ''' index as a method; usings names more namespaces to import. RunScript(script Name, values)
    ''' calls a script with its parameter values in Parms order, converted to the types of their
    ''' fields (a null to the type's default, "" for text). A script's body reads each parameter
    ''' by its name after Schema.FieldDelimiter, and Result (Host.Result) to report.
    ''' </summary>
    Public Shared Function WrapClass(ByVal index As ScriptIndex, ByVal usings As List(Of String)) As String
        Dim src As New StringBuilder
        src.AppendLine("using System;").AppendLine("using System.Collections;").AppendLine("using System.Data;")
        If usings IsNot Nothing Then
            For Each ns As String In usings
                src.AppendLine("using " & ns & ";")
            Next
        End If
        src.AppendLine("namespace CMScripts {")
        src.AppendLine("public class RuleScripts : CMLibrary.IScript {")
        src.AppendLine("    private CMLibrary.IHost Host;")
        src.AppendLine("    private CMLibrary.ScriptResult Result { get { return Host.Result; } }")
        src.AppendLine("    public void Initialize(CMLibrary.IHost host) { Host = host; }")
        src.AppendLine("    private static T Parm<T>(ArrayList parms, int i) {")
        src.AppendLine("        object v = parms != null && i < parms.Count ? parms[i] : null;")
        src.AppendLine("        if (v == null || v is DBNull) return typeof(T) == typeof(string) ? (T)(object)"""" : default(T);")
        src.AppendLine("        if (v is T) return (T)v;")
        src.AppendLine("        return (T)Convert.ChangeType(v, typeof(T), System.Globalization.CultureInfo.InvariantCulture);")
        src.AppendLine("    }")
        src.AppendLine("    public void RunScript(string scriptName, ArrayList parms) {")
        src.AppendLine("        switch (scriptName) {")
        Dim n As Integer = 0
        For Each item As ScriptItem In index.Values
            Dim args As New List(Of String)
            For i As Integer = 0 To item.Parms.Count - 1
                args.Add("Parm<" & TypeNameOf(CType(item.Parms(i), ScriptParm)) & ">(parms, " & i & ")")
            Next
            src.AppendLine("            case " & Quote(item.Name) & ": Script" & n & "(" & String.Join(", ", args) & "); break;")
            n += 1
        Next
        src.AppendLine("            default: throw new ArgumentException(""No script is named "" + scriptName + ""."");")
        src.AppendLine("        }")
        src.AppendLine("    }")
        n = 0
        Dim marker As Regex = ParmPattern(Schema.FieldDelimiter)
        For Each item As ScriptItem In index.Values
            Dim returnType As String = If(String.IsNullOrEmpty(item.Type), "void", item.Type)
            Dim parms As New List(Of String)
            For Each parm As ScriptParm In item.Parms
                parms.Add(TypeNameOf(parm) & " " & Identifier(parm.Name))
            Next
            src.AppendLine("    private " & returnType & " Script" & n & "(" & String.Join(", ", parms) & ") {")
            src.AppendLine("#line 1 " & Quote(If(item.ItemAlias, item.Name).Replace("""", "'").Replace(vbCr, " ").Replace(vbLf, " ")))
            src.AppendLine(marker.Replace(If(item.SourceCode, ""), Function(m) If(m.Groups(1).Success, Identifier(m.Groups(1).Value), m.Value)))
            src.AppendLine("#line default")
            If returnType <> "void" Then src.AppendLine("        return default(" & returnType & ");")
            src.AppendLine("    }")
            n += 1
        Next
        src.AppendLine("}").AppendLine("}")
        Return src.ToString
    End Function

    ''' <summary>
    ''' Compiles C# source into an assembly in memory, with System, System.Core, System.Data,
    ''' System.Xml and CMLibrary referenced. Warnings are not reported, so Errors holds errors only.
    ''' </summary>
    Public Shared Function CompileClass(ByVal source As String) As CompilerResults
        Using provider As CodeDomProvider = CodeDomProvider.CreateProvider("CSharp")
            Dim options As New CompilerParameters
            options.GenerateInMemory = True
            options.GenerateExecutable = False
            options.WarningLevel = 0
            options.ReferencedAssemblies.AddRange(New String() {"System.dll", "System.Core.dll", "System.Data.dll", "System.Xml.dll", GetType(Scripting).Assembly.Location})
            Return provider.CompileAssemblyFromSource(options, source)
        End Using
    End Function

    ''' <summary>A marker and a name outside quoted text; group 1 is the name (quoted text matches without it).</summary>
    Private Shared Function ParmPattern(ByVal marker As String) As Regex
        If String.IsNullOrEmpty(marker) Then marker = "@"
        Dim m As String = Regex.Escape(marker)
        Return New Regex("'(?:[^']|'')*'|""(?:[^""\\]|\\.)*""|(?<![\w" & m & "])" & m & "(\w+)")
    End Function

    ''' <summary>The field of a schema name: "BandAlias_TableAlias_FieldAlias", else the first field with that alias.</summary>
    Private Shared Function FieldOf(ByVal name As String, ByVal schema As Schema) As SchemaItem
        If schema Is Nothing OrElse String.IsNullOrEmpty(name) Then Return Nothing
        Dim parts() As String = name.Split(New Char() {"_"c}, 3)
        If parts.Length = 3 Then
            For Each band As SchemaItem In schema.Bands
                If String.Compare(band.ItemAlias, parts(0), True) <> 0 Then Continue For
                For Each table As SchemaItem In schema.Tables(band.Band)
                    If String.Compare(table.ItemAlias, parts(1), True) <> 0 Then Continue For
                    Dim fields As SchemaItems = schema.Fields(table.ID)
                    If fields.ContainsAlias(parts(2)) Then Return fields(fields.IndexOfAlias(parts(2)))
                Next
            Next
        End If
        For Each table As SchemaItem In schema.Tables
            Dim fields As SchemaItems = schema.Fields(table.ID)
            If fields.ContainsAlias(name) Then Return fields(fields.IndexOfAlias(name))
        Next
        Return Nothing
    End Function

    ''' <summary>The first table of ds with a column of that name, or Nothing.</summary>
    Private Shared Function TableWithColumn(ByVal ds As DataSet, ByVal column As String) As DataTable
        If ds Is Nothing Then Return Nothing
        For Each t As DataTable In ds.Tables
            If t.Columns.Contains(column) Then Return t
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' The C# type of a parameter, from its field's DataType: a .NET type name ("System.String",
    ''' "Decimal") or one of the letter codes S, C, D, I, L; object when unknown or unassigned.
    ''' </summary>
    Private Shared Function TypeNameOf(ByVal parm As ScriptParm) As String
        If parm.Item Is Nothing OrElse String.IsNullOrEmpty(parm.Item.DataType) Then Return "object"
        Dim dataType As String = parm.Item.DataType
        Select Case dataType.ToUpperInvariant
            Case "S" : Return "System.String"
            Case "C" : Return "System.Decimal"
            Case "D" : Return "System.DateTime"
            Case "I" : Return "System.Int32"
            Case "L" : Return "System.Double"
        End Select
        Dim t As Type = If(Type.GetType(dataType, False, True), Type.GetType("System." & dataType, False, True))
        If t Is Nothing OrElse t.IsGenericType OrElse t.FullName.Contains("+") Then Return "object"
        Return t.FullName
    End Function

    ''' <summary>A C# identifier for a parameter name.</summary>
    Private Shared Function Identifier(ByVal name As String) As String
        Return "@" & If(Char.IsDigit(name(0)), "_", "") & name
    End Function

    Private Shared Function Quote(ByVal text As String) As String
        Return """" & text.Replace("\", "\\").Replace("""", "\""") & """"
    End Function

End Class

''' <summary>A parameter of SQL or script text: its name (without marker), value and schema field.</summary>
Public Class ScriptParm
    Public Sub New(ByVal name As String)
        Me.Name = name
    End Sub

    Public Property Name As String
    Public Property Value As Object
    ''' <summary>The field of the schema the name stands for (AssignParmItems), or Nothing.</summary>
    Public Property Item As SchemaItem
End Class

''' <summary>One script of a ScriptIndex: a rule's source and what preparing it found.</summary>
Public Class ScriptItem
    Public Property ID As Guid
    ''' <summary>The name RunScript calls it by.</summary>
    Public Property Name As String = ""
    ''' <summary>What compiler errors name it by.</summary>
    Public Property ItemAlias As String = ""
    ''' <summary>The body of a C# method; schema names follow Schema.FieldDelimiter.</summary>
    Public Property SourceCode As String = ""
    ''' <summary>The C# type the method returns ("Boolean"); "" for none.</summary>
    Public Property Type As String = ""
    ''' <summary>The ScriptParms of the source, in the order the method takes them.</summary>
    Public Property Parms As New ArrayList
    Public Property CompileOK As Boolean
    ''' <summary>The parameters that could not be assigned, comma-separated.</summary>
    Public Property Errors As String = ""
    ''' <summary>The highest band code the parameters read.</summary>
    Public Property MaxBand As String = ""
End Class

''' <summary>
''' Scripts by ID, and the class compiled from them: CompilerResults, the IScript object made from
''' it (Assembly) and the host that object reports to (Host).
''' </summary>
Public Class ScriptIndex
    Inherits Dictionary(Of Guid, ScriptItem)

    Private mCompilerResults As CompilerResults
    Private mAssembly As IScript
    Private ReadOnly mHost As IHost = New ScriptHost

    Public Property CompilerResults() As CompilerResults
        Get
            Return mCompilerResults
        End Get
        Set(ByVal value As CompilerResults)
            mCompilerResults = value
            mAssembly = Nothing
        End Set
    End Property

    ''' <summary>An instance of the compiled class; Nothing while there is none without errors.</summary>
    Public ReadOnly Property Assembly() As IScript
        Get
            If mAssembly Is Nothing AndAlso mCompilerResults IsNot Nothing AndAlso Not mCompilerResults.Errors.HasErrors Then
                mAssembly = CType(mCompilerResults.CompiledAssembly.CreateInstance(Scripting.ClassName), IScript)
            End If
            Return mAssembly
        End Get
    End Property

    Public ReadOnly Property Host() As IHost
        Get
            Return mHost
        End Get
    End Property

    Private Class ScriptHost
        Implements IHost

        Private mResult As New ScriptResult

        Public Property Result() As ScriptResult Implements IHost.Result
            Get
                Return mResult
            End Get
            Set(ByVal value As ScriptResult)
                mResult = value
            End Set
        End Property
    End Class
End Class

''' <summary>What a script reports: an error, a warning or a message.</summary>
Public Class ScriptResult
    Public Property ErrorMsg As String = ""
    Public Property Warning As String = ""
    Public Property Message As String = ""

    ''' <summary>Clears the result before a script runs.</summary>
    Public Sub InitMap()
        ErrorMsg = ""
        Warning = ""
        Message = ""
    End Sub
End Class
