' Builds the SolVES value-map page in the open ArcMap document: a main data frame with grouped
' layers, a locator frame, scale bar, north arrow, legend picture, titles, data graphs and
' model-fit text. AddGeodatabase builds a fresh layout. It empties the focus map, opens the SolVES
' and results file geodatabases into shared workspace variables and places the fixed page items,
' then calls addToMap, which refills the layer groups and rebuilds the right side of the page
' through addGraphs and AddText. The map pSVMap, the five group layers and the paths come from the
' imported module and persist between calls. Each step first deletes page elements inside its own
' fixed rectangle, so rerunning a step replaces its graphics rather than stacking them.
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.DataSourcesGDB
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.Display

Imports ESRI.ArcGIS.Geoprocessor
Imports ESRI.ArcGIS.DataManagementTools
Imports ESRI.ArcGIS.SpatialAnalystTools
Imports ESRI.ArcGIS.AnalysisTools
Imports ESRI.ArcGIS.CartoUI
Imports System.IO
Imports SolVES_v3.GlobalMod


''' <summary>
''' Keeps only a cached document, a graph counter and the study-area layer itself; the map, groups,
''' workspaces, names and paths it works on are module-level values that other parts of the program
''' also read and set.
''' </summary>
Public Class formatMap
    ''' <summary>
    ''' Reassigned from m_application by ClearMap, AddGeodatabase, addToMap and addOtherToMap.
    ''' AddText, OpenGraph and the private helpers read it without reassigning it, so one of those
    ''' four must have run first in the session.
    ''' </summary>
    Private pDoc As IMxDocument
    ''' <summary>
    ''' Compared against 6 in OpenGraph before a graph element is placed on the page; AddGeodatabase
    ''' sets it back to 0 at the start of every new layout.
    ''' </summary>
    Private numGraph As Integer

    ''' <summary>
    ''' Study-area layer built in AddGeodatabase; once it is in the Boundaries group, its
    ''' AreaOfInterest becomes the main map's area of interest.
    ''' </summary>
    Private saFeatLayer As IFeatureLayer

    ''' <summary>
    ''' Removes every layer and standalone table from the focus map, including the tables OpenGraph
    ''' attaches for data graphs, then refreshes the contents and view. It returns True whenever it
    ''' completes, because no error is caught here.
    ''' </summary>
    Public Function ClearMap() As Boolean
        ' clear the value map layers and standalone tables
        pDoc = CType(m_application.Document, IMxDocument)
        Dim pActiveView As IActiveView = pDoc.PageLayout
        ' pSVMap is the shared module-level map, so clearing it also empties the map that the
        ' other methods later add group layers to.
        pSVMap = pDoc.FocusMap
        pSVMap.ClearLayers()
        Dim pStLayerColl As IStandaloneTableCollection = pSVMap
        pStLayerColl.RemoveAllStandaloneTables()

        pDoc.UpdateContents()
        pDoc.ActiveView.Refresh()
        Return True
    End Function

    ''' <summary>
    ''' Builds the whole layout for run svtSS and value layer valLay. It returns False after a
    ''' message if the study-area class cannot be opened or if any later step throws. The order
    ''' matters: AddLocDataFrame reads the two workspaces opened here, and addToMap expects the
    ''' group layers to be in pSVMap already.
    ''' </summary>
    Public Function AddGeodatabase(ByVal svtSS As String, ByVal valLay As String) As Boolean
        'This code results in an ArcMap document that can be used for model run at
        ' selected value surface and data layers are added
        Try
            ' Starts the per-layout graph count at zero so OpenGraph's limit applies afresh to
            ' this layout.
            numGraph = 0
            pDoc = CType(m_application.Document, IMxDocument)
            Dim pPagel As IPageLayout = pDoc.PageLayout
            Dim pActiveView As IActiveView = pPagel
            pSVMap = pDoc.FocusMap
            pSVMap.ClearLayers()

            ' Clearing the area of interest before any layer is added lets the study-area layer
            ' set it afresh further down.
            pSVMap.AreaOfInterest = Nothing
            pDoc.UpdateContents()
            pDoc.ActiveView.Refresh()

            'set data frame name
            pSVMap.Name = "Value Map"
            ' SvmapScale is applied now and handled again at the end, after layers exist,
            ' depending on whether it still holds 3000000.
            pSVMap.MapScale = SvmapScale
            pActiveView.FocusMap = pSVMap

            'open geodatabases and tables previously created by SVT_SS and SolVES
            Dim svGDB As String = HomeDir & "\Data\SolVES.gdb"
            Dim pNames As IPropertySet = New PropertySet
            pNames.SetProperty("DATABASE", svGDB)
            Dim pWorkspaceFact As IWorkspaceFactory = New FileGDBWorkspaceFactory
            ' pGDBWorkspace is module-level; the background raster comes from it below, and
            ' AddLocDataFrame later opens the locator boundary class from it.
            pGDBWorkspace = pWorkspaceFact.Open(pNames, 0)

            ' add the background raster if it exists
            Dim pBackRaster As IRasterLayer = Nothing
            ' An empty valMapBack means no background raster. Otherwise a raster of that name must
            ' exist in SolVES.gdb, or the open throws and the method returns False through the
            ' outer handler.
            If valMapBack <> "" Then
                Dim pRasterWorkspaceEx As IRasterWorkspaceEx = pGDBWorkspace
                Dim pRasterDataset As IRasterDataset = pRasterWorkspaceEx.OpenRasterDataset(valMapBack)
                pBackRaster = New RasterLayer
                pBackRaster.CreateFromDataset(pRasterDataset)
                pBackRaster.Name = valMapBack
            End If

            ' set up results geodatabase access
            Dim resGDB As String = HomeDir & resultsGDB
            Dim pNamesRes As IPropertySet = New PropertySet
            pNamesRes.SetProperty("DATABASE", resGDB)
            Dim pWorkspaceFactRes As IWorkspaceFactory = New FileGDBWorkspaceFactory
            ' pResWorkspace is module-level and is read again by AddLocDataFrame to reopen
            ' Study_Area_Final for the locator map.
            pResWorkspace = pWorkspaceFactRes.Open(pNamesRes, 0)

            ' get study area layer
            SAFCName = "Study_Area_Final"
            Dim pFeatureClass As IFeatureClass
            ' A missing study-area class gets its own message and ends the method before any group
            ' layer is added to the map.
            Try
                pFeatureClass = pResWorkspace.OpenFeatureClass(SAFCName)
            Catch pExcept1 As Exception
                MsgBox("cannot open featureclass " & SAFCName & " - check to see if it exists in the geodatabase")
                Return False
            End Try
            saFeatLayer = New FeatureLayer
            SAName = "Study Area"
            saFeatLayer.FeatureClass = pFeatureClass
            saFeatLayer.Name = SAName

            ' Draws the study area as a hollow polygon. Only the outline shows: dark rust, width
            ' 2. The locator map's study-area layer uses the same colour and width.
            Dim pRGBColor As IColor
            Dim pSimpleFillSym As ISimpleFillSymbol
            Dim pCartoLineSym As ICartographicLineSymbol
            pRGBColor = New RgbColor
            pSimpleFillSym = New SimpleFillSymbol
            pCartoLineSym = New CartographicLineSymbol
            pRGBColor.RGB = RGB(135, 45, 0)
            Dim saGLayer As IGeoFeatureLayer
            saGLayer = saFeatLayer
            Dim pSimpRen As ISimpleRenderer
            ' The renderer already on the new layer is cast to a simple renderer and changed in
            ' place rather than replaced.
            pSimpRen = saGLayer.Renderer
            pSimpleFillSym.Color = pRGBColor
            Dim pLinSym As ILineSymbol = pCartoLineSym
            pLinSym.Color = pSimpleFillSym.Color
            pLinSym.Width = 2.0#
            pSimpleFillSym.Outline = pLinSym
            pSimpleFillSym.Style = esriSimpleFillStyle.esriSFSHollow
            pSimpRen.Symbol = pSimpleFillSym
            ' The five groups are added to the emptied map in this order. addToMap only clears and
            ' refills them, so their names and table-of-contents positions are set only here;
            ' addToMap finds Boundaries again by its name.
            backGrp.Name = "Background"
            pSVMap.AddLayer(backGrp)
            environGrp.Name = "Environmental"
            pSVMap.AddLayer(environGrp)
            valSurfGrp.Name = "Value Surfaces"
            pSVMap.AddLayer(valSurfGrp)
            pointGrp.Name = "Points"
            pSVMap.AddLayer(pointGrp)
            boundGrp.Name = "Boundaries"
            pSVMap.AddLayer(boundGrp)
            ' This copy of the study area stays in Boundaries only until addToMap clears the group
            ' and adds the results copy of Study_Area_Final with a thicker outline.
            boundGrp.Add(saGLayer)
            ' add any background raster
            backGrp.Clear()
            If pBackRaster IsNot Nothing Then
                backGrp.Add(pBackRaster)
                Dim pLyrLegendInfo As ILegendInfo = pBackRaster
                Dim idx As Long
                ' Hiding every legend group removes the raster's class entries from the table of
                ' contents while the raster itself still draws.
                For idx = 0 To pLyrLegendInfo.LegendGroupCount - 1
                    Dim pLegendGroup As ILegendGroup
                    pLegendGroup = pLyrLegendInfo.LegendGroup(idx)
                    pLegendGroup.Visible = False
                Next
            End If

            ' Main map frame in page units: x 0.6 to 8.61, y 5.01 to 13.02. This leaves room below
            ' for the map furniture, to the right for graphs from x 8.8, and above for titles from
            ' y 13.41.
            Dim pEnvelopeg As IEnvelope = New Envelope
            pEnvelopeg.XMin = 0.6
            pEnvelopeg.YMin = 5.01
            pEnvelopeg.XMax = 8.61
            pEnvelopeg.YMax = 13.02
            Dim pGeomg As IGeometry
            pGeomg = pEnvelopeg

            Dim pElem As IElement
            Dim pGraphCont As IGraphicsContainer
            pGraphCont = pDoc.PageLayout
            Dim pMFrame As IMapFrame = pGraphCont.FindFrame(pDoc.FocusMap)
            ' pMFrame and pElem are the same frame found twice: once as an element so it can be
            ' moved, and once as a map frame for the scale bar and north arrow.
            pElem = pGraphCont.FindFrame(pDoc.FocusMap)
            pElem.Geometry = pGeomg

            Dim pGraphicsContainer As IGraphicsContainer
            pGraphicsContainer = pPagel
            ' Locate all Elements intersecting the given envelope.
            Dim pEnvelope As IEnvelope = New Envelope
            ' The lower-left box x 0.1 to 8.57, y 0.1 to 4.56 covers where the scale bar, north
            ' arrow, legend picture and locator frame are placed below. The frame has already
            ' moved above y 5.01, so only those items from an earlier layout are found and
            ' deleted.
            pEnvelope.XMin = 0.1
            pEnvelope.YMin = 0.1
            pEnvelope.XMax = 8.57
            pEnvelope.YMax = 4.56

            Dim pEnumElement As IEnumElement = Nothing
            pEnumElement = pGraphicsContainer.LocateElementsByEnvelope(pEnvelope)

            ' Delete all the Elements.
            If Not (pEnumElement Is Nothing) Then
                Dim pElement As IElement = pEnumElement.Next
                While Not (pElement Is Nothing)
                    pGraphicsContainer.DeleteElement(pElement)
                    pElement = pEnumElement.Next
                End While
            End If
            ' The study-area extent becomes the map's area of interest, and the full extent is
            ' recalculated from the layers added so far.
            pSVMap.AreaOfInterest = saFeatLayer.AreaOfInterest
            pDoc.FocusMap.RecalcFullExtent()

            'add scalebar to map
            AddScalebar(pMFrame)

            'add north arrrow to map
            AddNorthArrow(pMFrame)

            'add value index legend
            AddLegend()

            'add locator data frame
            AddLocDataFrame()

            Dim pAV As IActiveView
            pAV = pPagel
            ' Orientation 2 with a 20 by 15 custom size gives the landscape page on which every
            ' fixed rectangle in this class is laid out; AddLocDataFrame sets the same values.
            pPagel.Page.Orientation = 2
            pPagel.Page.PutCustomSize(20, 15)

            'check to see if the active view is the map view and if not, change it to the map view and refresh the display
            If pDoc.ActiveView IsNot pDoc.PageLayout Then
                ' AddLocDataFrame leaves the locator map as the active view, so the page layout is
                ' made active again before the remaining drawing and refresh.
                pDoc.ActiveView = pAV
                pAV.Refresh()
            End If

            pDoc.UpdateContents()
            pDoc.ActiveView.Refresh()

            'add data from geodatabase to map
            addToMap(svtSS, valLay)
            ' If SvmapScale still holds 3000000, it takes whatever scale the map has after
            ' addToMap. Any other value is imposed on the map, so a scale recorded by an earlier
            ' layout carries into this one.
            If SvmapScale = 3000000 Then
                SvmapScale = pSVMap.MapScale
            Else
                pSVMap.MapScale = SvmapScale
            End If

            Return True

        Catch pExcept As Exception
            ' Any failure in the steps above, including inside addToMap's callers before its own
            ' handler, is shown in full and reported as False.
            MsgBox(pExcept.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Refills the Environmental, Value Surfaces, Boundaries and Points groups for run name and
    ''' value layer valLay from SolVES.gdb and the results geodatabase, then rebuilds the graphs,
    ''' titles and notes on the page. It expects the groups to be in pSVMap already, as
    ''' AddGeodatabase leaves them. Errors are shown in a message box, and whatever was added before
    ''' the error stays.
    ''' </summary>
    Public Sub addToMap(ByVal name As String, ByVal valLay As String)
        pDoc = CType(m_application.Document, IMxDocument)
        Dim pPagel As IPageLayout = pDoc.PageLayout
        Dim pActiveView As IActiveView = pPagel
        ' Makes pSVMap the page's focus map so new layers and graphs go to the value map rather
        ' than to the locator map.
        pActiveView.FocusMap = pSVMap

        Try
            Dim solGDB As String = HomeDir & solvesGDB
            Dim pNames As IPropertySet = New PropertySet
            pNames.SetProperty("DATABASE", solGDB)
            Dim pWorkspaceFact As IWorkspaceFactory = New FileGDBWorkspaceFactory
            Dim pFeatureWSpace As IFeatureWorkspace = pWorkspaceFact.Open(pNames, 0)
            Dim pDataset As IDataset
            pDataset = pFeatureWSpace
            ' Subsets lists the workspace's top-level datasets; each is then selected by its
            ' Category string.
            Dim pDatasets As IEnumDataset = pDataset.Subsets
            Dim pSubDataset As IDataset = pDatasets.Next

            ' backGrp is not cleared here, so the background raster placed by AddGeodatabase
            ' survives this refill of the other groups.
            environGrp.Clear()
            valSurfGrp.Clear()
            boundGrp.Clear()
            pointGrp.Clear()

            ' get rid of the current data graphs and legends if there
            Dim pGraphicsContainer As IGraphicsContainer
            pGraphicsContainer = pPagel
            ' Locate all Elements intersecting the given envelope.
            Dim pEnvelope As IEnvelope = New Envelope
            ' The right-hand box x 8.8 to 20, y 0.1 to 13.4 covers the graph grid, the model-fit
            ' lines at x 9 and the graph note at x 16 that this method's callees add. It misses
            ' the titles above y 13.41 and the map frame ending at x 8.61.
            pEnvelope.XMin = 8.8
            pEnvelope.YMin = 0.1
            pEnvelope.XMax = 20
            pEnvelope.YMax = 13.4

            Dim pEnumElement As IEnumElement = Nothing
            pEnumElement = pGraphicsContainer.LocateElementsByEnvelope(pEnvelope)

            ' Delete all the Elements.
            If Not (pEnumElement Is Nothing) Then
                Dim pElement As IElement = pEnumElement.Next
                While Not (pElement Is Nothing)
                    pGraphicsContainer.DeleteElement(pElement)
                    pElement = pEnumElement.Next
                End While
            End If

            Dim docGraphs As IDataGraphCollection
            docGraphs = pDoc
            ' Data graphs registered with the document are removed as well as their page elements,
            ' so graphs from an earlier run do not remain in the document's graph list.
            docGraphs.RemoveAllDataGraphs()

            'Loop through datasets in the dataset (environment) to add data to map
            Do Until pSubDataset Is Nothing
                ' Only rasters are taken from SolVES.gdb; its feature classes and tables are
                ' skipped.
                If pSubDataset.Category = "Fgdb Raster Dataset" Then
                    Dim pRLayer As IRasterLayer = New RasterLayer
                    pRLayer.CreateFromDataset(CType(pSubDataset, IRasterDataset))
                    pRLayer.Name = pSubDataset.Name
                    ' layName is a module-level array. When it is set, a raster is added only if
                    ' its name equals one of the entries, and Exit For stops at the first match so
                    ' the raster is added once.
                    If layName IsNot Nothing Then
                        ' This section is only run for value surface creation from shape files
                        Dim ilay As Integer
                        For ilay = 0 To layName.Length - 1
                            If layName(ilay) = pSubDataset.Name Then
                                environGrp.Add(pRLayer)
                                pRLayer.Visible = False
                                'Uncheck all label visibility in raster
                                Dim pLyrLegendInfo As ILegendInfo = pRLayer
                                Dim idx As Long
                                For idx = 0 To pLyrLegendInfo.LegendGroupCount - 1 'Loop through all symbols checkboxes and unselect both
                                    Dim pLegendGroup As ILegendGroup
                                    pLegendGroup = pLyrLegendInfo.LegendGroup(idx)
                                    pLegendGroup.Visible = False
                                Next
                                Exit For
                            End If
                        Next
                    Else
                        ' this section is only run for value surface creation from FGDB
                        If pRLayer.Name <> valMapBack Then
                            ' Without layName, every raster goes to Environmental except the one
                            ' already used as the background layer.
                            environGrp.Add(pRLayer)
                            ' Environmental rasters are added switched off, so on first display
                            ' only the value surface, boundaries and background draw.
                            pRLayer.Visible = False
                            'Uncheck all label visibility in raster
                            Dim pLyrLegendInfo As ILegendInfo = pRLayer
                            Dim idx As Long
                            For idx = 0 To pLyrLegendInfo.LegendGroupCount - 1 'Loop through all symbols checkboxes and unselect both
                                Dim pLegendGroup As ILegendGroup
                                pLegendGroup = pLyrLegendInfo.LegendGroup(idx)
                                pLegendGroup.Visible = False
                            Next
                        End If
                    End If
                End If

                pSubDataset = pDatasets.Next
            Loop

            ' The following lines add datasets from the results.gdb file to the map document
            Dim resGDB As String = HomeDir & resultsGDB
            Dim pNamesRes As IPropertySet = New PropertySet
            pNamesRes.SetProperty("DATABASE", resGDB)
            Dim pWorkspaceFactRes As IWorkspaceFactory = New FileGDBWorkspaceFactory
            Dim pFeatureWSpaceRes As IFeatureWorkspace = pWorkspaceFactRes.Open(pNamesRes, 0)
            Dim pDatasetRes As IDataset
            pDatasetRes = pFeatureWSpaceRes
            Dim pDatasetsRes As IEnumDataset = pDatasetRes.Subsets
            Dim pSubDatasetRes As IDataset = pDatasetsRes.Next
            Dim iloc As Integer
            Do Until pSubDatasetRes Is Nothing
                If pSubDatasetRes.Category = "Fgdb Raster Dataset" Then
                    Dim pRLayer As IRasterLayer = New RasterLayer
                    pRLayer.CreateFromDataset(CType(pSubDatasetRes, IRasterDataset))
                    pRLayer.Name = pSubDatasetRes.Name
                    ' Of the results rasters, only the one whose name equals valLay exactly is
                    ' added, made visible and given the graduated unique-value colours.
                    If pSubDatasetRes.Name = valLay Then
                        pRLayer.Visible = True
                        valSurfGrp.Add(pRLayer)
                        ChangeRenderToUVRenderer(pRLayer)
                        Dim pLyrLegendInfo As ILegendInfo = pRLayer
                        Dim idx As Long
                        For idx = 0 To pLyrLegendInfo.LegendGroupCount - 1 'Loop through all symbols checkboxes and unselect both
                            Dim pLegendGroup As ILegendGroup
                            pLegendGroup = pLyrLegendInfo.LegendGroup(idx)
                            pLegendGroup.Visible = False
                        Next
                    End If
                ElseIf pSubDatasetRes.Category = "File Geodatabase Feature Class" Then
                    Dim fLayer As IFeatureLayer = New FeatureLayer
                    fLayer.FeatureClass = pSubDatasetRes
                    fLayer.Name = pSubDatasetRes.Name
                    ' Feature classes are selected by exact name or by substring. An unmatched
                    ' class is still built into a layer but never added to a group, so it does not
                    ' appear on the map.
                    If fLayer.Name = "Study_Area_Final" Then
                        ' This shape layer wil be labeled Study_Area_Final and will be added to the Study_Area_Bound group
                        Dim pRGBColor As IColor
                        Dim pSimpleFillSym As ISimpleFillSymbol
                        Dim pCartoLineSym As ICartographicLineSymbol
                        pRGBColor = New RgbColor
                        pSimpleFillSym = New SimpleFillSymbol
                        pCartoLineSym = New CartographicLineSymbol
                        pRGBColor.RGB = RGB(170, 25, 0)
                        Dim saGLayer As IGeoFeatureLayer
                        saGLayer = fLayer
                        Dim pSimpRen As ISimpleRenderer
                        pSimpRen = saGLayer.Renderer
                        pSimpleFillSym.Color = pRGBColor
                        Dim pLinSym As ILineSymbol = pCartoLineSym
                        pLinSym.Color = pSimpleFillSym.Color
                        pLinSym.Width = 3.0#
                        pSimpleFillSym.Outline = pLinSym
                        pSimpleFillSym.Style = esriSimpleFillStyle.esriSFSHollow
                        pSimpRen.Symbol = pSimpleFillSym
                        boundGrp.Add(fLayer)
                        'Uncheck all symbol visibility in feature boundaries
                        Dim pLyrLegendInfo As ILegendInfo = fLayer
                        Dim idx As Long
                        For idx = 0 To pLyrLegendInfo.LegendGroupCount - 1 'Loop through all symbols checkboxes and unselect both
                            Dim pLegendGroup As ILegendGroup
                            pLegendGroup = pLyrLegendInfo.LegendGroup(idx)
                            pLegendGroup.Visible = False
                        Next idx
                    ElseIf fLayer.Name = "Study_Area" Then
                        ' This is already drawn on the base map from project file - uncheck and do not add background points
                        fLayer.Visible = False
                    ElseIf fLayer.Name.IndexOf("BACKGROUND_POINTS") > 0 Then
                        ' The tag test above needs IndexOf greater than 0, so the tag must appear
                        ' after the first character, and the match is case-sensitive. For valLay
                        ' "ValA", a class named "ValA_BACKGROUND_POINTS" passes both tests, while
                        ' "BACKGROUND_POINTS_ValA" fails the first one.
                        If fLayer.Name.IndexOf(valLay) <> -1 Then
                            ' add the Backgound_Points layer to the map
                            ' uncheck showing background points
                            fLayer.Visible = False
                            Dim pRGBColor As IColor
                            Dim pMarkerSym As IMarkerSymbol
                            pRGBColor = New RgbColor
                            pMarkerSym = New SimpleMarkerSymbol
                            pRGBColor.RGB = RGB(0, 0, 0)
                            Dim pGeoFeatLayer As IGeoFeatureLayer
                            pGeoFeatLayer = fLayer
                            Dim pSimpRen As ISimpleRenderer
                            pSimpRen = pGeoFeatLayer.Renderer
                            pMarkerSym.Color = pRGBColor
                            ' Background points use size 4 black markers, smaller than the size 6
                            ' red test, green training and pink survey markers below.
                            pMarkerSym.Size = 4
                            pSimpRen.Symbol = pMarkerSym
                            pointGrp.Add(fLayer)
                            'Uncheck all symbol visibility
                            Dim pLyrLegendInfo As ILegendInfo = fLayer
                            Dim idx As Long
                            For idx = 0 To pLyrLegendInfo.LegendGroupCount - 1 'Loop through all symbols checkboxes and unselect both
                                Dim pLegendGroup As ILegendGroup
                                pLegendGroup = pLyrLegendInfo.LegendGroup(idx)
                                pLegendGroup.Visible = False
                            Next idx
                        End If
                    ElseIf fLayer.Name.IndexOf("TEST_POINTS") > 0 Then
                        If fLayer.Name.IndexOf(valLay) <> -1 Then
                            ' add the Test_Points layer to the map
                            ' uncheck showing test points
                            fLayer.Visible = False
                            Dim pRGBColor As IColor
                            Dim pMarkerSym As IMarkerSymbol
                            pRGBColor = New RgbColor
                            pMarkerSym = New SimpleMarkerSymbol
                            pRGBColor.RGB = RGB(255, 0, 0)
                            Dim pGeoFeatLayer As IGeoFeatureLayer
                            pGeoFeatLayer = fLayer
                            Dim pSimpRen As ISimpleRenderer
                            pSimpRen = pGeoFeatLayer.Renderer
                            pMarkerSym.Color = pRGBColor
                            pMarkerSym.Size = 6
                            pSimpRen.Symbol = pMarkerSym
                            pointGrp.Add(fLayer)
                            'Uncheck all symbol visibility
                            Dim pLyrLegendInfo As ILegendInfo = fLayer
                            Dim idx As Long
                            For idx = 0 To pLyrLegendInfo.LegendGroupCount - 1 'Loop through all symbols checkboxes and unselect both
                                Dim pLegendGroup As ILegendGroup
                                pLegendGroup = pLyrLegendInfo.LegendGroup(idx)
                                pLegendGroup.Visible = False
                            Next idx
                        End If
                    ElseIf fLayer.Name.IndexOf("TRAINING_POINTS") > 0 Then
                        If fLayer.Name.IndexOf(valLay) <> -1 Then
                            ' add the Training_Points layer to the map
                            ' uncheck showing training points
                            fLayer.Visible = False
                            Dim pRGBColor As IColor
                            Dim pMarkerSym As IMarkerSymbol
                            pRGBColor = New RgbColor
                            pMarkerSym = New SimpleMarkerSymbol
                            pRGBColor.RGB = RGB(56, 168, 0)
                            Dim pGeoFeatLayer As IGeoFeatureLayer
                            pGeoFeatLayer = fLayer
                            Dim pSimpRen As ISimpleRenderer
                            pSimpRen = pGeoFeatLayer.Renderer
                            pMarkerSym.Color = pRGBColor
                            pMarkerSym.Size = 6
                            pSimpRen.Symbol = pMarkerSym
                            pointGrp.Add(fLayer)
                            'Uncheck all symbol visibility
                            Dim pLyrLegendInfo As ILegendInfo = fLayer
                            Dim idx As Long
                            For idx = 0 To pLyrLegendInfo.LegendGroupCount - 1 'Loop through all symbols checkboxes and unselect both
                                Dim pLegendGroup As ILegendGroup
                                pLegendGroup = pLyrLegendInfo.LegendGroup(idx)
                                pLegendGroup.Visible = False
                            Next idx
                        End If
                    ElseIf fLayer.Name = "SURVEY_POINTS_SELECT" Then
                        'This layer will be added to results from SolVES actions
                        ' uncheck showing survey points
                        fLayer.Visible = False
                        ' Survey points are matched by their exact name and are added whatever
                        ' valLay is. Like the other point sets, they start switched off.
                        Dim pRGBColor As IColor
                        Dim pMarkerSym As IMarkerSymbol
                        pRGBColor = New RgbColor
                        pMarkerSym = New SimpleMarkerSymbol
                        pRGBColor.RGB = RGB(225, 115, 255)
                        Dim pGeoFeatLayer As IGeoFeatureLayer
                        pGeoFeatLayer = fLayer
                        Dim pSimpRen As ISimpleRenderer
                        pSimpRen = pGeoFeatLayer.Renderer
                        pMarkerSym.Color = pRGBColor
                        pMarkerSym.Size = 6
                        pSimpRen.Symbol = pMarkerSym
                        pointGrp.Add(fLayer)
                        'Uncheck all symbol visibility
                        Dim pLyrLegendInfo As ILegendInfo = fLayer
                        Dim idx As Long
                        For idx = 0 To pLyrLegendInfo.LegendGroupCount - 1 'Loop through all symbols checkboxes and unselect both
                            Dim pLegendGroup As ILegendGroup
                            pLegendGroup = pLyrLegendInfo.LegendGroup(idx)
                            pLegendGroup.Visible = False
                        Next idx
                    End If

                End If
                pSubDatasetRes = pDatasetsRes.Next
            Loop

            'move around the groups and sublayers within the ArcMap TOC
            For iloc = 0 To pSVMap.LayerCount - 1
                ' The group is found by its display name, so renaming "Boundaries" in
                ' AddGeodatabase would skip this sort. Passing False sorts in descending name
                ' order.
                If TypeOf pSVMap.Layer(iloc) Is IGroupLayer Then
                    If pSVMap.Layer(iloc).Name = "Boundaries" Then
                        SortGroupLayer(CType(pSVMap.Layer(iloc), ICompositeLayer), False)
                    End If
                End If
            Next

            'create the data graph(s) and add to page to the RHS of the map
            addGraphs(name, valLay)

            'add model comparison text table
            AddText(name, valLay)

            ' make the app visible again due to bug in ArcGIS
            m_application.Visible = True

            pDoc.UpdateContents()
            pDoc.ActiveView.Refresh()

        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Reorders the layers of one group by name, ascending when bAscendingly is True and descending
    ''' otherwise. It takes every layer out, sorts an array and adds them back. A group with fewer
    ''' than two layers returns at once and is left as it was.
    ''' </summary>
    Public Sub SortGroupLayer(pCLayer As ICompositeLayer, bAscendingly As Boolean)
        If pCLayer.Count < 2 Then Exit Sub

        Dim i As Long, j As Long
        Dim pLayers(0 To pCLayer.Count - 1) As ILayer
        Dim pTmpLayer As ILayer
        Dim pGLayer As IGroupLayer

        pGLayer = CType(pCLayer, IGroupLayer)

        ' Layers are read from the last index down. Deleting layer i only shifts layers above it,
        ' which have already been copied, so no layer is skipped.
        For i = pCLayer.Count - 1 To 0 Step -1
            pLayers(i) = pCLayer.Layer(i)
            pGLayer.Delete(pCLayer.Layer(i))
        Next i

        For i = 0 To UBound(pLayers) - 1 'bubble sort
            For j = i + 1 To UBound(pLayers)
                ' And binds tighter than Or, so a pair is swapped only when it is out of order for
                ' the chosen direction. For descending order and names "A" then "B", "A" < "B"
                ' triggers the swap and "B" moves first.
                If pLayers(i).Name > pLayers(j).Name And bAscendingly Or pLayers(i).Name < pLayers(j).Name And Not bAscendingly Then
                    pTmpLayer = pLayers(i)
                    pLayers(i) = pLayers(j)
                    pLayers(j) = pTmpLayer
                End If
            Next j
        Next i

        ' Every layer ends up visible after it is re-added, whatever its visibility was before the
        ' sort.
        For i = 0 To UBound(pLayers)
            pLayers(i).Visible = False
            pGLayer.Add(pLayers(i))
            pLayers(i).Visible = True
        Next
    End Sub

    ''' <summary>
    ''' Adds one more results raster, named rasLay, to the Value Surfaces group with the same
    ''' classed colours as the main surface. Nothing is removed first, so each call adds another
    ''' layer. Errors are reported, and the view is refreshed either way.
    ''' </summary>
    Public Sub addOtherToMap(ByVal rasLay As String)
        pDoc = CType(m_application.Document, IMxDocument)
        Dim pPagel As IPageLayout = pDoc.PageLayout
        Dim pActiveView As IActiveView = pPagel
        pActiveView.FocusMap = pSVMap

        Dim resGDB As String = HomeDir & resultsGDB
        Try
            ' only adding one other layer here so it can be incrementally added
            ' The following lines add datasets from the results.gdb file to the map document
            Dim pNamesRes As IPropertySet = New PropertySet
            pNamesRes.SetProperty("DATABASE", resGDB)
            Dim pWorkspaceFactRes As IWorkspaceFactory = New FileGDBWorkspaceFactory
            Dim pFeatureWSpaceRes As IFeatureWorkspace = pWorkspaceFactRes.Open(pNamesRes, 0)
            Dim pDatasetRes As IDataset
            pDatasetRes = pFeatureWSpaceRes
            Dim pDatasetsRes As IEnumDataset = pDatasetRes.Subsets
            Dim pSubDatasetRes As IDataset = pDatasetsRes.Next
            Do Until pSubDatasetRes Is Nothing
                If pSubDatasetRes.Category = "Fgdb Raster Dataset" Then
                    ' The name must equal rasLay exactly; all other rasters and every feature
                    ' class in the results geodatabase are ignored.
                    If pSubDatasetRes.Name = rasLay Then
                        Dim pRLayer As IRasterLayer = New RasterLayer
                        pRLayer.CreateFromDataset(CType(pSubDatasetRes, IRasterDataset))
                        pRLayer.Name = pSubDatasetRes.Name
                        valSurfGrp.Add(pRLayer)
                        ChangeRenderToUVRenderer(pRLayer)
                        Dim pLyrLegendInfo As ILegendInfo = pRLayer
                        Dim idx As Long
                        For idx = 0 To pLyrLegendInfo.LegendGroupCount - 1 'Loop through all symbols checkboxes and unselect both
                            Dim pLegendGroup As ILegendGroup
                            pLegendGroup = pLyrLegendInfo.LegendGroup(idx)
                            pLegendGroup.Visible = False
                        Next
                    End If
                End If
                pSubDatasetRes = pDatasetsRes.Next
            Loop
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try

        pDoc.UpdateContents()
        pDoc.ActiveView.Refresh()

    End Sub

    ''' <summary>
    ''' Writes three centred title lines across the top of the page: project name, run name and
    ''' value layer. It first deletes whatever lies in the title band, then adds the model-fit text
    ''' and the graph note. It uses pDoc as the caller left it.
    ''' </summary>
    Public Sub AddText(ByVal name As String, ByVal valLay As String)
        Dim pFormattedTS As IFormattedTextSymbol = New TextSymbol
        Dim pColor As IColor = New RgbColor
        Dim pEnvelope As IEnvelope = New Envelope  'A temporary Envelope object

        pColor = New RgbColor
        pColor.RGB = RGB(0, 0, 0)

        Dim pFont As stdole.IFontDisp = New stdole.StdFont
        pFont.Name = "Arial"
        pFont.Size = 30
        pFont.Bold = True

        Dim pPoint As IPoint = New ESRI.ArcGIS.Geometry.Point
        pFormattedTS = New TextSymbol

        'Find and get rid of existing Model Comparison and name text elements on the page
        pEnvelope.XMin = 5
        ' The title band x 5 to 20, y 13.41 to 15 starts just above the map frame and graph grid
        ' tops at 13.02, so only old titles fall inside it.
        pEnvelope.YMin = 13.41
        pEnvelope.XMax = 20
        pEnvelope.YMax = 15
        Dim pEnumElement As IEnumElement = Nothing

        Dim pPagel As IPageLayout = pDoc.PageLayout
        Dim pActiveView As IActiveView = pPagel
        Dim pGraphicsContainer As IGraphicsContainer
        pGraphicsContainer = pPagel
        pEnumElement = pGraphicsContainer.LocateElementsByEnvelope(pEnvelope)

        If Not (pEnumElement Is Nothing) Then
            Dim pElement As IElement = pEnumElement.Next
            While Not (pElement Is Nothing)
                pGraphicsContainer.DeleteElement(pElement)
                pElement = pEnumElement.Next
            End While
        End If

        'Add name to page
        pFormattedTS.Font = pFont
        pFormattedTS.Color = pColor
        pFormattedTS.HorizontalAlignment = esriTextHorizontalAlignment.esriTHACenter
        ' Centred alignment puts each title on x = 10, half of the 20-unit page width.
        ' Lines sit at y 14.5, 14 and 13.5.
        pPoint.X = 10
        pPoint.Y = 14.5

        Dim pTextElement As ITextElement = New TextElement
        pTextElement.Symbol = pFormattedTS

        ' ProjName is the module-level project name; the run name and value layer come from the
        ' arguments.
        pTextElement.Text = ProjName
        Dim pElement2 As IElement
        pElement2 = pTextElement
        pElement2.Geometry = pPoint
        pGraphicsContainer.AddElement(pElement2, 3)

        'Add comparison name to page
        pFormattedTS = New TextSymbol
        pColor = New RgbColor
        pColor.RGB = RGB(0, 0, 0)
        ' The run-name and value-layer lines use 22-point bold type; the project name above uses
        ' 30-point.
        pFont.Size = 22
        pFont.Bold = True
        pFormattedTS.Font = pFont
        pFormattedTS.Color = pColor
        pFormattedTS.HorizontalAlignment = esriTextHorizontalAlignment.esriTHACenter
        pPoint.X = 10
        pPoint.Y = 14

        pTextElement = New TextElement
        pTextElement.Symbol = pFormattedTS
        pTextElement.Text = name
        Dim pElement3 As IElement
        pElement3 = pTextElement
        pElement3.Geometry = pPoint
        pPagel = pDoc.PageLayout
        pActiveView = pPagel
        pGraphicsContainer = pPagel
        pGraphicsContainer.AddElement(pElement3, 3)

        'Add value surface name
        pFormattedTS.Font = pFont
        pFormattedTS.Color = pColor
        pFormattedTS.HorizontalAlignment = esriTextHorizontalAlignment.esriTHACenter
        pPoint.X = 10
        pPoint.Y = 13.5

        ' The value-layer line reuses the text symbol built for the run-name line, so both share
        ' size, colour and centring.
        Dim pTextElement4 As ITextElement = New TextElement
        pTextElement4.Symbol = pFormattedTS
        pTextElement4.Text = valLay

        Dim pElement4 As IElement
        pElement4 = pTextElement4
        pElement4.Geometry = pPoint
        pPagel = pDoc.PageLayout
        pActiveView = pPagel
        pGraphicsContainer = pPagel
        pGraphicsContainer.AddElement(pElement4, 4)

        pDoc.UpdateContents()
        pDoc.ActiveView.Refresh()

        'Add model comparison text
        addModelFit(name, valLay)

        'Add note about graphs to tell user to refer to help file for more information
        addGraphNote()

    End Sub

    ''' <summary>
    ''' Builds one data graph from results table strTable and places it in the given page rectangle.
    ''' The table is wrapped in a standalone table on pSVMap, which stays there until ClearMap
    ''' removes it. For "continuous" the series is a vertical line of MEAN against VI, sorted on
    ''' MEAN. For "categorical" it is a scatter plot of MAJORITY against VI. In both cases the label
    ''' and value arguments are replaced by these fixed field names, so callers can pass Nothing for
    ''' them, as addGraphs does.
    ''' </summary>
    Public Sub OpenGraph(ByVal strGraphType As String, ByVal strTable As String, ByVal strLabel As String, ByVal strValue As String, ByVal xmin As Double, ByVal ymin As Double, ByVal xmax As Double, ByVal ymax As Double, ByVal name As String)
        ' strGraphType - the type of graph: categorical or continuous
        ' strTable - the table to be used to create the graph
        ' strLable - name of the field used for labeling
        ' strValue - name of the field used for values
        ' xmin, ymin, xmax, ymax - the graph extent (i.e. envelope) on the page
        ' Normally this code is run for graphs created from the results from the model
        ' This code can also be run for graphs in a geodatabase created in SVT_SS

        Dim pActiveView As IActiveView
        Dim pGraphicsContainer As IGraphicsContainer
        Dim pPagel As IPageLayout
        Dim pDataGraphT As IDataGraphT
        Dim pAxisProp As IDataGraphTAxisProperties
        Dim pMap As IMap
        Dim pFWspace As IFeatureWorkspace

        Try
            pPagel = pDoc.PageLayout
            pActiveView = pPagel
            pGraphicsContainer = pPagel
            pMap = pDoc.FocusMap

            pDataGraphT = New DataGraphT
            ' Keeps the value map as the focus map so the standalone table is attached to it.
            pActiveView.FocusMap = pSVMap
            'make the geodatabase workspace and open the table and create the standalone table linked to the geodatabase table
            Dim pNames As IPropertySet = New PropertySet
            pNames.SetProperty("DATABASE", HomeDir & resultsGDB)
            Dim pWorkspaceFact As IWorkspaceFactory = New FileGDBWorkspaceFactory
            pFWspace = pWorkspaceFact.Open(pNames, 0)

            Dim pTable As ITable = pFWspace.OpenTable(strTable)
            Dim pStandAloneTab As IStandaloneTable = New StandaloneTable
            pStandAloneTab.Table = pTable

            Dim pStandAloneTabColl As IStandaloneTableCollection
            pStandAloneTabColl = pSVMap
            pStandAloneTabColl.AddStandaloneTable(pStandAloneTab)
            Dim pTabDef As ITableDefinition = pStandAloneTab

            ' Only rows with VI above 0 reach the graph; the definition expression filters the
            ' standalone table, not the stored table.
            pTabDef.DefinitionExpression = "VI > 0"
            Dim pSeries As ISeriesProperties = Nothing
            ' Any other strGraphType leaves pSeries as Nothing. The next property access then
            ' throws, the catch below reports it, and no graph is added.
            If strGraphType = "continuous" Then
                pSeries = pDataGraphT.AddSeries("line:vertical")
                strLabel = "VI"
                strValue = "MEAN"
            ElseIf strGraphType = "categorical" Then
                pSeries = pDataGraphT.AddSeries("scatter_plot")
                strLabel = "VI"
                strValue = "MAJORITY"
                pSeries.LabelField = "MAJORITY"
            End If

            pSeries.Name = strTable
            pSeries.SourceData = pStandAloneTab
            pSeries.SetField(0, strValue)
            pSeries.SetField(1, strLabel)
            pSeries.InLegend = False
            pSeries.Marks = False
            pSeries.ColorType = esriGraphColorType.esriGraphColorCustomAll
            ' Custom colouring with colour value 0 draws the series in black.
            pSeries.CustomColor = 0

            If strGraphType = "continuous" Then
                Dim pLineSeriesProps As ILineSeriesProperties = CType(pSeries, ILineSeriesProperties)
                Dim pDataGraphTSymbolProps As IDataGraphTSymbolProperties
                pDataGraphTSymbolProps = pLineSeriesProps.SymbolProperties
                pDataGraphTSymbolProps.Style = esriDataGraphTSymbolType.esriDataGraphTSymbolNothing

                Dim pSortSeriesProps As IDataSortSeriesProperties = CType(pSeries, IDataSortSeriesProperties)
                Dim num As Long
                ' Continuous series are sorted ascending on MEAN, so the line joins points in
                ' value order.
                pSortSeriesProps.AddSortingField(strValue, True, num)
            End If

            pDataGraphT.GeneralProperties.Title = strTable

            ' The x axis
            pAxisProp = pDataGraphT.AxisProperties(0)
            pAxisProp.Title = strLabel
            ' The axis titled with the label field is fixed to end at 10 instead of being fitted
            ' to the data.
            pAxisProp.Maximum = 10
            pAxisProp.AutomaticMaximum = False

            ' The y axis
            pAxisProp = pDataGraphT.AxisProperties(2)
            ' The value axis shows whole numbers only.
            pAxisProp.ValueFormat = "0"
            pAxisProp.Title = strValue
            ' Reload reads the filtered table into the graph once all series and axis settings are
            ' in place.
            pDataGraphT.Reload()

            ' Add the graph to the page layout as a DataGraphTElement
            If numGraph <= 6 Then
                Dim pDataGraphTElement As IDataGraphTElement
                pDataGraphTElement = New DataGraphTElement
                pDataGraphTElement.DataGraphT = pDataGraphT
                Dim pEnvelope1 As IEnvelope
                pEnvelope1 = New Envelope
                pEnvelope1.XMin = xmin
                pEnvelope1.YMin = ymin
                pEnvelope1.XMax = xmax
                pEnvelope1.YMax = ymax
                Dim pGeometry As IGeometry
                pGeometry = pEnvelope1
                Dim pElement As IElement
                pElement = pDataGraphTElement
                pElement.Geometry = pGeometry
                pGraphicsContainer.AddElement(pElement, 0)

                ' Refresh the map
                pDoc.UpdateContents()
                pDoc.ActiveView.Refresh()
            End If

        Catch pExcept As Exception
            MsgBox("failed " + pExcept.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Gives a value-surface raster a unique-value renderer built from its first band's attribute
    ''' table, colouring classes from blue for low through yellow to red for high. A raster without
    ''' an attribute table keeps its current renderer. Errors are shown, and because the renderer is
    ''' assigned near the end, the layer is left unchanged.
    ''' </summary>
    Public Sub ChangeRenderToUVRenderer(ByVal pRLayer As IRasterLayer)
        ' this code now works for case where value = 0 is in the set (e.g. Broadleaf, Coniferous tree cover layers)
        Try
            Dim pRaster As IRaster = pRLayer.Raster
            Dim pRasterBandCollection As IRasterBandCollection = pRaster
            Dim pRasterBand As IRasterBand = pRasterBandCollection.Item(0)
            Dim pHasTable As Boolean
            ' HasTable reports through its argument whether band 0 has an attribute table.
            pRasterBand.HasTable(pHasTable)
            If Not pHasTable Then
                Exit Sub
            End If
            Dim pTable As ITable = pRasterBand.AttributeTable
            ' RowCount with no filter counts every row of the attribute table.
            Dim pNumRows As Integer = pTable.RowCount(Nothing)
            Dim pField As String = "Value"
            Dim vIndex As Integer = pTable.FindField(pField)
            ' Index i of pRColor colours class i. Entries 1 to 10 run from deep blue through cyan,
            ' green and yellow to red, and entry 0 is created with transparency 0.
            Dim pRColor(11) As IColor
            pRColor(0) = New RgbColor
            pRColor(0).Transparency = 0
            pRColor(1) = New RgbColor
            pRColor(1).RGB = RGB(8, 8, 255)
            pRColor(2) = New RgbColor
            pRColor(2).RGB = RGB(59, 157, 255)
            pRColor(3) = New RgbColor
            pRColor(3).RGB = RGB(33, 229, 255)
            pRColor(4) = New RgbColor
            pRColor(4).RGB = RGB(112, 255, 210)
            pRColor(5) = New RgbColor
            pRColor(5).RGB = RGB(182, 255, 143)
            pRColor(6) = New RgbColor
            pRColor(6).RGB = RGB(231, 255, 74)
            pRColor(7) = New RgbColor
            pRColor(7).RGB = RGB(255, 234, 0)
            pRColor(8) = New RgbColor
            pRColor(8).RGB = RGB(255, 166, 0)
            pRColor(9) = New RgbColor
            pRColor(9).RGB = RGB(255, 102, 0)
            pRColor(10) = New RgbColor
            pRColor(10).RGB = RGB(255, 0, 0)
            Dim pUVRen As IRasterUniqueValueRenderer = New RasterUniqueValueRenderer
            Dim pRasterRen As IRasterRenderer = pUVRen
            pRasterRen.Raster = pRaster
            pRasterRen.Update()
            ' ClassCount is set to the row count, while the loop below fills classes 1 through
            ' pNumRows - 1.
            pUVRen.ClassCount(0) = pNumRows
            pUVRen.Field = pField
            Dim value As Object
            Dim i As Long
            Dim row As IRow
            Dim pFillSym As ISimpleFillSymbol
            ' GetRow takes an object ID, so the loop reads rows with OIDs 2 through pNumRows and
            ' puts each into class OID - 1. With 11 rows, OIDs 2 to 11 become classes 1 to 10,
            ' labelled "1 - Low", "2" … "9", "10 - High", and coloured pRColor(1) to pRColor(10).
            For i = 2 To pNumRows
                row = pTable.GetRow(i)
                value = row.Value(vIndex)
                pUVRen.AddValue(0, i - 1, value)
                pUVRen.Label(0, i - 1) = CStr(i - 1)
                If i = 2 Then pUVRen.Label(0, i - 1) = pUVRen.Label(0, i - 1) + " - Low"
                If i = pNumRows Then pUVRen.Label(0, i - 1) = pUVRen.Label(0, i - 1) + " - High"
                pFillSym = New SimpleFillSymbol
                pFillSym.Color = pRColor(i - 1)
                pUVRen.Symbol(0, i - 1) = pFillSym
            Next i
            pRasterRen.Update()
            ' The renderer is updated after the classes are filled and only then assigned, so the
            ' layer receives the finished classification.
            pRLayer.Renderer = pUVRen
            pUVRen = Nothing
            pRasterRen = Nothing
            pFillSym = Nothing
            pRaster = Nothing
            pRLayer = Nothing
            pRasterBand = Nothing
            pRasterBandCollection = Nothing
            pTable = Nothing
            row = Nothing
        Catch pExcept As Exception
            MsgBox("Exception " + pExcept.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Creates an alternating scale bar tied to the map frame passed in and places it at x 3.4 to
    ''' 7.1, y 1.5 to 2. That is inside the lower-left box AddGeodatabase clears before calling
    ''' this. pElement must be the main map frame, since it is cast to IMapFrame.
    ''' </summary>
    Private Sub AddScalebar(ByVal pElement As IElement)
        Dim pActiveView As IActiveView
        Dim pGraphicsContainer As IGraphicsContainer
        Dim pPagel As IPageLayout
        Dim tempElement As IFrameElement
        pPagel = pDoc.PageLayout
        pActiveView = pPagel
        pGraphicsContainer = pPagel
        Dim pMapFrame As IMapFrame = pElement
        Dim pMapUid As UID = New UID()
        pMapUid.Value = "esriCore.AlternatingScaleBar"
        Dim pSurroundFactory As IMapSurround = New AlternatingScaleBar
        Dim pSurroundFrame As IMapSurroundFrame = pMapFrame.CreateSurroundFrame(pMapUid, pSurroundFactory)
        tempElement = pSurroundFrame

        'Set scalebar size on page layout
        Dim pBarElement As IElement
        pBarElement = tempElement
        Dim pEnvelope As IEnvelope
        pEnvelope = New Envelope
        ' PutCoords takes XMin, YMin, XMax, YMax, so the bar is 3.7 wide and 0.5 tall in page
        ' units.
        pEnvelope.PutCoords(3.4, 1.5, 7.1, 2)
        Dim pGeoBar As IGeometry
        pGeoBar = pEnvelope
        pBarElement.Geometry = pGeoBar
        pBarElement.Activate(pActiveView.ScreenDisplay)

        pGraphicsContainer.AddElement(pBarElement, 0)

    End Sub

    ''' <summary>
    ''' Creates a marker north arrow tied to the main map frame at x 7.2 to 8.56, y 0.8 to 2.2, to
    ''' the right of the scale bar and inside the same cleared box. Its marker symbol is read, given
    ''' another character index and written back to the arrow before the element is added.
    ''' </summary>
    Private Sub AddNorthArrow(ByVal pElement As IElement)
        Dim pActiveView As IActiveView
        Dim pGraphicsContainer As IGraphicsContainer
        Dim pPagel As IPageLayout
        Dim tempElement As IFrameElement
        pPagel = pDoc.PageLayout
        pActiveView = pPagel
        pGraphicsContainer = pPagel
        Dim pMapFrame As IMapFrame = pElement
        Dim pMapUid As UID = New UID
        pMapUid.Value = "esriCore.MarkerNorthArrow"
        Dim pNA As IMapSurround = New MarkerNorthArrow
        Dim pMSF As IMapSurroundFrame = pMapFrame.CreateSurroundFrame(pMapUid, pNA)
        tempElement = pMSF

        Dim pGeometry As IGeometry
        Dim pElementNA As IElement
        pElementNA = tempElement
        Dim pEnvelope As IEnvelope = New Envelope
        pEnvelope.PutCoords(7.2, 0.8, 8.56, 2.2)
        pGeometry = pEnvelope
        pElementNA.Geometry = pGeometry
        Dim pMarkerNorthArrow As IMarkerNorthArrow
        pMarkerNorthArrow = pNA
        Dim pCharacterMarkerSymbol As ICharacterMarkerSymbol
        pCharacterMarkerSymbol = pMarkerNorthArrow.MarkerSymbol
        ' Changing the character index changes only which glyph of the symbol's font is drawn;
        ' size and colour stay as the arrow's defaults.
        pCharacterMarkerSymbol.CharacterIndex = 44
        pMarkerNorthArrow.MarkerSymbol = pCharacterMarkerSymbol
        pElementNA.Activate(pActiveView.ScreenDisplay)
        pGraphicsContainer.AddElement(pElementNA, 0)

    End Sub

    ''' <summary>
    ''' Places the value-index legend as a fixed picture from Data\images\valueIndex.jpg at x 0.5 to
    ''' 6.2, y 3.6 to 4.55, just below the map frame. The legend is not built from the map's layers.
    ''' </summary>
    Private Sub AddLegend()
        Try
            Dim pActiveView As IActiveView
            Dim pGraphicsContainer As IGraphicsContainer
            Dim pPagel As IPageLayout
            pPagel = pDoc.PageLayout
            pActiveView = pPagel
            pGraphicsContainer = pPagel
            pGraphicsContainer.Reset()
            'Has to be hard coded
            Dim pPictureElement As IPictureElement3
            pPictureElement = New JpgPictureElement
            ' The path is built from HomeDir, so the image must sit under the program's home
            ' folder.
            pPictureElement.ImportPictureFromFile(HomeDir & "\Data\images\valueIndex.jpg")
            pPictureElement.MaintainAspectRatio = True

            Dim pEnvelope As IEnvelope
            Dim pElement As IElement
            pEnvelope = New Envelope
            pEnvelope.PutCoords(0.5, 3.6, 6.2, 4.55)
            pElement = pPictureElement
            pElement.Geometry = pEnvelope
            pPictureElement.MaintainAspectRatio = True
            pGraphicsContainer.AddElement(pPictureElement, 0)

        Catch pExcept As ArgumentException
            ' An ArgumentException from the import is taken to mean the image is missing, and the
            ' page is left without a legend. Any other exception gets the general message.
            MsgBox("Warning:  \Data\images\valueIndex.jpg does not exist. Legend will not be added to map.")
        Catch pExcept2 As Exception
            MsgBox("Exception " + pExcept2.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Adds or reuses a second map as a locator frame at x 0.7 to 3.2, y 0.2 to 2.57. It holds the
    ''' study area and, when locBnd names a class in SolVES.gdb, that boundary layer. The frame is
    ''' zoomed to the boundaries that intersect the study area, or to the study area itself, plus a
    ''' margin. It needs pResWorkspace and pGDBWorkspace from AddGeodatabase. It returns False after
    ''' a message on any failure, and it leaves the locator map as the document's active view.
    ''' </summary>
    Public Function AddLocDataFrame() As Boolean
        ' Add locator data frame to the page layout
        Dim pActiveView As IActiveView
        Dim pGraphContainer As IGraphicsContainer
        Dim pMap As IMap = Nothing

        Try

            Dim pFclass As IFeatureClass
            ' The study area is reopened from the results geodatabase rather than taken from
            ' saFeatLayer, so this method only needs pResWorkspace to be open.
            pFclass = pResWorkspace.OpenFeatureClass("Study_Area_Final")

            ' This code zooms the locator map to the study area extent
            ' get the extent of the first study area feature
            Dim pQF As IQueryFilter = New QueryFilter
            ' One cursor walks all study-area features: the first seeds pExt here, and the
            ' boundary loop below continues from that same feature onward.
            Dim pFeatCursor As IFeatureCursor = pFclass.Search(pQF, False)
            Dim pFeature As IFeature
            ' An empty study-area class leaves pFeature as Nothing; the extent read then throws
            ' and the method ends in the error message.
            pFeature = pFeatCursor.NextFeature()

            Dim pExt As IEnvelope
            pExt = pFeature.Extent

            ' Bounding box / extent for the locator and main map
            pActiveView = pDoc.ActiveView
            Dim pMaps As IMaps
            pMaps = pDoc.Maps
            ' The document's first map is the value map, so index 1 is the locator. On the first
            ' run it is created and named; on later runs the existing one is emptied and reused.
            If pMaps.Count = 1 Then 'Add a mode to Maps
                pMap = pMaps.Create
                pMap.Name = "Locator Map"
                pMaps.Add(pMap)
            ElseIf pMaps.Count > 1 Then 'Use an existing map and clear all layers
                pMap = pMaps(1)
                pMap.ClearLayers()
            End If

            Dim pContentsView As IContentsView
            ' you need to refresh the contents view to show the new map
            pContentsView = pDoc.CurrentContentsView
            ' The contents view is refreshed so the table of contents lists the new map.
            pContentsView.Refresh(pDoc)

            ' Add the new Map as a MapFrame to the PageLayout
            Dim pMapFrame As IMapFrame
            pMapFrame = New MapFrame
            Dim pEnvelope As IEnvelope
            pEnvelope = New Envelope
            pMapFrame.Map = pMap
            pEnvelope.XMin = 0.7
            pEnvelope.YMin = 0.2
            pEnvelope.XMax = 3.2
            pEnvelope.YMax = 2.57

            Dim pElement As IElement
            Dim pGeo As IGeometry
            pElement = pMapFrame
            pGeo = pEnvelope
            pElement.Geometry = pGeo

            ' The locator map becomes the active view so that setting pDoc.ActiveView.Extent
            ' further down zooms the locator rather than the page layout.
            pDoc.ActiveView = pMap
            ' Add the elements to the FocusMap
            pGraphContainer = pDoc.PageLayout
            pGraphContainer.AddElement(pElement, 2)
            ' pActiveView was taken before the switch above, so this refreshes the view that was
            ' active before the locator map.
            pActiveView.Refresh()

            'Now add layers to map
            Dim pRect As IEnvelope = Nothing
            ' An empty locBnd skips the boundary layer, so the locator shows only the study area
            ' around its own extent.
            If locBnd <> "" Then
                Dim pFC As IFeatureClass = pGDBWorkspace.OpenFeatureClass(locBnd)

                'to cycle through each feature and add feature extent envelopes to the pRect envelope
                Dim pFeatCurs As IFeatureCursor
                Dim pFeat As IFeature
                Dim strRCode As String = Nothing

                Do Until pFeature Is Nothing
                    ' pExt grows to cover every study-area feature as the loop advances.
                    pExt.Union(pFeature.Extent)

                    ' now collect the locator boundaries intersecting the study area
                    Dim pSpFilter As ISpatialFilter = New SpatialFilter
                    pSpFilter.Geometry = pFeature.Shape
                    pSpFilter.SpatialRel = esriSpatialRelEnum.esriSpatialRelIntersects
                    ' A recycling cursor is enough because only each feature's extent is read
                    ' before the next call.
                    pFeatCurs = pFC.Search(pSpFilter, True)
                    pFeat = pFeatCurs.NextFeature()
                    ' pRect starts at the first intersecting boundary and then grows with every
                    ' later one, for this and every other study-area feature. A feature that
                    ' intersects no boundary adds nothing.
                    If pRect Is Nothing AndAlso pFeat IsNot Nothing Then pRect = pFeat.Extent

                    Do Until pFeat Is Nothing
                        pRect.Union(pFeat.Extent)
                        pFeat = pFeatCurs.NextFeature()
                    Loop
                    ' Each per-feature boundary cursor is released before the next study-area
                    ' feature opens a new one.
                    ESRI.ArcGIS.ADF.ComReleaser.ReleaseCOMObject(pFeatCurs)

                    pFeature = pFeatCursor.NextFeature()

                Loop

                Dim pLocatorLayer As IFeatureLayer
                pLocatorLayer = New FeatureLayer
                pLocatorLayer.FeatureClass = pFC
                pLocatorLayer.Name = locBnd

                ' Symbolize layer with black border
                Dim pRGBColor As IColor
                Dim pSimpleFillSym As ISimpleFillSymbol
                Dim pCartoLineSym As ICartographicLineSymbol
                pRGBColor = New RgbColor
                pSimpleFillSym = New SimpleFillSymbol
                pCartoLineSym = New CartographicLineSymbol
                pRGBColor.RGB = RGB(0, 0, 0) 'Black
                Dim pGeoFeatLayer As IGeoFeatureLayer
                pGeoFeatLayer = pLocatorLayer
                Dim pSimpRen As ISimpleRenderer
                pSimpRen = pGeoFeatLayer.Renderer
                pSimpleFillSym.Color = pRGBColor
                Dim pLinSym As ILineSymbol = pCartoLineSym
                pLinSym.Color = pSimpleFillSym.Color
                pLinSym.Width = 1.0#
                pSimpleFillSym.Outline = pLinSym
                pSimpleFillSym.Style = esriSimpleFillStyle.esriSFSHollow
                pSimpRen.Symbol = pSimpleFillSym

                'Add layer to map
                pMap.AddLayer(pGeoFeatLayer)

            End If

            Dim pFeatLayerSA As IFeatureLayer
            pFeatLayerSA = New FeatureLayer
            pFeatLayerSA.FeatureClass = pFclass
            pFeatLayerSA.Name = "Study Area"
            ' Symbolize layer with dark rust border
            Dim pRGBColor2 As IColor
            Dim pSimpleFillSym2 As ISimpleFillSymbol
            Dim pCartoLineSym2 As ICartographicLineSymbol
            pRGBColor2 = New RgbColor
            pSimpleFillSym2 = New SimpleFillSymbol
            pCartoLineSym2 = New CartographicLineSymbol
            pRGBColor2.RGB = RGB(135, 45, 0)  ' this is a dark rust color
            Dim pGeoFeatLayer2 As IGeoFeatureLayer
            pGeoFeatLayer2 = pFeatLayerSA
            Dim pSimpRen2 As ISimpleRenderer
            pSimpRen2 = pGeoFeatLayer2.Renderer
            pSimpleFillSym2.Color = pRGBColor2
            Dim pLinSym2 As ILineSymbol = pCartoLineSym2
            pLinSym2.Color = pSimpleFillSym2.Color
            pLinSym2.Width = 2.0#
            pSimpleFillSym2.Outline = pLinSym2
            pSimpleFillSym2.Style = esriSimpleFillStyle.esriSFSHollow
            pSimpRen2.Symbol = pSimpleFillSym2

            ' Without locator boundaries, or when no boundary intersects the study area, the
            ' locator extent is the study area's own area of interest.
            ESRI.ArcGIS.ADF.ComReleaser.ReleaseCOMObject(pFeatCursor)
            If locBnd = "" Or pRect Is Nothing Then
                ' AreaOfInterest of the new study-area layer stands in for the boundary box in
                ' both of the cases the comment above names.
                pRect = pFeatLayerSA.AreaOfInterest
            End If
            ' expand the locator map extent 50 km beyond the bounding box
            pRect.Expand(50000, 50000, False)
            ' Expand with asRatio False moves each edge out by the given amount in map units; XMin
            ' 100000 and XMax 200000 become 50000 and 250000. pDoc.ActiveView is still the locator
            ' map here, so this sets the locator's extent.
            pDoc.ActiveView.Extent = pRect

            'Add layer to map
            pMap.AddLayer(pGeoFeatLayer2)

            'Set Orientation of the page
            Dim pPagel As IPageLayout = pDoc.PageLayout
            Dim pActiveView2 As IActiveView = pPagel
            pPagel.Page.Orientation = 2
            pPagel.Page.PutCustomSize(20, 15)

            Return True
        Catch pExcept As Exception
            MsgBox("Error Add Locator " + pExcept.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Matches PNG graph images in Results\ProjName\name whose file names contain valLay to results
    ''' tables whose names contain the image's table part. For each match it calls OpenGraph at the
    ''' next slot of a two-column grid. At most six graphs are placed; a seventh match shows a
    ''' message and stops. The folder listing runs before the Try, so a missing folder throws to
    ''' addToMap's handler.
    ''' </summary>
    Private Sub addGraphs(ByVal name As String, ByVal valLay As String)
        ' add data graphs to ArcMap
        ' each graph image in the results folder is matched to its table in the results geodatabase

        Dim graphPath() As String = System.IO.Directory.GetFiles(HomeDir & "\Results\" & ProjName & "\" & name, "*.png")
        Dim graphName As String = Nothing
        Dim resGDB As String = HomeDir & resultsGDB
        Dim pNames As IPropertySet = New PropertySet
        pNames.SetProperty("DATABASE", resGDB)
        Dim pWorkspaceFact As IWorkspaceFactory = New FileGDBWorkspaceFactory
        Dim pFeatureWSpace As IFeatureWorkspace = pWorkspaceFact.Open(pNames, 0)
        Dim pDataset As IDataset
        pDataset = pFeatureWSpace
        Dim pDatasets As IEnumDataset = pDataset.Subsets
        Dim pSubDataset As IDataset = pDatasets.Next
        Dim tn As String = Nothing
        Dim dbName As String = Nothing
        Dim valField As String = Nothing
        Dim imgName As String = Nothing
        ' The first slot is x 8.9 to 14.2, y 9.82 to 13.02, so each slot is 5.3 wide and 3.2 tall.
        ' The grid's top matches the map frame's top edge.
        Dim graphXMin As Double = 8.9
        Dim graphXMax As Double = 14.2
        Dim graphYMin As Double = 9.82
        Dim graphYMax As Double = 13.02
        Dim gxmin As Double
        Dim gymin As Double
        Dim gxmax As Double
        Dim gymax As Double
        Dim imext As Integer = 0
        ' The same limit as the message text; OpenGraph applies its own check on numGraph
        ' separately.
        Const maxGraph As Integer = 6
        ' The counter runs across all tables and images together, so it counts matches, not
        ' tables.
        Dim tableCountPerName As Integer = 0

        Try
            Do Until pSubDataset Is Nothing
                If pSubDataset.Category = "File Geodatabase Table" Then
                    'get the graph name
                    For Each strFileName In graphPath
                        ' Only images whose file name contains valLay belong to the current value
                        ' layer.
                        If Path.GetFileName(strFileName).IndexOf(valLay) <> -1 Then
                            ' Splits a graph file path into its table name and graph type. For
                            ' name "Run1" and file
                            ' "...\Results\P\Run1\slope_ValA_continuous.png", imgName is
                            ' "slope_ValA_continuous.png", tn is "slope_ValA" and valField is
                            ' "continuous".
                            imgName = Path.GetFileName(strFileName)
                            tn = imgName.Substring(0, imgName.LastIndexOf("_"))
                            ' The length subtracts 5: one for the underscore and four for ".png",
                            ' which leaves only the graph type. It is lowercased before OpenGraph
                            ' compares it with "continuous" and "categorical".
                            valField = strFileName.Substring(strFileName.LastIndexOf("_") + 1, strFileName.Length - strFileName.LastIndexOf("_") - 5)
                            ' A table matches when its name contains tn. OpenGraph then opens the
                            ' table named tn itself, so that exact name must exist in the results
                            ' geodatabase.
                            If pSubDataset.Name.IndexOf(tn) <> -1 Then
                                tableCountPerName = tableCountPerName + 1
                                Dim pNames2 As IPropertySet = New PropertySet
                                pNames2.SetProperty("DATABASE", HomeDir & resultsGDB)
                                Dim pWorkspaceFact2 As IWorkspaceFactory = New FileGDBWorkspaceFactory
                                Dim pFWorkspace As IFeatureWorkspace = pWorkspaceFact2.Open(pNames2, 0)
                                Dim pTable As ITable = pFWorkspace.OpenTable(pSubDataset.Name)
                                Dim pStandAloneTable As IStandaloneTable = New StandaloneTable
                                pStandAloneTable.Table = pTable
                                Dim pTabDef As ITableDefinition = pStandAloneTable

                                'need to position each graph on the page layout
                                If (tableCountPerName - 1) Mod 2 = 0 Then
                                    ' Odd counts take the left column and even counts the right
                                    ' column, shifted 5.5; each row is 3.3 lower than the one
                                    ' before. Count 1 gives x 8.9 to 14.2, y 9.82 to 13.02. Count
                                    ' 2 gives x 14.4 to 19.7 at the same height. Count 3 gives the
                                    ' left slot at y 6.52 to 9.72, and count 5 the left slot at y
                                    ' 3.22 to 6.42.
                                    gymin = graphYMin - 3.3 * imext
                                    gymax = graphYMax - 3.3 * imext
                                    gxmin = graphXMin
                                    gxmax = graphXMax
                                Else
                                    gxmin = graphXMin + 5.5
                                    gxmax = graphXMax + 5.5
                                    gymin = graphYMin - 3.3 * imext
                                    gymax = graphYMax - 3.3 * imext
                                    imext = imext + 1
                                End If

                                ' Matches 1 to 6 fill the three rows of two; the seventh ends the
                                ' whole method after the message, so later tables are not
                                ' examined.
                                If tableCountPerName <= maxGraph Then
                                    OpenGraph(valField.ToLower, tn, graphName, dbName, gxmin, gymin, gxmax, gymax, name)
                                Else
                                    MsgBox("More graphs were created than can be added to the map document.  Only the first 6 graphs will be added to the map.  All graphs are saved as images in the Results directory.")
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next
                End If
                pSubDataset = pDatasets.Next
            Loop
        Catch pExcept As Exception
            MsgBox("Error in createGraphs " + pExcept.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Reads model_fit.txt from the run's Maxent output folder. If a line equals valLay, it writes
    ''' that line and the four lines after it as left-aligned 18-point text at x 9, from y 2
    ''' downward. With no file or no matching line, nothing is drawn. It sets the shared maxentData
    ''' path as a side effect.
    ''' </summary>
    Private Sub addModelFit(ByVal name As String, ByVal valLay As String)
        Dim pStdFont As stdole.IFontDisp
        Dim pActiveView As IActiveView
        Dim pEnvelope As IEnvelope
        Dim pElement As IElement
        Dim pGraphicsContainer As IGraphicsContainer
        Dim pPageL As IPageLayout
        Dim pFormattedTS As IFormattedTextSymbol
        Dim pTxtColor As IColor
        Dim pPoint As IPoint
        Dim xPos, yPos As Double
        pFormattedTS = New TextSymbol
        pTxtColor = New RgbColor
        pEnvelope = New Envelope
        'Color
        pTxtColor = New RgbColor
        pTxtColor.RGB = RGB(0, 0, 0)
        'Style
        pStdFont = New stdole.StdFont
        pStdFont.Name = "Arial"
        pStdFont.Size = 18
        pStdFont.Bold = False
        'Paragraph
        pPoint = New ESRI.ArcGIS.Geometry.Point
        pFormattedTS = New TextSymbol
        pFormattedTS.Font = pStdFont
        pFormattedTS.Color = pTxtColor
        pFormattedTS.HorizontalAlignment = esriTextHorizontalAlignment.esriTHALeft ' left align end of the first line at xPos

        'This code gets the model fit measures because the model no longer writes this info to the model comparison mdb file
        Dim fs As FileStream
        Dim r As StreamReader
        Dim line As String
        xPos = 9
        yPos = 2
        ' This assignment changes the module-level maxentData that other code may read, pointing
        ' it at this run's folder.
        GlobalMod.maxentData = "\Results\" & ProjName & "\" & name & "\" & "Maxent_Data"
        If File.Exists(HomeDir & maxentData & "\Output\model_fit.txt") Then
            fs = New FileStream(HomeDir & maxentData & "\Output\model_fit.txt", FileMode.Open, FileAccess.Read)
            r = New StreamReader(fs)
            ' The first line is read and discarded, so it is never compared with valLay.
            line = r.ReadLine()
            While Not r.EndOfStream
                line = r.ReadLine()
                If line = valLay Then
                    pPoint.Y = yPos
                    pPoint.X = xPos
                    'Add name to page
                    Dim pTextElement1 As ITextElement = New TextElement
                    pTextElement1.Symbol = pFormattedTS
                    pTextElement1.Text = valLay
                    pElement = pTextElement1
                    pElement.Geometry = pPoint
                    pPageL = pDoc.PageLayout
                    pActiveView = pPageL
                    pGraphicsContainer = pPageL
                    pGraphicsContainer.AddElement(pElement, 4)
                    ' The following four lines go at y 1.6, 1.2, 0.8 and 0.4, below the
                    ' value-layer line at y 2 and inside the rectangle addToMap clears.
                    For i = 1 To 4
                        pPoint.Y = yPos - i * 0.4
                        pPoint.X = xPos
                        Dim pTextElement11 As ITextElement = New TextElement
                        pTextElement11.Symbol = pFormattedTS
                        pTextElement11.Text = r.ReadLine()
                        pElement = pTextElement11

                        pElement.Geometry = pPoint
                        pPageL = pDoc.PageLayout
                        pActiveView = pPageL
                        pGraphicsContainer = pPageL

                        pGraphicsContainer.AddElement(pElement, 4)
                    Next
                    ' Only the first matching block is drawn; any later line equal to valLay is
                    ' ignored.
                    Exit While
                End If
            End While
            ' The reader is closed only on the path where the file existed and was opened.
            r.Close()
        End If

        pDoc.UpdateContents()
        pDoc.ActiveView.Refresh()

    End Sub

    ''' <summary>
    ''' Writes a fixed five-line note in 16-point Arial at x 16, starting at y 1.6 and stepping down
    ''' 0.3 to y 0.4, in the lower right of the page. That spot lies inside the area addToMap
    ''' clears, so the note is replaced rather than duplicated on each run.
    ''' </summary>
    Private Sub addGraphNote()
        Dim pStdFont As stdole.IFontDisp
        Dim pActiveView As IActiveView
        Dim pEnvelope As IEnvelope
        Dim pElement As IElement
        Dim pGraphicsContainer As IGraphicsContainer
        Dim pPageL As IPageLayout
        Dim pFormattedTS As IFormattedTextSymbol
        Dim pTxtColor As IColor
        Dim pPoint As IPoint
        Dim xPos, yPos As Double
        yPos = 1.6
        xPos = 16
        pFormattedTS = New TextSymbol
        pTxtColor = New RgbColor
        pEnvelope = New Envelope
        'Color
        pTxtColor = New RgbColor
        pTxtColor.RGB = RGB(0, 0, 0)
        'Style
        pStdFont = New stdole.StdFont
        pStdFont.Name = "Arial"
        pStdFont.Size = 16
        pStdFont.Bold = False
        'Paragraph
        pPoint = New ESRI.ArcGIS.Geometry.Point
        pFormattedTS = New TextSymbol
        pFormattedTS.Font = pStdFont
        pFormattedTS.Color = pTxtColor
        pFormattedTS.HorizontalAlignment = esriTextHorizontalAlignment.esriTHALeft ' left align end of the first line at xPos

        pPoint.Y = yPos
        pPoint.X = xPos
        'Add note to page
        Dim pTextElement1 As ITextElement = New TextElement
        pTextElement1.Symbol = pFormattedTS
        pTextElement1.Text = "Refer to the relevant environmental"
        pElement = pTextElement1
        pElement.Geometry = pPoint
        pPageL = pDoc.PageLayout
        pActiveView = pPageL
        pGraphicsContainer = pPageL
        pGraphicsContainer.AddElement(pElement, 4)

        pPoint.Y = yPos - 0.3
        pPoint.X = xPos
        Dim pTextElement2 As ITextElement = New TextElement
        pTextElement2.Symbol = pFormattedTS
        pTextElement2.Text = "dataset for a description of the"
        pElement = pTextElement2
        pElement.Geometry = pPoint
        pPageL = pDoc.PageLayout
        pActiveView = pPageL
        pGraphicsContainer = pPageL
        pGraphicsContainer.AddElement(pElement, 4)

        pPoint.Y = yPos - 0.6
        pPoint.X = xPos
        Dim pTextElement3 As ITextElement = New TextElement
        pTextElement3.Symbol = pFormattedTS
        pTextElement3.Text = "categories indicated by the numeric"
        pElement = pTextElement3
        pElement.Geometry = pPoint
        pPageL = pDoc.PageLayout
        pActiveView = pPageL
        pGraphicsContainer = pPageL
        pGraphicsContainer.AddElement(pElement, 4)

        pPoint.Y = yPos - 0.9
        pPoint.X = xPos
        Dim pTextElement4 As ITextElement = New TextElement
        pTextElement4.Symbol = pFormattedTS
        pTextElement4.Text = "values displayed on the x-axis"
        pElement = pTextElement4
        pElement.Geometry = pPoint
        pPageL = pDoc.PageLayout
        pActiveView = pPageL
        pGraphicsContainer = pPageL
        pGraphicsContainer.AddElement(pElement, 4)

        pPoint.Y = yPos - 1.2
        pPoint.X = xPos
        Dim pTextElement5 As ITextElement = New TextElement
        pTextElement5.Symbol = pFormattedTS
        pTextElement5.Text = "of any categorical data graphs"
        pElement = pTextElement5
        pElement.Geometry = pPoint
        pPageL = pDoc.PageLayout
        pActiveView = pPageL
        pGraphicsContainer = pPageL
        pGraphicsContainer.AddElement(pElement, 4)

    End Sub
End Class
