Imports System.Drawing
Imports System.IO
Imports System.Reflection
Imports App.Support
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports FenlaNia
Imports FenlaNia.ETprofile
Imports NetTopologySuite.Features
Imports Xunit
Imports Helpers = FenlaNia.ETHelperFunctions
Imports Nts = NetTopologySuite.Geometries

''' <summary>
''' Sight lines: sampling surfaces made here (an ASCII grid, a TIN folder, an ET TIN), the
''' sight-line tools on a map, visibility zones and profile statistics.
''' </summary>
Public Class ProfileTests
    Implements IDisposable

    Private ReadOnly m_dir As String = Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), "pf" & Guid.NewGuid().ToString("N"))).FullName
    Private ReadOnly m_app As New MxApplication
    Private ReadOnly nd As Double = -1000000000.0

    Private ReadOnly Property Map() As Map
        Get
            Return CType(CType(m_app.Document, IMxDocument).FocusMap, Map)
        End Get
    End Property

    Public Sub New()
        Helpers.m_App = m_app
        ' 5 x 2 cells of 10 from (0,0); rows from the top; the last column holds no data.
        File.WriteAllText(IO.Path.Combine(m_dir, "dem.asc"), "ncols 5" & vbLf & "nrows 2" & vbLf & "xllcorner 0" & vbLf & "yllcorner 0" & vbLf &
                          "cellsize 10" & vbLf & "NODATA_value -9999" & vbLf & "1 2 3 4 -9999" & vbLf & "1 2 3 4 -9999" & vbLf)
        File.WriteAllText(IO.Path.Combine(m_dir, "dem.prj"), LayerQueryTests.Utm)
        Dim r As New RasterLayer
        r.CreateFromFilePath(IO.Path.Combine(m_dir, "dem.asc"))
        Map.AddLayer(r)
        ' A TIN folder and an ET TIN of two triangles over 0..100: height = x.
        Dim tin As New TaldeLia.clsTin()
        tin.createTin(TinTests.WritePointFile({{0, 0, 0}, {100, 0, 100}, {100, 100, 100}, {0, 100, 0}}))
        Directory.CreateDirectory(IO.Path.Combine(m_dir, "surf"))
        tin.writeTin(IO.Path.Combine(m_dir, "surf"))
        Map.AddLayer(New TinLayer With {.Name = "surf", .Dataset = CType(New TinWorkspaceFactory().OpenFromFile(m_dir, 0), ITinWorkspace).OpenTin("surf")})
        Dim ring = Function(c As Double()) New Nts.Polygon(New Nts.LinearRing(Enumerable.Range(0, 4).Select(Function(k) New Nts.CoordinateZ(c(3 * (k Mod 3)), c(3 * (k Mod 3) + 1), c(3 * (k Mod 3) + 2))).ToArray))
        NetTopologySuite.IO.Esri.Shapefile.WriteAllFeatures({ring({0, 0, 0, 100, 0, 100, 100, 100, 100}), ring({0, 0, 0, 100, 100, 100, 0, 100, 0})}.Select(
            Function(g) CType(New Feature(g, New AttributesTable From {{"STIN_ID", 1}, {"A", 0.0}}), NetTopologySuite.Features.IFeature)), IO.Path.Combine(m_dir, "ettin.shp"))
        File.WriteAllText(IO.Path.Combine(m_dir, "ettin.prj"), LayerQueryTests.Utm)
        Map.AddLayer(New FeatureLayer With {.Name = "ettin", .FeatureClass = CType(New ShapefileWorkspaceFactory().OpenFromFile(m_dir, 0), IFeatureWorkspace).OpenFeatureClass("ettin")})
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If CoreHolder.g_frmParent IsNot Nothing Then CoreHolder.g_frmParent.Dispose()
        CoreHolder.g_frmParent = Nothing
        CoreHolder.RasterStartPoint = Nothing
        CoreHolder.RasterEndPoint = Nothing
        CoreHolder.g_strActiveLayer = String.Empty
    End Sub

    Private Shared Function Pt(x As Double, y As Double) As IPoint
        Dim p As New ESRI.ArcGIS.Geometry.Point
        p.PutCoords(x, y)
        Return p
    End Function

    Private Shared Function Line(ParamArray xy As Double()) As IPolyline
        Dim l As New Polyline
        For i = 0 To xy.Length - 1 Step 2
            l.AddPoint(Pt(xy(i), xy(i + 1)))
        Next
        Return l
    End Function

    Private Function Sampled(layer As String, l As IPolyline) As List(Of profPoint)
        CoreHolder.g_strActiveLayer = layer
        Assert.Empty(Dialogs.Dismissing(Sub() ProfileGeometry.ET_DrawProfile(l, GlobalStrings.g_fprofile_strDisplayType_3D)))
        Return CType(CoreHolder.g_frmParent.cControl.ColProfiles(layer), Profile).pointList
    End Function

    Private Shared Function Prof(ParamArray sh As Double()) As Profile
        Dim p As New Profile With {.Name = "dem.asc"}
        For i = 0 To sh.Length - 1 Step 2
            p.pointList.Add(New profPoint With {.Station = sh(i), .Height = sh(i + 1)})
        Next
        Return p
    End Function

    <Fact>
    Public Sub SamplingFollowsTheSurfaceAtItsStepAndVertices()
        ' Grid: cells of 10; stations from the start; no data in the empty column and off the grid;
        ' bit 1 on the three vertices.
        Dim pts = Sampled("dem.asc", Line(5, 15, 35, 15, 65, 15))
        Assert.Equal({0.0, 10, 20, 30, 40, 50, 60}, pts.Select(Function(p) p.Station))
        Assert.Equal({1.0, 2, 3, 4, nd, nd, nd}, pts.Select(Function(p) p.Height))
        Assert.Equal({1, 0, 0, 1, 0, 0, 1}, pts.Select(Function(p) p.Type))
        ' A redraw replaces the profile of the same surface.
        Assert.Equal(2, Sampled("dem.asc", Line(5, 5, 15, 5)).Count)
        Assert.Equal(1, CoreHolder.g_frmParent.cControl.ColProfiles.Count)

        ' The step: the cell size on the grid, the point spacing of a TIN (or SampleDistance with
        ' TinUseSample); no surface outside the data or for a layer that is none.
        Assert.Equal(10.0, ProfileGeometry.ET_GfenlaNiaHorizontalResolution("dem.asc", Pt(5, 15)))
        Assert.Equal(100.0, ProfileGeometry.ET_GfenlaNiaHorizontalResolution("surf", Pt(50, 50)))
        Assert.Equal(nd, ProfileGeometry.ET_GfenlaNiaHorizontalResolution("dem.asc", Pt(70, 15)))
        Assert.Equal(nd, ProfileGeometry.ET_GfenlaNiaHorizontalResolution("nothing", Pt(5, 15)))

        ' TIN folder and ET TIN: linear within the triangles (height = x).
        Global.My.Settings.TinUseSample = True
        Global.My.Settings.SampleDistance = 20
        Try
            For Each layer In {"surf", "ettin"}
                pts = Sampled(layer, Line(10, 50, 90, 50, 90, 130))
                Assert.Equal({0.0, 20, 40, 60, 80, 100, 120, 140, 160}, pts.Select(Function(p) p.Station))
                Assert.Equal({10.0, 30, 50, 70, 90, 90, 90, nd, nd}, pts.Select(Function(p) Math.Round(p.Height, 6)))
            Next
        Finally
            Global.My.Settings.TinUseSample = False
            Global.My.Settings.SampleDistance = 100
        End Try
    End Sub

    <Fact>
    Public Sub SightLineToolsDrawMarkersAndTheProfile()
        ' The map shows 0..50 x 0..20 in 500 x 200 pixels: a pixel is 0.1 map units.
        Map.Screen.Transformation.Fit(New Envelope With {.XMin = 0, .YMin = 0, .XMax = 50, .YMax = 20}, 500, 200)
        CoreHolder.g_strActiveLayer = "dem.asc"
        Dim line As New ETS_DrawVisLine, observer As New ETS_DrawVisObserver
        line.OnCreate(m_app)
        observer.OnCreate(m_app)
        Assert.True(line.Enabled AndAlso observer.Enabled)
        Dim tags = Function() Map.Elements.Select(Function(e) CType(e, IElementProperties2).CustomProperty.ToString & "@" & e.Geometry.Envelope.XMin).ToList()
        Assert.Empty(Dialogs.Dismissing(Sub()
                                            line.OnClick()
                                            line.OnMouseDown(1, 0, 50, 50)
                                            line.OnMouseMove(1, 0, 200, 50)
                                            line.OnMouseUp(1, 0, 350, 50)
                                        End Sub))
        Assert.Equal({GlobalStrings.embStartPointCustomProperty & "@5", GlobalStrings.embEndPointCustomProperty & "@35"}, tags())
        Dim chart = CoreHolder.g_frmParent.cControl
        Assert.Equal({1.0, 2, 3, 4}, CType(chart.ColProfiles("dem.asc"), Profile).pointList.Select(Function(p) p.Height))
        Assert.NotEmpty(chart.visCollection)

        ' The observer moves to the second cell; its marker is replaced and the profile redrawn.
        Assert.Empty(Dialogs.Dismissing(Sub() observer.OnMouseDown(1, 0, 150, 50)))
        Assert.Equal({GlobalStrings.embEndPointCustomProperty & "@35", GlobalStrings.embStartPointCustomProperty & "@15"}, tags())
        Assert.Equal({2.0, 3, 4}, CType(chart.ColProfiles("dem.asc"), Profile).pointList.Select(Function(p) p.Height))

        ' Dragging the target marker redraws; deleting it forgets the target.
        Dim target = Map.Elements(0)
        target.Geometry = Pt(25, 15)
        Map.UpdateElement(target)
        Assert.Equal({2.0, 3}, CType(chart.ColProfiles("dem.asc"), Profile).pointList.Select(Function(p) p.Height))
        Map.DeleteElement(target)
        Assert.Null(CoreHolder.RasterEndPoint)

        ' Off the surface the tools refuse with a message and leave the markers.
        Dim seen = Dialogs.Dismissing(Sub() observer.OnMouseDown(1, 0, 600, 50))
        Assert.Equal(1, seen.Count)
        Assert.Contains(GlobalStrings.ET_InvalidResolutionString, seen(0))
        Assert.Single(Map.Elements)
    End Sub

    <Fact>
    Public Sub ARidgeHidesWhatLiesBehindIt()
        Dim chart As New chartControl With {.chartPane = New chartDetails}
        Dim zones = Function() chart.visCollection.Cast(Of sVisibility)().ToList()
        ' Observer 1 above 100; a ridge of 120 at 2000 hides 3000, the hill at 4000 shows again
        ' from the ray over the ridge (y = 101 + 0.0095 x meets the slope at 3326).
        chart.BuildVisibility(Prof(0, 100, 1000, 100, 2000, 120, 3000, 100, 4000, 200))
        Assert.Equal({ChartConstants.ES_LINESIGHT, ChartConstants.ES_LINEOBSTRUCT, ChartConstants.ES_LINESIGHT}, zones().Select(Function(z) z.Description))
        Assert.Equal(3326.0, zones()(1).pList.Last().X, 0)
        Assert.Equal(3000.0, zones()(1).pList(1).X)

        ' On flat ground all is seen, unless the earth's curvature (map in metres) drops it
        ' behind the horizon, here past 4000 for an eye 1 above the ground.
        Dim flat = Prof(Enumerable.Range(0, 11).SelectMany(Function(k) New Double() {k * 1000, 100}).ToArray)
        chart.BuildVisibility(flat)
        Assert.Equal({ChartConstants.ES_LINESIGHT}, zones().Select(Function(z) z.Description))
        Global.My.Settings.VisEarthCurv = True
        Try
            chart.BuildVisibility(flat)
        Finally
            Global.My.Settings.VisEarthCurv = False
        End Try
        Assert.Equal({ChartConstants.ES_LINESIGHT, ChartConstants.ES_LINEOBSTRUCT}, zones().Select(Function(z) z.Description))
        Assert.Contains(4000.0F, zones()(0).pList.Select(Function(p) p.X))
        Assert.Contains(5000.0F, zones()(1).pList.Select(Function(p) p.X))
        Assert.DoesNotContain(5000.0F, zones()(0).pList.Select(Function(p) p.X))
    End Sub

    <Fact>
    Public Sub AFlatProfileGetsAHeightScale()
        ' All heights equal: the vertical range still spans them, with a finite scale.
        Using main As New frmETS_Profile
            main.ShowProfile(Prof(0, 250, 100, 250, 200, 250), Nothing)
            Dim pane = main.cControl.chartPane
            Assert.True(pane.yMin < 250 AndAlso pane.yMax > 250 AndAlso pane.scaleY > 0, pane.yMin & ".." & pane.yMax & " " & pane.scaleY)
        End Using
    End Sub

    <Fact>
    Public Sub CategoryStylesStayWithTheirPoints()
        ' Bars and vertical lines of features, drawn from the last point to the first: a category
        ' (bar width 2 x size, line width = size) styles only its own point, and one of size 0
        ' hides its bar without leaving its colours to the next.
        Dim sym As New profileSymbology("f", New BaseLine(Color.Black), New Fill(Color.Blue)) With {.symbol = New Symbol(symbolType.Circle, Color.Black)}
        Dim cats As New List(Of graphDefinition) From {
            New graphDefinition With {.pField = "thin", .pSize = 2, .pColor = Color.Red, .pColor2 = Color.Red},
            New graphDefinition With {.pField = "none", .pSize = 0, .pColor = Color.Lime, .pColor2 = Color.Lime}}
        Dim pixel = Function(bars As Boolean, category As String, x As Integer)
                        Dim pts As New List(Of sPoint) From {New sPoint With {.Station = 20, .pHeight = 10, .bHeight = 50, .pCategory = String.Empty},
                                                             New sPoint With {.Station = 60, .pHeight = 10, .bHeight = 50, .pCategory = category}}
                        Using bmp As New Bitmap(100, 60), g As Graphics = Graphics.FromImage(bmp)
                            g.Clear(Color.White)
                            If bars Then sym.DrawBars(g, pts, cats, New Drawing2D.Matrix, 0) Else sym.DrawLines(g, pts, cats, New Drawing2D.Matrix, 0)
                            Return bmp.GetPixel(x, 30).ToArgb
                        End Using
                    End Function
        ' The plain bar at 20 is 10 wide (15..25) and blue.
        Assert.Equal(Color.Blue.ToArgb, pixel(True, "thin", 23))
        Assert.Equal(Color.Blue.ToArgb, pixel(True, "none", 20))
        ' The plain line at 20 is black and 1 wide.
        Dim thick As New graphDefinition With {.pField = "thick", .pSize = 6, .pColor = Color.Red}
        cats.Add(thick)
        Assert.Equal(Color.Black.ToArgb, pixel(False, "thick", 20))
        Assert.Equal(Color.White.ToArgb, pixel(False, "thick", 22))
    End Sub

    <Fact>
    Public Sub StatisticsOfAProfileAndTheirExport()
        Dim main As New frmETS_Profile
        main.cControl.ColProfiles.Add(Prof(0, 10, 100, 20, 200, 20, 300, 5, 400, nd), "p")
        Dim stats As New frmETS_Stats(main)
        stats.SurfaceCombo.Items.Add("p")
        stats.SurfaceCombo.SelectedIndex = 0
        Dim rows = stats.StatsGrid.Rows.Cast(Of System.Windows.Forms.DataGridViewRow)().Select(Function(r) r.Cells(0).Value & "=" & r.Cells(1).Value).ToList()
        Dim f = Function(v As Double) v.ToString("0.00")
        Assert.Equal({"Profile=p", "Horizontal length=" & f(400), "Surface (3D) length=" & f(301.62), "Lowest height=" & f(5),
                      "Highest height=" & f(20), "Uphill length (3D)=" & f(100.5), "Downhill length (3D)=" & f(101.12),
                      "Level length=" & f(100), "Overall uphill grade (degrees)=" & f(5.71), "Overall downhill grade (degrees)=" & f(8.53),
                      "Steepest uphill leg (degrees)=" & f(5.71), "Steepest downhill leg (degrees)=" & f(8.53), "Length without data=" & f(100)}, rows)
        ' The export: one tab-separated line per row.
        Dim file As String = IO.Path.Combine(m_dir, "stats.txt")
        Using w As New StreamWriter(file)
            Assert.True(CBool(GetType(frmETS_Stats).GetMethod("WriteToFile", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(stats, {w})))
        End Using
        Assert.Equal(rows.Select(Function(r) r.Replace("=", vbTab)), IO.File.ReadAllLines(file))
    End Sub
End Class
