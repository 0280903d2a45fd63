' Stand-in for ArcObjects ESRI.ArcGIS.CartoUI: the data graph (DataGraphT) and its page-layout
' element. The graph keeps its series and properties and, in place of ArcMap's graph renderer,
' draws plain bars, lines or points of its series' values into an image with System.Drawing.
Imports System.Collections.Generic
Imports System.Drawing
Imports System.Drawing.Imaging
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase

Namespace ESRI.ArcGIS.CartoUI

    Public Class DataGraphTElement
        Inherits ElementBase
        Implements IDataGraphTElement

        Public Property DataGraphT As IDataGraphT Implements IDataGraphTElement.DataGraphT

        Public Overrides Function ToString() As String
            Return "data graph " & If(DataGraphT Is Nothing, "(empty)", """" & DataGraphT.GeneralProperties.Title & """")
        End Function
    End Class

    Public Class DataGraphT
        Implements IDataGraphT, IDataGraphTGeneralProperties

        Private ReadOnly m_series As New List(Of GraphSeries)
        Private ReadOnly m_axes As New List(Of GraphAxis)

        Public Sub New()
            For i As Integer = 0 To 3
                m_axes.Add(New GraphAxis)
            Next
        End Sub

        Public Property Name As String = "" Implements IDataGraphBase.Name
        Public Property Title As String = "" Implements IDataGraphTGeneralProperties.Title

        Public ReadOnly Property GeneralProperties As IDataGraphTGeneralProperties Implements IDataGraphT.GeneralProperties
            Get
                Return Me
            End Get
        End Property

        Public ReadOnly Property AxisProperties(ByVal Index As Integer) As IDataGraphTAxisProperties Implements IDataGraphT.AxisProperties
            Get
                Return m_axes(Index)
            End Get
        End Property

        Public Function AddSeries(ByVal GraphType As String) As ISeriesProperties Implements IDataGraphT.AddSeries
            Dim s As New GraphSeries(GraphType)
            m_series.Add(s)
            Return s
        End Function

        Public ReadOnly Property SeriesCount As Integer Implements IDataGraphT.SeriesCount
            Get
                Return m_series.Count
            End Get
        End Property

        Public ReadOnly Property SeriesProperties(ByVal Index As Integer) As ISeriesProperties Implements IDataGraphT.SeriesProperties
            Get
                Return m_series(Index)
            End Get
        End Property

        ''' <summary>Reads each series' values from its source again.</summary>
        Public Sub Reload() Implements IDataGraphBase.Reload
            For Each s As GraphSeries In m_series
                s.Load()
            Next
        End Sub

        Public Sub ExportToFile(ByVal Filename As String) Implements IDataGraphBase.ExportToFile
            ExportToFileEx(Filename, 500, 350)
        End Sub

        Public Sub ExportToFileEx(ByVal Filename As String, ByVal Width As Integer, ByVal Height As Integer) Implements IDataGraphT.ExportToFileEx
            Reload()
            Dim format As ImageFormat = ImageFormat.Png
            Select Case IO.Path.GetExtension(Filename).ToLowerInvariant()
                Case ".jpg", ".jpeg" : format = ImageFormat.Jpeg
                Case ".bmp" : format = ImageFormat.Bmp
                Case ".gif" : format = ImageFormat.Gif
            End Select
            Using bmp As Bitmap = Draw(Math.Max(Width, 120), Math.Max(Height, 90))
                bmp.Save(Filename, format)
            End Using
        End Sub

        ''' <summary>Axes and titles, then each series: bars, a line (marks optional) or points.</summary>
        Private Function Draw(ByVal w As Integer, ByVal h As Integer) As Bitmap
            Dim xs As New List(Of Double), ys As New List(Of Double)
            For Each s As GraphSeries In m_series
                For Each p As PointF In s.Points
                    xs.Add(p.X)
                    ys.Add(p.Y)
                Next
            Next
            Dim xAxis As GraphAxis = m_axes(0), yAxis As GraphAxis = m_axes(2)
            Dim x0 As Double = xAxis.Range(xs, True), x1 As Double = xAxis.Range(xs, False)
            Dim y0 As Double = yAxis.Range(ys, True), y1 As Double = yAxis.Range(ys, False)
            If y0 > 0 Then y0 = 0
            If x1 <= x0 Then x1 = x0 + 1
            If y1 <= y0 Then y1 = y0 + 1

            Dim bmp As New Bitmap(w, h)
            Using g As Graphics = Graphics.FromImage(bmp), f As New Font(FontFamily.GenericSansSerif, 9),
                  tf As New Font(FontFamily.GenericSansSerif, 11, FontStyle.Bold)
                g.Clear(Color.White)
                g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
                Dim plot As New RectangleF(55, 40, w - 75, h - 85)
                Dim px As Func(Of Double, Single) = Function(v) CSng(plot.Left + (v - x0) / (x1 - x0) * plot.Width)
                Dim py As Func(Of Double, Single) = Function(v) CSng(plot.Bottom - (v - y0) / (y1 - y0) * plot.Height)
                Dim centre As New StringFormat With {.Alignment = StringAlignment.Center}
                g.DrawString(Title, tf, Brushes.Black, w / 2.0F, 6, centre)
                g.DrawString(xAxis.Title, f, Brushes.Black, plot.Left + plot.Width / 2, h - 20, centre)
                g.DrawString(yAxis.Title, f, Brushes.Black, 2, 22)
                g.DrawLine(Pens.Black, plot.Left, plot.Bottom, plot.Right, plot.Bottom)
                g.DrawLine(Pens.Black, plot.Left, plot.Top, plot.Left, plot.Bottom)
                For k As Integer = 0 To 4
                    Dim xv As Double = x0 + (x1 - x0) * k / 4, yv As Double = y0 + (y1 - y0) * k / 4
                    g.DrawString(xAxis.Format(xv), f, Brushes.Black, px(xv), plot.Bottom + 3, centre)
                    g.DrawString(yAxis.Format(yv), f, Brushes.Black, 2, py(yv) - 7)
                    g.DrawLine(Pens.Gray, px(xv), plot.Bottom, px(xv), plot.Bottom + 3)
                    g.DrawLine(Pens.Gray, plot.Left - 3, py(yv), plot.Left, py(yv))
                Next
                Dim palette As Color() = {Color.SteelBlue, Color.Firebrick, Color.ForestGreen, Color.DarkOrange}
                For i As Integer = 0 To m_series.Count - 1
                    Dim s As GraphSeries = m_series(i)
                    Dim c As Color = If(s.ColorType = esriGraphColorType.esriGraphColorCustomAll, ColorTranslator.FromOle(s.CustomColor), palette(i Mod palette.Length))
                    Dim pts As List(Of PointF) = s.Points.ConvertAll(Function(p) New PointF(px(p.X), py(p.Y)))
                    Using pen As New Pen(c, 2), brush As New SolidBrush(c)
                        If s.GraphType.StartsWith("bar", StringComparison.OrdinalIgnoreCase) Then
                            Dim bw As Single = Math.Max(2.0F, plot.Width / Math.Max(pts.Count, 1) * 0.6F)
                            For Each p As PointF In pts
                                g.FillRectangle(brush, p.X - bw / 2, Math.Min(p.Y, py(0)), bw, Math.Abs(py(0) - p.Y))
                            Next
                        Else
                            Dim isLine As Boolean = s.GraphType.StartsWith("line", StringComparison.OrdinalIgnoreCase)
                            If isLine AndAlso pts.Count > 1 Then g.DrawLines(pen, pts.ToArray())
                            If Not isLine OrElse s.Marks Then
                                For Each p As PointF In pts
                                    g.FillEllipse(brush, p.X - 3, p.Y - 3, 6, 6)
                                Next
                            End If
                        End If
                    End Using
                Next
            End Using
            Return bmp
        End Function
    End Class

    Friend Class GraphAxis
        Implements IDataGraphTAxisProperties

        Public Property Title As String = "" Implements IDataGraphTAxisProperties.Title
        Public Property Minimum As Double Implements IDataGraphTAxisProperties.Minimum
        Public Property Maximum As Double Implements IDataGraphTAxisProperties.Maximum
        Public Property AutomaticMinimum As Boolean = True Implements IDataGraphTAxisProperties.AutomaticMinimum
        Public Property AutomaticMaximum As Boolean = True Implements IDataGraphTAxisProperties.AutomaticMaximum
        Public Property ValueFormat As String = "" Implements IDataGraphTAxisProperties.ValueFormat

        ''' <summary>The fixed end when it is not automatic, else the data's.</summary>
        Public Function Range(ByVal values As List(Of Double), ByVal low As Boolean) As Double
            If low AndAlso Not AutomaticMinimum Then Return Minimum
            If Not low AndAlso Not AutomaticMaximum Then Return Maximum
            If values.Count = 0 Then Return If(low, 0, 1)
            Return If(low, values.Min(), values.Max())
        End Function

        Public Function Format(ByVal v As Double) As String
            Return If(ValueFormat = "", v.ToString("0.##"), v.ToString(ValueFormat))
        End Function
    End Class

    Friend Class GraphSeries
        Implements ISeriesProperties, ILineSeriesProperties, IDataSortSeriesProperties, IDataGraphTSymbolProperties

        Private ReadOnly m_fields As New Dictionary(Of Integer, String)
        Private ReadOnly m_sort As New List(Of KeyValuePair(Of String, Boolean))
        Public ReadOnly GraphType As String
        ''' <summary>The values as read by the last Load: x from field 1 (or the row's place), y from field 0.</summary>
        Public Points As New List(Of PointF)

        Public Sub New(ByVal graphType As String)
            Me.GraphType = If(graphType, "")
        End Sub

        Public Property Name As String = "" Implements ISeriesProperties.Name
        Public Property SourceData As Object Implements ISeriesProperties.SourceData
        Public Property WhereClause As String = "" Implements ISeriesProperties.WhereClause
        Public Property LabelField As String = "" Implements ISeriesProperties.LabelField
        Public Property InLegend As Boolean = True Implements ISeriesProperties.InLegend
        Public Property Marks As Boolean = True Implements ISeriesProperties.Marks
        Public Property ColorType As esriGraphColorType = esriGraphColorType.esriGraphColorPalette Implements ISeriesProperties.ColorType
        Public Property CustomColor As Integer Implements ISeriesProperties.CustomColor
        ''' <summary>
        ''' The stub keeps this symbol style but never reads it, so Draw marks every point with a
        ''' filled circle. ArcMap's graph instead draws the marker shape that the style names, such
        ''' as a square or a triangle.
        ''' </summary>
        Public Property Style As esriDataGraphTSymbolType Implements IDataGraphTSymbolProperties.Style

        Public Sub SetField(ByVal Index As Integer, ByVal FieldName As String) Implements ISeriesProperties.SetField
            m_fields(Index) = FieldName
        End Sub

        Public Function GetField(ByVal Index As Integer) As String Implements ISeriesProperties.GetField
            Return If(m_fields.ContainsKey(Index), m_fields(Index), "")
        End Function

        Public ReadOnly Property SymbolProperties As IDataGraphTSymbolProperties Implements ILineSeriesProperties.SymbolProperties
            Get
                Return Me
            End Get
        End Property

        Public Sub AddSortingField(ByVal FieldName As String, ByVal SortAscending As Boolean, ByRef Index As Integer) Implements IDataSortSeriesProperties.AddSortingField
            m_sort.Add(New KeyValuePair(Of String, Boolean)(FieldName, SortAscending))
            Index = m_sort.Count - 1
        End Sub

        ''' <summary>Reads the numeric rows of the source (a table, feature layer or standalone table) that the where clause and a standalone table's definition expression select, in the sort order.</summary>
        Public Sub Load()
            Points = New List(Of PointF)
            Dim table As ITable = TryCast(SourceData, ITable)
            If table Is Nothing AndAlso TypeOf SourceData Is IStandaloneTable Then table = CType(SourceData, IStandaloneTable).Table
            If table Is Nothing AndAlso TypeOf SourceData Is IFeatureLayer Then table = TryCast(CType(SourceData, IFeatureLayer).FeatureClass, ITable)
            If table Is Nothing Then Return
            Dim yi As Integer = table.FindField(GetField(0)), xi As Integer = table.FindField(GetField(1))
            If yi < 0 Then Return
            ' A standalone table's definition expression selects its rows as the where clause does.
            Dim def As ITableDefinition = TryCast(SourceData, ITableDefinition)
            Dim where As String = String.Join(" and ", {If(def Is Nothing, "", def.DefinitionExpression), WhereClause}.Where(Function(w) Not String.IsNullOrEmpty(w)))
            Dim filter As IQueryFilter = Nothing
            If where <> "" Then filter = New QueryFilter With {.WhereClause = where}
            Dim rows As New List(Of IRow)
            Dim cursor As ICursor = table.Search(filter, False)
            Dim r As IRow = cursor.NextRow()
            Do Until r Is Nothing
                rows.Add(r)
                r = cursor.NextRow()
            Loop
            For k As Integer = m_sort.Count - 1 To 0 Step -1
                Dim si As Integer = table.FindField(m_sort(k).Key), asc As Boolean = m_sort(k).Value
                If si < 0 Then Continue For
                Dim ordered As IEnumerable(Of IRow) = If(asc, rows.OrderBy(Function(x) ToNumber(x.Value(si))), rows.OrderByDescending(Function(x) ToNumber(x.Value(si))))
                rows = ordered.ToList()
            Next
            For i As Integer = 0 To rows.Count - 1
                Dim y As Double = ToNumber(rows(i).Value(yi))
                Dim x As Double = If(xi < 0, Double.NaN, ToNumber(rows(i).Value(xi)))
                If Double.IsNaN(x) Then x = i + 1
                If Not Double.IsNaN(y) Then Points.Add(New PointF(CSng(x), CSng(y)))
            Next
        End Sub

        Private Shared Function ToNumber(ByVal v As Object) As Double
            If v Is Nothing OrElse IsDBNull(v) OrElse Not IsNumeric(v) Then Return Double.NaN
            Return CDbl(v)
        End Function
    End Class

End Namespace
