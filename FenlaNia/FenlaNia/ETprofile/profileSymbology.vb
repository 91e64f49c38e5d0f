' Draws the parts of a profile chart onto a GDI+ Graphics: sampled profiles, per-station bars and
' lines, labels, intersection points and visibility segments. It holds one shared line, fill and
' symbol, which the draw methods use in turn. Heights in data units go through the caller's
' matrix, and a height equal to NO_DATA is drawn at chartBase. Every draw method returns at once
' when visible is False and discards any exception. DrawBars and DrawLines change the shared line
' and fill for each category and then put them back, while DrawVisibility sets the line from the
' application settings.
Imports System.Data.OleDb
Imports ESRI.ArcGIS
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geodatabase
Imports FenlaNia.prjElevationTool
Imports App.Support

Namespace FenlaNia.ETprofile
    ''' <summary>
    ''' Class holding the symbology and functions to draw profile points, bars, lines and labels
    ''' </summary>
    Public Class profileSymbology
        Protected _name As String
        Protected _type As String
        ''' <summary>
        ''' The shared pen: DrawBars, DrawLines and DrawVisibility change its colour, width or style
        ''' while they draw.
        ''' </summary>
        Protected _line As BaseLine
        Protected _fill As Fill
        ''' <summary>
        ''' Neither constructor sets this, so it must be assigned before any method that uses it;
        ''' otherwise the exception is discarded and the rest of that draw is skipped.
        ''' </summary>
        Protected _symbol As Symbol
        Protected _visible As Boolean
        Protected _labelPoints As Boolean
        ''' <summary>
        ''' Passed to the symbol's DrawInterPoint by DrawPointInter; it is not read anywhere else
        ''' here.
        ''' </summary>
        Protected _layerSymbol As Boolean
        'Just a name
        Public Sub New(ByVal name As String)
            _name = name
            _visible = True
        End Sub
        'Name, line and fill of the symbology
        Public Sub New(ByVal name As String, ByVal line As BaseLine, ByVal fill As Fill)
            _name = name
            _line = line
            _fill = fill
            _visible = True
        End Sub
        'Symbol name
        Public Property Name() As String
            Get
                Return _name
            End Get
            Set(ByVal value As String)
                _name = value
            End Set
        End Property
        'Symbol Type
        Public Property Type() As String
            Get
                Return _type
            End Get
            Set(ByVal value As String)
                _type = value
            End Set
        End Property
        'base line 
        Public Property line() As BaseLine
            Get
                Return _line
            End Get
            Set(ByVal value As BaseLine)
                _line = value
            End Set
        End Property
        'fill
        Public Property fill() As Fill
            Get
                Return _fill
            End Get
            Set(ByVal value As Fill)
                _fill = value
            End Set
        End Property
        'Symbol
        Public Property symbol() As Symbol
            Get
                Return _symbol
            End Get
            Set(ByVal value As Symbol)
                _symbol = value
            End Set
        End Property
        Public Property visible() As Boolean
            Get
                Return _visible
            End Get
            Set(ByVal value As Boolean)
                _visible = value
            End Set
        End Property

        Public Property labelPoints() As Boolean
            Get
                Return _labelPoints
            End Get
            Set(ByVal value As Boolean)
                _labelPoints = value
            End Set
        End Property
        Public Property layerSymbol() As Boolean
            Get
                Return _layerSymbol
            End Get
            Set(ByVal value As Boolean)
                _layerSymbol = value
            End Set
        End Property
        ''' <summary>
        ''' Hands the whole point list to the symbol when this symbology is visible.
        ''' </summary>
        Public Sub DrawPoints(ByVal g As System.Drawing.Graphics, ByRef pointList As List(Of sPoint), ByRef symCategories As List(Of graphDefinition), ByRef trMatrix As System.Drawing.Drawing2D.Matrix, ByRef chartBase As Single)
            Try
                If visible = False Then Exit Sub
                Me._symbol.DrawPoints(g, pointList, symCategories, trMatrix, chartBase)
            Catch ex As Exception

            End Try

        End Sub
        ''' <summary>
        ''' Draws a sampled profile as the layout does: the fill down to chartBase, the line (a
        ''' station without data drops it to chartBase), then, while the symbol is visible, for each
        ''' point whose Type bits all lie in a mask, the vertical down to chartBase, the label and
        ''' the marker. The masks already tell point profiles apart, so the type is not needed.
        ''' </summary>
        Public Sub DrawProfile(ByVal g As Graphics, ByRef pointList As List(Of profPoint), ByRef trMatrix As Drawing2D.Matrix, ByRef chartBase As Single, ByVal pType As String)
            Try
                ' An empty list draws nothing, so no path is built and the bounds checks below
                ' stay safe.
                If _visible = False OrElse pointList.Count = 0 Then Exit Sub
                Dim pts As New List(Of PointF)
                Dim gap As Boolean = False
                ' Example with stations 0, 10, 20 and 30 at heights 5, NO_DATA, NO_DATA and 7
                ' gives (0,5), (0,base), (10,base), (20,base), (30,base), (30,7), so the line
                ' drops straight down after the last good point and rises straight up at the next
                ' one.
                For i As Integer = 0 To pointList.Count - 1
                    Dim p As profPoint = pointList(i)
                    If p.Height = NO_DATA Then
                        ' The drop is added only for the first point of a gap, and never at i = 0,
                        ' because there is no earlier point to drop from.
                        If i > 0 AndAlso Not gap Then pts.Add(New PointF(pointList(i - 1).Station, chartBase))
                        pts.Add(New PointF(p.Station, chartBase))
                        gap = True
                    Else
                        If gap Then pts.Add(New PointF(p.Station, chartBase))
                        pts.Add(New PointF(p.Station, p.Height))
                        gap = False
                    End If
                Next
                ' A single vertex cannot form a polygon or a line, so a one-point profile draws
                ' only its markers.
                If pts.Count > 1 Then
                    Dim area As New List(Of PointF)(pts)
                    ' Closing the area along chartBase, from the last X back to the first X, makes
                    ' the fill run from the profile down to the base.
                    area.Add(New PointF(pts(pts.Count - 1).X, chartBase))
                    area.Add(New PointF(pts(0).X, chartBase))
                    Dim fillPath As New Drawing2D.GraphicsPath
                    fillPath.AddPolygon(area.ToArray)
                    fillPath.Transform(trMatrix)
                    _fill.Draw(g, fillPath)
                    Dim linePath As New Drawing2D.GraphicsPath
                    linePath.AddLines(pts.ToArray)
                    linePath.Transform(trMatrix)
                    _line.Draw(g, linePath)
                End If
                ' The fill and the line are drawn even when the symbol is missing or hidden; only
                ' the per-point passes stop here.
                If _symbol Is Nothing OrElse _symbol.visible = False Then Exit Sub
                ' Verticals first, then labels, then markers, so markers lie on top.
                For pass As Integer = 0 To 2
                    For Each p As profPoint In pointList
                        ' Type 0 is skipped because 0 And any mask equals 0, so without this check
                        ' it would pass every mask test.
                        If p.Type = 0 Then Continue For
                        Dim pt As PointF = ToScreen(trMatrix, p.Station, If(p.Height = NO_DATA, chartBase, p.Height))
                        ' All set bits of Type must lie in the mask: Type 6 with mask 7 gives 6
                        ' And 7 = 6 and is drawn, but with mask 5 gives 4 and is skipped.
                        If pass = 0 AndAlso (p.Type And _symbol.verticalVisible) = p.Type Then
                            _symbol.Vertical.DrawLine(g, pt, ToScreen(trMatrix, p.Station, chartBase))
                        ElseIf pass = 1 AndAlso (p.Type And _symbol.labelVisible) = p.Type Then
                            ' For example, labelPrecision 2 makes the format "F2", so a height of
                            ' 12.3 reads "12.30"; the label is offset by half the symbol size.
                            _symbol.DrawLabel(g, pt, If(p.Height = NO_DATA, "No Data", p.Height.ToString("F" & _symbol.labelPrecision)), _symbol.Size / 2)
                        ElseIf pass = 2 AndAlso (p.Type And _symbol.pointVisible) = p.Type Then
                            _symbol.DrawMarker(g, pt)
                        End If
                    Next
                Next
            Catch ex As Exception

            End Try
        End Sub
        ''' <summary>
        ''' Draws one bar per station, from the stream height to the bank height, and then hands the
        ''' labels to the symbol.
        ''' </summary>
        Public Sub DrawBars(ByVal g As Graphics, ByRef pointList As List(Of sPoint), ByRef symCategories As List(Of graphDefinition), ByRef trMatrix As Drawing2D.Matrix, ByRef chartBase As Single)
            Try
                If _visible = False Then Exit Sub
                Dim rectSize As Single
                rectSize = 10
                ' Walks the list from last to first, so earlier stations are painted over later
                ' ones.
                For i = pointList.Count - 1 To 0 Step -1
                    Dim record As New sPoint
                    record = pointList.Item(i)
                    rectSize = 10
                    ' The fill and line are shared objects that the category override below
                    ' changes, so their settings are saved here and put back at Restore for every
                    ' point.
                    Dim bckColor As Color = _fill.pColor
                    Dim bckFilltype As fillType = _fill.pType
                    Dim bckLineColor As Color = _line.color
                    Dim bckLineWidth As Single = _line.width
                    'Override the sPoint's category color selection
                    If record.pCategory <> String.Empty Then
                        Dim SearchString As String = record.pCategory
                        ' Every matching category is applied, so when several share the same field
                        ' the last one in the list wins.
                        For Each rec In symCategories
                            If rec.pField = SearchString Then
                                ' The category size acts as a half-width: pSize 4 gives a bar 8
                                ' units wide, and pSize 0 gives 0, which hides the bar.
                                rectSize = rec.pSize * 2
                                _fill.pColor = rec.pColor
                                _fill.pType = fillType.Solid
                                _line.color = rec.pColor2
                                _line.width = 1
                            End If
                        Next
                    End If
                    ' A category size of zero or less hides the bar; the shared fill and line are
                    ' still restored.
                    If rectSize <= 0 Then GoTo Restore
                    'Draw a line for a bar represent the stream height
                    Dim ln As New Drawing2D.GraphicsPath
                    'Draw the bar representing the height of  the stream bed
                    Dim streamHeight As Single
                    If record.pHeight <> NO_DATA Then streamHeight = record.pHeight Else streamHeight = chartBase
                    'Draw a bar representing the banktop height
                    Dim bankHeight As Single
                    If record.bHeight <> NO_DATA Then bankHeight = record.bHeight Else bankHeight = chartBase
                    ln.AddLine(record.Station, streamHeight, record.Station, bankHeight)
                    ln.Transform(trMatrix)
                    Dim heightDif As Single
                    ' The difference is taken after the transform, so it is in screen units: if
                    ' the stream maps to y 80 and the bank to y 120, heightDif is 40.
                    heightDif = ln.PathPoints(1).Y - ln.PathPoints(0).Y
                    Dim rectF As RectangleF
                    Dim goodRect As Boolean
                    goodRect = True
                    Select Case heightDif

                        ' If both heights have data and map to the same screen Y, goodRect is
                        ' False and only the restore runs; when both are NO_DATA both sit at
                        ' chartBase, so the square is centred on the base.
                        Case 0
                            'If both bank and streambed are contant the use a squar symbol centered on the stream height
                            If record.pHeight = NO_DATA And record.bHeight = NO_DATA Then
                                rectF = New RectangleF(ln.PathPoints(0).X - rectSize / 2, ln.PathPoints(0).Y - rectSize / 2, rectSize, rectSize)
                            Else 'No rectangle to draw (only a line)
                                goodRect = False
                            End If
                        Case Else 'Symbol is a rectangle
                            ' The rectangle is centred on the station and runs from the
                            ' transformed stream height over heightDif.
                            rectF = New RectangleF(ln.PathPoints(0).X - rectSize / 2, ln.PathPoints(0).Y, rectSize, heightDif)
                    End Select
                    ln.Dispose()

                    If goodRect = True Then
                        _fill.Draw(g, rectF)
                        Me._line.Draw(g, rectF)
                    End If
Restore:
                    _fill.pColor = bckColor
                    _fill.pType = bckFilltype
                    _line.color = bckLineColor
                    _line.width = bckLineWidth
                Next i
                ' Labels are drawn after all bars so that no bar covers them.
                Me._symbol.DrawLabels(g, pointList, symCategories, trMatrix, chartBase)
            Catch ex As Exception

            End Try

        End Sub

        ''' <summary>
        ''' Draws one vertical line per station, from the stream height to the bank height, with
        ''' per-category colour, width and dash style, and then the labels.
        ''' </summary>
        Public Sub DrawLines(ByVal g As System.Drawing.Graphics, ByRef pointList As List(Of sPoint), ByRef symCategories As List(Of graphDefinition), ByRef trMatrix As System.Drawing.Drawing2D.Matrix, ByRef chartBase As Single)
            Try
                If visible = False Then Exit Sub
                'Draw a line for each break in the path
                Dim defColor As Color = _line.color
                ' The defaults are captured once before the loop and restored for each point and
                ' after the loop.
                Dim defLineWidth As Single = _line.width
                Dim defLineStyle As Drawing2D.DashStyle = _line.style
                ' The defaults are set again at the start of each point, so a category override
                ' never carries over to the next station.
                For i = pointList.Count - 1 To 0 Step -1
                    _line.color = defColor
                    _line.width = defLineWidth
                    _line.style = defLineStyle

                    Dim record As New sPoint
                    record = pointList.Item(i)
                    'Determine if the point is part of a category set
                    If record.pCategory <> String.Empty Then
                        Dim SearchString As String = record.pCategory
                        Dim aRecord As New graphDefinition
                        ' As in DrawBars, the last matching category sets the line.
                        For Each aRecord In symCategories
                            If aRecord.pField = SearchString Then
                                _line.color = aRecord.pColor
                                _line.width = aRecord.pSize
                                _line.style = getDashStyle(aRecord.lineType)
                            End If
                        Next
                    End If
                    'If the line width is 0 (transparent) then skip it
                    If _line.width > 0 Then
                        Dim linePath As New Drawing2D.GraphicsPath
                        Dim streamHeight As Single
                        If record.pHeight <> NO_DATA Then streamHeight = record.pHeight Else streamHeight = chartBase
                        Dim bankHeight As Single
                        If record.bHeight <> NO_DATA Then bankHeight = record.bHeight Else bankHeight = chartBase
                        linePath.AddLine(record.Station, streamHeight, record.Station, bankHeight)
                        linePath.Transform(trMatrix)
                        Dim lineLength As Single
                        ' Unlike DrawBars, the test is made in data units, before the transform.
                        lineLength = streamHeight - bankHeight
                        Dim lFPath As New Drawing2D.GraphicsPath
                        Dim goodLine As Boolean
                        goodLine = True
                        Select Case lineLength

                            Case 0
                                'If both bank and streambed are contant the use a short line centered on the stream height
                                If record.pHeight = NO_DATA And record.bHeight = NO_DATA Then
                                    ' Both path points are the same screen point, so this draws a
                                    ' short vertical mark whose length is the line width: width 4
                                    ' runs from y minus 2 to y plus 2.
                                    lFPath.AddLine(linePath.PathPoints(0).X, linePath.PathPoints(0).Y - line.width / 2, linePath.PathPoints(1).X, linePath.PathPoints(1).Y + line.width / 2)
                                Else 'No line to draw
                                    goodLine = False
                                End If
                            Case Else
                                ' Otherwise the transformed stream-to-bank segment is copied
                                ' unchanged into the path that is drawn.
                                lFPath.AddPath(linePath, False)
                        End Select

                        If goodLine = True Then line.Draw(g, lFPath)
                        lFPath.Dispose()
                        linePath.Dispose()
                    End If
                Next

                'restore the default line settings

                For Each pt In pointList
                Next pt

                _line.color = defColor
                _line.width = defLineWidth
                _line.style = defLineStyle
                ' Called after the defaults are put back.
                _symbol.DrawLabels(g, pointList, symCategories, trMatrix, chartBase)
            Catch ex As Exception

            End Try
        End Sub
        ''' <summary>
        ''' Draws the caller's path with the shared line; no transform is applied here.
        ''' </summary>
        Public Sub DrawPathInter(ByVal g As System.Drawing.Graphics, ByRef grPath As System.Drawing.Drawing2D.GraphicsPath, ByRef trMatrix As System.Drawing.Drawing2D.Matrix)
            Try
                If visible = False Then Exit Sub
                Me.line.Draw(g, grPath)
            Catch ex As Exception

            End Try

        End Sub
        Public Sub DrawLabelInter(ByVal g As System.Drawing.Graphics, ByRef pointList As List(Of sInter), ByRef trMatrix As System.Drawing.Drawing2D.Matrix, ByRef chartBase As Single)
            Try
                If _visible = False Then Exit Sub
                ' The whole intersection list goes to the symbol, which places the labels against
                ' chartBase.
                symbol.DrawLineLabels(g, pointList, trMatrix, chartBase)

            Catch ex As Exception
            End Try

        End Sub
        Public Sub DrawPointInter(ByVal g As System.Drawing.Graphics, ByRef lRecord As sInter, ByRef trMatrix As System.Drawing.Drawing2D.Matrix, ByRef chartBase As Single)
            Try
                If _visible = False Then Exit Sub
                ' The layer-symbol flag lets the symbol choose how to draw the intersection point.
                symbol.DrawInterPoint(g, lRecord, trMatrix, chartBase, _layerSymbol)
            Catch ex As Exception
            End Try

        End Sub
        ''' <summary>
        ''' Draws one visibility segment in a colour picked by its description, then, if the
        ''' settings allow it, the segment's break lines.
        ''' </summary>
        Public Sub DrawVisibility(ByVal g As System.Drawing.Graphics, ByRef vSegment As sVisibility, ByRef trMatrix As System.Drawing.Drawing2D.Matrix)
            Try
                If _visible = False Then GoTo Complete
                'Draw the line
                Dim bPath As New System.Drawing.Drawing2D.GraphicsPath
                bPath.AddLines(vSegment.pList.ToArray)
                bPath.Transform(trMatrix)
                ' Width and dash style come from the application settings and stay on the shared
                ' line after the call returns.
                line.width = My.Settings.VisLineWidth
                line.style = getDashStyle(My.Settings.VisLineStyle)
                ' The description is compared with three resource strings: the first two draw the
                ' segment in the visible or the invisible colour, the third only sets the no-data
                ' colour, and any other description draws nothing and leaves the colour as it was.
                If vSegment.Description = ResourceStrings.GetString(50878) Then
                    line.color = My.Settings.VisColorVisible
                    line.Draw(g, bPath)

                ElseIf vSegment.Description = ResourceStrings.GetString(50906) Then
                    line.color = My.Settings.VisColorInvisible
                    line.Draw(g, bPath)
                Else
                    If vSegment.Description = ResourceStrings.GetString(50893) Then line.color = My.Settings.VisColorNoData
                End If
                ' The break lines need the settings switch and at least two points in vList; a
                ' null list or one with one or no points ends the call.
                If My.Settings.VisDrawBreaklines = False Then Exit Sub
                Dim breakPath As New System.Drawing.Drawing2D.GraphicsPath
                If vSegment.vList Is Nothing Then Exit Sub
                If vSegment.vList.Count <= 1 Then Exit Sub
                'Draw the left and right bank lines
                breakPath.AddLines(vSegment.vList.ToArray)
                breakPath.Transform(trMatrix)
                ' The break lines use width 1 and whatever colour the branch above left on the
                ' line.
                line.width = 1
                line.Draw(g, breakPath)
Complete:
                Exit Sub
            Catch ex As Exception

            End Try

        End Sub

    End Class
End Namespace
