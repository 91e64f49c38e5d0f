Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Namespace App.Support
''' <summary>
''' The TIN builders of the TIN wizards. A feature class's nodes (its points, or the vertices of
''' its lines and polygons, with their heights) become a Delaunay TIN through TaldeLia.clsTin,
''' written as a TIN folder, or as an ET TIN: a PolygonZ feature class of the TIN's triangles with
''' the fields STIN_ID (the triangle's number) and E (the mean height of its corners).
''' </summary>
Partial Module TinBuilder

    ''' <summary>
    ''' A new TIN at tinPath (folder\name) from the nodes of pFC. The heights are the shapes' Z when
    ''' zField is empty or the None entry, else the values of that field. interp is the surface
    ''' interpolation the wizard offers ("None", or "Linear" for polygon layers): the triangles of
    ''' a TIN are planes, so both give the same TIN. Nothing, with err set, on failure.
    ''' </summary>
    Public Function ET_CreateTIN(ByVal pFC As IFeatureClass, ByVal tinPath As String, ByVal zField As String, ByVal interp As String, ByRef err As String) As ITin
        Try
            Return WriteTinFolder(ReadNodes(pFC, zField, False, 0, err), pFC, tinPath, err)
        Catch ex As Exception
            err = ex.Message
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' A new ET TIN at fcPath (folder\name.shp) from the nodes of pFC, heights as in ET_CreateTIN.
    ''' pixelRes: the nodes are gathered on a raster of that cell size laid from the lower left of
    ''' the data, and each pixel keeps the first node read into it. edgeLength: a triangle with a
    ''' side longer than that is outside the data area and is not written. Both are in map units.
    ''' Nothing, with err set, on failure.
    ''' </summary>
    Public Function ET_CreateGrid(ByVal pFC As IFeatureClass, ByVal fcPath As String, ByVal zField As String, ByVal edgeLength As Double, ByVal pixelRes As Double, ByRef err As String) As IFeatureClass
        Try
            If edgeLength <= 0 Or pixelRes <= 0 Then
                err = "The edge length and the pixel resolution must be greater than zero."
                Return Nothing
            End If
            Dim nodes As List(Of Double()) = ReadNodes(pFC, zField, False, pixelRes, err)
            If nodes Is Nothing Then Return Nothing
            Dim pTin As TaldeLia.clsTin = BuildTin(nodes, err)
            If pTin Is Nothing Then Return Nothing

            Dim tris As List(Of TaldeLia.clsVertex()) = DataTriangles(pTin).Where(Function(v) Side(v(0), v(1)) <= edgeLength And Side(v(1), v(2)) <= edgeLength And Side(v(2), v(0)) <= edgeLength).ToList()
            If tris.Count = 0 Then
                err = "Every triangle has a side longer than the edge length (" & edgeLength & ")."
                Return Nothing
            End If

            Return WriteEtTin(tris, CType(pFC, IGeoDataset).SpatialReference, fcPath, Nothing)
        Catch ex As Exception
            err = ex.Message
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Writes the triangles as an ET TIN at fcPath (folder\name.shp): a PolygonZ per triangle with
    ''' STIN_ID and E and, when shade is given, A (shade's value for the triangle).
    ''' </summary>
    Private Function WriteEtTin(ByVal tris As List(Of TaldeLia.clsVertex()), ByVal pSR As ISpatialReference, ByVal fcPath As String, ByVal shade As Func(Of TaldeLia.clsVertex(), Integer)) As IFeatureClass
        Dim pGeomDef As IGeometryDefEdit = New GeometryDef
        pGeomDef.GeometryType_2 = esriGeometryType.esriGeometryPolygon
        pGeomDef.HasZ_2 = True
        pGeomDef.SpatialReference_2 = pSR
        Dim pFields As IFieldsEdit = New Fields
        pFields.AddField(NewField("Shape", esriFieldType.esriFieldTypeGeometry, pGeomDef))
        pFields.AddField(NewField("STIN_ID", esriFieldType.esriFieldTypeInteger, Nothing))
        pFields.AddField(NewField("E", esriFieldType.esriFieldTypeDouble, Nothing))
        If shade IsNot Nothing Then pFields.AddField(NewField("A", esriFieldType.esriFieldTypeInteger, Nothing))

        Dim sPath As String = LocalPath(fcPath)
        Dim pFactory As IWorkspaceFactory = CreateObject("esriDataSourcesFile.ShapefileWorkspaceFactory")
        Dim pFWS As IFeatureWorkspace = pFactory.OpenFromFile(IO.Path.GetDirectoryName(sPath), 0)
        Dim pNewFC As IFeatureClass = pFWS.CreateFeatureClass(IO.Path.GetFileNameWithoutExtension(sPath), pFields, Nothing, Nothing, esriFeatureType.esriFTSimple, "Shape", "")
        Dim iID As Integer = pNewFC.FindField("STIN_ID")
        Dim iE As Integer = pNewFC.FindField("E")
        Dim pCursor As IFeatureCursor = pNewFC.Insert(True)
        Dim pBuffer As IFeatureBuffer = pNewFC.CreateFeatureBuffer
        For i As Integer = 0 To tris.Count - 1
            Dim v() As TaldeLia.clsVertex = tris(i)
            ' Outer rings of shapefile polygons run clockwise.
            If (v(1).x - v(0).x) * (v(2).y - v(0).y) - (v(1).y - v(0).y) * (v(2).x - v(0).x) > 0 Then v = {v(0), v(2), v(1)}
            Dim pRing As IPointCollection = New Polygon
            For Each k As Integer In {0, 1, 2, 0}
                Dim pPoint As IPoint = New ESRI.ArcGIS.Geometry.Point
                pPoint.PutCoords(v(k).x, v(k).y)
                pPoint.Z = v(k).z
                pRing.AddPoint(pPoint)
            Next
            CType(pRing, IZAware).ZAware = True
            CType(pRing, IGeometry).SpatialReference = pSR
            pBuffer.Shape = pRing
            pBuffer.Value(iID) = i + 1
            pBuffer.Value(iE) = (CDbl(v(0).z) + v(1).z + v(2).z) / 3
            If shade IsNot Nothing Then pBuffer.Value(pNewFC.FindField("A")) = shade(v)
            pCursor.InsertFeature(pBuffer)
        Next
        pCursor.Flush()
        Return pNewFC
    End Function

    ''' <summary>
    ''' A new TIN at tinPath (folder\name) from the vertices and shape Z of a PolygonZ feature
    ''' class; of a multipart feature only the first part is taken. Nothing, with err set, on
    ''' failure.
    ''' </summary>
    Public Function ET_CreateTINFromPolygonZ(ByVal pFC As IFeatureClass, ByVal tinPath As String, ByRef err As String) As ITin
        Try
            Return WriteTinFolder(ReadNodes(pFC, "", True, 0, err), pFC, tinPath, err)
        Catch ex As Exception
            err = ex.Message
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' The nodes (x, y, z) of the features: points, or the vertices of every part (of the first
    ''' part only with bFirstPart). Nodes without a height are skipped, and a node at the place
    ''' (pixelRes 0) or in the pixel of an earlier one is dropped. Nothing, with err set, when
    ''' fewer than three remain. With bAll, nodes without a height are kept (z NaN), however few.
    ''' </summary>
    Private Function ReadNodes(ByVal pFC As IFeatureClass, ByVal zField As String, ByVal bFirstPart As Boolean, ByVal pixelRes As Double, ByRef err As String, Optional ByVal bAll As Boolean = False) As List(Of Double())
        Dim iZ As Integer = -1
        If zField <> "" And zField <> ET_GetMapString(ETMapStrings.info_None) Then
            iZ = pFC.FindField(zField)
            If iZ < 0 Then
                err = "The layer has no field " & zField & "."
                Return Nothing
            End If
        End If

        Dim all As New List(Of Double())
        Dim pCursor As IFeatureCursor = pFC.Search(Nothing, False)
        Dim pFeature As IFeature = pCursor.NextFeature
        Do Until pFeature Is Nothing
            Dim pGeom As IGeometry = pFeature.Shape
            Dim zValue As Object = If(iZ < 0, Nothing, pFeature.Value(iZ))
            If pGeom IsNot Nothing AndAlso Not pGeom.IsEmpty AndAlso (iZ < 0 OrElse IsNumeric(zValue)) Then
                Dim pts As New List(Of IPoint)
                If TypeOf pGeom Is IPoint Then
                    pts.Add(pGeom)
                Else
                    If bFirstPart Then pGeom = CType(pGeom, IGeometryCollection).Geometry(0)
                    Dim pPoints As IPointCollection = pGeom
                    For i As Integer = 0 To pPoints.PointCount - 1
                        pts.Add(pPoints.Point(i))
                    Next
                End If
                For Each p As IPoint In pts
                    Dim z As Double = If(iZ < 0, p.Z, CDbl(zValue))
                    If bAll OrElse Not Double.IsNaN(z) Then all.Add(New Double() {p.X, p.Y, z})
                Next
            End If
            pFeature = pCursor.NextFeature
        Loop

        Dim nodes As New List(Of Double())
        Dim seen As New HashSet(Of String)
        Dim xMin As Double = If(all.Count = 0, 0, all.Min(Function(a) a(0)))
        Dim yMin As Double = If(all.Count = 0, 0, all.Min(Function(a) a(1)))
        For Each n As Double() In all
            Dim sKey As String = n(0).ToString("R") & " " & n(1).ToString("R")
            If pixelRes > 0 Then sKey = Math.Floor((n(0) - xMin) / pixelRes) & " " & Math.Floor((n(1) - yMin) / pixelRes)
            If seen.Add(sKey) Then nodes.Add(n)
        Next
        If nodes.Count < 3 And Not bAll Then
            err = "A TIN needs at least three nodes with a height; the layer gives " & nodes.Count & "."
            Return Nothing
        End If
        Return nodes
    End Function

    ''' <summary>The Delaunay TIN of the nodes, through clsTin's point file; Nothing, with err set, when no triangle results.</summary>
    Private Function BuildTin(ByVal nodes As List(Of Double()), ByRef err As String) As TaldeLia.clsTin
        Dim sPntFile As String = IO.Path.GetTempFileName()
        Try
            ' The point file: the minimum and maximum extents, then one x, y, z record per node.
            Using w As New IO.BinaryWriter(IO.File.Create(sPntFile))
                w.Write(nodes.Min(Function(n) n(0))) : w.Write(nodes.Min(Function(n) n(1))) : w.Write(0.0F)
                w.Write(nodes.Max(Function(n) n(0))) : w.Write(nodes.Max(Function(n) n(1))) : w.Write(0.0F)
                For Each n As Double() In nodes
                    w.Write(n(0)) : w.Write(n(1)) : w.Write(CSng(n(2)))
                Next
            End Using
            Dim pTin As New TaldeLia.clsTin
            If pTin.createTin(sPntFile) AndAlso pTin.dtriangles > 0 Then Return pTin
            err = "No triangle can be built from the nodes: they lie on one line."
            Return Nothing
        Finally
            Try
                IO.File.Delete(sPntFile)
            Catch
            End Try
        End Try
    End Function

    ''' <summary>
    ''' Writes the TIN of the nodes (Nothing when ReadNodes failed) as a TIN folder, with the source's
    ''' coordinate system (its .prj) as prj.adf, and opens it through the TIN workspace factory.
    ''' </summary>
    Private Function WriteTinFolder(ByVal nodes As List(Of Double()), ByVal pFC As IFeatureClass, ByVal tinPath As String, ByRef err As String) As ITin
        If nodes Is Nothing Then Return Nothing
        Dim pTin As TaldeLia.clsTin = BuildTin(nodes, err)
        If pTin Is Nothing Then Return Nothing
        Dim sDir As String = LocalPath(tinPath)
        IO.Directory.CreateDirectory(sDir)
        If Not pTin.writeTin(sDir) Then
            err = "The TIN could not be written to " & tinPath & "."
            Return Nothing
        End If
        Dim pDS As IDataset = pFC
        Dim sPrj As String = IO.Path.Combine(LocalPath(pDS.Workspace.PathName), pDS.Name & ".prj")
        If IO.File.Exists(sPrj) Then IO.File.Copy(sPrj, IO.Path.Combine(sDir, "prj.adf"), True)
        Dim pFactory As IWorkspaceFactory = CreateObject("esriDataSourcesFile.TinWorkspaceFactory")
        Dim pTinWS As ITinWorkspace = pFactory.OpenFromFile(IO.Path.GetDirectoryName(sDir), 0)
        Return pTinWS.OpenTin(IO.Path.GetFileName(sDir))
    End Function

    Private Function LocalPath(ByVal sPath As String) As String
        Return IO.Path.GetFullPath(sPath.Replace("\"c, IO.Path.DirectorySeparatorChar)).TrimEnd(IO.Path.DirectorySeparatorChar)
    End Function

    Private Function Side(ByVal a As TaldeLia.clsVertex, ByVal b As TaldeLia.clsVertex) As Double
        Return Math.Sqrt((b.x - a.x) ^ 2 + (b.y - a.y) ^ 2)
    End Function

    Private Function NewField(ByVal sName As String, ByVal eType As esriFieldType, ByVal pGeomDef As IGeometryDef) As IField
        Dim pField As IFieldEdit = New Field
        pField.Name = sName
        pField.Type_2 = eType
        If pGeomDef IsNot Nothing Then pField.GeometryDef_2 = pGeomDef
        Return pField
    End Function
End Module
End Namespace
