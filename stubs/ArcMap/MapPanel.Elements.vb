' A plain stand-in for the host program (ArcMap): the drawing of the graphic elements (of the map, or
' of the page layout in the layout view), all in this one place: lines, polygons, texts and markers
' with their symbols' colour, width, style and size (points), groups element by element; any other
' element by its geometry in black.
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Geometry

Partial Friend Class MapPanel

    ''' <summary>The graphic elements (the map's, or the layout's in the layout view) in drawing order.</summary>
    Private Sub DrawElements(ByVal g As Graphics)
        Dim list As GraphicsList = If(Layout IsNot Nothing, CType(Layout, GraphicsList), m_map)
        For Each el In list.Elements.ToList()
            Try
                DrawElement(g, el)
            Catch ex As Exception
                If Report IsNot Nothing Then Report("Drawing an element: " & Extension.Describe(ex))
            End Try
        Next
    End Sub

    ''' <summary>A size in points as pixels: at the page's scale in the layout view, at 96 dpi on the map.</summary>
    Private Function Px(ByVal points As Double) As Single
        If Layout Is Nothing Then Return CSng(points * 96 / 72)
        Return CSng(New ESRI.ArcGIS.esriSystem.UnitConverterClass().ConvertUnits(points, ESRI.ArcGIS.esriSystem.esriUnits.esriPoints, Layout.Page.Units) / Transformation.Resolution)
    End Function

    Private Function LinePen(ByVal s As ILineSymbol) As Pen
        Dim st = If(TypeOf s Is ISimpleLineSymbol, CType(s, ISimpleLineSymbol).Style, esriSimpleLineStyle.esriSLSSolid)
        If s Is Nothing OrElse st = esriSimpleLineStyle.esriSLSNull Then Return Nothing
        Dim pen As New Pen(RgbColor.ToColor(s.Color), Math.Max(1, Px(s.Width)))
        Dim dashes = {Drawing2D.DashStyle.Solid, Drawing2D.DashStyle.Dash, Drawing2D.DashStyle.Dot, Drawing2D.DashStyle.DashDot, Drawing2D.DashStyle.DashDotDot}
        If st < dashes.Length Then pen.DashStyle = dashes(st)
        Return pen
    End Function

    Private Sub DrawElement(ByVal g As Graphics, ByVal el As IElement)
        Dim shape = el.Geometry
        If TypeOf el Is GroupElement Then
            For Each child In CType(el, GroupElement).Elements
                DrawElement(g, child)
            Next
        ElseIf TypeOf el Is LineElement Then
            Using pen = LinePen(CType(el, LineElement).Symbol)
                If pen IsNot Nothing Then Parts(shape).Where(Function(p) p.Length >= 2).ToList().ForEach(Sub(p) g.DrawLines(pen, p))
            End Using
        ElseIf TypeOf el Is PolygonElement Then
            DrawFill(g, CType(el, PolygonElement).Symbol, Parts(shape).Where(Function(p) p.Length >= 3).ToList())
        ElseIf TypeOf el Is TextElement Then
            DrawText(g, CType(el, TextElement), CType(shape, IPoint))
        ElseIf TypeOf el Is MarkerElement Then
            DrawMarker(g, CType(CType(el, MarkerElement).Symbol, IMarkerSymbol), ToScreen(CType(shape, IPoint)))
        ElseIf TypeOf shape Is IEnvelope Then
            Dim e = CType(shape, IEnvelope)
            Dim a = Transformation.FromMap(e.XMin, e.YMax), b = Transformation.FromMap(e.XMax, e.YMin)
            g.DrawRectangle(Pens.Black, a.X, a.Y, b.X - a.X, b.Y - a.Y)
        Else
            DrawShape(g, shape, Color.Black)
        End If
    End Sub

    Private Sub DrawFill(ByVal g As Graphics, ByVal s As IFillSymbol, ByVal rings As List(Of PointF()))
        If rings.Count = 0 Then Return
        Dim brush As Brush = Nothing
        ' Only simple fills and gradient fills over an algorithmic ramp get a brush here. ArcMap
        ' also paints line, marker and picture fills and other colour ramps; here those leave the
        ' ring with only its outline.
        If TypeOf s Is IGradientFillSymbol AndAlso TypeOf CType(s, IGradientFillSymbol).ColorRamp Is IAlgorithmicColorRamp Then
            Dim ramp = CType(CType(s, IGradientFillSymbol).ColorRamp, IAlgorithmicColorRamp)
            Dim box = rings.SelectMany(Function(r) r).ToList()
            Dim rect = RectangleF.FromLTRB(box.Min(Function(p) p.X), box.Min(Function(p) p.Y), box.Max(Function(p) p.X) + 1, box.Max(Function(p) p.Y) + 1)
            brush = New Drawing2D.LinearGradientBrush(rect, RgbColor.ToColor(ramp.FromColor), RgbColor.ToColor(ramp.ToColor), -CSng(CType(s, IGradientFillSymbol).GradientAngle))
        ElseIf TypeOf s Is ISimpleFillSymbol Then
            Dim st = CType(s, ISimpleFillSymbol).Style, c = RgbColor.ToColor(s.Color)
            Dim hatches = {Drawing2D.HatchStyle.Horizontal, Drawing2D.HatchStyle.Vertical, Drawing2D.HatchStyle.ForwardDiagonal, Drawing2D.HatchStyle.BackwardDiagonal, Drawing2D.HatchStyle.Cross, Drawing2D.HatchStyle.DiagonalCross}
            If st = esriSimpleFillStyle.esriSFSSolid Then brush = New SolidBrush(c)
            If st >= esriSimpleFillStyle.esriSFSHorizontal Then brush = New Drawing2D.HatchBrush(hatches(st - 2), c, Color.Transparent)
        End If
        For Each ring In rings
            If brush IsNot Nothing Then g.FillPolygon(brush, ring)
            Using pen = If(s Is Nothing, Nothing, LinePen(s.Outline))
                If pen IsNot Nothing Then g.DrawPolygon(pen, ring)
            End Using
        Next
        If brush IsNot Nothing Then brush.Dispose()
    End Sub

    Private Sub DrawText(ByVal g As Graphics, ByVal el As TextElement, ByVal at As IPoint)
        Dim s = TryCast(el.Symbol, TextSymbol)
        If s Is Nothing OrElse at Is Nothing Then Return
        Using f0 = s.ToFont(), f As New Font(f0.FontFamily, Math.Max(1, Px(s.Size)), f0.Style, GraphicsUnit.Pixel), b As New SolidBrush(RgbColor.ToColor(s.Color))
            Using fmt = CType(StringFormat.GenericTypographic.Clone(), StringFormat)
                fmt.FormatFlags = fmt.FormatFlags Or StringFormatFlags.MeasureTrailingSpaces
                fmt.Alignment = {StringAlignment.Near, StringAlignment.Center, StringAlignment.Far, StringAlignment.Near}(s.HorizontalAlignment)
                ' Baseline and bottom alignment both put the text's bottom at the point here,
                ' while ArcMap puts the baseline on it for esriTVABaseline.
                fmt.LineAlignment = {StringAlignment.Near, StringAlignment.Center, StringAlignment.Far, StringAlignment.Far}(s.VerticalAlignment)
                g.DrawString(el.Text, f, b, ToScreen(at), fmt)
            End Using
        End Using
    End Sub

    Private Sub DrawMarker(ByVal g As Graphics, ByVal s As IMarkerSymbol, ByVal p As PointF)
        Dim r = Math.Max(2, Px(If(s Is Nothing, 8, s.Size)) / 2)
        ' A marker symbol that is not a simple marker, such as a character or picture marker, is
        ' drawn here as a circle in its colour, where ArcMap draws its glyph or picture.
        Dim st = If(TypeOf s Is ISimpleMarkerSymbol, CType(s, ISimpleMarkerSymbol).Style, esriSimpleMarkerStyle.esriSMSCircle)
        Dim c = RgbColor.ToColor(If(s Is Nothing, Nothing, s.Color))
        Dim oc = If(TypeOf s Is ISimpleMarkerSymbol AndAlso CType(s, ISimpleMarkerSymbol).Outline, RgbColor.ToColor(CType(s, ISimpleMarkerSymbol).OutlineColor), c)
        Using b As New SolidBrush(c), pen As New Pen(oc, 1), line As New Pen(c, 2)
            Select Case st
                Case esriSimpleMarkerStyle.esriSMSCross
                    g.DrawLine(line, p.X - r, p.Y, p.X + r, p.Y) : g.DrawLine(line, p.X, p.Y - r, p.X, p.Y + r)
                Case esriSimpleMarkerStyle.esriSMSX
                    g.DrawLine(line, p.X - r, p.Y - r, p.X + r, p.Y + r) : g.DrawLine(line, p.X - r, p.Y + r, p.X + r, p.Y - r)
                Case esriSimpleMarkerStyle.esriSMSSquare
                    g.FillRectangle(b, p.X - r, p.Y - r, 2 * r, 2 * r) : g.DrawRectangle(pen, p.X - r, p.Y - r, 2 * r, 2 * r)
                Case esriSimpleMarkerStyle.esriSMSDiamond
                    Dim d = {New PointF(p.X, p.Y - r), New PointF(p.X + r, p.Y), New PointF(p.X, p.Y + r), New PointF(p.X - r, p.Y)}
                    g.FillPolygon(b, d) : g.DrawPolygon(pen, d)
                Case Else
                    g.FillEllipse(b, p.X - r, p.Y - r, 2 * r, 2 * r) : g.DrawEllipse(pen, p.X - r, p.Y - r, 2 * r, 2 * r)
            End Select
        End Using
    End Sub
End Class
