Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Namespace ETS41_101
''' <summary>
''' Slope and aspect of TIN surfaces, and Z characteristics of 3D polylines. The slope and aspect
''' members write one polygon per data triangle into a new shapefile (outFc, its full path) with
''' the triangle's class in the text field "Value", and return the new class, or Nothing when the
''' surface cannot be read or the class cannot be written. An ESRI TIN is read from its folder
''' through TaldeLia.clsTin; an ET TIN is a PolygonZ class of triangles (STIN_ID, A or E). The
''' etGo argument, the caller's output-path text, is not used here.
''' </summary>
Partial Public Class ETS_Core

    Private Const FlatTangent As Double = 0.000001
    Private Shared ReadOnly AspectClasses() As String = {"N", "N-NE", "NE", "E-NE", "E", "E-SE", "SE", "S-SE", _
        "S", "S-SW", "SW", "W-SW", "W", "W-NW", "NW", "N-NW"}

    ''' <summary>Slope classes of the TIN's data triangles; breaks maps ascending upper bounds to class texts.</summary>
    Public Function SlopeFromEsriTin(ByVal pTin As ITin, ByVal outFc As String, ByVal breaks As Object, ByVal bPercent As Boolean, ByVal etGo As String) As IFeatureClass
        Return WriteFacets(TinFacets(pTin), TinReference(pTin), outFc, SlopeClassifier(breaks, bPercent))
    End Function

    Public Function SlopeFromETTin(ByVal etTinFc As IFeatureClass, ByVal outFc As String, ByVal breaks As Object, ByVal bPercent As Boolean, ByVal etGo As String) As IFeatureClass
        Return WriteFacets(ClassFacets(etTinFc), CType(etTinFc, IGeoDataset).SpatialReference, outFc, SlopeClassifier(breaks, bPercent))
    End Function

    ''' <summary>Aspect classes: the compass direction (16 points, N to N-NW) a triangle faces, or "Flat".</summary>
    Public Function AspectFromEsriTin(ByVal pTin As ITin, ByVal outFc As String, ByVal etGo As String) As IFeatureClass
        Return WriteFacets(TinFacets(pTin), TinReference(pTin), outFc, AddressOf AspectClass)
    End Function

    Public Function AspectFromETTin(ByVal etTinFc As IFeatureClass, ByVal outFc As String, ByVal etGo As String) As IFeatureClass
        Return WriteFacets(ClassFacets(etTinFc), CType(etTinFc, IGeoDataset).SpatialReference, outFc, AddressOf AspectClass)
    End Function

    ''' <summary>The triangles inside the TIN's data area, as rings of three points; the TIN's folder is read through clsTin.</summary>
    Private Shared Function TinFacets(ByVal pTin As ITin) As IEnumerable(Of List(Of IPoint))
        Dim pDS As IDataset = pTin
        Dim tin As New TaldeLia.clsTin(IO.Path.Combine(pDS.Workspace.PathName, pDS.Name))
        Dim facets As New List(Of List(Of IPoint))
        For Each tri As TaldeLia.clsTriangle In tin.tList
            If tri.inDA Then
                Dim ring As New List(Of IPoint)
                For Each he As TaldeLia.clsHEdge In New TaldeLia.clsHEdge() {tri.he, tri.he.nextHE, tri.he.nextHE.nextHE}
                    Dim v As TaldeLia.clsVertex = tin.vList(he.v2 - 1)
                    ring.Add(NewPoint(v.x, v.y, v.z))
                Next
                facets.Add(ring)
            End If
        Next
        Return facets
    End Function

    Private Shared Function TinReference(ByVal pTin As ITin) As ISpatialReference
        Return CType(pTin, IGeoDataset).SpatialReference
    End Function

    ''' <summary>The first ring of each polygon of the class, without its closing point.</summary>
    Private Shared Function ClassFacets(ByVal pFc As IFeatureClass) As IEnumerable(Of List(Of IPoint))
        Dim facets As New List(Of List(Of IPoint))
        Dim pCursor As IFeatureCursor = pFc.Search(Nothing, False)
        Dim pFeature As IFeature = pCursor.NextFeature
        Do Until pFeature Is Nothing
            If pFeature.Shape IsNot Nothing AndAlso Not pFeature.Shape.IsEmpty Then
                Dim pRing As IPointCollection = CType(pFeature.Shape, IGeometryCollection).Geometry(0)
                Dim ring As List(Of IPoint) = Enumerable.Range(0, pRing.PointCount).Select(Function(i) pRing.Point(i)).ToList()
                If ring.Count > 1 AndAlso ring(0).X = ring(ring.Count - 1).X AndAlso ring(0).Y = ring(ring.Count - 1).Y Then ring.RemoveAt(ring.Count - 1)
                facets.Add(ring)
            End If
            pFeature = pCursor.NextFeature
        Loop
        Return facets
    End Function

    ''' <summary>
    ''' The upward normal of a ring (Newell's method, exact for a triangle), Nothing when the ring
    ''' is vertical or has no area.
    ''' </summary>
    Private Shared Function UpNormal(ByVal ring As List(Of IPoint)) As Double()
        Dim n(2) As Double
        For i As Integer = 0 To ring.Count - 1
            Dim a As IPoint = ring(i), b As IPoint = ring((i + 1) Mod ring.Count)
            n(0) += (a.Y - b.Y) * (a.Z + b.Z)
            n(1) += (a.Z - b.Z) * (a.X + b.X)
            n(2) += (a.X - b.X) * (a.Y + b.Y)
        Next
        If n(2) = 0 OrElse Double.IsNaN(n(0) + n(1) + n(2)) Then Return Nothing
        If n(2) < 0 Then n = New Double() {-n(0), -n(1), -n(2)}
        Return n
    End Function

    ''' <summary>The class of the slope (degrees or percent): the first class whose upper bound it does not pass.</summary>
    Private Shared Function SlopeClassifier(ByVal breaks As Object, ByVal bPercent As Boolean) As Func(Of Double(), String)
        Dim classes As New SortedList(Of Double, String)
        For Each key As Object In breaks.Keys
            classes.Add(CDbl(key), CStr(breaks(key)))
        Next
        Return Function(n As Double())
                   Dim tangent As Double = Math.Sqrt(n(0) ^ 2 + n(1) ^ 2) / n(2)
                   Dim slope As Double = If(bPercent, 100 * tangent, Math.Atan(tangent) * 180 / Math.PI)
                   For Each c As KeyValuePair(Of Double, String) In classes
                       If slope <= c.Key Then Return c.Value
                   Next
                   Return classes.Values(classes.Count - 1)
               End Function
    End Function

    ''' <summary>
    ''' The compass class of the downslope direction (azimuth clockwise from north, 22.5 degree
    ''' sectors centred on N, N-NE, ...), "Flat" for a level triangle.
    ''' </summary>
    Private Shared Function AspectClass(ByVal n As Double()) As String
        If Math.Sqrt(n(0) ^ 2 + n(1) ^ 2) / n(2) < FlatTangent Then Return "Flat"
        Dim azimuth As Double = Math.Atan2(n(0), n(1)) * 180 / Math.PI
        If azimuth < 0 Then azimuth += 360
        Return AspectClasses(CInt(Math.Floor((azimuth + 11.25) / 22.5)) Mod 16)
    End Function

    ''' <summary>Writes each non-vertical facet as a PolygonZ with its class in "Value".</summary>
    Private Shared Function WriteFacets(ByVal facets As IEnumerable(Of List(Of IPoint)), ByVal pSR As ISpatialReference, _
                                        ByVal outFc As String, ByVal classify As Func(Of Double(), String)) As IFeatureClass
        Try
            Dim pOutFc As IFeatureClass = CreateShapefile(outFc, esriGeometryType.esriGeometryPolygon, pSR, _
                                                          NewField("Value", esriFieldType.esriFieldTypeString, 20))
            Dim lValue As Integer = pOutFc.FindField("Value")
            Dim pCursor As IFeatureCursor = pOutFc.Insert(True)
            Dim pBuffer As IFeatureBuffer = pOutFc.CreateFeatureBuffer
            For Each ring As List(Of IPoint) In facets
                Dim n() As Double = UpNormal(ring)
                If n Is Nothing Then Continue For
                Dim pPolygon As IPointCollection = New Polygon
                ' Outer rings run clockwise in shapefiles: a counter-clockwise ring goes in reversed.
                Dim pts As IEnumerable(Of IPoint) = If(RingArea(ring) > 0, Enumerable.Reverse(ring), ring)
                For Each p As IPoint In pts.Concat({pts.First})
                    pPolygon.AddPoint(p)
                Next
                CType(pPolygon, IGeometry).SpatialReference = pSR
                pBuffer.Shape = pPolygon
                pBuffer.Value(lValue) = classify(n)
                pCursor.InsertFeature(pBuffer)
            Next
            pCursor.Flush()
            Return pOutFc
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>Twice the signed plan area of a ring (positive when counter-clockwise).</summary>
    Private Shared Function RingArea(ByVal ring As List(Of IPoint)) As Double
        Dim a As Double = 0
        For i As Integer = 0 To ring.Count - 1
            Dim p As IPoint = ring(i), q As IPoint = ring((i + 1) Mod ring.Count)
            a += p.X * q.Y - q.X * p.Y
        Next
        Return a
    End Function

    Private Shared Function NewPoint(ByVal x As Double, ByVal y As Double, ByVal z As Double) As IPoint
        Dim p As IPoint = New Point
        p.PutCoords(x, y)
        p.Z = z
        Return p
    End Function

    Private Shared Function NewField(ByVal sName As String, ByVal fType As esriFieldType, ByVal lLength As Integer, Optional ByVal lScale As Integer = 0) As IField
        Dim pField As IFieldEdit = New Field
        pField.Name = sName
        pField.Type_2 = fType
        pField.Length_2 = lLength
        pField.Scale_2 = lScale
        Return pField
    End Function

    ''' <summary>A new Z-aware shapefile class at the full path (folder and name, ".shp" optional).</summary>
    Private Shared Function CreateShapefile(ByVal sFullName As String, ByVal geomType As esriGeometryType, ByVal pSR As ISpatialReference, _
                                            ByVal ParamArray extraFields() As IField) As IFeatureClass
        Dim iSep As Integer = Math.Max(sFullName.LastIndexOf("\"c), sFullName.LastIndexOf("/"c))
        Dim sName As String = sFullName.Substring(iSep + 1)
        If sName.EndsWith(".shp", StringComparison.OrdinalIgnoreCase) Then sName = sName.Substring(0, sName.Length - 4)
        Dim pWS As IFeatureWorkspace = New ShapefileWorkspaceFactory().OpenFromFile(sFullName.Substring(0, Math.Max(iSep, 1)), 0)
        Dim pGeomDef As IGeometryDefEdit = New GeometryDef
        pGeomDef.GeometryType_2 = geomType
        pGeomDef.HasZ_2 = True
        pGeomDef.SpatialReference_2 = pSR
        Dim pShape As IFieldEdit = New Field
        pShape.Name = "Shape"
        pShape.Type_2 = esriFieldType.esriFieldTypeGeometry
        pShape.GeometryDef_2 = pGeomDef
        Dim pFields As IFieldsEdit = New Fields
        pFields.AddField(pShape)
        For Each f As IField In extraFields
            pFields.AddField(f)
        Next
        Return pWS.CreateFeatureClass(sName, pFields, Nothing, Nothing, esriFeatureType.esriFTSimple, "Shape", "")
    End Function
End Class
End Namespace
