' A plain stand-in for the host program (ArcMap): the map window. It draws the focus map's visible
' layers plainly (points, lines and polygons of feature classes, an ASCII grid in grey shades, a TIN's
' triangles), then the map's graphic elements (MapPanel.Elements.vb), and keeps the map's display
' transformation fitted to the layers' extent and the window's size, so that tools turn window
' pixels into map coordinates; while the page layout is the active view it shows the layout instead
' (MapPanel.Layout.vb). It is no renderer: layers get no symbols, no classes; no zoom.
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Partial Friend Class MapPanel
    Inherits Panel
    Private ReadOnly m_map As Map
    Private Shared ReadOnly Palette As Color() = {Color.Firebrick, Color.RoyalBlue, Color.DarkGreen, Color.DarkOrange, Color.Purple, Color.Teal}
    ''' <summary>Reports drawing failures (one line per layer).</summary>
    Public Report As Action(Of String)

    Public Sub New(ByVal map As Map)
        m_map = map
        DoubleBuffered = True
        ResizeRedraw = True
        BackColor = Color.White
    End Sub

    Public ReadOnly Property Transformation() As DisplayTransformation
        Get
            Return If(Layout IsNot Nothing, Layout.Screen.Transformation, m_map.Screen.Transformation)
        End Get
    End Property

    ''' <summary>The union of the layers' extents with a small margin (0..100 when there is none).</summary>
    Public Function FullExtent() As IEnvelope
        Dim e As Envelope = Nothing
        For Each l In m_map.LayerList
            Try
                Dim x = CType(l, IGeoDataset).Extent
                If x Is Nothing OrElse x.IsEmpty Then Continue For
                If e Is Nothing Then
                    e = New Envelope
                    e.PutCoords(x.XMin, x.YMin, x.XMax, x.YMax)
                Else
                    e.Union(x)
                End If
            Catch ex As Exception
            End Try
        Next
        If e Is Nothing Then
            e = New Envelope
            e.PutCoords(0, 0, 100, 100)
        End If
        Dim m = Math.Max(e.Width, e.Height) * 0.03 + 1.0E-9
        e.PutCoords(e.XMin - m, e.YMin - m, e.XMax + m, e.YMax + m)
        Return e
    End Function

    ''' <summary>Fits the display transformation to the layers and the window.</summary>
    Public Sub UpdateTransformation()
        Transformation.Fit(If(Layout IsNot Nothing, LayoutExtent(), FullExtent()), ClientSize.Width, ClientSize.Height)
    End Sub

    Protected Overrides Sub OnResize(ByVal e As EventArgs)
        MyBase.OnResize(e)
        UpdateTransformation()
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        UpdateTransformation()
        Dim g = e.Graphics
        g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
        If Layout IsNot Nothing Then PaintPage(g)
        For i = If(Layout IsNot Nothing, -1, m_map.LayerList.Count - 1) To 0 Step -1
            Dim l = m_map.LayerList(i)
            If Not l.Visible Then Continue For
            Try
                If TypeOf l Is IRasterLayer Then
                    DrawRaster(g, CType(l, IRasterLayer))
                ElseIf TypeOf l Is ITinLayer Then
                    DrawTin(g, CType(l, ITinLayer))
                ElseIf TypeOf l Is IFeatureLayer Then
                    DrawFeatures(g, CType(l, IFeatureLayer), Palette(i Mod Palette.Length))
                End If
            Catch ex As Exception
                If Report IsNot Nothing Then Report("Drawing layer " & l.Name & ": " & Extension.Describe(ex))
            End Try
        Next
        DrawElements(g)
    End Sub

    Private Function ToScreen(ByVal p As IPoint) As PointF
        Return Transformation.FromMap(p.X, p.Y)
    End Function

    ''' <summary>The parts of a polyline or polygon as window points.</summary>
    Private Function Parts(ByVal shape As IGeometry) As List(Of PointF())
        Dim list As New List(Of PointF())
        Dim gc = TryCast(shape, IGeometryCollection)
        If gc IsNot Nothing AndAlso gc.GeometryCount > 0 Then
            For k = 0 To gc.GeometryCount - 1
                Dim pc = CType(gc.Geometry(k), IPointCollection)
                list.Add(Enumerable.Range(0, pc.PointCount).Select(Function(j) ToScreen(pc.Point(j))).ToArray())
            Next
        ElseIf TypeOf shape Is IPointCollection Then
            Dim pc = CType(shape, IPointCollection)
            list.Add(Enumerable.Range(0, pc.PointCount).Select(Function(j) ToScreen(pc.Point(j))).ToArray())
        End If
        Return list
    End Function

    ''' <summary>Draws a point, polyline or polygon plainly in one colour (shared with the elements).</summary>
    Public Sub DrawShape(ByVal g As Graphics, ByVal shape As IGeometry, ByVal c As Color)
        If shape Is Nothing OrElse shape.IsEmpty Then Return
        Using pen As New Pen(c, 2), fill As New SolidBrush(Color.FromArgb(60, c))
            If TypeOf shape Is IPoint Then
                Dim p = ToScreen(CType(shape, IPoint))
                g.FillEllipse(fill, p.X - 4, p.Y - 4, 8, 8)
                g.DrawEllipse(pen, p.X - 4, p.Y - 4, 8, 8)
            ElseIf TypeOf shape Is IPolygon Then
                For Each part In Parts(shape)
                    If part.Length < 3 Then Continue For
                    g.FillPolygon(fill, part)
                    g.DrawPolygon(pen, part)
                Next
            Else
                For Each part In Parts(shape)
                    If part.Length >= 2 Then g.DrawLines(pen, part)
                Next
            End If
        End Using
    End Sub

    Private Sub DrawFeatures(ByVal g As Graphics, ByVal layer As IFeatureLayer, ByVal c As Color)
        If layer.FeatureClass Is Nothing Then Return
        Dim cur = layer.FeatureClass.Search(Nothing, False)
        Dim f = cur.NextFeature()
        While f IsNot Nothing
            DrawShape(g, f.Shape, c)
            f = cur.NextFeature()
        End While
    End Sub

    ''' <summary>The grid's cells in grey shades from lowest (dark) to highest (light); no-data cells stay clear.</summary>
    Private Sub DrawRaster(ByVal g As Graphics, ByVal layer As IRasterLayer)
        Dim r = layer.Raster
        If r Is Nothing Then Return
        Dim props = CType(r, IRasterProps)
        Dim size As New Pnt
        size.SetCoords(props.Width, props.Height)
        Dim block = r.CreatePixelBlock(size)
        Dim origin As New Pnt
        origin.SetCoords(0, 0)
        r.Read(origin, block)
        Dim vals(props.Width - 1, props.Height - 1) As Double
        Dim lo = Double.MaxValue, hi = Double.MinValue
        For y = 0 To props.Height - 1
            For x = 0 To props.Width - 1
                Dim v = block.GetVal(0, x, y)
                vals(x, y) = If(v Is Nothing, Double.NaN, CDbl(v))
                If v IsNot Nothing Then lo = Math.Min(lo, vals(x, y)) : hi = Math.Max(hi, vals(x, y))
            Next
        Next
        Using bmp As New Bitmap(props.Width, props.Height)
            For y = 0 To props.Height - 1
                For x = 0 To props.Width - 1
                    If Double.IsNaN(vals(x, y)) Then Continue For
                    Dim s = CInt(40 + 200 * If(hi > lo, (vals(x, y) - lo) / (hi - lo), 0.5))
                    bmp.SetPixel(x, y, Color.FromArgb(s, s, s))
                Next
            Next
            Dim ex = props.Extent
            Dim a = Transformation.FromMap(ex.XMin, ex.YMax), b = Transformation.FromMap(ex.XMax, ex.YMin)
            g.InterpolationMode = Drawing2D.InterpolationMode.NearestNeighbor
            g.PixelOffsetMode = Drawing2D.PixelOffsetMode.Half
            g.DrawImage(bmp, New RectangleF(a.X, a.Y, b.X - a.X, b.Y - a.Y))
            g.PixelOffsetMode = Drawing2D.PixelOffsetMode.Default
        End Using
    End Sub

    ''' <summary>The TIN's data triangles (those not touching its four bounding nodes), shaded by mean height.</summary>
    Private Sub DrawTin(ByVal g As Graphics, ByVal layer As ITinLayer)
        Dim tin = TryCast(layer.Dataset, ESRI.ArcGIS.DataSourcesFile.Tin)
        If tin Is Nothing Then Return
        Dim t = tin.TinData
        Dim zr = Math.Max(t.zMax - t.zMin, 1.0E-9)
        Using pen As New Pen(Color.SaddleBrown, 1)
            For Each tri In t.tList
                If Not tri.inDA OrElse tri.he Is Nothing Then Continue For
                Dim ids = {tri.he.v2, tri.he.nextHE.v2, tri.he.nextHE.nextHE.v2}
                If ids.Any(Function(k) k <= 4) Then Continue For
                Dim vs = ids.Select(Function(k) t.vList(k - 1)).ToArray()
                Dim pts = vs.Select(Function(v) Transformation.FromMap(v.x, v.y)).ToArray()
                Dim s = CInt(60 + 180 * Math.Min(1, Math.Max(0, (vs.Average(Function(v) v.z) - t.zMin) / zr)))
                Using b As New SolidBrush(Color.FromArgb(s, s, CInt(s * 0.8)))
                    g.FillPolygon(b, pts)
                End Using
                g.DrawPolygon(pen, pts)
            Next
        End Using
    End Sub
End Class
