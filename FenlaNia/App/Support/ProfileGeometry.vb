Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports FenlaNia.ETprofile

Namespace App.Support
''' <summary>
''' Profiles of a surface layer along a line, for the profile window: a raster layer (its cells),
''' a TIN layer (its folder read through TaldeLia.clsTin) or an ET TIN (PolygonZ triangles with
''' STIN_ID and A or E fields). Heights are -1000000000 where the surface has no data.
''' </summary>
Module ProfileGeometry
    Friend Const NO_DATA As Double = -1000000000.0

    ''' <summary>A surface opened for sampling: a raster's cells, or triangles (x, y, z of three corners).</summary>
    Friend Class Surface
        Public Kind As String
        Public Extent As IEnvelope
        Public Resolution As Double
        Public Block As IPixelBlock, NoData As Double, CellSize As Double
        Public ReadOnly Triangles As New List(Of Double())

        Public Function Height(ByVal x As Double, ByVal y As Double) As Double
            If Block IsNot Nothing Then
                Dim col As Double = Math.Floor((x - Extent.XMin) / CellSize)
                Dim row As Double = Math.Floor((Extent.YMax - y) / CellSize)
                If col < 0 OrElse row < 0 OrElse col >= Block.Width OrElse row >= Block.Height Then Return NO_DATA
                Dim v As Double = ETG_GetPBVal(NoData, Block, 0, CInt(col), CInt(row))
                Return If(isNodata(v, NoData), NO_DATA, v)
            End If
            ' Linear within the triangle that holds the point (barycentric weights of its corners).
            For Each t As Double() In Triangles
                Dim d As Double = (t(4) - t(7)) * (t(0) - t(6)) + (t(6) - t(3)) * (t(1) - t(7))
                If d = 0 Then Continue For
                Dim a As Double = ((t(4) - t(7)) * (x - t(6)) + (t(6) - t(3)) * (y - t(7))) / d
                Dim b As Double = ((t(7) - t(1)) * (x - t(6)) + (t(0) - t(6)) * (y - t(7))) / d
                If a >= -0.000000001 AndAlso b >= -0.000000001 AndAlso a + b <= 1.000000001 Then Return a * t(2) + b * t(5) + (1 - a - b) * t(8)
            Next
            Return NO_DATA
        End Function
    End Class

    ''' <summary>
    ''' Opens the named layer of the focus map as a surface; Nothing when it is none. A TIN is
    ''' sampled every SampleDistance when TinUseSample is set, otherwise at its mean point spacing.
    ''' </summary>
    Private Function OpenSurface(ByVal sLayer As String) As Surface
        Dim s As New Surface With {.Kind = LayerQueries.ET_SurfaceLayerType(sLayer)}
        Select Case s.Kind
            Case "Raster"
                Dim pRaster As IRaster = LayerQueries.ET_GetRasterLayer(sLayer).Raster
                Dim pProps As IRasterProps = CType(pRaster, IRasterProps)
                Dim pSize As IPnt = New Pnt
                pSize.SetCoords(pProps.Width, pProps.Height)
                Dim pOrigin As IPnt = New Pnt
                pOrigin.SetCoords(0, 0)
                s.Block = pRaster.CreatePixelBlock(pSize)
                pRaster.Read(pOrigin, s.Block)
                s.NoData = ETG_GetNoDataValue(pRaster)
                s.CellSize = ETG_GetRasterCellSize(pRaster)
                s.Extent = pProps.Extent
                s.Resolution = s.CellSize
                Return s
            Case "TIN"
                Dim pDS As IDataset = CType(LayerQueries.ET_GetTinLayer(sLayer).Dataset, IDataset)
                Dim pTin As New TaldeLia.clsTin(IO.Path.Combine(pDS.Workspace.PathName, pDS.Name))
                s.Triangles.AddRange(TinBuilder.DataTriangles(pTin).Select(Function(t) t.SelectMany(Function(v) New Double() {v.x, v.y, v.z}).ToArray()))
                s.Extent = CType(pDS, IGeoDataset).Extent
            Case "TIN "
                Dim pFC As IFeatureClass = LayerQueries.ET_getLayer(sLayer).FeatureClass
                Dim pCursor As IFeatureCursor = pFC.Search(Nothing, False)
                Dim pFeature As IFeature = pCursor.NextFeature
                Do Until pFeature Is Nothing
                    Dim pPoints As IPointCollection = CType(pFeature.Shape, IPointCollection)
                    If pPoints.PointCount >= 3 Then
                        s.Triangles.Add(Enumerable.Range(0, 3).SelectMany(Function(k) New Double() {pPoints.Point(k).X, pPoints.Point(k).Y, pPoints.Point(k).Z}).ToArray)
                    End If
                    pFeature = pCursor.NextFeature
                Loop
                s.Extent = CType(pFC, IGeoDataset).Extent
            Case Else
                Return Nothing
        End Select
        If s.Triangles.Count = 0 Then Return Nothing
        If My.Settings.TinUseSample Then
            s.Resolution = My.Settings.SampleDistance
        Else
            s.Resolution = Math.Sqrt(2 * s.Extent.Width * s.Extent.Height / s.Triangles.Count)
        End If
        Return s
    End Function

    ''' <summary>
    ''' The sampling step of the surface layer at the point: the raster's cell size or the TIN's
    ''' step; -1000000000 when the layer is no surface or the point lies outside it.
    ''' </summary>
    Public Function ET_GfenlaNiaHorizontalResolution(ByVal sLayer As String, ByVal pPoint As IPoint) As Double
        Try
            Dim s As Surface = OpenSurface(sLayer)
            If s Is Nothing OrElse pPoint Is Nothing Then Return NO_DATA
            If pPoint.X < s.Extent.XMin OrElse pPoint.X > s.Extent.XMax OrElse pPoint.Y < s.Extent.YMin OrElse pPoint.Y > s.Extent.YMax Then Return NO_DATA
            Return s.Resolution
        Catch ex As Exception
            ET_WriteLogEntry(ex.Message & ET_GetVerString(), "ProfileGeometry.ET_GfenlaNiaHorizontalResolution", False)
            Return NO_DATA
        End Try
    End Function

    ''' <summary>
    ''' Samples the surface along the line at its step and at its vertices (Type bit 1, the last
    ''' one included). Stations are map distances from the line's first point. Nothing when the
    ''' layer is no surface.
    ''' </summary>
    Private Function SampleProfile(ByVal pLine As IPolyline, ByVal sLayer As String) As Profile
        Dim s As Surface = OpenSurface(sLayer)
        If s Is Nothing Then Return Nothing
        Dim dStep As Double = If(s.Resolution > 0, s.Resolution, My.Settings.SampleDistance)
        Dim prof As New Profile With {.Name = sLayer, .Type = s.Kind}
        Dim pPoints As IPointCollection = CType(pLine, IPointCollection)
        Dim dStart As Double = 0
        Dim k As Integer = 1
        For i As Integer = 0 To pPoints.PointCount - 1
            Dim b As IPoint = pPoints.Point(i)
            If i > 0 Then
                Dim a As IPoint = pPoints.Point(i - 1)
                Dim dLen As Double = Math.Sqrt((b.X - a.X) ^ 2 + (b.Y - a.Y) ^ 2)
                ' A sample closer to a vertex than a thousandth of the step is left to the vertex.
                Do While k * dStep < dStart + dLen - dStep * 0.001
                    If k * dStep > dStart + dStep * 0.001 Then
                        Dim t As Double = (k * dStep - dStart) / dLen
                        prof.pointList.Add(New profPoint With {.Station = k * dStep, .Height = s.Height(a.X + t * (b.X - a.X), a.Y + t * (b.Y - a.Y))})
                    End If
                    k += 1
                Loop
                dStart += dLen
            End If
            prof.pointList.Add(New profPoint With {.Station = dStart, .Height = s.Height(b.X, b.Y), .Type = 1})
        Next
        Return prof
    End Function

    ''' <summary>
    ''' Samples the active surface layer (CoreHolder.g_strActiveLayer) along the line and shows the
    ''' profile in the profile window, which it opens when there is none.
    ''' </summary>
    Public Sub ET_DrawProfile(ByVal pLine As IPolyline, ByVal sDisplayType As String)
        Dim prof As Profile = SampleProfile(pLine, CoreHolder.g_strActiveLayer)
        If prof Is Nothing Then Exit Sub
        If CoreHolder.g_frmParent Is Nothing OrElse CoreHolder.g_frmParent.IsDisposed Then
            CoreHolder.g_frmParent = New FenlaNia.frmETS_Profile
            CoreHolder.g_frmParent.Show()
        End If
        CoreHolder.g_frmParent.DisplayType = sDisplayType
        CoreHolder.g_frmParent.ShowProfile(prof, pLine)
    End Sub

    ''' <summary>
    ''' The curvature factor of a profile's stations: map units per metre of the spatial reference
    ''' of its surface layer (or of the focus map); 0, no correction, when that is not projected.
    ''' </summary>
    Public Function get_RIndex(ByVal sProfile As String) As Double
        Try
            Dim pMap As IMap = CType(CType(FenlaNia.ETHelperFunctions.m_App, IApplication).Document, IMxDocument).FocusMap
            Dim pSR As ISpatialReference = pMap.SpatialReference
            For i As Integer = 0 To pMap.LayerCount - 1
                If pMap.Layer(i).Name = sProfile AndAlso TypeOf pMap.Layer(i) Is IGeoDataset Then
                    pSR = CType(pMap.Layer(i), IGeoDataset).SpatialReference
                    Exit For
                End If
            Next
            If TypeOf pSR Is IProjectedCoordinateSystem Then Return 1 / CType(pSR, IProjectedCoordinateSystem).CoordinateUnit.MetersPerUnit
            Return 0
        Catch ex As Exception
            ET_WriteLogEntry(ex.Message & ET_GetVerString(), "ProfileGeometry.get_RIndex", False)
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Gives each point of the intersections the profile's height at its station (X), linear
    ''' between samples; -1000000000 off the profile or next to a sample without data.
    ''' </summary>
    Public Sub pInterGetValues(ByVal pInter As pInter, ByVal prof As Profile)
        For Each rec As sInter In pInter.pointList
            Dim pts() As PointF = rec.grPath.PathPoints
            For j As Integer = 0 To pts.Length - 1
                Dim h As Double = NO_DATA
                For i As Integer = 1 To prof.pointList.Count - 1
                    Dim p1 As profPoint = prof.pointList(i - 1), p2 As profPoint = prof.pointList(i)
                    If pts(j).X >= p1.Station AndAlso pts(j).X <= p2.Station Then
                        If p1.Height <> NO_DATA AndAlso p2.Height <> NO_DATA Then
                            h = If(p2.Station = p1.Station, p1.Height, p1.Height + (p2.Height - p1.Height) * (pts(j).X - p1.Station) / (p2.Station - p1.Station))
                        End If
                        Exit For
                    End If
                Next
                pts(j).Y = CSng(h)
            Next
            rec.grPath = New Drawing2D.GraphicsPath
            If pts.Length > 0 Then rec.grPath.AddLines(pts)
        Next
    End Sub
End Module
End Namespace
