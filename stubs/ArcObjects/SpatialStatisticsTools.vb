' Stand-in for ArcObjects ESRI.ArcGIS.SpatialStatisticsTools: Average Nearest Neighbor, run on the
' stand-in storage.
Imports System.Globalization
Imports ESRI.ArcGIS.Geoprocessor
Imports Nts = NetTopologySuite.Geometries

Namespace ESRI.ArcGIS.SpatialStatisticsTools

    ''' <summary>
    ''' Average Nearest Neighbor of the features (their points, or centroids): observed mean distance
    ''' to the nearest other feature Do, expected De = 0.5 / sqrt(n / A), ratio Do / De and
    ''' z = (Do - De) / (0.26136 / sqrt(n * n / A)). A is Area (the data's units squared), or the
    ''' features' envelope when not given. Its derived outputs begin, as the tool's do, with the
    ''' ratio (NNRatio) and the z-score (NNZScore).
    ''' </summary>
    Public Class AverageNearestNeighbor
        Inherits GPTool
        Public Property Input_Feature_Class As Object
        Public Property Distance_Method As Object = "EUCLIDEAN_DISTANCE"
        Public Property Generate_Report As Object = "NO_REPORT"
        Public Property Area As Object

        Protected Friend Overrides Function Run(ByVal gp As Geoprocessor.Geoprocessor) As Object
            Dim rows As GPRows = Geoprocessor.Geoprocessor.Read(Input_Feature_Class)
            If rows.ShapeIndex < 0 Then Throw New ArgumentException("ERROR 000732: " & CStr(Input_Feature_Class) & " is not a feature class")
            Dim pts As New List(Of Nts.Coordinate)
            For Each r As Object() In rows.Rows
                Dim g As Nts.Geometry = TryCast(r(rows.ShapeIndex), Nts.Geometry)
                If g IsNot Nothing AndAlso Not g.IsEmpty Then pts.Add(If(TypeOf g Is Nts.Point, g.Coordinate, g.Centroid.Coordinate))
            Next
            Dim n As Integer = pts.Count
            If n < 2 Then Throw New ArgumentException("ERROR 000824: Average Nearest Neighbor needs at least two features")
            Dim method As String = CStr(If(Distance_Method, "EUCLIDEAN_DISTANCE")).ToUpperInvariant().Replace(" ", "_")
            Dim manhattan As Boolean = method.StartsWith("MANHATTAN")
            If Not manhattan AndAlso Not method.StartsWith("EUCLIDEAN") Then Throw New ArgumentException("ERROR 000800: " & method & " is not a member of EUCLIDEAN_DISTANCE | MANHATTAN_DISTANCE")
            Dim a As Double = 0
            If Area IsNot Nothing AndAlso CStr(Area) <> "" Then a = Convert.ToDouble(Area, CultureInfo.InvariantCulture)
            If a <= 0 Then
                Dim env As New Nts.Envelope()
                For Each p As Nts.Coordinate In pts
                    env.ExpandToInclude(p)
                Next
                a = env.Area
            End If
            If a <= 0 Then Throw New ArgumentException("ERROR 000824: The study area must be greater than zero")
            Dim total As Double = 0
            For i As Integer = 0 To n - 1
                Dim best As Double = Double.MaxValue
                For j As Integer = 0 To n - 1
                    If i = j Then Continue For
                    Dim dx As Double = pts(i).X - pts(j).X, dy As Double = pts(i).Y - pts(j).Y
                    best = Math.Min(best, If(manhattan, Math.Abs(dx) + Math.Abs(dy), Math.Sqrt(dx * dx + dy * dy)))
                Next
                total += best
            Next
            Dim observed As Double = total / n
            Dim expected As Double = 0.5 / Math.Sqrt(n / a)
            Dim z As Double = (observed - expected) / (0.26136 / Math.Sqrt(n * CDbl(n) / a))
            Dim ratio As Double = observed / expected
            Dim inv As CultureInfo = CultureInfo.InvariantCulture
            gp.AddMessage("Observed Mean Distance: " & observed.ToString("R", inv))
            gp.AddMessage("Expected Mean Distance: " & expected.ToString("R", inv))
            gp.AddMessage("Nearest Neighbor Ratio: " & ratio.ToString("R", inv))
            gp.AddMessage("z-score: " & z.ToString("R", inv))
            Return New Object() {ratio, z}
        End Function
    End Class

End Namespace
