' Stand-in for the raster tools of ArcObjects ESRI.ArcGIS.DataManagementTools (Resample, Define
' Projection, Get Raster Properties) and ESRI.ArcGIS.ConversionTools (Raster to ASCII, ASCII to
' Raster), done for real on the ASCII grids of Storage.vb with the shared RasterKit of
' SpatialAnalystTools.vb. The table and feature tools of these namespaces are in other files.
Imports System.Globalization
Imports System.Linq
Imports ESRI.ArcGIS.Stub
Imports GP = ESRI.ArcGIS.Geoprocessor

Namespace ESRI.ArcGIS.DataManagementTools

    ''' <summary>
    ''' Resample: the raster at a new cell size, keeping its extent (or the Extent environment's,
    ''' snapped to the input grid). NEAREST takes the value of the input cell holding each new
    ''' cell's centre; BILINEAR interpolates between the four nearest input cell centres. The
    ''' output keeps the input's type (an integer raster stays integer, rounded); the Mask
    ''' environment applies.
    ''' </summary>
    Public Class Resample
        Inherits GP.GPTool
        Public Property in_raster As Object
        Public Property out_raster As Object
        Public Property cell_size As Object
        Public Property resampling_type As Object = "NEAREST"

        Protected Friend Overrides Function Run(ByVal gp As GP.Geoprocessor) As Object
            Dim src As AsciiGrid = RasterKit.LoadGrid(in_raster)
            Dim method As String = If(resampling_type Is Nothing, "NEAREST", CStr(resampling_type).Trim().ToUpperInvariant())
            If method <> "NEAREST" AndAlso method <> "BILINEAR" Then Throw New ArgumentException("Resampling type not supported here: " & method)
            Dim g As AsciiGrid = RasterKit.Frame(gp, src, {src.XLL, src.YLL, src.XMax, src.YMax}, RasterKit.Number(cell_size, 0))
            g.IsInteger = src.IsInteger
            For row As Integer = 0 To g.NRows - 1
                For col As Integer = 0 To g.NCols - 1
                    Dim x As Double = RasterKit.CX(g, col), y As Double = RasterKit.CY(g, row)
                    g.Values(row, col) = If(method = "NEAREST", RasterKit.Sample(src, x, y), RasterKit.Bilinear(src, x, y))
                Next
            Next
            Return RasterKit.Save(gp, g, out_raster)
        End Function
    End Class

    ''' <summary>
    ''' Define Projection: records the coordinate system (a spatial reference, its text, or a .prj
    ''' file) as the dataset's .prj, replacing any; an unknown one removes it. The data is untouched.
    ''' </summary>
    Public Class DefineProjection
        Inherits GP.GPTool
        Public Property in_dataset As Object
        Public Property coor_system As Object

        Protected Friend Overrides Function Run(ByVal gp As GP.Geoprocessor) As Object
            Dim path As String = RasterKit.PathOf(in_dataset)
            Dim f As String = StubPath.FindDataset(path)
            If f Is Nothing Then Throw New IO.FileNotFoundException("Dataset not found: " & path)
            Dim text As String = Nothing
            If TypeOf coor_system Is ESRI.ArcGIS.Geometry.SpatialReferenceText Then
                text = CType(coor_system, ESRI.ArcGIS.Geometry.SpatialReferenceText).Text
            ElseIf TypeOf coor_system Is ESRI.ArcGIS.Geometry.ISpatialReference Then
                text = CType(coor_system, ESRI.ArcGIS.Geometry.ISpatialReference).Name
            ElseIf coor_system IsNot Nothing Then
                text = CStr(coor_system).Trim()
                Dim prj As String = If(text.EndsWith(".prj", StringComparison.OrdinalIgnoreCase), StubPath.FindFile(text), Nothing)
                If prj IsNot Nothing Then text = IO.File.ReadAllText(prj).Trim()
            End If
            Dim target As String = IO.Path.ChangeExtension(f, ".prj")
            Dim old As String = StubPath.FindFile(target)
            If old IsNot Nothing Then IO.File.Delete(old)
            If Not String.IsNullOrWhiteSpace(text) AndAlso text <> "Unknown" Then IO.File.WriteAllText(target, text)
            Return path
        End Function
    End Class

    ''' <summary>
    ''' Get Raster Properties: the property (MINIMUM, MAXIMUM, MEAN, STD over the cells with data,
    ''' UNIQUEVALUECOUNT, TOP, LEFT, RIGHT, BOTTOM, CELLSIZEX, CELLSIZEY, ROWCOUNT, COLUMNCOUNT) as
    ''' the result's return value, text in invariant culture.
    ''' </summary>
    Public Class GetRasterProperties
        Inherits GP.GPTool
        Public Property in_raster As Object
        Public Property property_type As Object = "MINIMUM"
        Public Property [property] As Object

        Protected Friend Overrides Function Run(ByVal gp As GP.Geoprocessor) As Object
            Dim g As AsciiGrid = RasterKit.LoadGrid(in_raster)
            Dim vals As New System.Collections.Generic.List(Of Double)
            For r As Integer = 0 To g.NRows - 1
                For c As Integer = 0 To g.NCols - 1
                    If Not g.IsNoData(r, c) Then vals.Add(g.Values(r, c))
                Next
            Next
            Dim kind As String = CStr(property_type).Trim().ToUpperInvariant()
            Dim v As Double
            Select Case kind
                Case "MINIMUM", "MAXIMUM", "MEAN", "STD"
                    If vals.Count = 0 Then Throw New ArgumentException("The raster has no cell with data.")
                    v = RasterKit.Statistic(vals, kind)
                Case "UNIQUEVALUECOUNT" : v = vals.Distinct().Count()
                Case "TOP" : v = g.YMax
                Case "LEFT" : v = g.XLL
                Case "RIGHT" : v = g.XMax
                Case "BOTTOM" : v = g.YLL
                Case "CELLSIZEX", "CELLSIZEY" : v = g.CellSize
                Case "ROWCOUNT" : v = g.NRows
                Case "COLUMNCOUNT" : v = g.NCols
                Case Else : Throw New ArgumentException("Unknown property type: " & kind)
            End Select
            [property] = v.ToString("R", CultureInfo.InvariantCulture)
            gp.AddMessage(kind & " = " & CStr([property]))
            Return [property]
        End Function
    End Class

End Namespace

Namespace ESRI.ArcGIS.ConversionTools

    ''' <summary>
    ''' Raster to ASCII: writes the raster as an ESRI ASCII grid file (the Extent and Mask
    ''' environments apply, on the raster's own grid); an integer raster is written without decimals.
    ''' </summary>
    Public Class RasterToASCII
        Inherits GP.GPTool
        Public Property in_raster As Object
        Public Property out_ascii_file As Object

        Protected Friend Overrides Function Run(ByVal gp As GP.Geoprocessor) As Object
            Dim src As AsciiGrid = RasterKit.LoadGrid(in_raster)
            Dim g As AsciiGrid = RasterKit.Frame(gp, src, Nothing, src.CellSize)
            g.IsInteger = src.IsInteger
            For row As Integer = 0 To g.NRows - 1
                For col As Integer = 0 To g.NCols - 1
                    g.Values(row, col) = RasterKit.Sample(src, RasterKit.CX(g, col), RasterKit.CY(g, row))
                Next
            Next
            g.SpatialReference = Nothing
            Return RasterKit.Save(gp, g, out_ascii_file)
        End Function
    End Class

    ''' <summary>
    ''' ASCII to Raster: reads an ESRI ASCII grid file into a raster, INTEGER (values rounded) or
    ''' FLOAT; a .prj of the same name beside the file gives its spatial reference.
    ''' </summary>
    Public Class ASCIIToRaster
        Inherits GP.GPTool
        Public Property in_ascii_file As Object
        Public Property out_raster As Object
        Public Property data_type As Object = "INTEGER"

        Protected Friend Overrides Function Run(ByVal gp As GP.Geoprocessor) As Object
            Dim g As AsciiGrid = AsciiGrid.Load(RasterKit.PathOf(in_ascii_file))
            Dim kind As String = If(data_type Is Nothing, "INTEGER", CStr(data_type).Trim().ToUpperInvariant())
            If kind <> "INTEGER" AndAlso kind <> "FLOAT" Then Throw New ArgumentException("Unknown data type: " & kind)
            g.IsInteger = (kind = "INTEGER")
            g.Save(RasterKit.PathOf(out_raster))
            Return RasterKit.PathOf(out_raster)
        End Function
    End Class

End Namespace
