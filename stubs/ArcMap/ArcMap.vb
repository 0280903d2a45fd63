' Stand-in for ArcMap, the host program of the add-in: reads the add-in's manifest
' (Config.esaddinx), loads its assembly, initializes its startup object with the application
' object, shows one toolbar button per manifest button, hides its window while the application
' is not Visible, and lists the document's maps, layers and page-layout elements as text.
Imports System.Collections.Generic
Imports System.IO
Imports System.Linq
Imports System.Reflection
Imports System.Text
Imports System.Xml.Linq
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Desktop.AddIns
Imports ESRI.ArcGIS.Geometry

''' <summary>One Button entry of the manifest.</summary>
Public Class ButtonInfo
    Public Property Id As String
    Public Property ClassName As String
    Public Property Caption As String
End Class

''' <summary>
''' The host's work, without a window: Load reads the manifest and starts the add-in, Click does
''' what a toolbar click does, Describe lists the document.
''' </summary>
Public Class Host
    ' The add-in keeps the application it is first given (My.ArcMap caches it), so one application
    ' serves every Host of the process; each Load gives it a new document.
    Private Shared s_app As MxApplication
    Private Shared ReadOnly s_started As New Dictionary(Of Assembly, AddInEntryPoint)

    Private ReadOnly m_instances As New Dictionary(Of String, Button)(StringComparer.OrdinalIgnoreCase)

    Shared Sub New()
        AddHandler AppDomain.CurrentDomain.AssemblyResolve, AddressOf FromAddInFolder
    End Sub

    ''' <summary>
    ''' An assembly that an add-in asks for and the program does not have (for example the version
    ''' that its form resources name), from the add-in's own folder whatever its version, as ArcMap
    ''' loads an add-in's dependencies from where the add-in is.
    ''' </summary>
    Private Shared Function FromAddInFolder(ByVal sender As Object, ByVal e As ResolveEventArgs) As Assembly
        For Each addIn As Assembly In s_started.Keys.ToArray()
            Dim file As String = Path.Combine(Path.GetDirectoryName(New Uri(addIn.CodeBase).LocalPath), New AssemblyName(e.Name).Name & ".dll")
            If IO.File.Exists(file) Then Return Assembly.LoadFrom(file)
        Next
        Return Nothing
    End Function

    Public ReadOnly Property Application As MxApplication
    Public ReadOnly Property AddInAssembly As Assembly
    Public ReadOnly Property AddInNamespace As String
    Public ReadOnly Property Buttons As New List(Of ButtonInfo)

    Public ReadOnly Property Document As MxDocument
        Get
            Return CType(Application.Document, MxDocument)
        End Get
    End Property

    Public ReadOnly Property StartupObject As AddInEntryPoint
        Get
            Return s_started(AddInAssembly)
        End Get
    End Property

    Private Sub New(ByVal asm As Assembly, ByVal ns As String)
        AddInAssembly = asm
        AddInNamespace = ns
        If s_app Is Nothing Then s_app = New MxApplication
        Application = s_app
        Application.NewDocument()
        Application.Visible = True
    End Sub

    ''' <summary>
    ''' Reads the manifest and loads its add-in. The library is looked for at the given path (a
    ''' file or a folder), else in bin/Debug/net48 beside the manifest, else beside the manifest.
    ''' </summary>
    Public Shared Function Load(Optional ByVal manifest As String = Nothing, Optional ByVal library As String = Nothing) As Host
        If String.IsNullOrEmpty(manifest) Then manifest = DefaultManifest()
        manifest = Path.GetFullPath(manifest)
        Dim xml As XDocument = XDocument.Load(manifest)
        Dim addIn As XElement = xml.Descendants().First(Function(e) e.Name.LocalName = "AddIn")
        Dim libName As String = addIn.Attribute("library").Value
        Dim dir As String = Path.GetDirectoryName(manifest)
        Dim candidates As New List(Of String)
        If Not String.IsNullOrEmpty(library) Then
            candidates.Add(If(Directory.Exists(library), Path.Combine(library, libName), library))
        Else
            candidates.Add(Path.Combine(dir, "bin", "Debug", "net48", libName))
            candidates.Add(Path.Combine(dir, libName))
        End If
        Dim libPath As String = candidates.FirstOrDefault(Function(p) File.Exists(p))
        If libPath Is Nothing Then Throw New FileNotFoundException("The add-in library was not found: " & String.Join(", ", candidates))

        Dim h As New Host(LoadAssembly(Path.GetFullPath(libPath)), addIn.Attribute("namespace").Value)
        For Each b As XElement In addIn.Descendants().Where(Function(e) e.Name.LocalName = "Button")
            h.Buttons.Add(New ButtonInfo With {.Id = b.Attribute("id").Value, .ClassName = b.Attribute("class").Value,
                .Caption = If(b.Attribute("caption") Is Nothing, b.Attribute("class").Value, b.Attribute("caption").Value)})
        Next
        h.Start()
        Return h
    End Function

    ''' <summary>src/Config.esaddinx in the first folder above the program that has one.</summary>
    Public Shared Function DefaultManifest() As String
        Dim d As DirectoryInfo = New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        Do Until d Is Nothing
            Dim p As String = Path.Combine(d.FullName, "src", "Config.esaddinx")
            If File.Exists(p) Then Return p
            d = d.Parent
        Loop
        Throw New FileNotFoundException("No src/Config.esaddinx above " & AppDomain.CurrentDomain.BaseDirectory)
    End Function

    ''' <summary>
    ''' The assembly of that name already in the process, or in the program's own folder (a test
    ''' that references the add-in), so that its shared state exists once; else the file.
    ''' </summary>
    Private Shared Function LoadAssembly(ByVal file As String) As Assembly
        Dim name As String = AssemblyName.GetAssemblyName(file).Name
        Dim loaded As Assembly = AppDomain.CurrentDomain.GetAssemblies().FirstOrDefault(Function(a) a.GetName().Name = name)
        If loaded IsNot Nothing Then Return loaded
        Try
            Return Assembly.Load(New AssemblyName(name))
        Catch ex As FileNotFoundException
            Return Assembly.LoadFrom(file)
        End Try
    End Function

    ''' <summary>Creates the class marked StartupObject and initializes it with the application, once per process.</summary>
    Private Sub Start()
        SyncLock s_started
            If s_started.ContainsKey(AddInAssembly) Then Return
            Dim t As Type = AddInAssembly.GetTypes().FirstOrDefault(Function(x) x.GetCustomAttributes(GetType(StartupObjectAttribute), False).Length > 0)
            If t Is Nothing Then Throw New InvalidOperationException("The add-in has no class marked StartupObject.")
            Dim entry As AddInEntryPoint = CType(Create(t), AddInEntryPoint)
            entry.InvokeInitialize(Application)
            s_started(AddInAssembly) = entry
        End SyncLock
    End Sub

    Private Shared Function Create(ByVal t As Type) As Object
        Try
            Return Activator.CreateInstance(t)
        Catch ex As TargetInvocationException When ex.InnerException IsNot Nothing
            Throw ex.InnerException
        End Try
    End Function

    ''' <summary>
    ''' What a click on the toolbar button does: the button object is created at its first click
    ''' (and kept, as ArcMap keeps it), updated, and, when enabled, clicked. Returns the button.
    ''' </summary>
    Public Function Click(ByVal id As String) As Button
        Dim info As ButtonInfo = Buttons.FirstOrDefault(Function(b) String.Equals(b.Id, id, StringComparison.OrdinalIgnoreCase) OrElse
                                                                  String.Equals(b.ClassName, id, StringComparison.OrdinalIgnoreCase))
        If info Is Nothing Then Throw New ArgumentException("No button " & id & " in the manifest.")
        Dim button As Button = Nothing
        If Not m_instances.TryGetValue(info.Id, button) Then
            Dim t As Type = If(AddInAssembly.GetType(AddInNamespace & "." & info.ClassName), AddInAssembly.GetType(info.ClassName))
            If t Is Nothing Then Throw New TypeLoadException("No class " & info.ClassName & " in " & AddInAssembly.GetName().Name)
            button = CType(Create(t), Button)
            m_instances(info.Id) = button
        End If
        button.InvokeUpdate()
        If button.Enabled Then button.InvokeClick()
        Return button
    End Function

    ''' <summary>Calls the startup object's Shutdown; the add-in can be started again by a later Load.</summary>
    Public Sub Shutdown()
        SyncLock s_started
            If s_started.ContainsKey(AddInAssembly) Then
                s_started(AddInAssembly).InvokeShutdown()
                s_started.Remove(AddInAssembly)
            End If
        End SyncLock
    End Sub

    ''' <summary>The document as text: each map with its layers (nested) and tables, then the page and its elements.</summary>
    Public Function Describe() As String
        Dim doc As MxDocument = Document
        Dim sb As New StringBuilder
        Dim layout As PageLayout = CType(doc.PageLayout, PageLayout)
        sb.AppendLine("Active view: " & If(doc.ActiveView Is layout, "page layout", "map """ & CType(doc.ActiveView, IMap).Name & """"))
        For i As Integer = 0 To doc.Maps.Count - 1
            Dim map As IMap = doc.Maps(i)
            sb.AppendLine("Map """ & map.Name & """" & If(map Is doc.FocusMap, " (focus map)", "") &
                          ", scale 1:" & Math.Round(map.MapScale).ToString() & ", extent " & Bounds(map.AreaOfInterest))
            For j As Integer = 0 To map.LayerCount - 1
                DescribeLayer(sb, map.Layer(j), 1)
            Next
            Dim tables As IStandaloneTableCollection = TryCast(map, IStandaloneTableCollection)
            For j As Integer = 0 To If(tables Is Nothing, 0, tables.StandaloneTableCount) - 1
                Dim def As String = CType(tables.StandaloneTable(j), ESRI.ArcGIS.Geodatabase.ITableDefinition).DefinitionExpression
                sb.AppendLine("  table " & tables.StandaloneTable(j).Name & If(def = "", "", " where " & def))
            Next
        Next
        Dim page As Page = CType(layout.Page, Page)
        sb.AppendLine("Page " & page.Width & " x " & page.Height & If(page.Orientation = 2, " landscape", " portrait"))
        For Each e As IElement In layout.Elements
            sb.AppendLine("  " & e.ToString() & " at " & Bounds(e.Geometry))
        Next
        sb.AppendLine("Data graphs in the document: " & doc.DataGraphCount)
        Return sb.ToString()
    End Function

    Private Shared Sub DescribeLayer(ByVal sb As StringBuilder, ByVal layer As ILayer, ByVal depth As Integer)
        Dim kind As String = If(TypeOf layer Is IGroupLayer, "group", If(TypeOf layer Is IRasterLayer, "raster", If(TypeOf layer Is IFeatureLayer, "feature", layer.GetType().Name)))
        Dim renderer As Object = If(TypeOf layer Is LayerBase, CType(layer, LayerBase).RendererObject, Nothing)
        Dim legend As ILegendInfo = TryCast(layer, ILegendInfo)
        Dim legendShown As Boolean = False
        For k As Integer = 0 To If(legend Is Nothing, 0, legend.LegendGroupCount) - 1
            legendShown = legendShown OrElse legend.LegendGroup(k).Visible
        Next
        sb.AppendLine(New String(" "c, depth * 2) & "[" & kind & "] " & layer.Name & If(layer.Visible, "", " (hidden)") &
                      If(renderer Is Nothing, "", " - " & renderer.ToString()) &
                      If(legend IsNot Nothing AndAlso legend.LegendGroupCount > 0 AndAlso Not legendShown, " - legend hidden", ""))
        Dim group As ICompositeLayer = TryCast(layer, ICompositeLayer)
        For k As Integer = 0 To If(group Is Nothing, 0, group.Count) - 1
            DescribeLayer(sb, group.Layer(k), depth + 1)
        Next
    End Sub

    Private Shared Function Bounds(ByVal g As IGeometry) As String
        If g Is Nothing Then Return "(none)"
        Dim e As IEnvelope = g.Envelope
        If Double.IsNaN(e.XMin) Then Return "(empty)"
        If e.Width = 0 AndAlso e.Height = 0 Then Return "(" & N(e.XMin) & ", " & N(e.YMin) & ")"
        Return "(" & N(e.XMin) & ", " & N(e.YMin) & ")-(" & N(e.XMax) & ", " & N(e.YMax) & ")"
    End Function

    Private Shared Function N(ByVal v As Double) As String
        Return v.ToString("0.###", Globalization.CultureInfo.InvariantCulture)
    End Function
End Class

''' <summary>The window: a toolbar of the add-in's buttons over the document listing.</summary>
Public Class MainForm
    Inherits Form

    Private ReadOnly m_host As Host
    Private ReadOnly m_text As New TextBox With {.Multiline = True, .ReadOnly = True, .Dock = DockStyle.Fill,
        .ScrollBars = ScrollBars.Both, .WordWrap = False, .Font = New Drawing.Font(Drawing.FontFamily.GenericMonospace, 9)}
    Private ReadOnly m_timer As New Timer With {.Interval = 1000}

    Public Sub New(ByVal host As Host)
        m_host = host
        Text = "ArcMap (stand-in) - " & host.AddInNamespace
        Size = New Drawing.Size(900, 650)
        Dim bar As New ToolStrip With {.Dock = DockStyle.Top}
        For Each b As ButtonInfo In host.Buttons
            Dim id As String = b.Id
            Dim item As New ToolStripButton(b.Caption) With {.Name = id, .ToolTipText = id}
            AddHandler item.Click, Sub() OnButton(id)
            bar.Items.Add(item)
        Next
        Controls.Add(m_text)
        Controls.Add(bar)
        AddHandler host.Application.VisibleChanged, AddressOf OnAppVisibleChanged
        AddHandler m_timer.Tick, Sub() UpdateListing()
        m_timer.Start()
        UpdateListing()
    End Sub

    Private Sub OnButton(ByVal id As String)
        Try
            m_host.Click(id)
        Catch ex As Exception
            MsgBox(ex.ToString())
        End Try
        UpdateListing()
    End Sub

    Private Sub OnAppVisibleChanged(ByVal sender As Object, ByVal e As EventArgs)
        If InvokeRequired Then
            BeginInvoke(New MethodInvoker(Sub() OnAppVisibleChanged(sender, e)))
            Return
        End If
        Visible = m_host.Application.Visible
        If Visible Then UpdateListing()
    End Sub

    Private Sub UpdateListing()
        Dim s As String
        Try
            s = m_host.Describe().Replace(vbLf, vbCrLf).Replace(vbCr & vbCrLf, vbCrLf)
        Catch ex As Exception
            s = "(the document cannot be listed now: " & ex.Message & ")"
        End Try
        If s = m_text.Text Then Return
        m_text.Text = s
        m_text.Select(0, 0)
    End Sub

    Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
        m_timer.Stop()
        RemoveHandler m_host.Application.VisibleChanged, AddressOf OnAppVisibleChanged
        MyBase.OnFormClosed(e)
    End Sub
End Class

Public Module Program
    ''' <summary>ArcMap.exe [manifest [library file or folder]]</summary>
    <STAThread>
    Public Sub Main(ByVal args As String())
        System.Windows.Forms.Application.EnableVisualStyles()
        Dim h As Host
        Try
            h = Host.Load(If(args.Length > 0, args(0), Nothing), If(args.Length > 1, args(1), Nothing))
        Catch ex As Exception
            MsgBox("The add-in could not be loaded: " & ex.ToString())
            Environment.ExitCode = 1
            Return
        End Try
        System.Windows.Forms.Application.Run(New MainForm(h))
        h.Shutdown()
    End Sub
End Module
