' Stand-in for ArcObjects ESRI.ArcGIS.Geoprocessor and ESRI.ArcGIS.Geoprocessing: the geoprocessor
' runs the tool classes of the tool namespaces (each a GPTool) on the stand-in storage, and keeps
' the table views and layers that tools make in its memory, under their output text.
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.Stub

Namespace ESRI.ArcGIS.Geoprocessing

    Public Interface IGPProcess
        ReadOnly Property ToolName() As String
    End Interface

    Public Interface IGeoProcessorResult
        ReadOnly Property ReturnValue() As Object
        Function GetOutput(ByVal index As Integer) As ESRI.ArcGIS.Geodatabase.IGPValue
    End Interface

End Namespace

Namespace ESRI.ArcGIS.Geoprocessor

    Public Class Geoprocessor
        Public Property OverwriteOutput() As Boolean = True
        Public Property AddOutputsToMap() As Boolean = True
        Private ReadOnly env As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Private ReadOnly messages As New Text.StringBuilder

        Public Sub SetEnvironmentValue(ByVal name As String, ByVal value As Object)
            env(name) = value
        End Sub

        Public Function GetEnvironmentValue(ByVal name As String) As Object
            Return If(env.ContainsKey(name), env(name), Nothing)
        End Function

        ''' <summary>Runs the tool; a failing tool leaves its error and "Failed to execute" in the messages and throws.</summary>
        Public Function Execute(ByVal process As ESRI.ArcGIS.Geoprocessing.IGPProcess, ByVal trackCancel As Object) As ESRI.ArcGIS.Geoprocessing.IGeoProcessorResult
            messages.Clear()
            messages.AppendLine("Executing: " & process.ToolName)
            messages.AppendLine("Start Time: " & Now)
            Try
                Dim value As Object = CType(process, GPTool).Run(Me)
                messages.AppendLine("Succeeded at " & Now)
                Return New GPResult(value)
            Catch ex As Exception
                messages.AppendLine(If(ex.Message.StartsWith("ERROR "), ex.Message, "ERROR: " & ex.Message))
                messages.AppendLine("Failed to execute (" & process.ToolName & ").")
                Throw New COMException("Failed to execute (" & process.ToolName & "): " & ex.Message, ex)
            End Try
        End Function

        Public Function GetMessages(ByRef severity As Object) As String
            Return messages.ToString()
        End Function

        Friend Sub AddMessage(ByVal text As String)
            messages.AppendLine(text)
        End Sub

        ' Table views and layers, by output text ("\" or "/", any case), for the whole session.
        Private Shared ReadOnly views As New Dictionary(Of String, GPView)(StringComparer.OrdinalIgnoreCase)

        Private Shared Function ViewKey(ByVal name As Object) As String
            Return StubPath.Normalize(CStr(name).Trim()).TrimEnd("/"c)
        End Function

        ''' <summary>The view or layer of that name, or Nothing.</summary>
        Friend Shared Function FindView(ByVal name As Object) As GPView
            Dim v As GPView = Nothing
            If name IsNot Nothing Then views.TryGetValue(ViewKey(name), v)
            Return v
        End Function

        Friend Shared Sub SetView(ByVal name As Object, ByVal v As GPView)
            views(ViewKey(name)) = v
        End Sub

        ''' <summary>The view of that name; throws when there is none.</summary>
        Friend Shared Function GetView(ByVal name As Object) As GPView
            Dim v As GPView = FindView(name)
            If v Is Nothing Then Throw New ArgumentException("ERROR 000732: " & CStr(name) & " is not a table view or layer")
            Return v
        End Function

        ''' <summary>The stored .csv file of a table or feature class path, or of a view's source; throws when missing.</summary>
        Friend Shared Function DatasetFile(ByVal name As Object) As String
            Dim v As GPView = FindView(name)
            If v IsNot Nothing AndAlso v.SourceFile IsNot Nothing Then Return v.SourceFile
            Dim f As String = StubPath.FindDataset(CStr(name))
            If f Is Nothing OrElse Not f.EndsWith(".csv", StringComparison.OrdinalIgnoreCase) Then
                Throw New IO.FileNotFoundException("ERROR 000732: Dataset " & CStr(name) & " does not exist or is not supported")
            End If
            Return f
        End Function

        ''' <summary>The rows of a stored table or feature class, or of a view with its joins.</summary>
        Friend Shared Function Read(ByVal name As Object) As GPRows
            Dim v As GPView = FindView(name)
            Dim r As New GPRows
            If v IsNot Nothing AndAlso v.Memory IsNot Nothing Then
                r.Source = v.Memory
            Else
                r.SourceFile = DatasetFile(name)
                r.Source = GdbTable.Load(r.SourceFile)
            End If
            For Each f As GdbField In r.Source.Fields
                r.Columns.Add(New GPColumn(r.Source.Name, f))
            Next
            r.Rows = New List(Of Object())(r.Source.Rows)
            If v Is Nothing Then Return r
            For Each j As GPJoin In v.Joins
                r.Joined = True
                Dim k As Integer = r.Find(j.InField)
                If k < 0 Then Throw New ArgumentException("Join field " & j.InField & " not found")
                Dim jt As GdbTable = GdbTable.Load(j.TableFile)
                Dim jk As Integer = jt.FindField(j.JoinField)
                If jk < 0 Then Throw New ArgumentException("Join field " & j.JoinField & " not found in " & jt.Name)
                ' One to one: each row takes the first row of the join table with its key.
                Dim index As New Dictionary(Of String, Object())
                For Each jr As Object() In jt.Rows
                    Dim key As String = GPRows.KeyOf(jr(jk))
                    If key IsNot Nothing AndAlso Not index.ContainsKey(key) Then index(key) = jr
                Next
                Dim n0 As Integer = r.Columns.Count
                For Each f As GdbField In jt.Fields
                    r.Columns.Add(New GPColumn(jt.Name, f))
                Next
                Dim kept As New List(Of Object())
                For Each row As Object() In r.Rows
                    Dim m As Object() = Nothing
                    Dim key As String = GPRows.KeyOf(row(k))
                    If key IsNot Nothing Then index.TryGetValue(key, m)
                    If m Is Nothing AndAlso Not j.KeepAll Then Continue For
                    Dim nr(r.Columns.Count - 1) As Object
                    Array.Copy(row, nr, n0)
                    For c As Integer = 0 To jt.Fields.Count - 1
                        nr(n0 + c) = If(m Is Nothing, DBNull.Value, m(c))
                    Next
                    kept.Add(nr)
                Next
                r.Rows = kept
            Next
            Return r
        End Function

        ''' <summary>A tool's result: a tool with several derived outputs returns them as an Object(), the first being the return value.</summary>
        Private Class GPResult
            Implements ESRI.ArcGIS.Geoprocessing.IGeoProcessorResult, ESRI.ArcGIS.Geodatabase.IGPValue
            Private ReadOnly value As Object
            Public Sub New(ByVal value As Object)
                Me.value = value
            End Sub
            Public ReadOnly Property ReturnValue() As Object Implements ESRI.ArcGIS.Geoprocessing.IGeoProcessorResult.ReturnValue
                Get
                    Return If(TypeOf value Is Object(), CType(value, Object())(0), value)
                End Get
            End Property
            Public Function GetOutput(ByVal index As Integer) As ESRI.ArcGIS.Geodatabase.IGPValue Implements ESRI.ArcGIS.Geoprocessing.IGeoProcessorResult.GetOutput
                If TypeOf value Is Object() Then Return New GPResult(CType(value, Object())(index))
                If index <> 0 Then Throw New ArgumentOutOfRangeException(NameOf(index))
                Return Me
            End Function
            Public Function GetAsText() As String Implements ESRI.ArcGIS.Geodatabase.IGPValue.GetAsText
                Return If(TypeOf value Is Double, CDbl(value).ToString("R", Globalization.CultureInfo.InvariantCulture), Convert.ToString(value, Globalization.CultureInfo.InvariantCulture))
            End Function
        End Class
    End Class

    ''' <summary>A geoprocessing tool: its parameters are its properties, Run does its work and returns its result.</summary>
    Public MustInherit Class GPTool
        Implements ESRI.ArcGIS.Geoprocessing.IGPProcess
        Public ReadOnly Property ToolName() As String Implements ESRI.ArcGIS.Geoprocessing.IGPProcess.ToolName
            Get
                Return Me.GetType().Name
            End Get
        End Property
        Protected Friend MustOverride Function Run(ByVal gp As Geoprocessor) As Object
    End Class

    ''' <summary>A table view or layer: a stored dataset (or rows held in memory) and its joins in order.</summary>
    Friend Class GPView
        Public SourceFile As String
        Public Memory As GdbTable
        Public ReadOnly Joins As New List(Of GPJoin)

        Public Function Clone() As GPView
            Dim v As New GPView With {.SourceFile = SourceFile, .Memory = Memory}
            v.Joins.AddRange(Joins)
            Return v
        End Function
    End Class

    ''' <summary>A join: the view's key column (qualified name), the join table's file, stored name and key field.</summary>
    Friend Class GPJoin
        Public InField, TableFile, Name, JoinField As String
        Public KeepAll As Boolean
    End Class

    ''' <summary>A column that a tool reads: its field and the stored name of the table it comes from.</summary>
    Friend Class GPColumn
        Public ReadOnly Table As String
        Public ReadOnly Field As GdbField

        Public Sub New(ByVal table As String, ByVal field As GdbField)
            Me.Table = table
            Me.Field = field
        End Sub
    End Class

    ''' <summary>
    ''' The rows a tool reads: the source table's columns first, then each joined table's. In a joined
    ''' view a column is named "table.field"; what a tool writes from it is named "table_field", cut to
    ''' 64 characters (the file geodatabase's limit); the source's shape keeps its name.
    ''' </summary>
    Friend Class GPRows
        Public ReadOnly Columns As New List(Of GPColumn)
        Public Rows As List(Of Object())
        Public Source As GdbTable
        ''' <summary>The source's file; Nothing for rows held in memory.</summary>
        Public SourceFile As String
        Public Joined As Boolean

        ''' <summary>A column by qualified, plain (the source's first) or written name, any case; -1 when missing.</summary>
        Public Function Find(ByVal name As String) As Integer
            name = name.Trim()
            For pass As Integer = 0 To 2
                For i As Integer = 0 To Columns.Count - 1
                    Dim c As GPColumn = Columns(i)
                    Dim n As String = If(pass = 0, c.Table & "." & c.Field.Name, If(pass = 1, c.Field.Name, OutName(i)))
                    If String.Equals(n, name, StringComparison.OrdinalIgnoreCase) Then Return i
                Next
            Next
            Return -1
        End Function

        ''' <summary>Find, throwing when the field is missing.</summary>
        Public Function Need(ByVal name As Object) As Integer
            Dim i As Integer = Find(CStr(name))
            If i < 0 Then Throw New ArgumentException("ERROR 000728: Field " & CStr(name) & " does not exist within table")
            Return i
        End Function

        ''' <summary>The name a tool writes the column under.</summary>
        Public Function OutName(ByVal i As Integer) As String
            Dim c As GPColumn = Columns(i)
            If Not Joined OrElse (c.Field.IsShape AndAlso i < Source.Fields.Count) Then Return c.Field.Name
            Dim n As String = c.Table & "_" & c.Field.Name
            Return If(n.Length > 64, n.Substring(0, 64), n)
        End Function

        ''' <summary>The type a tool writes the column as (an OBJECTID becomes LONG).</summary>
        Public Function OutType(ByVal i As Integer) As String
            Return If(Columns(i).Field.Type = "OID", "LONG", Columns(i).Field.Type)
        End Function

        ''' <summary>A test of an SQL where clause (GdbWhere) on these columns.</summary>
        Public Function Where(ByVal clause As Object) As Func(Of Object(), Boolean)
            Return GdbWhere.Compile(If(clause Is Nothing, "", CStr(clause)), AddressOf Find)
        End Function

        Public ReadOnly Property ShapeIndex As Integer
            Get
                Return Source.ShapeIndex
            End Get
        End Property

        ''' <summary>
        ''' A new table of the rows that pass keep (all when Nothing): its own OBJECTID, then every column
        ''' under its written name but the source's OBJECTID (and the shape when noShape).
        ''' </summary>
        Public Function Export(ByVal keep As Func(Of Object(), Boolean), Optional ByVal noShape As Boolean = False) As GdbTable
            Dim t As New GdbTable(Source.Name) With {.SpatialReference = Source.SpatialReference}
            Dim map As New List(Of Integer)
            For i As Integer = 0 To Columns.Count - 1
                Dim f As GdbField = Columns(i).Field
                If i < Source.Fields.Count AndAlso f.Type = "OID" Then Continue For
                If f.IsShape AndAlso (noShape OrElse i >= Source.Fields.Count) Then Continue For
                If t.FindField(OutName(i)) >= 0 Then Continue For
                t.AddField(OutName(i), OutType(i))
                map.Add(i)
            Next
            For Each r As Object() In Rows
                If keep IsNot Nothing AndAlso Not keep(r) Then Continue For
                Dim vals(map.Count) As Object
                For k As Integer = 0 To map.Count - 1
                    vals(k + 1) = r(map(k))
                Next
                t.AddRow(vals)
            Next
            Return t
        End Function

        ''' <summary>The text a join matches on: numbers by value, text as it is; Nothing for a null.</summary>
        Public Shared Function KeyOf(ByVal v As Object) As String
            If v Is Nothing OrElse TypeOf v Is DBNull Then Return Nothing
            If TypeOf v Is String Then Return "s" & CStr(v)
            If TypeOf v Is IConvertible AndAlso Not TypeOf v Is Date Then Return "n" & Convert.ToDouble(v).ToString("R", Globalization.CultureInfo.InvariantCulture)
            Return "o" & v.ToString()
        End Function

        ''' <summary>Orders values: nulls first, numbers by value, text ordinally.</summary>
        Public Shared Function CompareValues(ByVal a As Object, ByVal b As Object) As Integer
            Dim na As Boolean = a Is Nothing OrElse TypeOf a Is DBNull, nb As Boolean = b Is Nothing OrElse TypeOf b Is DBNull
            If na OrElse nb Then Return If(na, 0, 1) - If(nb, 0, 1)
            If TypeOf a Is String OrElse TypeOf b Is String Then Return String.CompareOrdinal(CStr(a), CStr(b))
            Return Convert.ToDouble(a).CompareTo(Convert.ToDouble(b))
        End Function
    End Class

End Namespace
