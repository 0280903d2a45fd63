Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.DataSourcesGDB
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.Geoprocessor
Imports ESRI.ArcGIS.DataManagementTools
Imports ESRI.ArcGIS.AnalysisTools
Imports ESRI.ArcGIS.ConversionTools
Imports ESRI.ArcGIS.SpatialStatisticsTools

''' <summary>
''' Processing steps of the add-in. Each member that runs a tool returns the tool's messages; on a
''' failure the text holds "Failed" after its first character, which the forms test for.
''' </summary>
Public Class support

    Public Function openRasLayer(ByVal rasName As String, ByVal gdb As String) As IRasterLayer
        ' gdb is a geodatabase of the home folder ("\Data\Solves.gdb", resultsGDB); the layer is named after the raster.
        Dim ws As IRasterWorkspaceEx = openWS(gdb)
        Dim layer As IRasterLayer = New RasterLayer
        layer.CreateFromDataset(ws.OpenRasterDataset(rasName))
        Return layer
    End Function

    Public Function openLayer(ByVal fcName As String, ByVal gdb As String) As IFeatureClass
        Return openWS(gdb).OpenFeatureClass(fcName)
    End Function

    Public Function openTable(ByVal tblName As String, ByVal gdb As String) As ITable
        Return openWS(gdb).OpenTable(tblName)
    End Function

    Public Function CreateFGDB(ByVal gdbName As String, ByVal folder As String) As String
        Return runGP(New CreateFileGDB With {.out_folder_path = HomeDir & "\" & folder, .out_name = gdbName})
    End Function

    Public Sub setFocus()
        ' The add-in's value map is ArcMap's focus map.
        If m_application IsNot Nothing AndAlso TypeOf m_application.Document Is IMxDocument Then
            pSVMap = CType(m_application.Document, IMxDocument).FocusMap
        End If
    End Sub

    Public Function copyFeats(ByVal inFeats As String, ByVal outFeats As String) As String
        Return runGP(New CopyFeatures With {.in_features = withHome(inFeats), .out_feature_class = withHome(outFeats)})
    End Function

    Public Function bufFeat(ByVal inFeats As String, ByVal outFeats As String, ByVal width As String) As String
        Return runGP(New Buffer With {.in_features = withHome(inFeats), .out_feature_class = withHome(outFeats), .buffer_distance_or_field = width})
    End Function

    Public Function clipPts(ByVal inPts As String, ByVal clipFeats As String, ByVal outPts As String, ByVal clipLayer As IFeatureClass) As String
        Return runGP(New Clip With {.in_features = withHome(inPts), .clip_features = withHome(clipFeats), .out_feature_class = withHome(outPts)})
    End Function

    Public Function addFld(ByVal inTable As String, ByVal fldName As String, ByVal fldType As String, ByVal fldLength As Integer, ByVal nullable As Boolean) As String
        Return runGP(New AddField With {.in_table = withHome(inTable), .field_name = fldName, .field_type = fldType, .field_length = fldLength, .field_is_nullable = If(nullable, "NULLABLE", "NON_NULLABLE")})
    End Function

    Public Function delFld(ByVal inTable As String, ByVal fldName As String) As String
        Return runGP(New DeleteField With {.in_table = withHome(inTable), .drop_field = fldName})
    End Function

    Public Function CrtView(ByVal inTable As String, ByVal outView As String) As String
        Return runGP(New MakeTableView With {.in_table = withHome(inTable), .out_view = withHome(outView)})
    End Function

    Public Function CrtLyr(ByVal inFeats As String, ByVal inField As String, ByVal joinTable As String, ByVal joinField As String, ByVal outLayer As String, ByVal joinType As String) As String
        Return runGP(New MakeFeatureLayer With {.in_features = withHome(inFeats), .out_layer = withHome(outLayer)},
                     New AddJoin With {.in_layer_or_view = withHome(outLayer), .in_field = inField, .join_table = withHome(joinTable), .join_field = joinField, .join_type = joinType})
    End Function

    Public Function AddJn(ByVal inView As String, ByVal inField As String, ByVal joinTable As String, ByVal joinField As String, ByVal joinType As String) As String
        Return runGP(New AddJoin With {.in_layer_or_view = withHome(inView), .in_field = inField, .join_table = withHome(joinTable), .join_field = joinField, .join_type = joinType})
    End Function

    Public Function RmJn(ByVal inView As String, ByVal joinName As String) As String
        Return runGP(New RemoveJoin With {.in_layer_or_view = withHome(inView), .join_name = joinName})
    End Function

    Public Function selValAlloc(ByVal inView As String, ByVal outTable As String, ByVal whereClause As String, ByVal mask As String) As String
        Return runGP(New TableSelect With {.in_table = withHome(inView), .out_table = withHome(outTable), .where_clause = whereClause})
    End Function

    Public Function selSurvPnts(ByVal inFeats As String, ByVal outFeats As String, ByVal whereClause As String, ByVal mask As String) As String
        Return runGP(New [Select] With {.in_features = withHome(inFeats), .out_feature_class = withHome(outFeats), .where_clause = whereClause})
    End Function

    Public Function sumValAllocSel(ByVal inTable As String, ByVal outTable As String, ByVal statFields As String, ByVal caseField As String, ByVal mask As String) As String
        Return runGP(New Statistics With {.in_table = withHome(inTable), .out_table = withHome(outTable), .statistics_fields = statFields, .case_field = caseField})
    End Function

    Public Function frequency(ByVal inTable As String, ByVal outTable As String, ByVal freqField As String) As String
        Return runGP(New ESRI.ArcGIS.AnalysisTools.Frequency With {.in_table = withHome(inTable), .out_table = withHome(outTable), .frequency_fields = freqField})
    End Function

    Public Function copyToSrc(ByVal inView As String, ByVal outTable As String) As String
        Return runGP(New CopyRows With {.in_rows = withHome(inView), .out_table = withHome(outTable)})
    End Function

    Public Function calcFld(ByVal inTable As String, ByVal fldName As String, ByVal expression As String) As String
        Return runGP(New CalculateField With {.in_table = withHome(inTable), .field = fldName, .expression = expression, .expression_type = "VB"})
    End Function

    Public Function merge(ByVal inputs As String, ByVal outFeats As String) As String
        Dim list As New List(Of String)
        For Each p As String In inputs.Split(";"c)
            If p.Trim() <> "" Then list.Add(withHome(p.Trim()))
        Next
        Return runGP(New ESRI.ArcGIS.DataManagementTools.Merge With {.inputs = String.Join(";", list), .output = withHome(outFeats)})
    End Function

    Public Function getMax(ByVal tblName As String, ByVal gdb As String, ByVal fldName As String) As Integer
        Dim tbl As ITable = openTable(tblName, gdb)
        Dim i As Integer = tbl.FindField(fldName)
        If i < 0 Then Throw New ArgumentException("Field " & fldName & " not found in " & tblName)
        Dim max As Double = 0
        Dim cursor As ICursor = tbl.Search(Nothing, False)
        Dim row As IRow = cursor.NextRow
        Do Until row Is Nothing
            If Not IsDBNull(row.Value(i)) AndAlso CDbl(row.Value(i)) > max Then max = CDbl(row.Value(i))
            row = cursor.NextRow
        Loop
        Return CInt(max)
    End Function

    Public Function getCnt(ByVal inTable As String) As Long
        Dim gp As New Geoprocessor
        Return CLng(gp.Execute(New GetCount With {.in_rows = withHome(inTable)}, Nothing).ReturnValue)
    End Function

    Public Function getName(ByVal tblName As String, ByVal gdb As String, ByVal nameFld As String, ByVal id As Integer, ByVal idFld As String) As String
        Dim tbl As ITable = openTable(tblName, gdb)
        Dim filter As IQueryFilter = New QueryFilter
        filter.WhereClause = idFld & " = " & id
        Dim row As IRow = tbl.Search(filter, False).NextRow
        If row Is Nothing Then Return Nothing
        Return CStr(row.Value(row.Fields.FindField(nameFld)))
    End Function

    Public Function genKernDens(ByVal inPts As String, ByVal popField As String, ByVal outRas As String, ByVal cellSize As Double, ByVal radius As Double, ByVal areaUnits As String, ByVal mask As String) As String
        ' Kernel Density of the points (popField "None": each point counts once) within the study area.
        Return runGP(rasGP(mask), New ESRI.ArcGIS.SpatialAnalystTools.KernelDensity With {.in_features = withHome(inPts), .population_field = popField, .out_raster = withHome(outRas),
                     .cell_size = cellSize, .search_radius = radius, .area_unit_scale_factor = areaUnits})
    End Function

    Public Function cellStats(ByVal inRasters As String, ByVal outRas As String, ByVal statType As String, ByVal mask As String) As String
        ' inRasters is a "; "-separated list of rasters (a trailing "; " is allowed).
        Dim items As String = ""
        For Each item As String In inRasters.Split(";"c)
            If item.Trim() <> "" Then items &= If(items = "", "", "; ") & withHome(item.Trim())
        Next
        Return runGP(rasGP(mask), New ESRI.ArcGIS.SpatialAnalystTools.CellStatistics With {.in_rasters_or_constants = items, .out_raster = withHome(outRas), .statistics_type = statType})
    End Function

    Public Function zonStat(ByVal zoneData As String, ByVal zoneField As String, ByVal valueRas As String, ByVal outRas As String, ByVal statType As String, ByVal noData As String) As String
        ' Every cell of a zone (feature class and field, or integer raster and "VALUE") gets the
        ' statistic of valueRas over the zone, on valueRas's grid. noData is "DATA" or "NODATA".
        Return runGP(rasGP(Nothing), New ESRI.ArcGIS.SpatialAnalystTools.ZonalStatistics With {.in_zone_data = withHome(zoneData), .zone_field = zoneField, .in_value_raster = withHome(valueRas),
                     .out_raster = withHome(outRas), .statistics_type = statType, .ignore_nodata = noData})
    End Function

    Public Function zonStatTbl(ByVal zoneRas As String, ByVal zoneField As String, ByVal valueRas As String, ByVal outTable As String, ByVal mask As String) As String
        ' One row per zone value of zoneRas: VALUE, COUNT, AREA, MIN, MAX, RANGE, MEAN, STD, SUM,
        ' VARIETY, MAJORITY, MINORITY, MEDIAN of valueRas read at the zone cells' centres.
        Return runGP(rasGP(mask), New ESRI.ArcGIS.SpatialAnalystTools.ZonalStatisticsAsTable With {.in_zone_data = withHome(zoneRas), .zone_field = zoneField, .in_value_raster = withHome(valueRas),
                     .out_table = withHome(outTable), .ignore_nodata = "DATA", .statistics_type = "ALL"})
    End Function

    Public Function addXY(ByVal inFeats As String) As String
        Return runGP(New AddXY With {.in_features = withHome(inFeats)})
    End Function

    Public Function convToCSV(ByVal fcName As String, ByVal gdb As String, ByVal folder As String, ByVal fileName As String) As String
        ' The form has left Species, Long and Lat as the only fields, so the file reads "Species,Long,Lat".
        Return runGP(New TableToTable With {.in_rows = withHome(gdb & "\" & fcName), .out_path = withHome(folder), .out_name = fileName})
    End Function

    Public Function extractByMask(ByVal rasName As String, ByVal outRas As String, ByVal mask As String) As String
        ' rasName is a raster of the data geodatabase (solvesGDB).
        Return runGP(rasGP(mask), New ESRI.ArcGIS.SpatialAnalystTools.ExtractByMask With {.in_raster = withHome(If(rasName.IndexOf("\") < 0 AndAlso rasName.IndexOf("/") < 0, solvesGDB & "\" & rasName, rasName)),
                     .in_mask_data = rasMask(mask), .out_raster = withHome(outRas)})
    End Function

    Public Function resampleDS(ByVal inRas As String, ByVal outRas As String, ByVal cellSize As Double, ByVal method As String, ByVal mask As String) As String
        ' method is "NEAREST" (categorical layers) or "BILINEAR" (continuous ones).
        Return runGP(rasGP(mask), New Resample With {.in_raster = withHome(inRas), .out_raster = withHome(outRas), .cell_size = cellSize, .resampling_type = method})
    End Function

    Public Function rasToASCII(ByVal inRas As String, ByVal outAscii As String, ByVal mask As String) As String
        Return runGP(rasGP(mask), New RasterToASCII With {.in_raster = withHome(inRas), .out_ascii_file = withHome(outAscii)})
    End Function

    Public Function asciiToRas(ByVal inAscii As String, ByVal outRas As String, ByVal dataType As String) As String
        ' dataType is "FLOAT" or "INTEGER".
        Return runGP(rasGP(Nothing), New ASCIIToRaster With {.in_ascii_file = withHome(inAscii), .out_raster = withHome(outRas), .data_type = dataType})
    End Function

    Public Function crtTbl(ByVal gdb As String, ByVal tblName As String, ByVal fldNames() As String, ByVal fldTypes() As String, ByVal fldLengths() As Integer, ByVal fldNullable() As Boolean) As String
        Dim tools As New List(Of IGPProcess) From {New CreateTable With {.out_path = withHome(gdb), .out_name = tblName}}
        For i As Integer = 0 To fldNames.Length - 1
            tools.Add(New AddField With {.in_table = withHome(gdb & "\" & tblName), .field_name = fldNames(i), .field_type = fldTypes(i), .field_length = fldLengths(i), .field_is_nullable = If(fldNullable(i), "NULLABLE", "NON_NULLABLE")})
        Next
        Return runGP(tools.ToArray())
    End Function

    Public Function avNearNeigh(ByVal inPts As String, ByVal distMethod As String, ByVal report As String, ByVal area As Double, ByVal mask As String, ByVal pntCount As Long, ByVal nameFld As String) As String
        ' The figures of the points go into a new row of AVG_NN in the results geodatabase; its NAME
        ' is the name field of the first point.
        Dim mess As String = runGP(New AverageNearestNeighbor With {.Input_Feature_Class = withHome(inPts), .Distance_Method = distMethod.ToUpper.Replace(" ", "_"), .Generate_Report = If(report = "true", "GENERATE_REPORT", "NO_REPORT"), .Area = area})
        If mess.IndexOf("Failed") > 0 Then Return mess
        Try
            ' The tool's derived outputs 0 and 1 are the nearest neighbour ratio and the z-score.
            Dim inv As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture
            Dim ratio As Double = Double.Parse(lastResult.GetOutput(0).GetAsText(), inv)
            Dim zScore As Double = Double.Parse(lastResult.GetOutput(1).GetAsText(), inv)
            Dim cut As Integer = Math.Max(inPts.LastIndexOf("\"), inPts.LastIndexOf("/"))
            Dim row As IRow = openTable(inPts.Substring(cut + 1), inPts.Substring(0, cut)).Search(Nothing, False).NextRow
            Dim tbl As ITable = openTable("AVG_NN", resultsGDB)
            Dim newRow As IRow = tbl.CreateRow
            newRow.Value(tbl.FindField("NAME")) = row.Value(row.Fields.FindField(nameFld))
            newRow.Value(tbl.FindField("N_COUNT")) = pntCount
            newRow.Value(tbl.FindField("R_RATIO")) = ratio
            newRow.Value(tbl.FindField("Z_SCORE")) = zScore
            newRow.Store()
            Return mess & "Added " & CStr(newRow.Value(tbl.FindField("NAME"))) & " to AVG_NN"
        Catch ex As Exception
            Return failText(mess, ex)
        End Try
    End Function

    Public Function valIndGrid(ByVal name As String, ByVal maxGrid As String, ByVal mask As String) As String
        ' Relates the name's kernel density to MAX_GRID (the study area's highest density over all
        ' names): scratch <name>_VI = 10 * <name>_KD / MAX_GRID, whose maximum is the name's maximum
        ' on the 10-point scale. valIndGrid10 and valIndGrid100 read that maximum.
        Dim scratch As String = withHome(scratchGDB) & "\"
        Dim mess As String = runGP(rasGP(mask),
                                   New ESRI.ArcGIS.SpatialAnalystTools.Times With {.in_raster_or_constant1 = scratch & name & "_KD", .in_raster_or_constant2 = 10.0, .out_raster = scratch & name & "_KD10"},
                                   New ESRI.ArcGIS.SpatialAnalystTools.Divide With {.in_raster_or_constant1 = scratch & name & "_KD10", .in_raster_or_constant2 = withHome(maxGrid), .out_raster = scratch & name & "_VI"})
        If mess.IndexOf("Failed") > 0 Then Return mess
        Dim top As Integer
        mess &= rasTop(name, top)
        If mess.IndexOf("Failed") > 0 Then Return mess
        Return mess & "Maximum value index of " & name & ": " & top & vbCrLf
    End Function

    Public Function valIndGrid10(ByVal name As String, ByVal mask As String) As String
        ' The Maxent surface <name> (scratch) as the integer value index <name> of the results
        ' geodatabase, 0 to the name's maximum m from valIndGrid (see rasIndex).
        Dim top As Integer
        Dim mess As String = rasTop(name, top)
        If mess.IndexOf("Failed") > 0 Then Return mess
        Return mess & rasIndex(withHome(scratchGDB) & "\" & name, top, withHome(resultsGDB) & "\" & name, mask)
    End Function

    Public Function valIndGrid100(ByVal name As String, ByVal mask As String) As String
        ' The same surface as scratch <name>_100 on the 100-point scale, 0 to 10 * m, so that
        ' VALUE / 10 is on the 10-point scale and Int(VALUE / 10) is the value of <name>.
        Dim top As Integer
        Dim mess As String = rasTop(name, top)
        If mess.IndexOf("Failed") > 0 Then Return mess
        Return mess & rasIndex(withHome(scratchGDB) & "\" & name, 10 * top, withHome(scratchGDB) & "\" & name & "_100", mask)
    End Function

    Public Function makeXYEvtLay(ByVal inCsv As String, ByVal outLayer As String) As String
        ' The points take the study area's spatial reference (Maxent's output is on its grid).
        Dim sr As ISpatialReference
        Try
            sr = CType(openLayer("Study_Area_Final", resultsGDB), IGeoDataset).SpatialReference
        Catch ex As Exception
            Return failText("", ex)
        End Try
        Return runGP(New MakeXYEventLayer With {.table = withHome(inCsv), .in_x_field = "X", .in_y_field = "Y", .out_layer = withHome(outLayer), .spatial_reference = sr})
    End Function

    Public Function createGraphs(ByVal name As String) As String
        ' One PNG per *_stats table of the results geodatabase of Results\<project>\<name>, into that
        ' folder: <table>_<continuous|categorical>.png after the layer's type in
        ' strType ("layer:Continuous"), drawn as formatMap.OpenGraph sets graphs up (VI against MEAN
        ' or MAJORITY, rows with VI > 0). Tables of no listed layer get no graph.
        Dim sb As New System.Text.StringBuilder
        Try
            Dim folder As String = IO.Path.Combine(HomeDir, "Results", ProjName, name)
            Dim ws As IFeatureWorkspace = openWS(IO.Path.Combine(folder, "Results.gdb"))
            Dim sets As IEnumDataset = CType(ws, IDataset).Subsets
            Dim ds As IDataset = sets.Next
            Do Until ds Is Nothing
                If ds.Category = "File Geodatabase Table" AndAlso ds.Name.EndsWith("_stats", StringComparison.OrdinalIgnoreCase) Then
                    Dim tn As String = ds.Name.Substring(0, ds.Name.Length - 6)
                    Dim kind As String = rasLayerType(tn)
                    If kind Is Nothing Then
                        sb.AppendLine("No layer type for " & ds.Name & ": no graph.")
                    Else
                        Dim continuous As Boolean = (kind = "continuous")
                        Dim graph As IDataGraphT = New ESRI.ArcGIS.CartoUI.DataGraphT
                        Dim series As ISeriesProperties = graph.AddSeries(If(continuous, "line:vertical", "scatter_plot"))
                        series.Name = tn
                        series.SourceData = ws.OpenTable(ds.Name)
                        series.WhereClause = "VI > 0"
                        series.SetField(0, If(continuous, "MEAN", "MAJORITY"))
                        series.SetField(1, "VI")
                        If continuous Then
                            Dim num As Integer
                            CType(series, IDataSortSeriesProperties).AddSortingField("VI", True, num)
                        Else
                            series.LabelField = "MAJORITY"
                        End If
                        graph.GeneralProperties.Title = ds.Name
                        Dim xAxis As IDataGraphTAxisProperties = graph.AxisProperties(0)
                        xAxis.Title = "VI"
                        xAxis.Minimum = 0
                        xAxis.AutomaticMinimum = False
                        xAxis.Maximum = 10
                        xAxis.AutomaticMaximum = False
                        Dim yAxis As IDataGraphTAxisProperties = graph.AxisProperties(2)
                        yAxis.Title = If(continuous, "MEAN", "MAJORITY")
                        yAxis.ValueFormat = "0"
                        graph.Reload()
                        Dim png As String = IO.Path.Combine(folder, ds.Name & "_" & kind & ".png")
                        graph.ExportToFile(png)
                        sb.AppendLine("Graph written: " & png)
                    End If
                End If
                ds = sets.Next
            Loop
            Return sb.ToString()
        Catch ex As Exception
            Return failText(sb.ToString(), ex)
        End Try
    End Function

    Public Function defineProj(ByVal inRas As String, ByVal spatRef As ISpatialReference) As String
        ' Writes the spatial reference as the raster's own (its .prj).
        Return runGP(rasGP(Nothing), New DefineProjection With {.in_dataset = withHome(inRas), .coor_system = spatRef})
    End Function

    Public Function valIndSurf(ByVal model As String, ByVal maxVal As Integer, ByVal mask As String) As String
        ' The Maxent projection <model> (scratch) as the integer value index <model> of the results
        ' geodatabase, 0 to maxVal (see rasIndex).
        If maxVal < 1 Then Return failText("", New ArgumentException("The value index maximum must be 1 or more."))
        Return rasIndex(withHome(scratchGDB) & "\" & model, maxVal, withHome(resultsGDB) & "\" & model, mask)
    End Function

    Public Function valIndSurf100(ByVal model As String, ByVal maxVal As Integer, ByVal mask As String) As String
        ' The same as scratch <model>_100, 0 to 10 * maxVal, so that VALUE / 10 matches <model>.
        If maxVal < 1 Then Return failText("", New ArgumentException("The value index maximum must be 1 or more."))
        Return rasIndex(withHome(scratchGDB) & "\" & model, 10 * maxVal, withHome(scratchGDB) & "\" & model & "_100", mask)
    End Function

    Public Function totGrid(ByVal prevTotal As Object, ByVal inRas As String, ByVal outRas As String, ByVal mask As String) As String
        ' Running total within the study area: prevTotal 0 starts it from inRas alone (inRas + 0),
        ' else prevTotal is the previous total's full path and outRas = prevTotal + inRas.
        Dim pl As New ESRI.ArcGIS.SpatialAnalystTools.Plus With {.out_raster = withHome(outRas)}
        If IsNumeric(prevTotal) AndAlso CDbl(prevTotal) = 0 Then
            pl.in_raster_or_constant1 = withHome(inRas)
            pl.in_raster_or_constant2 = 0
        Else
            pl.in_raster_or_constant1 = withHome(CStr(prevTotal))
            pl.in_raster_or_constant2 = withHome(inRas)
        End If
        Return runGP(rasGP(mask), pl)
    End Function

    Public Function divGrid(ByVal totalRas As String, ByVal count As Integer, ByVal outRas As String, ByVal mask As String) As String
        ' outRas = totalRas / count, a floating-point raster (the mean of the layers summed).
        If count < 1 Then Return failText("", New ArgumentException("The count must be 1 or more."))
        Return runGP(rasGP(mask), New ESRI.ArcGIS.SpatialAnalystTools.Divide With {.in_raster_or_constant1 = withHome(totalRas), .in_raster_or_constant2 = CDbl(count), .out_raster = withHome(outRas)})
    End Function

    Public Function getDV(ByVal layer As String, ByVal avgGrid As String, ByVal amount As Double, ByVal pixelCount As Integer, ByVal mask As String) As String
        ' Dollar value layer <layer>_DV of the results geodatabase: each cell of the value surface
        ' <layer> (scratch, the surface whose study-area mean avgGrid holds) gets
        '   amount * value / (mean * pixelCount)
        ' so that over the pixelCount cells of the layer the dollar values add up to amount.
        If pixelCount < 1 Then Return failText("", New ArgumentException("The value layer has no pixels."))
        Dim share As String = withHome(scratchGDB) & "\" & layer & "_DVshare"
        Return runGP(rasGP(mask),
                     New ESRI.ArcGIS.SpatialAnalystTools.Times With {.in_raster_or_constant1 = withHome(scratchGDB) & "\" & layer, .in_raster_or_constant2 = CDbl(amount) / pixelCount, .out_raster = share},
                     New ESRI.ArcGIS.SpatialAnalystTools.Divide With {.in_raster_or_constant1 = share, .in_raster_or_constant2 = withHome(avgGrid), .out_raster = withHome(resultsGDB) & "\" & layer & "_DV"})
    End Function

    ' ---- Shared steps of the raster members (openRasLayer ... getDV) ----

    ''' <summary>The study area a raster member keeps to: a bare name is a feature class of the results geodatabase.</summary>
    Private Function rasMask(ByVal mask As String) As String
        If mask Is Nothing Then Return Nothing
        If mask.IndexOf("\") < 0 AndAlso mask.IndexOf("/") < 0 Then Return withHome(resultsGDB) & "\" & mask
        Return withHome(mask)
    End Function

    ''' <summary>A geoprocessor whose Extent and Mask environments are the study area (none for Nothing).</summary>
    Private Function rasGP(ByVal mask As String) As ESRI.ArcGIS.Geoprocessor.Geoprocessor
        Dim gp As New ESRI.ArcGIS.Geoprocessor.Geoprocessor
        gp.OverwriteOutput = True
        gp.AddOutputsToMap = False
        If mask IsNot Nothing Then
            gp.SetEnvironmentValue("extent", rasMask(mask))
            gp.SetEnvironmentValue("mask", rasMask(mask))
        End If
        Return gp
    End Function

    ''' <summary>
    ''' The name's maximum on the 10-point scale: the highest value of scratch <name>_VI (from
    ''' valIndGrid) rounded up, within 1..10. Returns the tool's messages, with "Failed" when there
    ''' is no such grid.
    ''' </summary>
    Private Function rasTop(ByVal name As String, ByRef top As Integer) As String
        Dim mess As String = runGP(rasGP(Nothing), New ESRI.ArcGIS.DataManagementTools.GetRasterProperties With {.in_raster = withHome(scratchGDB) & "\" & name & "_VI", .property_type = "MAXIMUM"})
        If mess.IndexOf("Failed") > 0 Then Return mess
        top = CInt(Math.Max(1, Math.Min(10, Math.Ceiling(Double.Parse(CStr(lastResult.ReturnValue), Globalization.CultureInfo.InvariantCulture) - 0.000001))))
        Return mess
    End Function

    ''' <summary>
    ''' The value index rule: out = Int(top * p / pmax), p the surface's value and pmax its highest
    ''' value within the study area: integers 0..top, proportional to the surface, the highest
    ''' cells at top, NoData outside the study area. Steps (their rasters stay in scratch as
    ''' <out>_sa, _sc): Extract by Mask, Get Raster Properties (MAXIMUM), Times, Int.
    ''' </summary>
    Private Function rasIndex(ByVal src As String, ByVal top As Integer, ByVal out As String, ByVal mask As String) As String
        Dim gp As ESRI.ArcGIS.Geoprocessor.Geoprocessor = rasGP(mask)
        Dim stem As String = withHome(scratchGDB) & "\" & out.Substring(out.Replace("/", "\").LastIndexOf("\") + 1)
        Dim mess As String = runGP(gp, New ESRI.ArcGIS.SpatialAnalystTools.ExtractByMask With {.in_raster = src, .in_mask_data = rasMask(mask), .out_raster = stem & "_sa"},
                                   New ESRI.ArcGIS.DataManagementTools.GetRasterProperties With {.in_raster = stem & "_sa", .property_type = "MAXIMUM"})
        If mess.IndexOf("Failed") > 0 Then Return mess
        Dim pmax As Double = Double.Parse(CStr(lastResult.ReturnValue), Globalization.CultureInfo.InvariantCulture)
        ' top + 1e-9 keeps the highest cells from truncating below top.
        mess &= runGP(gp, New ESRI.ArcGIS.SpatialAnalystTools.Times With {.in_raster_or_constant1 = stem & "_sa", .in_raster_or_constant2 = If(pmax > 0, (top + 0.000000001) / pmax, 0.0), .out_raster = stem & "_sc"},
                      New ESRI.ArcGIS.SpatialAnalystTools.Int With {.in_raster_or_constant = stem & "_sc", .out_raster = out})
        If mess.IndexOf("Failed") > 0 Then Return mess
        Return mess & "Value index 0 to " & top & " written to " & out
    End Function

    ''' <summary>"continuous" or "categorical" for a stats table "<name>_<layer>" after strType ("layer:Continuous"), the longest matching layer; Nothing when none matches.</summary>
    Private Function rasLayerType(ByVal tableStem As String) As String
        Dim best As String = Nothing, bestLen As Integer = 0
        If strType Is Nothing Then Return Nothing
        For Each entry As String In strType
            If entry Is Nothing OrElse entry.IndexOf(":") < 0 Then Continue For
            Dim layer As String = entry.Substring(0, entry.LastIndexOf(":"))
            If layer.Length > bestLen AndAlso tableStem.EndsWith("_" & layer, StringComparison.OrdinalIgnoreCase) Then
                best = entry.Substring(entry.LastIndexOf(":") + 1).Trim().ToLower()
                bestLen = layer.Length
            End If
        Next
        Return best
    End Function

    ' ---- Helpers of all members ----

    ''' <summary>The result of the last tool that runGP ran.</summary>
    Private lastResult As IGeoProcessorResult

    ''' <summary>A path of the forms completed with HomeDir, unless it already starts with it.</summary>
    Private Function withHome(ByVal p As String) As String
        If p Is Nothing OrElse HomeDir Is Nothing OrElse p.Replace("\", "/").StartsWith(HomeDir.Replace("\", "/"), StringComparison.OrdinalIgnoreCase) Then Return p
        Return HomeDir & p
    End Function

    ''' <summary>The geodatabase workspace of a path (completed with HomeDir).</summary>
    Private Function openWS(ByVal gdb As String) As IFeatureWorkspace
        Dim props As IPropertySet = New PropertySet
        props.SetProperty("DATABASE", withHome(gdb))
        Return CType(New FileGDBWorkspaceFactory().Open(props, 0), IFeatureWorkspace)
    End Function

    ''' <summary>Runs the tools in turn and returns their messages; on a failure the messages so far with "Failed".</summary>
    Private Function runGP(ByVal ParamArray tools() As IGPProcess) As String
        Return runGP(New Geoprocessor, tools)
    End Function

    ''' <summary>The same with a given geoprocessor (its environment settings apply to every tool).</summary>
    Private Function runGP(ByVal gp As Geoprocessor, ByVal ParamArray tools() As IGPProcess) As String
        gp.OverwriteOutput = True
        Dim mess As String = ""
        Try
            For Each tool As IGPProcess In tools
                lastResult = gp.Execute(tool, Nothing)
                mess &= gp.GetMessages(0)
            Next
            Return mess
        Catch ex As Exception
            Return failText(mess & gp.GetMessages(2), ex)
        End Try
    End Function

    ''' <summary>The messages, with "Failed" after the first character when they do not hold it yet.</summary>
    Private Function failText(ByVal mess As String, ByVal ex As Exception) As String
        If mess.IndexOf("Failed") > 0 Then Return mess
        Return "Error: " & mess & "Failed: " & ex.Message
    End Function

End Class
