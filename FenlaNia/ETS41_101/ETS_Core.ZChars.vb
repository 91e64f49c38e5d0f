Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Namespace ETS41_101
Partial Public Class ETS_Core

    ''' <summary>
    ''' The Z characteristics written for each polyline, in order: Z_START and Z_END (Z at the first
    ''' and last vertex), Z_MIN, Z_MAX, LENGTH3D (length along the line with its rises and falls),
    ''' ASCENT and DESCENT (sums of the rises and of the falls), SLOPE (from first to last vertex
    ''' over the plan length; negative when the line runs downhill) and SLOPE_MAX (the steepest
    ''' rise or fall between vertices), the slopes in degrees or percent.
    ''' </summary>
    Public Shared ReadOnly ZCharFields() As String = {"Z_START", "Z_END", "Z_MIN", "Z_MAX", "LENGTH3D", "ASCENT", "DESCENT", "SLOPE", "SLOPE_MAX"}

    ''' <summary>
    ''' Writes the Z characteristics of every 3D polyline of inFc into the class itself (fields
    ''' added where missing) or, for newClass, into a new PolylineZ shapefile outFc (full path)
    ''' holding a copy of each line and those fields only. The integration intervals (0 to 4)
    ''' smooth the profile: the Z of each vertex is taken as the mean of the vertices up to
    ''' linearInterval places before and after it (for all Z fields and SLOPE), and the slope
    ''' between two neighbouring vertices is measured from angularInterval vertices before the first
    ''' to angularInterval vertices after the second (for SLOPE_MAX). Vertices without Z (NaN, or
    ''' below -1E+38, the no-data range of shapefiles) are left out of the profile; a value that
    ''' cannot be had for lack of Z is noData. Returns the class written, or Nothing with msg set.
    ''' </summary>
    Public Function PolylineZCharacteristics(ByVal inFc As IFeatureClass, ByVal newClass As Boolean, ByVal outFc As String, _
                                             ByVal linearInterval As Long, ByVal angularInterval As Long, ByVal noData As Double, _
                                             ByRef msg As String, ByVal bPercent As Boolean) As IFeatureClass
        Try
            If inFc Is Nothing OrElse inFc.ShapeType <> esriGeometryType.esriGeometryPolyline Then
                msg = "The input is not a polyline feature class."
                Return Nothing
            End If
            Dim pOutFc As IFeatureClass = inFc
            If newClass Then
                pOutFc = CreateShapefile(outFc, esriGeometryType.esriGeometryPolyline, CType(inFc, IGeoDataset).SpatialReference, _
                                         ZCharFields.Select(Function(f) NewField(f, esriFieldType.esriFieldTypeDouble, 19, 6)).ToArray())
            Else
                For Each f As String In ZCharFields
                    If inFc.FindField(f) < 0 Then inFc.AddField(NewField(f, esriFieldType.esriFieldTypeDouble, 19, 6))
                Next
            End If
            Dim idx() As Integer = ZCharFields.Select(Function(f) pOutFc.FindField(f)).ToArray()
            Dim pInsert As IFeatureCursor = Nothing, pBuffer As IFeatureBuffer = Nothing
            If newClass Then
                pInsert = pOutFc.Insert(True)
                pBuffer = pOutFc.CreateFeatureBuffer
            End If
            Dim pCursor As IFeatureCursor = If(newClass, inFc.Search(Nothing, False), inFc.Update(Nothing, False))
            Dim pFeature As IFeature = pCursor.NextFeature
            Do Until pFeature Is Nothing
                Dim values() As Double = ZCharacteristics(pFeature.Shape, CInt(linearInterval), CInt(angularInterval), noData, bPercent)
                If newClass Then
                    pBuffer.Shape = pFeature.Shape
                    For i As Integer = 0 To idx.Length - 1
                        pBuffer.Value(idx(i)) = values(i)
                    Next
                    pInsert.InsertFeature(pBuffer)
                Else
                    For i As Integer = 0 To idx.Length - 1
                        pFeature.Value(idx(i)) = values(i)
                    Next
                    pCursor.UpdateFeature(pFeature)
                End If
                pFeature = pCursor.NextFeature
            Loop
            If newClass Then pInsert.Flush()
            Return pOutFc
        Catch ex As Exception
            msg = ex.Message
            Return Nothing
        End Try
    End Function

    ''' <summary>The values of ZCharFields for one polyline.</summary>
    Private Shared Function ZCharacteristics(ByVal pShape As IGeometry, ByVal lin As Integer, ByVal ang As Integer, _
                                             ByVal noData As Double, ByVal bPercent As Boolean) As Double()
        Dim v() As Double = Enumerable.Repeat(noData, ZCharFields.Length).ToArray()
        If pShape Is Nothing OrElse pShape.IsEmpty Then Return v
        ' The profile: plan distance along the line and Z of each vertex that has a Z.
        Dim s As New List(Of Double), z As New List(Of Double), prt As New List(Of Integer)
        Dim length As Double = 0, firstHasZ As Boolean, lastHasZ As Boolean, bFirst As Boolean = True
        Dim pParts As IGeometryCollection = pShape
        For iPart As Integer = 0 To pParts.GeometryCount - 1
            Dim pPts As IPointCollection = pParts.Geometry(iPart)
            For i As Integer = 0 To pPts.PointCount - 1
                Dim p As IPoint = pPts.Point(i)
                If i > 0 Then length += Math.Sqrt((p.X - pPts.Point(i - 1).X) ^ 2 + (p.Y - pPts.Point(i - 1).Y) ^ 2)
                lastHasZ = Not (Double.IsNaN(p.Z) OrElse p.Z < -1.0E+38)
                If bFirst Then firstHasZ = lastHasZ
                bFirst = False
                If lastHasZ Then
                    s.Add(length)
                    z.Add(p.Z)
                    prt.Add(iPart)
                End If
            Next
        Next
        Dim n As Integer = z.Count
        If n = 0 Then Return v
        Dim zs() As Double = Enumerable.Range(0, n).Select(Function(k) Enumerable.Range(Math.Max(0, k - lin), Math.Min(n - 1, k + lin) - Math.Max(0, k - lin) + 1).Average(Function(j) z(j))).ToArray()
        If firstHasZ Then v(0) = zs(0)
        If lastHasZ Then v(1) = zs(n - 1)
        v(2) = zs.Min()
        v(3) = zs.Max()
        v(4) = length - (s(n - 1) - s(0))
        v(5) = 0 : v(6) = 0
        ' Legs are taken within each part: between parts only plan length counts, no height step.
        For k As Integer = 1 To n - 1
            Dim dz As Double = If(prt(k) = prt(k - 1), zs(k) - zs(k - 1), 0)
            v(4) += Math.Sqrt((s(k) - s(k - 1)) ^ 2 + dz ^ 2)
            If dz > 0 Then v(5) += dz Else v(6) -= dz
        Next
        If firstHasZ AndAlso lastHasZ AndAlso length > 0 Then v(7) = SlopeUnits((zs(n - 1) - zs(0)) / length, bPercent)
        Dim steepest As Double = -1
        For k As Integer = 0 To n - 2
            Dim a As Integer = Math.Max(0, k - ang), b As Integer = Math.Min(n - 1, k + 1 + ang)
            While prt(a) <> prt(k) : a += 1 : End While
            While prt(b) <> prt(k) : b -= 1 : End While
            If b = k Then Continue For
            If s(b) > s(a) Then steepest = Math.Max(steepest, Math.Abs(z(b) - z(a)) / (s(b) - s(a)))
        Next
        If steepest >= 0 Then v(8) = SlopeUnits(steepest, bPercent)
        Return v
    End Function

    Private Shared Function SlopeUnits(ByVal gradient As Double, ByVal bPercent As Boolean) As Double
        Return If(bPercent, 100 * gradient, Math.Atan(gradient) * 180 / Math.PI)
    End Function
End Class
End Namespace
