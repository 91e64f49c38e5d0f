Imports System.Drawing.Drawing2D
Imports App.Support

Namespace FenlaNia.ETprofile
    Friend Module ChartGeometry
        ''' <summary>
        ''' The pixel position of a data point (station, height) under the chart's matrix.
        ''' </summary>
        Friend Function ToScreen(ByVal trMatrix As Matrix, ByVal x As Double, ByVal y As Double) As PointF
            Dim pts() As PointF = {New PointF(CSng(x), CSng(y))}
            trMatrix.TransformPoints(pts)
            Return pts(0)
        End Function

        ''' <summary>
        ''' The same rectangle with positive width and height (a bar drawn upward on screen comes
        ''' with a negative height).
        ''' </summary>
        Friend Function Normalized(ByVal r As RectangleF) As RectangleF
            Return RectangleF.FromLTRB(Math.Min(r.Left, r.Right), Math.Min(r.Top, r.Bottom), Math.Max(r.Left, r.Right), Math.Max(r.Top, r.Bottom))
        End Function
    End Module

    ''' <summary>
    ''' A pen: colour, width, dash style and whether it draws at all.
    ''' </summary>
    Public Class BaseLine
        Public Property color As Color
        Public Property width As Single = 1
        Public Property style As DashStyle = DashStyle.Solid
        Public Property visible As Boolean = True

        Public Sub New(ByVal lineColor As Color)
            color = lineColor
        End Sub

        Public Sub New(ByVal lineColor As Color, ByVal lineWidth As Single, ByVal isVisible As Boolean)
            color = lineColor
            width = lineWidth
            visible = isVisible
        End Sub

        Private Function CreatePen() As Pen
            Dim p As New Pen(color, width)
            p.DashStyle = style
            Return p
        End Function

        ''' <summary>
        ''' Draws the outline of the rectangle.
        ''' </summary>
        Public Sub Draw(ByVal g As Graphics, ByVal rect As RectangleF)
            If Not visible Then Exit Sub
            rect = Normalized(rect)
            Using p As Pen = CreatePen()
                g.DrawRectangle(p, rect.X, rect.Y, rect.Width, rect.Height)
            End Using
        End Sub

        Public Sub Draw(ByVal g As Graphics, ByVal path As GraphicsPath)
            If Not visible OrElse path.PointCount < 2 Then Exit Sub
            Using p As Pen = CreatePen()
                g.DrawPath(p, path)
            End Using
        End Sub

        Friend Sub DrawLine(ByVal g As Graphics, ByVal p1 As PointF, ByVal p2 As PointF)
            If Not visible Then Exit Sub
            Using p As Pen = CreatePen()
                g.DrawLine(p, p1, p2)
            End Using
        End Sub
    End Class

    ''' <summary>
    ''' An area fill: solid in pColor, hatched in pColor over a clear ground, a gradient from
    ''' pColor to pColor2, or none.
    ''' </summary>
    Public Class Fill
        Public Property pColor As Color
        Public Property pColor2 As Color
        Public Property pType As fillType = fillType.Solid
        Public Property pHatch As HatchStyle = HatchStyle.Horizontal
        Public Property pGradientMode As LinearGradientMode = LinearGradientMode.Horizontal

        Public Sub New(ByVal fillColor As Color)
            pColor = fillColor
            pColor2 = fillColor
        End Sub

        Public Sub New(ByVal fillColor As Color, ByVal fillColor2 As Color, ByVal type As fillType)
            pColor = fillColor
            pColor2 = fillColor2
            pType = type
        End Sub

        Public Sub Draw(ByVal g As Graphics, ByVal rect As RectangleF)
            Using path As New GraphicsPath
                path.AddRectangle(Normalized(rect))
                Draw(g, path)
            End Using
        End Sub

        Public Sub Draw(ByVal g As Graphics, ByVal path As GraphicsPath)
            Dim bounds As RectangleF = path.GetBounds()
            Dim brush As Brush = Nothing
            Select Case pType
                Case fillType.Solid
                    brush = New SolidBrush(pColor)
                Case fillType.Hatch
                    brush = New HatchBrush(pHatch, pColor, System.Drawing.Color.Transparent)
                Case fillType.Gradient
                    If bounds.Width > 0 AndAlso bounds.Height > 0 Then brush = New LinearGradientBrush(bounds, pColor, pColor2, pGradientMode)
            End Select
            If brush Is Nothing Then Exit Sub
            g.FillPath(brush, path)
            brush.Dispose()
        End Sub
    End Class

    ''' <summary>
    ''' Margins of a pane in pixels. A class, so callers change them through BasePane.Margin.
    ''' </summary>
    Public Class PaneMargin
        Public Left, Top, Right, Bottom As Integer
    End Class

    ''' <summary>
    ''' The control's whole drawing area: its fill and border, and the margins around the chart.
    ''' </summary>
    Public Class BasePane
        Public Property Title As String
        Public Property Rect As RectangleF
        Public Property Margin As New PaneMargin
        Public Property Border As New BaseLine(System.Drawing.Color.Black)
        Public Property Fill As New Fill(SystemColors.Control)

        Public Sub New(ByVal paneTitle As String, ByVal paneRect As RectangleF)
            Title = paneTitle
            Rect = paneRect
        End Sub

        Public Sub Draw(ByVal g As Graphics)
            Fill.Draw(g, Rect)
            Dim w As Single = Border.width / 2
            Border.Draw(g, New RectangleF(Rect.X + w, Rect.Y + w, Rect.Width - 2 * w, Rect.Height - 2 * w))
        End Sub
    End Class

    ''' <summary>
    ''' The chart title, written at (Left, Top) of the control, over its fill and border when
    ''' displayBack is set.
    ''' </summary>
    Public Class Title
        Public Property titleText As String
        Public Property titleFont As Font
        Public Property titleColor As Color = System.Drawing.Color.Black
        Public Property Fill As Fill
        Public Property Border As BaseLine
        Public Property displayBack As Boolean
        Public Property Visible As Boolean = True
        Public Property Left As Integer
        Public Property Top As Integer

        Public Sub Draw(ByVal g As Graphics)
            If Not Visible OrElse String.IsNullOrEmpty(titleText) OrElse titleFont Is Nothing Then Exit Sub
            Dim size As SizeF = g.MeasureString(titleText, titleFont)
            Dim box As New RectangleF(Left - 2, Top - 2, size.Width + 4, size.Height + 4)
            If displayBack Then
                If Fill IsNot Nothing Then Fill.Draw(g, box)
                If Border IsNot Nothing Then Border.Draw(g, box)
            End If
            Using b As New SolidBrush(titleColor)
                g.DrawString(titleText, titleFont, b, Left, Top)
            End Using
        End Sub
    End Class

    ''' <summary>
    ''' What both axes share: label font and colour, the number of labels wanted (numLabels), the
    ''' minor divisions between labels (minorScale), the least decimals, and the tick and grid
    ''' lines. A label step is the range over numLabels rounded up to 1, 2 or 5 times a power of
    ''' ten, as the layout does; for example 1000 over 8 labels gives 200.
    ''' </summary>
    Public MustInherit Class ChartAxis
        Public Property axisFont As Font
        Public Property tColor As Color = System.Drawing.Color.Black
        Public Property majorScale As Double
        Public Property minorScale As Double = 1
        Public Property decimals As Integer
        Public Property numLabels As Integer = 8
        Public Property majorTick As BaseLine
        Public Property minorTick As BaseLine
        Public Property majorGrid As BaseLine
        Public Property minorGrid As BaseLine
        Public Property majorTickLength As Integer
        Public Property minorTickLength As Integer

        Public MustOverride Sub Draw(ByVal g As Graphics, ByVal pane As chartDetails)

        Protected Function LabelStep(ByVal range As Double) As Double
            Dim raw As Double = range / Math.Max(numLabels, 1)
            If Not raw > 0 OrElse Double.IsInfinity(raw) Then Return 0
            Dim magnitude As Double = 10 ^ Math.Floor(Math.Log10(raw))
            Dim m As Double = raw / magnitude
            If m > 5 Then
                m = 10
            ElseIf m > 2 Then
                m = 5
            ElseIf m > 1 Then
                m = 2
            End If
            Return m * magnitude
        End Function

        ''' <summary>
        ''' Calls drawTick for every grid value from low to high: minor values every step/minorScale,
        ''' major ones (True) on the multiples of the label step. Labels carry enough decimals for the
        ''' step, and at least the axis decimals.
        ''' </summary>
        Protected Sub ForEachTick(ByVal low As Double, ByVal high As Double, ByVal drawTick As Action(Of Double, Boolean, String))
            Dim stepValue As Double = LabelStep(high - low)
            If stepValue <= 0 Then Exit Sub
            Dim digits As Integer = Math.Max(decimals, CInt(-Math.Floor(Math.Log10(stepValue))))
            Dim fmt As String = If(digits > 0, "#,0." & New String("0"c, digits), "#,0")
            Dim n As Integer = Math.Max(CInt(Math.Round(minorScale)), 1)
            Dim minor As Double = stepValue / n
            Dim k As Long = CLng(Math.Ceiling(low / minor - 0.000001))
            Do While k * minor <= high + minor * 0.000001
                drawTick(k * minor, k Mod n = 0, fmt)
                k += 1
            Loop
        End Sub

        Protected Sub DrawTickLine(ByVal g As Graphics, ByVal major As Boolean, ByVal p1 As PointF, ByVal p2 As PointF, ByVal t1 As PointF, ByVal t2 As PointF)
            Dim grid As BaseLine = If(major, majorGrid, minorGrid)
            Dim tick As BaseLine = If(major, majorTick, minorTick)
            If grid IsNot Nothing Then grid.DrawLine(g, p1, p2)
            If tick IsNot Nothing Then tick.DrawLine(g, t1, t2)
        End Sub

        Protected Sub DrawText(ByVal g As Graphics, ByVal text As String, ByVal x As Single, ByVal y As Single)
            Using b As New SolidBrush(tColor)
                g.DrawString(text, axisFont, b, x, y)
            End Using
        End Sub
    End Class

    ''' <summary>
    ''' The station axis: grid lines across the pane, ticks below it and station labels under the
    ''' major ticks.
    ''' </summary>
    Public Class AxisX
        Inherits ChartAxis

        Public Overrides Sub Draw(ByVal g As Graphics, ByVal pane As chartDetails)
            If pane.scaleX = 0 Then Exit Sub
            Dim bottom As Single = pane.pxTop + pane.paneHeight
            Dim textTop As Single = bottom + Math.Max(majorTickLength, minorTickLength) + 1
            ForEachTick(-pane.offsetX / pane.scaleX, (pane.paneWidth - pane.offsetX) / pane.scaleX,
                Sub(v As Double, major As Boolean, fmt As String)
                    Dim x As Single = CSng(pane.pxLeft + pane.offsetX + v * pane.scaleX)
                    Dim len As Integer = If(major, majorTickLength, minorTickLength)
                    DrawTickLine(g, major, New PointF(x, pane.pxTop), New PointF(x, bottom), New PointF(x, bottom), New PointF(x, bottom + len))
                    If major Then
                        Dim text As String = v.ToString(fmt)
                        DrawText(g, text, x - g.MeasureString(text, axisFont).Width / 2, textTop)
                    End If
                End Sub)
        End Sub
    End Class

    ''' <summary>
    ''' The height axis: grid lines across the pane, ticks left of it and height labels beside the
    ''' major ticks.
    ''' </summary>
    Public Class AxisY
        Inherits ChartAxis

        Public Overrides Sub Draw(ByVal g As Graphics, ByVal pane As chartDetails)
            If pane.scaleY = 0 Then Exit Sub
            Dim bottom As Single = pane.pxTop + pane.paneHeight
            Dim textRight As Single = pane.pxLeft - Math.Max(majorTickLength, minorTickLength) - 1
            ForEachTick(pane.offsetY / pane.scaleY, (pane.offsetY + pane.paneHeight) / pane.scaleY,
                Sub(v As Double, major As Boolean, fmt As String)
                    Dim y As Single = CSng(bottom + pane.offsetY - v * pane.scaleY)
                    Dim len As Integer = If(major, majorTickLength, minorTickLength)
                    DrawTickLine(g, major, New PointF(pane.pxLeft, y), New PointF(pane.pxLeft + pane.paneWidth, y), New PointF(pane.pxLeft - len, y), New PointF(pane.pxLeft, y))
                    If major Then
                        Dim text As String = v.ToString(fmt)
                        Dim size As SizeF = g.MeasureString(text, axisFont)
                        DrawText(g, text, textRight - size.Width, y - size.Height / 2)
                    End If
                End Sub)
        End Sub
    End Class

    ''' <summary>
    ''' How the points of a series are marked and labelled. pointVisible, labelVisible and
    ''' verticalVisible are masks of the profPoint Type bits (for projected features any value
    ''' above 0 shows). labelPosition's units digit places a label around its point: 1-3 above,
    ''' 4-6 level, 7-9 below; 1/4/7 left, 2/5/8 centred, 3/6/9 right. For lines its tens digit
    ''' picks the anchor: 0 start, 1 middle, 2 end.
    ''' </summary>
    Public Class Symbol
        Public Property Type As symbolType
        Public Property Size As Single = 4
        Public Property Border As New BaseLine(System.Drawing.Color.Black)
        Public Property Fill As Fill
        Public Property pointVisible As Integer
        Public Property labelVisible As Integer
        Public Property verticalVisible As Integer
        Public Property Vertical As BaseLine
        Public Property labelFont As New Font("Arial", 8)
        Public Property labelColor As Color = System.Drawing.Color.Black
        Public Property labelBackground As Color = System.Drawing.Color.White
        Public Property labelBorder As Color = System.Drawing.Color.Black
        Public Property labelPrecision As Integer
        Public Property labelBackDisplay As Boolean
        Public Property labelPosition As Integer = esriLabelType.MouseOver
        Public Property labelFromName As Boolean
        Public Property visible As Boolean = True

        Public Sub New(ByVal markerType As symbolType, ByVal markerColor As Color)
            Type = markerType
            Fill = New Fill(markerColor)
            Vertical = New BaseLine(markerColor)
        End Sub

        ''' <summary>
        ''' The marker in the symbol's own shape, size and colours.
        ''' </summary>
        Friend Sub DrawMarker(ByVal g As Graphics, ByVal c As PointF)
            DrawMarker(g, c, Type, Size, Fill.pColor, Border.color)
        End Sub

        Friend Sub DrawMarker(ByVal g As Graphics, ByVal c As PointF, ByVal shape As symbolType, ByVal markerSize As Single, ByVal fillColor As Color, ByVal lineColor As Color)
            Dim s As Single = markerSize / 2
            Dim path As New GraphicsPath
            Dim lines As Boolean = False
            Select Case shape
                Case symbolType.Square
                    path.AddRectangle(New RectangleF(c.X - s, c.Y - s, markerSize, markerSize))
                Case symbolType.Diamond
                    path.AddPolygon(New PointF() {New PointF(c.X, c.Y - s), New PointF(c.X + s, c.Y), New PointF(c.X, c.Y + s), New PointF(c.X - s, c.Y)})
                Case symbolType.Triangle
                    path.AddPolygon(New PointF() {New PointF(c.X, c.Y - s), New PointF(c.X + s, c.Y + s), New PointF(c.X - s, c.Y + s)})
                Case symbolType.TriangleDown
                    path.AddPolygon(New PointF() {New PointF(c.X - s, c.Y - s), New PointF(c.X + s, c.Y - s), New PointF(c.X, c.Y + s)})
                Case symbolType.Star
                    Dim star(9) As PointF
                    For i As Integer = 0 To 9
                        Dim r As Single = If(i Mod 2 = 0, s, s * 0.4F)
                        Dim a As Double = -Math.PI / 2 + i * Math.PI / 5
                        star(i) = New PointF(CSng(c.X + r * Math.Cos(a)), CSng(c.Y + r * Math.Sin(a)))
                    Next
                    path.AddPolygon(star)
                Case symbolType.Cross, symbolType.Plus
                    path.AddLine(c.X - s, c.Y, c.X + s, c.Y)
                    path.StartFigure()
                    path.AddLine(c.X, c.Y - s, c.X, c.Y + s)
                    lines = True
                Case symbolType.XCross
                    path.AddLine(c.X - s, c.Y - s, c.X + s, c.Y + s)
                    path.StartFigure()
                    path.AddLine(c.X - s, c.Y + s, c.X + s, c.Y - s)
                    lines = True
                Case Else
                    path.AddEllipse(c.X - s, c.Y - s, markerSize, markerSize)
            End Select
            If lines Then
                Using p As New Pen(fillColor, Math.Max(1, Border.width))
                    g.DrawPath(p, path)
                End Using
            Else
                Using b As New SolidBrush(fillColor)
                    g.FillPath(b, path)
                End Using
                If Border.visible Then
                    Using p As New Pen(lineColor, Border.width)
                        g.DrawPath(p, path)
                    End Using
                End If
            End If
            path.Dispose()
        End Sub

        ''' <summary>
        ''' Where a label of this text goes around the anchor, gap pixels away from it.
        ''' </summary>
        Friend Function LabelRect(ByVal g As Graphics, ByVal anchor As PointF, ByVal text As String, ByVal gap As Single) As RectangleF
            Dim size As SizeF = g.MeasureString(text, labelFont)
            Dim pos As Integer = labelPosition Mod 10
            If pos < 1 Then pos = esriLabelType.MouseOver
            Dim x As Single = anchor.X + gap
            If (pos - 1) Mod 3 = 0 Then x = anchor.X - gap - size.Width
            If (pos - 1) Mod 3 = 1 Then x = anchor.X - size.Width / 2
            Dim y As Single = anchor.Y + gap
            If (pos - 1) \ 3 = 0 Then y = anchor.Y - gap - size.Height
            If (pos - 1) \ 3 = 1 Then y = anchor.Y - size.Height / 2
            Return New RectangleF(x, y, size.Width, size.Height)
        End Function

        Friend Sub DrawLabel(ByVal g As Graphics, ByVal anchor As PointF, ByVal text As String, ByVal gap As Single)
            If String.IsNullOrEmpty(text) Then Exit Sub
            Dim r As RectangleF = LabelRect(g, anchor, text, gap)
            If labelBackDisplay Then
                Using b As New SolidBrush(labelBackground)
                    g.FillRectangle(b, r)
                End Using
                Using p As New Pen(labelBorder)
                    g.DrawRectangle(p, r.X, r.Y, r.Width, r.Height)
                End Using
            End If
            Using b As New SolidBrush(labelColor)
                g.DrawString(text, labelFont, b, r.Location)
            End Using
        End Sub

        ''' <summary>
        ''' The last definition whose pField is the category, or Nothing.
        ''' </summary>
        Private Function FindDefinition(ByVal category As String, ByVal symCategories As List(Of graphDefinition)) As graphDefinition
            Dim found As graphDefinition = Nothing
            If String.IsNullOrEmpty(category) OrElse symCategories Is Nothing Then Return Nothing
            For Each rec As graphDefinition In symCategories
                If rec.pField = category Then found = rec
            Next
            Return found
        End Function

        Private Function PointHeight(ByVal h As Double, ByVal chartBase As Single) As Double
            Return If(h = NO_DATA, chartBase, h)
        End Function

        ''' <summary>
        ''' Marks each projected feature at its top height (chartBase without one), in its
        ''' category's colours and size when it has one, then labels them.
        ''' </summary>
        Public Sub DrawPoints(ByVal g As Graphics, ByVal pointList As List(Of sPoint), ByVal symCategories As List(Of graphDefinition), ByVal trMatrix As Matrix, ByVal chartBase As Single)
            For i As Integer = pointList.Count - 1 To 0 Step -1
                Dim p As sPoint = pointList(i)
                Dim def As graphDefinition = FindDefinition(p.pCategory, symCategories)
                Dim pt As PointF = ToScreen(trMatrix, p.Station, PointHeight(p.pHeight, chartBase))
                If def Is Nothing Then
                    DrawMarker(g, pt)
                ElseIf def.pSize > 0 Then
                    DrawMarker(g, pt, App.Support.StyleParsingModule.getSymbolType(def.pSymbol), def.pSize, def.pColor, def.pColor2)
                End If
            Next
            DrawLabels(g, pointList, symCategories, trMatrix, chartBase)
        End Sub

        ''' <summary>
        ''' Labels each projected feature at its top height with its description, or with its
        ''' category's label unless labelFromName is set.
        ''' </summary>
        Public Sub DrawLabels(ByVal g As Graphics, ByVal pointList As List(Of sPoint), ByVal symCategories As List(Of graphDefinition), ByVal trMatrix As Matrix, ByVal chartBase As Single)
            If labelVisible <= 0 Then Exit Sub
            For Each p As sPoint In pointList
                Dim def As graphDefinition = FindDefinition(p.pCategory, symCategories)
                Dim text As String = p.Description
                If def IsNot Nothing AndAlso Not labelFromName Then text = def.pLabel
                Dim gap As Single = If(def Is Nothing, Size, def.pSize) / 2
                DrawLabel(g, ToScreen(trMatrix, p.Station, PointHeight(p.pHeight, chartBase)), text, gap)
            Next
        End Sub

        ''' <summary>
        ''' Labels each intersection line with its description at its start, middle or end.
        ''' </summary>
        Public Sub DrawLineLabels(ByVal g As Graphics, ByVal pointList As List(Of sInter), ByVal trMatrix As Matrix, ByVal chartBase As Single)
            If labelVisible <= 0 Then Exit Sub
            For Each rec As sInter In pointList
                If rec.grPath Is Nothing OrElse rec.grPath.PointCount = 0 Then Continue For
                Dim pts() As PointF = rec.grPath.PathPoints
                For k As Integer = 0 To pts.Length - 1
                    pts(k) = ToScreen(trMatrix, pts(k).X, PointHeight(pts(k).Y, chartBase))
                Next
                Dim anchor As PointF = pts(0)
                If labelPosition \ 10 = 2 Then anchor = pts(pts.Length - 1)
                If labelPosition \ 10 = 1 Then
                    Dim total As Double = 0
                    For k As Integer = 1 To pts.Length - 1
                        total += Distance(pts(k - 1), pts(k))
                    Next
                    Dim rest As Double = total / 2
                    For k As Integer = 1 To pts.Length - 1
                        Dim d As Double = Distance(pts(k - 1), pts(k))
                        If d > 0 AndAlso rest <= d Then
                            anchor = New PointF(CSng(pts(k - 1).X + (pts(k).X - pts(k - 1).X) * rest / d), CSng(pts(k - 1).Y + (pts(k).Y - pts(k - 1).Y) * rest / d))
                            Exit For
                        End If
                        rest -= d
                    Next
                End If
                DrawLabel(g, anchor, rec.Description, 0)
            Next
        End Sub

        Private Shared Function Distance(ByVal a As PointF, ByVal b As PointF) As Double
            Return Math.Sqrt((b.X - a.X) ^ 2 + (b.Y - a.Y) ^ 2)
        End Function

        ''' <summary>
        ''' Marks a point intersection at the first point of its path, in its own colour when the
        ''' layer's colours are used, with its description as label.
        ''' </summary>
        Public Sub DrawInterPoint(ByVal g As Graphics, ByVal rec As sInter, ByVal trMatrix As Matrix, ByVal chartBase As Single, ByVal layerSymbol As Boolean)
            If rec.grPath Is Nothing OrElse rec.grPath.PointCount = 0 Then Exit Sub
            Dim p0 As PointF = rec.grPath.PathPoints(0)
            Dim pt As PointF = ToScreen(trMatrix, p0.X, PointHeight(p0.Y, chartBase))
            If labelVisible > 0 Then DrawLabel(g, pt, rec.Description, Size / 2)
            DrawMarker(g, pt, Type, Size, If(layerSymbol, System.Drawing.Color.FromArgb(rec.Color), Fill.pColor), Border.color)
        End Sub

        Private Function LabelPointText(ByVal p As profPoint, ByVal text As String) As String
            If text <> String.Empty Then Return text
            If p.Height = NO_DATA Then Return "No Data"
            Return p.Height.ToString("F" & labelPrecision)
        End Function

        ''' <summary>
        ''' Marks the label points of a profile and labels them with the text given, or with their
        ''' heights when it is empty.
        ''' </summary>
        Public Sub DrawLabelPoints(ByVal g As Graphics, ByVal pointList As List(Of profPoint), ByVal trMatrix As Matrix, ByVal chartBase As Single, ByVal text As String)
            For Each p As profPoint In pointList
                Dim pt As PointF = ToScreen(trMatrix, p.Station, PointHeight(p.Height, chartBase))
                DrawLabel(g, pt, LabelPointText(p, text), Size / 2)
                DrawMarker(g, pt)
            Next
        End Sub

        ''' <summary>
        ''' True when the screen point lies on the marker or label of one of the label points (the
        ''' last drawn first); label.labelIndex then tells which.
        ''' </summary>
        Public Function hitTest(ByVal screenPoint As Point, ByVal g As Graphics, ByVal pointList As List(Of profPoint), ByVal trMatrix As Matrix, ByRef label As labelDetails) As Boolean
            For i As Integer = pointList.Count - 1 To 0 Step -1
                Dim p As profPoint = pointList(i)
                Dim pt As PointF = ToScreen(trMatrix, p.Station, PointHeight(p.Height, 0))
                Dim s As Single = Size / 2 + 2
                Dim marker As New RectangleF(pt.X - s, pt.Y - s, 2 * s, 2 * s)
                If marker.Contains(screenPoint) OrElse LabelRect(g, pt, LabelPointText(p, String.Empty), Size / 2).Contains(screenPoint) Then
                    If label Is Nothing Then label = New labelDetails
                    label.labelIndex = i
                    Return True
                End If
            Next
            Return False
        End Function
    End Class
End Namespace
