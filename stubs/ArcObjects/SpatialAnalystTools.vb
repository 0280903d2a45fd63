' Stand-in for ArcObjects ESRI.ArcGIS.SpatialAnalystTools (the Spatial Analyst geoprocessing
' tools that support runs): Kernel Density, Cell Statistics, Zonal Statistics (as a raster and as
' a table), Extract by Mask, and the local map algebra tools Plus, Times, Divide, Int and RoundUp,
' done for real on the ASCII grids and CSV tables of Storage.vb. RasterKit holds what the raster
' tools of this file and of RasterTools.vb share: the environments extent, mask and cellSize,
' output grids, sampling at cell centres and zones.
Imports System.Collections.Generic
Imports System.Globalization
Imports System.Linq
Imports NetTopologySuite.Algorithm.Locate
Imports Nts = NetTopologySuite.Geometries
Imports ESRI.ArcGIS.Stub
Imports GP = ESRI.ArcGIS.Geoprocessor

Namespace ESRI.ArcGIS.Stub

    ''' <summary>Shared work of the raster tools.</summary>
    Friend NotInheritable Class RasterKit

        Private Sub New()
        End Sub

        Private Shared ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture

        ''' <summary>The path given for a dataset parameter.</summary>
        Friend Shared Function PathOf(ByVal value As Object) As String
            If value Is Nothing OrElse CStr(value).Trim() = "" Then Throw New ArgumentException("A required dataset parameter is empty.")
            Return CStr(value).Trim()
        End Function

        Friend Shared Function LoadGrid(ByVal value As Object) As AsciiGrid
            If TypeOf value Is ESRI.ArcGIS.DataSourcesRaster.Raster Then Return CType(value, ESRI.ArcGIS.DataSourcesRaster.Raster).Grid
            Return AsciiGrid.Load(PathOf(value))
        End Function

        ''' <summary>The number of a raster-or-constant parameter (isInteger tells its type), or Nothing when it names a raster.</summary>
        Friend Shared Function Constant(ByVal value As Object, ByRef isInteger As Boolean) As Double?
            If TypeOf value Is Integer OrElse TypeOf value Is Long OrElse TypeOf value Is Short Then
                isInteger = True
                Return CDbl(value)
            End If
            If TypeOf value Is Double OrElse TypeOf value Is Single OrElse TypeOf value Is Decimal Then
                isInteger = False
                Return CDbl(value)
            End If
            Dim s As String = PathOf(value)
            Dim d As Double
            If Double.TryParse(s, NumberStyles.Float, Inv, d) Then
                isInteger = s.IndexOfAny({"."c, "e"c, "E"c}) < 0
                Return d
            End If
            Return Nothing
        End Function

        ''' <summary>A number parameter (a number, its text, or a raster for its cell size); dflt when not given.</summary>
        Friend Shared Function Number(ByVal value As Object, ByVal dflt As Double) As Double
            If value Is Nothing OrElse TypeOf value Is DBNull Then Return dflt
            If TypeOf value Is String Then
                Dim s As String = CStr(value).Trim()
                If s = "" OrElse s = "#" OrElse s.Equals("DEFAULT", StringComparison.OrdinalIgnoreCase) Then Return dflt
                Dim d As Double
                If Double.TryParse(s.Split(" "c)(0), NumberStyles.Float, Inv, d) Then Return d
                Return AsciiGrid.Load(s).CellSize
            End If
            Return Convert.ToDouble(value, Inv)
        End Function

        ''' <summary>xmin, ymin, xmax, ymax of a raster or of the shapes of a feature class.</summary>
        Friend Shared Function DatasetExtent(ByVal path As String) As Double()
            Dim f As String = StubPath.FindDataset(path)
            If f Is Nothing Then Throw New IO.FileNotFoundException("Dataset not found: " & path)
            If f.EndsWith(".asc", StringComparison.OrdinalIgnoreCase) Then
                Dim g As AsciiGrid = AsciiGrid.Load(f)
                Return {g.XLL, g.YLL, g.XMax, g.YMax}
            End If
            Dim t As GdbTable = GdbTable.Load(f)
            If Not t.IsFeatureClass Then Throw New ArgumentException(path & " has no shapes.")
            Dim e As New Nts.Envelope()
            For Each r As Object() In t.Rows
                Dim s As Nts.Geometry = TryCast(r(t.ShapeIndex), Nts.Geometry)
                If s IsNot Nothing Then e.ExpandToInclude(s.EnvelopeInternal)
            Next
            If e.IsNull Then Throw New ArgumentException(path & " has no shapes.")
            Return {e.MinX, e.MinY, e.MaxX, e.MaxY}
        End Function

        ''' <summary>The Extent environment: a dataset, an envelope or "xmin ymin xmax ymax"; Nothing when unset.</summary>
        Friend Shared Function EnvExtent(ByVal gp As GP.Geoprocessor) As Double()
            Dim v As Object = gp.GetEnvironmentValue("extent")
            If v Is Nothing Then Return Nothing
            If TypeOf v Is ESRI.ArcGIS.Geometry.IEnvelope Then
                Dim e As ESRI.ArcGIS.Geometry.IEnvelope = v
                Return {e.XMin, e.YMin, e.XMax, e.YMax}
            End If
            Dim s As String = CStr(v).Trim()
            If s = "" OrElse {"DEFAULT", "MAXOF", "MINOF", "#"}.Contains(s.ToUpperInvariant()) Then Return Nothing
            Dim parts As String() = s.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
            Dim n(3) As Double
            If parts.Length = 4 AndAlso Enumerable.Range(0, 4).All(Function(i) Double.TryParse(parts(i), NumberStyles.Float, Inv, n(i))) Then Return n
            Return DatasetExtent(s)
        End Function

        ''' <summary>The Mask environment as a test of points; Nothing when unset.</summary>
        Friend Shared Function EnvMask(ByVal gp As GP.Geoprocessor) As ZoneSource
            Dim v As Object = gp.GetEnvironmentValue("mask")
            If v Is Nothing OrElse CStr(v).Trim() = "" Then Return Nothing
            Return ZoneSource.Open(v, Nothing, True)
        End Function

        ''' <summary>
        ''' An output grid (all NoData): its extent is the Extent environment when set, else ext, else
        ''' the template's; with a template it is widened to the template's cell lines (snapped to the
        ''' input grid). Cell size: the given one when above 0, else the cellSize environment, else
        ''' the template's. The spatial reference is the template's.
        ''' </summary>
        Friend Shared Function Frame(ByVal gp As GP.Geoprocessor, ByVal template As AsciiGrid, ByVal ext As Double(), ByVal cellSize As Double) As AsciiGrid
            Dim e As Double() = EnvExtent(gp)
            If e Is Nothing Then e = If(ext, {template.XLL, template.YLL, template.XMax, template.YMax})
            If cellSize <= 0 Then cellSize = Number(gp.GetEnvironmentValue("cellSize"), If(template Is Nothing, 0, template.CellSize))
            If cellSize <= 0 Then Throw New ArgumentException("The cell size must be above 0.")
            If template IsNot Nothing Then
                Dim t As Double = template.CellSize
                e = {Snap(e(0), template.XLL, t, False), Snap(e(1), template.YLL, t, False), Snap(e(2), template.XLL, t, True), Snap(e(3), template.YLL, t, True)}
            End If
            Dim nc As Integer = Math.Max(1, CInt(Math.Ceiling((e(2) - e(0)) / cellSize - 0.000001)))
            Dim nr As Integer = Math.Max(1, CInt(Math.Ceiling((e(3) - e(1)) / cellSize - 0.000001)))
            Dim g As New AsciiGrid(nc, nr, e(0), e(1), cellSize)
            If template IsNot Nothing Then g.SpatialReference = template.SpatialReference
            Return g
        End Function

        Private Shared Function Snap(ByVal v As Double, ByVal origin As Double, ByVal cs As Double, ByVal up As Boolean) As Double
            Dim k As Double = (v - origin) / cs
            Return origin + If(up, Math.Ceiling(k - 0.000001), Math.Floor(k + 0.000001)) * cs
        End Function

        Friend Shared Function CX(ByVal g As AsciiGrid, ByVal col As Integer) As Double
            Return g.XLL + (col + 0.5) * g.CellSize
        End Function

        Friend Shared Function CY(ByVal g As AsciiGrid, ByVal row As Integer) As Double
            Return g.YLL + (g.NRows - row - 0.5) * g.CellSize
        End Function

        ''' <summary>The value of the cell holding (x, y); NaN for NoData or outside.</summary>
        Friend Shared Function Sample(ByVal g As AsciiGrid, ByVal x As Double, ByVal y As Double) As Double
            Dim c As Integer = CInt(Math.Floor((x - g.XLL) / g.CellSize))
            Dim r As Integer = g.NRows - 1 - CInt(Math.Floor((y - g.YLL) / g.CellSize))
            If c < 0 OrElse r < 0 OrElse c >= g.NCols OrElse r >= g.NRows OrElse g.IsNoData(r, c) Then Return Double.NaN
            Return g.Values(r, c)
        End Function

        ''' <summary>
        ''' Bilinear interpolation between the four nearest cell centres (those with data, weights
        ''' renormalized); NaN when the cell holding (x, y) is NoData or outside.
        ''' </summary>
        Friend Shared Function Bilinear(ByVal g As AsciiGrid, ByVal x As Double, ByVal y As Double) As Double
            If Double.IsNaN(Sample(g, x, y)) Then Return Double.NaN
            Dim fx As Double = (x - g.XLL) / g.CellSize - 0.5, fy As Double = (g.YMax - y) / g.CellSize - 0.5
            Dim c0 As Integer = CInt(Math.Floor(fx)), r0 As Integer = CInt(Math.Floor(fy))
            Dim tx As Double = fx - c0, ty As Double = fy - r0
            Dim sum As Double = 0, wsum As Double = 0
            For dr As Integer = 0 To 1
                For dc As Integer = 0 To 1
                    Dim r As Integer = r0 + dr, c As Integer = c0 + dc
                    If r < 0 OrElse c < 0 OrElse r >= g.NRows OrElse c >= g.NCols OrElse g.IsNoData(r, c) Then Continue For
                    Dim w As Double = If(dc = 1, tx, 1 - tx) * If(dr = 1, ty, 1 - ty)
                    sum += w * g.Values(r, c)
                    wsum += w
                Next
            Next
            Return If(wsum > 0, sum / wsum, Double.NaN)
        End Function

        ''' <summary>Writes a tool's output grid, NoData outside the Mask environment, and returns its path.</summary>
        Friend Shared Function Save(ByVal gp As GP.Geoprocessor, ByVal g As AsciiGrid, ByVal out As Object) As String
            ApplyMask(gp, g)
            g.Save(PathOf(out))
            Return PathOf(out)
        End Function

        ''' <summary>Sets NoData where a cell's centre lies outside the Mask environment.</summary>
        Private Shared Sub ApplyMask(ByVal gp As GP.Geoprocessor, ByVal g As AsciiGrid)
            Dim m As ZoneSource = EnvMask(gp)
            If m Is Nothing Then Return
            For r As Integer = 0 To g.NRows - 1
                For c As Integer = 0 To g.NCols - 1
                    If m.At(CX(g, c), CY(g, r)) Is Nothing Then g.Values(r, c) = Double.NaN
                Next
            Next
        End Sub

        ''' <summary>The statistic types whose result keeps integer input integer.</summary>
        Friend Shared Function KeepsInteger(ByVal type As String) As Boolean
            Return {"MAXIMUM", "MINIMUM", "RANGE", "SUM", "MAJORITY", "MINORITY", "MEDIAN", "VARIETY"}.Contains(type.ToUpperInvariant())
        End Function

        ''' <summary>
        ''' MAXIMUM, MINIMUM, RANGE, SUM, MEAN, STD (population), VARIETY, MAJORITY / MINORITY (most /
        ''' least frequent value, the lowest one on a tie), MEDIAN (the lower middle value for an
        ''' even count); NaN for no values.
        ''' </summary>
        Friend Shared Function Statistic(ByVal values As List(Of Double), ByVal type As String) As Double
            If values.Count = 0 Then Return Double.NaN
            Select Case type.ToUpperInvariant()
                Case "MAXIMUM", "MAX" : Return values.Max()
                Case "MINIMUM", "MIN" : Return values.Min()
                Case "RANGE" : Return values.Max() - values.Min()
                Case "SUM" : Return values.Sum()
                Case "MEAN" : Return values.Average()
                Case "STD"
                    Dim m As Double = values.Average()
                    Return Math.Sqrt(values.Sum(Function(v) (v - m) * (v - m)) / values.Count)
                Case "VARIETY" : Return values.Distinct().Count()
                Case "MAJORITY" : Return values.GroupBy(Function(v) v).OrderByDescending(Function(gr) gr.Count()).ThenBy(Function(gr) gr.Key).First().Key
                Case "MINORITY" : Return values.GroupBy(Function(v) v).OrderBy(Function(gr) gr.Count()).ThenBy(Function(gr) gr.Key).First().Key
                Case "MEDIAN"
                    Dim s As List(Of Double) = values.OrderBy(Function(v) v).ToList()
                    Return s((s.Count - 1) \ 2)
                Case Else : Throw New ArgumentException("Unknown statistics type: " & type)
            End Select
        End Function
    End Class

    ''' <summary>
    ''' Zones for zonal tools and masks: an integer raster (its Value at a point) or the polygons of
    ''' a feature class (the zone field's value of the first polygon holding the point). As a mask
    ''' any raster cell with data, and any polygon, is inside.
    ''' </summary>
    Friend Class ZoneSource
        Private grid As AsciiGrid
        Private ReadOnly areas As New List(Of KeyValuePair(Of IPointOnGeometryLocator, Object))
        ''' <summary>The zone field's name and storage type.</summary>
        Friend FieldName As String = "Value"
        Friend FieldType As String = "LONG"
        ''' <summary>The raster of raster zones, else Nothing.</summary>
        Friend ReadOnly Property ZoneGrid As AsciiGrid
            Get
                Return grid
            End Get
        End Property

        Friend Shared Function Open(ByVal data As Object, ByVal field As Object, ByVal asMask As Boolean) As ZoneSource
            Dim path As String = RasterKit.PathOf(data)
            Dim f As String = StubPath.FindDataset(path)
            If f Is Nothing Then Throw New IO.FileNotFoundException("Dataset not found: " & path)
            Dim z As New ZoneSource
            If field IsNot Nothing AndAlso CStr(field).Trim() <> "" Then z.FieldName = CStr(field).Trim()
            If f.EndsWith(".asc", StringComparison.OrdinalIgnoreCase) Then
                z.grid = AsciiGrid.Load(f)
                If Not asMask Then
                    If Not z.FieldName.Equals("VALUE", StringComparison.OrdinalIgnoreCase) Then Throw New ArgumentException("Zone field not found: " & z.FieldName)
                    If Not z.grid.IsInteger Then Throw New ArgumentException("The zone raster must be an integer raster.")
                End If
                Return z
            End If
            Dim t As GdbTable = GdbTable.Load(f)
            If Not t.IsFeatureClass Then Throw New ArgumentException(path & " is neither a raster nor a feature class.")
            Dim fi As Integer = If(asMask, 0, t.FindField(z.FieldName))
            If fi < 0 Then Throw New ArgumentException("Zone field not found: " & z.FieldName)
            z.FieldName = t.Fields(fi).Name
            z.FieldType = If(t.Fields(fi).Type = "OID", "LONG", t.Fields(fi).Type)
            For Each r As Object() In t.Rows
                Dim s As Nts.Geometry = TryCast(r(t.ShapeIndex), Nts.Geometry)
                If s Is Nothing OrElse s.IsEmpty OrElse TypeOf r(fi) Is DBNull OrElse Not TypeOf s Is Nts.IPolygonal Then Continue For
                z.areas.Add(New KeyValuePair(Of IPointOnGeometryLocator, Object)(New IndexedPointInAreaLocator(s), r(fi)))
            Next
            Return z
        End Function

        ''' <summary>The zone at (x, y) (a raster's value as Double, or the field value); Nothing outside every zone.</summary>
        Friend Function At(ByVal x As Double, ByVal y As Double) As Object
            If grid IsNot Nothing Then
                Dim v As Double = RasterKit.Sample(grid, x, y)
                Return If(Double.IsNaN(v), Nothing, CObj(v))
            End If
            Dim c As New Nts.Coordinate(x, y)
            For Each a As KeyValuePair(Of IPointOnGeometryLocator, Object) In areas
                If a.Key.Locate(c) <> Nts.Location.Exterior Then Return a.Value
            Next
            Return Nothing
        End Function
    End Class

End Namespace

Namespace ESRI.ArcGIS.SpatialAnalystTools

    ''' <summary>
    ''' Kernel Density of point features. As ArcGIS documents it (Silverman's quartic kernel): each
    ''' point spreads its population (1 with NONE) over a circle of the search radius r, so that the
    ''' volume under its kernel equals the population; a cell's density is the sum over the points
    ''' within r of its centre:
    '''   density = SUM( pop_i * 3 / (PI * r^2) * (1 - (d_i / r)^2)^2 ),  d_i &lt; r
    ''' per square map unit (metres here), times the area unit's factor (SQUARE_KILOMETERS 1e6).
    ''' Cells with no point within r are NoData. Defaults: cell size and radius are the shorter
    ''' side of the output extent over 250 and over 30; the extent is the points' unless the Extent
    ''' environment is set; the Mask environment applies.
    ''' </summary>
    Public Class KernelDensity
        Inherits GP.GPTool
        Public Property in_features As Object
        Public Property population_field As Object = "NONE"
        Public Property out_raster As Object
        Public Property cell_size As Object
        Public Property search_radius As Object
        Public Property area_unit_scale_factor As Object = "SQUARE_MAP_UNITS"

        Protected Friend Overrides Function Run(ByVal gp As GP.Geoprocessor) As Object
            ' A stored feature class or a layer of the geoprocessor; fields by plain, qualified or written name.
            Dim pts As GP.GPRows = ESRI.ArcGIS.Geoprocessor.Geoprocessor.Read(RasterKit.PathOf(in_features))
            If pts.ShapeIndex < 0 Then Throw New ArgumentException("The input has no shapes: " & CStr(in_features))
            Dim pop As String = If(population_field Is Nothing, "NONE", CStr(population_field).Trim())
            Dim popIdx As Integer = -1
            If pop <> "" AndAlso Not pop.Equals("NONE", StringComparison.OrdinalIgnoreCase) Then popIdx = pts.Need(pop)
            Dim xs As New List(Of Double), ys As New List(Of Double), ws As New List(Of Double)
            For Each r As Object() In pts.Rows
                Dim s As Nts.Geometry = TryCast(r(pts.ShapeIndex), Nts.Geometry)
                If s Is Nothing OrElse s.IsEmpty Then Continue For
                If popIdx >= 0 AndAlso TypeOf r(popIdx) Is DBNull Then Continue For
                For Each c As Nts.Coordinate In s.Coordinates
                    xs.Add(c.X)
                    ys.Add(c.Y)
                    ws.Add(If(popIdx >= 0, Convert.ToDouble(r(popIdx), CultureInfo.InvariantCulture), 1.0))
                Next
            Next
            If xs.Count = 0 Then Throw New ArgumentException("The input has no points.")
            Dim ext As Double() = If(RasterKit.EnvExtent(gp), {xs.Min(), ys.Min(), xs.Max(), ys.Max()})
            Dim shorter As Double = Math.Min(ext(2) - ext(0), ext(3) - ext(1))
            Dim cs As Double = RasterKit.Number(cell_size, RasterKit.Number(gp.GetEnvironmentValue("cellSize"), shorter / 250))
            Dim radius As Double = RasterKit.Number(search_radius, shorter / 30)
            If radius <= 0 Then Throw New ArgumentException("The search radius must be above 0.")
            Dim factor As Double = AreaFactor(If(area_unit_scale_factor Is Nothing, "", CStr(area_unit_scale_factor)))
            Dim g As AsciiGrid = RasterKit.Frame(gp, Nothing, ext, cs)
            g.SpatialReference = pts.Source.SpatialReference
            Dim r2 As Double = radius * radius
            For row As Integer = 0 To g.NRows - 1
                Dim y As Double = RasterKit.CY(g, row)
                For col As Integer = 0 To g.NCols - 1
                    Dim x As Double = RasterKit.CX(g, col)
                    Dim sum As Double = 0
                    Dim any As Boolean = False
                    For i As Integer = 0 To xs.Count - 1
                        Dim d2 As Double = (x - xs(i)) * (x - xs(i)) + (y - ys(i)) * (y - ys(i))
                        If d2 < r2 Then
                            Dim t As Double = 1 - d2 / r2
                            sum += ws(i) * 3 / Math.PI * t * t
                            any = True
                        End If
                    Next
                    g.Values(row, col) = If(any, sum / r2 * factor, Double.NaN)
                Next
            Next
            Return RasterKit.Save(gp, g, out_raster)
        End Function

        ''' <summary>Square metres per area unit (the map unit is the metre).</summary>
        Private Shared Function AreaFactor(ByVal unit As String) As Double
            Select Case unit.Trim().ToUpperInvariant()
                Case "", "SQUARE_MAP_UNITS", "SQUARE_METERS" : Return 1
                Case "SQUARE_KILOMETERS" : Return 1000000.0
                Case "HECTARES" : Return 10000.0
                Case "ACRES" : Return 4046.8564224
                Case "SQUARE_MILES" : Return 2589988.110336
                Case "SQUARE_YARDS" : Return 0.83612736
                Case "SQUARE_FEET" : Return 0.09290304
                Case Else : Throw New ArgumentException("Unknown area unit: " & unit)
            End Select
        End Function
    End Class

    ''' <summary>
    ''' Cell Statistics: per cell, the statistic over the inputs (rasters or numbers, a list or a
    ''' text separated by ";"). The grid is the first raster's (within the Extent environment);
    ''' other rasters are read at the cell centres. DATA skips NoData inputs (a cell with no
    ''' raster value is NoData); NODATA makes any NoData input give NoData.
    ''' </summary>
    Public Class CellStatistics
        Inherits GP.GPTool
        Public Property in_rasters_or_constants As Object
        Public Property out_raster As Object
        Public Property statistics_type As Object = "MEAN"
        Public Property ignore_nodata As Object = "DATA"

        Protected Friend Overrides Function Run(ByVal gp As GP.Geoprocessor) As Object
            Dim items As New List(Of Object)
            If TypeOf in_rasters_or_constants Is String OrElse Not TypeOf in_rasters_or_constants Is IEnumerable(Of Object) Then
                For Each s As String In CStr(in_rasters_or_constants).Split(";"c)
                    If s.Trim() <> "" Then items.Add(s.Trim())
                Next
            Else
                items.AddRange(CType(in_rasters_or_constants, IEnumerable(Of Object)))
            End If
            Dim grids As New List(Of AsciiGrid), consts As New List(Of Double)
            Dim allInt As Boolean = True
            For Each it As Object In items
                Dim isInt As Boolean
                Dim k As Double? = RasterKit.Constant(it, isInt)
                If k.HasValue Then
                    consts.Add(k.Value)
                Else
                    Dim gr As AsciiGrid = RasterKit.LoadGrid(it)
                    grids.Add(gr)
                    isInt = gr.IsInteger
                End If
                allInt = allInt AndAlso isInt
            Next
            If grids.Count = 0 Then Throw New ArgumentException("Cell Statistics needs at least one input raster.")
            Dim type As String = CStr(statistics_type)
            Dim noDataOut As Boolean = CStr(ignore_nodata).Equals("NODATA", StringComparison.OrdinalIgnoreCase)
            Dim g As AsciiGrid = RasterKit.Frame(gp, grids(0), Nothing, 0)
            g.IsInteger = allInt AndAlso RasterKit.KeepsInteger(type)
            Dim vals As New List(Of Double)
            For row As Integer = 0 To g.NRows - 1
                For col As Integer = 0 To g.NCols - 1
                    vals.Clear()
                    Dim missing As Boolean = False
                    For Each gr As AsciiGrid In grids
                        Dim v As Double = RasterKit.Sample(gr, RasterKit.CX(g, col), RasterKit.CY(g, row))
                        If Double.IsNaN(v) Then missing = True Else vals.Add(v)
                    Next
                    If vals.Count = 0 OrElse (missing AndAlso noDataOut) Then
                        g.Values(row, col) = Double.NaN
                    Else
                        vals.AddRange(consts)
                        g.Values(row, col) = RasterKit.Statistic(vals, type)
                    End If
                Next
            Next
            Return RasterKit.Save(gp, g, out_raster)
        End Function
    End Class

    ''' <summary>
    ''' Zonal Statistics: every cell of a zone gets the statistic of the value raster over that zone.
    ''' Zones are an integer raster (field Value) or a feature class and a field, taken at the
    ''' value raster's cell centres; the output has the value raster's grid (within the Extent
    ''' environment), NoData outside every zone and outside the Mask environment. With NODATA a
    ''' zone holding a NoData value cell is NoData.
    ''' </summary>
    Public Class ZonalStatistics
        Inherits GP.GPTool
        Public Property in_zone_data As Object
        Public Property zone_field As Object
        Public Property in_value_raster As Object
        Public Property out_raster As Object
        Public Property statistics_type As Object = "MEAN"
        Public Property ignore_nodata As Object = "DATA"

        Protected Friend Overrides Function Run(ByVal gp As GP.Geoprocessor) As Object
            Dim vg As AsciiGrid = RasterKit.LoadGrid(in_value_raster)
            Dim zones As ZoneSource = ZoneSource.Open(in_zone_data, zone_field, False)
            Dim mask As ZoneSource = RasterKit.EnvMask(gp)
            Dim type As String = CStr(statistics_type)
            Dim g As AsciiGrid = RasterKit.Frame(gp, vg, Nothing, 0)
            Dim keys(g.NRows - 1, g.NCols - 1) As Object
            Dim values As New Dictionary(Of Object, List(Of Double))
            Dim holed As New HashSet(Of Object)
            For row As Integer = 0 To g.NRows - 1
                For col As Integer = 0 To g.NCols - 1
                    Dim x As Double = RasterKit.CX(g, col), y As Double = RasterKit.CY(g, row)
                    If mask IsNot Nothing AndAlso mask.At(x, y) Is Nothing Then Continue For
                    Dim k As Object = zones.At(x, y)
                    If k Is Nothing Then Continue For
                    keys(row, col) = k
                    If Not values.ContainsKey(k) Then values(k) = New List(Of Double)
                    Dim v As Double = RasterKit.Sample(vg, x, y)
                    If Double.IsNaN(v) Then holed.Add(k) Else values(k).Add(v)
                Next
            Next
            Dim noDataOut As Boolean = CStr(ignore_nodata).Equals("NODATA", StringComparison.OrdinalIgnoreCase)
            Dim stat As New Dictionary(Of Object, Double)
            For Each kv As KeyValuePair(Of Object, List(Of Double)) In values
                stat(kv.Key) = If(noDataOut AndAlso holed.Contains(kv.Key), Double.NaN, RasterKit.Statistic(kv.Value, type))
            Next
            For row As Integer = 0 To g.NRows - 1
                For col As Integer = 0 To g.NCols - 1
                    g.Values(row, col) = If(keys(row, col) Is Nothing, Double.NaN, stat(keys(row, col)))
                Next
            Next
            g.IsInteger = type.Equals("VARIETY", StringComparison.OrdinalIgnoreCase) OrElse (vg.IsInteger AndAlso RasterKit.KeepsInteger(type))
            g.Save(RasterKit.PathOf(out_raster))
            Return RasterKit.PathOf(out_raster)
        End Function
    End Class

    ''' <summary>
    ''' Zonal Statistics as Table: one row per zone, in rising zone order, with the zone field,
    ''' COUNT (zone cells with a value), AREA (COUNT times the zone cell's area) and the chosen
    ''' statistics (ALL: MIN, MAX, RANGE, MEAN, STD, SUM, VARIETY, MAJORITY, MINORITY, MEDIAN). The
    ''' value raster is read at the centres of the zone raster's cells (of the value raster's cells
    ''' for feature zones), so the two may have different grids; cells outside the Mask
    ''' environment are left out, and so are zones without any value.
    ''' </summary>
    Public Class ZonalStatisticsAsTable
        Inherits GP.GPTool
        Public Property in_zone_data As Object
        Public Property zone_field As Object
        Public Property in_value_raster As Object
        Public Property out_table As Object
        Public Property ignore_nodata As Object = "DATA"
        Public Property statistics_type As Object = "ALL"

        Private Shared ReadOnly AllStats As String() = {"MIN", "MAX", "RANGE", "MEAN", "STD", "SUM", "VARIETY", "MAJORITY", "MINORITY", "MEDIAN"}

        Protected Friend Overrides Function Run(ByVal gp As GP.Geoprocessor) As Object
            Dim vg As AsciiGrid = RasterKit.LoadGrid(in_value_raster)
            Dim zones As ZoneSource = ZoneSource.Open(in_zone_data, zone_field, False)
            Dim mask As ZoneSource = RasterKit.EnvMask(gp)
            Dim walk As AsciiGrid = If(zones.ZoneGrid, vg)
            Dim values As New SortedDictionary(Of Object, List(Of Double))(Comparer(Of Object).Default)
            Dim holed As New HashSet(Of Object)
            For row As Integer = 0 To walk.NRows - 1
                For col As Integer = 0 To walk.NCols - 1
                    Dim x As Double = RasterKit.CX(walk, col), y As Double = RasterKit.CY(walk, row)
                    If mask IsNot Nothing AndAlso mask.At(x, y) Is Nothing Then Continue For
                    Dim k As Object = zones.At(x, y)
                    If k Is Nothing Then Continue For
                    Dim v As Double = RasterKit.Sample(vg, x, y)
                    If Double.IsNaN(v) Then
                        holed.Add(k)
                    Else
                        If Not values.ContainsKey(k) Then values(k) = New List(Of Double)
                        values(k).Add(v)
                    End If
                Next
            Next
            Dim wanted As New List(Of String)
            For Each s As String In CStr(statistics_type).ToUpperInvariant().Split("_"c)
                Select Case s
                    Case "ALL" : wanted.AddRange(AllStats)
                    Case "MINIMUM" : wanted.Add("MIN")
                    Case "MAXIMUM" : wanted.Add("MAX")
                    Case Else : If AllStats.Contains(s) Then wanted.Add(s)
                End Select
            Next
            Dim t As New GdbTable(IO.Path.GetFileNameWithoutExtension(StubPath.Normalize(RasterKit.PathOf(out_table))))
            t.AddField(zones.FieldName.ToUpperInvariant(), zones.FieldType)
            t.AddField("COUNT", "LONG")
            t.AddField("AREA", "DOUBLE")
            For Each s As String In AllStats
                If wanted.Contains(s) Then t.AddField(s, If(s = "VARIETY", "LONG", "DOUBLE"))
            Next
            Dim noDataOut As Boolean = CStr(ignore_nodata).Equals("NODATA", StringComparison.OrdinalIgnoreCase)
            For Each kv As KeyValuePair(Of Object, List(Of Double)) In values
                Dim row As New List(Of Object) From {Nothing, kv.Key, kv.Value.Count, kv.Value.Count * walk.CellSize * walk.CellSize}
                For Each s As String In AllStats
                    If Not wanted.Contains(s) Then Continue For
                    Dim v As Double = If(noDataOut AndAlso holed.Contains(kv.Key), Double.NaN, RasterKit.Statistic(kv.Value, If(s = "MIN", "MINIMUM", If(s = "MAX", "MAXIMUM", s))))
                    row.Add(If(Double.IsNaN(v), Nothing, CObj(v)))
                Next
                t.AddRow(row.ToArray())
            Next
            t.Save(RasterKit.PathOf(out_table))
            Return RasterKit.PathOf(out_table)
        End Function
    End Class

    ''' <summary>
    ''' Extract by Mask: the input's cells whose centres lie in the mask (the polygons of a feature
    ''' class, or the cells with data of a raster); the extent is the mask's within the input's,
    ''' snapped to the input grid. Other cells are NoData.
    ''' </summary>
    Public Class ExtractByMask
        Inherits GP.GPTool
        Public Property in_raster As Object
        Public Property in_mask_data As Object
        Public Property out_raster As Object

        Protected Friend Overrides Function Run(ByVal gp As GP.Geoprocessor) As Object
            Dim src As AsciiGrid = RasterKit.LoadGrid(in_raster)
            Dim mask As ZoneSource = ZoneSource.Open(in_mask_data, Nothing, True)
            Dim m As Double() = RasterKit.DatasetExtent(RasterKit.PathOf(in_mask_data))
            Dim ext As Double() = {Math.Max(m(0), src.XLL), Math.Max(m(1), src.YLL), Math.Min(m(2), src.XMax), Math.Min(m(3), src.YMax)}
            If ext(0) >= ext(2) OrElse ext(1) >= ext(3) Then Throw New ArgumentException("The mask does not overlap the input raster.")
            Dim g As AsciiGrid = RasterKit.Frame(gp, src, ext, 0)
            g.IsInteger = src.IsInteger
            For row As Integer = 0 To g.NRows - 1
                For col As Integer = 0 To g.NCols - 1
                    Dim x As Double = RasterKit.CX(g, col), y As Double = RasterKit.CY(g, row)
                    g.Values(row, col) = If(mask.At(x, y) Is Nothing, Double.NaN, RasterKit.Sample(src, x, y))
                Next
            Next
            Return RasterKit.Save(gp, g, out_raster)
        End Function
    End Class

    ''' <summary>
    ''' A local tool of two inputs, rasters or numbers (at least one a raster): the grid is the first
    ''' raster's (within the Extent environment), the other input is read at the cell centres, and a
    ''' NoData input gives NoData; the Mask environment applies.
    ''' </summary>
    Public MustInherit Class LocalTool2
        Inherits GP.GPTool
        Public Property in_raster_or_constant1 As Object
        Public Property in_raster_or_constant2 As Object
        Public Property out_raster As Object

        Protected MustOverride Function Apply(ByVal a As Double, ByVal b As Double, ByVal bothInteger As Boolean) As Double

        Protected Friend Overrides Function Run(ByVal gp As GP.Geoprocessor) As Object
            Dim ints(1) As Boolean, ks(1) As Double?, grids(1) As AsciiGrid
            Dim inputs As Object() = {in_raster_or_constant1, in_raster_or_constant2}
            For i As Integer = 0 To 1
                ks(i) = RasterKit.Constant(inputs(i), ints(i))
                If Not ks(i).HasValue Then
                    grids(i) = RasterKit.LoadGrid(inputs(i))
                    ints(i) = grids(i).IsInteger
                End If
            Next
            Dim template As AsciiGrid = If(grids(0), grids(1))
            If template Is Nothing Then Throw New ArgumentException("At least one input must be a raster.")
            Dim g As AsciiGrid = RasterKit.Frame(gp, template, Nothing, 0)
            g.IsInteger = ints(0) AndAlso ints(1)
            For row As Integer = 0 To g.NRows - 1
                For col As Integer = 0 To g.NCols - 1
                    Dim v(1) As Double
                    For i As Integer = 0 To 1
                        v(i) = If(grids(i) Is Nothing, ks(i).Value, RasterKit.Sample(grids(i), RasterKit.CX(g, col), RasterKit.CY(g, row)))
                    Next
                    g.Values(row, col) = If(Double.IsNaN(v(0)) OrElse Double.IsNaN(v(1)), Double.NaN, Apply(v(0), v(1), g.IsInteger))
                Next
            Next
            Return RasterKit.Save(gp, g, out_raster)
        End Function
    End Class

    ''' <summary>Plus: the sum of the two inputs; integer when both are.</summary>
    Public Class Plus
        Inherits LocalTool2
        Protected Overrides Function Apply(ByVal a As Double, ByVal b As Double, ByVal bothInteger As Boolean) As Double
            Return a + b
        End Function
    End Class

    ''' <summary>Times: the product of the two inputs; integer when both are.</summary>
    Public Class Times
        Inherits LocalTool2
        Protected Overrides Function Apply(ByVal a As Double, ByVal b As Double, ByVal bothInteger As Boolean) As Double
            Return a * b
        End Function
    End Class

    ''' <summary>
    ''' Divide: the first input over the second; NoData where the divisor is 0. Two integer inputs
    ''' give an integer division (ArcMap: 3 / 2 is 1), else a floating-point one.
    ''' </summary>
    Public Class Divide
        Inherits LocalTool2
        Protected Overrides Function Apply(ByVal a As Double, ByVal b As Double, ByVal bothInteger As Boolean) As Double
            If b = 0 Then Return Double.NaN
            Return If(bothInteger, Math.Floor(a / b), a / b)
        End Function
    End Class

    ''' <summary>A local tool of one raster input; the Mask environment applies.</summary>
    Public MustInherit Class LocalTool1
        Inherits GP.GPTool
        Public Property in_raster_or_constant As Object
        Public Property out_raster As Object

        Protected MustOverride Function Apply(ByVal v As Double) As Double
        Protected MustOverride ReadOnly Property IntegerOutput As Boolean

        Protected Friend Overrides Function Run(ByVal gp As GP.Geoprocessor) As Object
            Dim src As AsciiGrid = RasterKit.LoadGrid(in_raster_or_constant)
            Dim g As AsciiGrid = RasterKit.Frame(gp, src, Nothing, 0)
            g.IsInteger = IntegerOutput
            For row As Integer = 0 To g.NRows - 1
                For col As Integer = 0 To g.NCols - 1
                    Dim v As Double = RasterKit.Sample(src, RasterKit.CX(g, col), RasterKit.CY(g, row))
                    g.Values(row, col) = If(Double.IsNaN(v), Double.NaN, Apply(v))
                Next
            Next
            Return RasterKit.Save(gp, g, out_raster)
        End Function
    End Class

    ''' <summary>Int: each value truncated toward zero, as an integer raster.</summary>
    Public Class Int
        Inherits LocalTool1
        Protected Overrides Function Apply(ByVal v As Double) As Double
            Return Math.Truncate(v)
        End Function
        Protected Overrides ReadOnly Property IntegerOutput As Boolean
            Get
                Return True
            End Get
        End Property
    End Class

    ''' <summary>RoundUp: the next higher whole number of each value, as a floating-point raster.</summary>
    Public Class RoundUp
        Inherits LocalTool1
        Protected Overrides Function Apply(ByVal v As Double) As Double
            Return Math.Ceiling(v)
        End Function
        Protected Overrides ReadOnly Property IntegerOutput As Boolean
            Get
                Return False
            End Get
        End Property
    End Class

End Namespace
