Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Namespace App.Support
''' <summary>
''' The builders of the Modify TIN wizard, which aligns a surface to another feature layer: the
''' vertices of the destination layer's features join the surface's nodes (a vertex takes the
''' place of a node at the same spot) and the TIN is built again through TaldeLia.clsTin.
''' </summary>
Partial Module TinBuilder

    ''' <summary>
    ''' A new TIN at outFolder (folder\name) from the TIN sourceName (sourceTin, in its workspace)
    ''' and the vertices of targetFc, opened from its folder. Each vertex takes its height from
    ''' zField (the shape's Z for the shape-Z entry cdl_70201), or, with the method that takes no Z
    ''' field (cdl_70493), from the source surface, where a vertex outside it is left out. Nothing,
    ''' with err set, on failure.
    ''' </summary>
    Public Function ET_ModifyTin(ByVal sourceName As String, ByVal targetFc As IFeatureClass, ByVal outFolder As String, ByVal sourceTin As IGeoDataset, ByVal zField As String, ByVal method As String, ByRef err As String) As ITin
        Try
            Dim pSource As New TaldeLia.clsTin(IO.Path.Combine(LocalPath(CType(sourceTin, IDataset).Workspace.PathName), sourceName))
            Dim bSurfaceZ As Boolean = (method = My.Resources.cdl_70493)
            Dim added As List(Of Double()) = LayerNodes(targetFc, If(bSurfaceZ, "", zField), err)
            If added Is Nothing Then Return Nothing
            If bSurfaceZ Then
                ' Linear within the source triangle that holds the vertex.
                Dim s As New ProfileGeometry.Surface
                s.Triangles.AddRange(DataTriangles(pSource).Select(Function(t) t.SelectMany(Function(v) New Double() {v.x, v.y, v.z}).ToArray()))
                For Each n As Double() In added
                    n(2) = s.Height(n(0), n(1))
                Next
                added.RemoveAll(Function(n) n(2) = ProfileGeometry.NO_DATA)
            End If
            If added.Count = 0 Then
                err = "No vertex of the layer has a height" & If(bSurfaceZ, " on the source surface.", ".")
                Return Nothing
            End If
            Return WriteTinFolder(MergeNodes(added, pSource.vList.Skip(4).Select(Function(v) New Double() {v.x, v.y, v.z})), targetFc, outFolder, err)
        Catch ex As Exception
            err = ex.Message
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' A new ET TIN at outFc (folder\name.shp) from the ET TIN sourceFc (its triangles' corners)
    ''' and the vertices of targetFc, each at its height from zField (the shape's Z for the shape-Z
    ''' entry cdl_70201). The Average Hillside Definition (azimuth clockwise from north, altitude
    ''' above the horizon, in degrees) gives each triangle its field A: 255 times the cosine of the
    ''' angle between the triangle's upward normal and that direction, 0 for a triangle facing
    ''' away, as a hillshade lit from there. Nothing, with err set, on failure.
    ''' </summary>
    Public Function ET_ModifyTINSelection(ByVal sourceFc As IFeatureClass, ByVal targetFc As IFeatureClass, ByVal outFc As String, ByVal zField As String, ByVal azimuth As Double, ByVal altitude As Double, ByRef err As String) As IFeatureClass
        Try
            Dim source As List(Of Double()) = ReadNodes(sourceFc, "", True, 0, err)
            If source Is Nothing Then Return Nothing
            Dim added As List(Of Double()) = LayerNodes(targetFc, zField, err)
            If added Is Nothing Then Return Nothing
            If added.Count = 0 Then
                err = "No vertex of the layer has a height."
                Return Nothing
            End If
            Dim pTin As TaldeLia.clsTin = BuildTin(MergeNodes(added, source), err)
            If pTin Is Nothing Then Return Nothing

            Dim az As Double = azimuth * Math.PI / 180, alt As Double = altitude * Math.PI / 180
            Dim light() As Double = {Math.Sin(az) * Math.Cos(alt), Math.Cos(az) * Math.Cos(alt), Math.Sin(alt)}
            Return WriteEtTin(DataTriangles(pTin).ToList(), CType(sourceFc, IGeoDataset).SpatialReference, outFc, Function(v) Shade(v, light))
        Catch ex As Exception
            err = ex.Message
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' The layer's vertices (x, y, z), z from zField or, for "" or the shape-Z entry, the shape;
    ''' with zField "" a vertex without a height keeps z NaN, otherwise it is left out.
    ''' </summary>
    Private Function LayerNodes(ByVal pFC As IFeatureClass, ByVal zField As String, ByRef err As String) As List(Of Double())
        Dim nodes As List(Of Double()) = ReadNodes(pFC, If(zField = My.Resources.cdl_70201, "", zField), False, 0, err, True)
        If nodes IsNot Nothing And zField <> "" Then nodes.RemoveAll(Function(n) Double.IsNaN(n(2)))
        Return nodes
    End Function

    ''' <summary>The added nodes, then the surface's nodes at spots that no added node takes.</summary>
    Private Function MergeNodes(ByVal added As List(Of Double()), ByVal surface As IEnumerable(Of Double())) As List(Of Double())
        Dim seen As New HashSet(Of String)(added.Select(Function(n) n(0).ToString("R") & " " & n(1).ToString("R")))
        Return added.Concat(surface.Where(Function(n) Not seen.Contains(n(0).ToString("R") & " " & n(1).ToString("R")))).ToList()
    End Function

    ''' <summary>The triangles of the data area, as their three corners (the bounding vertices left out).</summary>
    Friend Function DataTriangles(ByVal pTin As TaldeLia.clsTin) As IEnumerable(Of TaldeLia.clsVertex())
        Return pTin.tList.Where(Function(t) t.inDA).Select(Function(t) {t.he.v2, t.he.nextHE.v2, t.he.nextHE.nextHE.v2}) _
            .Where(Function(k) k.Min > 4) _
            .Select(Function(k) k.Select(Function(i) pTin.vList(i - 1)).ToArray())
    End Function

    ''' <summary>255 times the cosine between the triangle's upward unit normal and the light; 0 when it faces away.</summary>
    Private Function Shade(ByVal v() As TaldeLia.clsVertex, ByVal light() As Double) As Integer
        Dim ax As Double = v(1).x - v(0).x, ay As Double = v(1).y - v(0).y, az As Double = CDbl(v(1).z) - v(0).z
        Dim bx As Double = v(2).x - v(0).x, by As Double = v(2).y - v(0).y, bz As Double = CDbl(v(2).z) - v(0).z
        Dim n() As Double = {ay * bz - az * by, az * bx - ax * bz, ax * by - ay * bx}
        If n(2) < 0 Then n = {-n(0), -n(1), -n(2)}
        Dim d As Double = (n(0) * light(0) + n(1) * light(1) + n(2) * light(2)) / Math.Sqrt(n(0) ^ 2 + n(1) ^ 2 + n(2) ^ 2)
        Return CInt(Math.Round(255 * Math.Max(0, d)))
    End Function
End Module
End Namespace
