Imports System.IO
Imports System.Reflection
Imports App.Support
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.Geodatabase
Imports NetTopologySuite.Features
Imports NetTopologySuite.Geometries
Imports NetTopologySuite.IO.Esri
Imports Xunit
Imports Helpers = FenlaNia.ETHelperFunctions

''' <summary>
''' TIN slope and aspect and Z characteristics on data made here: a TIN folder and an ET TIN
''' (PolygonZ triangles) of the plane z = 100 - 0.1 x + 0.1 y, which rises 8.05 degrees (14.1
''' percent) and faces south-east, and 3D polylines of known heights.
''' </summary>
Public Class SurfaceCoreTests
    Private ReadOnly m_dir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "sc" & Guid.NewGuid().ToString("N"))).FullName
    Private ReadOnly m_app As New MxApplication
    Private ReadOnly m_tin As New TaldeLia.clsTin()

    Private ReadOnly Property Map() As IMap
        Get
            Return CType(m_app.Document, IMxDocument).FocusMap
        End Get
    End Property

    Private Function Open(name As String) As IFeatureClass
        Return CType(New ShapefileWorkspaceFactory().OpenFromFile(m_dir, 0), IFeatureWorkspace).OpenFeatureClass(name)
    End Function

    Private Function Out(name As String) As String
        Return m_dir & "\" & name & ".shp"
    End Function

    Private Sub Write(name As String, features As IEnumerable(Of NetTopologySuite.Features.IFeature))
        Shapefile.WriteAllFeatures(features, Path.Combine(m_dir, name & ".shp"))
        File.WriteAllText(Path.Combine(m_dir, name & ".prj"), LayerQueryTests.Utm)
    End Sub

    ''' <summary>The values of one field, record by record.</summary>
    Private Function Values(name As String, field As String) As List(Of Object)
        Dim fc = Open(name)
        Dim res As New List(Of Object)
        Dim cur = fc.Search(Nothing, False)
        Dim f = cur.NextFeature
        Do Until f Is Nothing
            res.Add(f.Value(fc.FindField(field)))
            f = cur.NextFeature
        Loop
        Return res
    End Function

    Public Sub New()
        Helpers.m_App = m_app
        Dim pts = {{0, 0}, {300, 0}, {300, 300}, {0, 300}, {120, 170}, {200, 60}, {70, 250}}
        Dim xyz(6, 2) As Double
        For i = 0 To 6
            xyz(i, 0) = 500000 + pts(i, 0) : xyz(i, 1) = 4600000 + pts(i, 1) : xyz(i, 2) = 100 - 0.1 * pts(i, 0) + 0.1 * pts(i, 1)
        Next
        m_tin.createTin(TinTests.WritePointFile(xyz))
        Directory.CreateDirectory(Path.Combine(m_dir, "surf"))
        m_tin.writeTin(Path.Combine(m_dir, "surf"))
        File.WriteAllText(Path.Combine(m_dir, "surf", "prj.adf"), LayerQueryTests.Utm)
        ' The same triangles as an ET TIN: PolygonZ with STIN_ID and A.
        Dim tris As New List(Of NetTopologySuite.Features.IFeature)
        For Each t In m_tin.tList.Where(Function(x) x.inDA)
            Dim c = {t.he, t.he.nextHE, t.he.nextHE.nextHE, t.he}.Select(Function(h) New CoordinateZ(m_tin.vList(h.v2 - 1).x, m_tin.vList(h.v2 - 1).y, m_tin.vList(h.v2 - 1).z)).ToArray()
            tris.Add(New Feature(New Polygon(New LinearRing(c)), New AttributesTable From {{"STIN_ID", tris.Count + 1}, {"A", 0}}))
        Next
        Write("ettin", tris)
        Map.AddLayer(New TinLayer With {.Name = "surf", .Dataset = CType(New TinWorkspaceFactory().OpenFromFile(m_dir, 0), ITinWorkspace).OpenTin("surf")})
        Map.AddLayer(New FeatureLayer With {.Name = "ettin", .FeatureClass = Open("ettin")})
    End Sub

    <Fact>
    Public Sub SlopeAndAspectOfATiltedPlaneAddRenderedLayers()
        Dim frm As New FenlaNia.frmTINSlopeAspect("Slope")
        Assert.Equal({"ettin", "surf"}, frm.cmbLay.Items.Cast(Of String)().OrderBy(Function(s) s))
        Dim n = m_tin.dtriangles
        Assert.True(n >= 6)

        ' TIN folder, default classes in degrees: every triangle is in the class 5 - 10.
        Assert.True(frm.ET_TinSlopeRun("surf", Out("s1"), ClassBreaksProvider.ET_GetDefaultClassBreaks(False), False, ""))
        Assert.Equal(Enumerable.Repeat(CObj("5 - 10"), n), Values("s1", "Value"))
        Dim top = CType(Map.Layer(0), IGeoFeatureLayer)
        Assert.Equal("s1", top.Name)
        Assert.Equal("Value", top.DisplayField)
        Dim r = CType(top.Renderer, UniqueValueRenderer)
        Assert.Equal({"5 - 10", "> 45"}, {r.Symbols.Keys.ElementAt(1), r.Symbols.Keys.Last()})
        Assert.Equal("5 - 10", r.Label("5 - 10"))

        ' ET TIN, percent, classes from a file: 14.1 percent falls in "moderate" (12 to 20).
        Dim breaksFile = Path.Combine(m_dir, "breaks.txt")
        File.WriteAllText(breaksFile, "# slope classes" & vbLf & "percent" & vbLf & "12" & vbLf & "20, moderate" & vbLf)
        Dim breaks = ClassBreaksProvider.ET_GetClassBreaks(breaksFile, True)
        Assert.Equal({"0 - 12", "moderate", "> 20"}, breaks.Values)
        Assert.Null(ClassBreaksProvider.ET_GetClassBreaks(breaksFile, False))
        Assert.True(frm.ET_TinSlopeRun("ettin", Out("s2"), breaks, True, ""))
        Assert.Equal(Enumerable.Repeat(CObj("moderate"), n), Values("s2", "Value"))

        ' Aspect of both surfaces: south-east everywhere, rendered by Value.
        Assert.True(frm.ET_TinAspectRun("surf", Out("a1"), ""))
        Assert.True(frm.ET_TinAspectRun("ettin", Out("a2"), ""))
        Assert.Equal(Enumerable.Repeat(CObj("SE"), n), Values("a1", "Value"))
        Assert.Equal(Enumerable.Repeat(CObj("SE"), n), Values("a2", "Value"))
        ' The aspect renderer has a class for each of the sixteen directions.
        Assert.Equal({"N", "N-NE", "NE", "E-NE", "E", "E-SE", "SE", "S-SE", "S", "S-SW", "SW", "W-SW", "W", "W-NW", "NW", "N-NW"},
                     CType(CType(Map.Layer(0), IGeoFeatureLayer).Renderer, UniqueValueRenderer).Symbols.Keys)
        Assert.Equal(6, Map.LayerCount)
    End Sub

    <Fact>
    Public Sub ZCharacteristicsOfPolylines()
        ' A line rising 10, level, then falling 20 over 300 m; a line whose first vertex has no Z.
        Dim line1 = New LineString({New CoordinateZ(0, 0, 10), New CoordinateZ(100, 0, 20), New CoordinateZ(200, 0, 20), New CoordinateZ(300, 0, 0)})
        Dim line2 = New LineString({New CoordinateZ(0, 0, -1.0E+39), New CoordinateZ(100, 0, 5), New CoordinateZ(200, 0, 15)})
        Write("lines", {line1, line2}.Select(Function(g) CType(New Feature(g, New AttributesTable From {{"ID", 1}}), NetTopologySuite.Features.IFeature)))
        Dim core As New ETS41_101.ETS_CoreClass
        Dim msg = ""
        Dim deg = Function(g As Double) Math.Atan(g) * 180 / Math.PI

        ' Degrees, into a new class.
        Dim fc = core.PolylineZCharacteristics(Open("lines"), True, Out("zc"), 0, 0, -9999, msg, False)
        Assert.NotNull(fc)
        Dim expect1 = {10, 0, 0, 20, Math.Sqrt(10100) + 100 + Math.Sqrt(10400), 10, 20, deg(-10 / 300), deg(0.2)}
        Dim expect2 = {-9999, 15, 5, 15, 100 + Math.Sqrt(10100), 10, 0, -9999, deg(0.1)}
        For i = 0 To 8
            Dim v = Values("zc", ETS41_101.ETS_Core.ZCharFields(i))
            Assert.Equal(expect1(i), CDbl(v(0)), 4)
            Assert.Equal(expect2(i), CDbl(v(1)), 4)
        Next

        ' Percent, into the input class, the steepest slope taken one vertex further each way.
        fc = core.PolylineZCharacteristics(Open("lines"), False, "", 0, 1, -9999, msg, True)
        Assert.Equal({Math.Round(-10 / 3.0, 4), -9999}, Values("lines", "SLOPE").Select(Function(v) Math.Round(CDbl(v), 4)))
        Assert.Equal({10.0, 10.0}, Values("lines", "SLOPE_MAX").Select(Function(v) CDbl(v)))
        Assert.Equal(2, Open("lines").FindField("ID"))
    End Sub

    <Fact>
    Public Sub ZCharacteristicsTakeLegsWithinEachPart()
        ' Two parts: (0 0 100) to (30 40 110), then (100 0 90) to (100 30 90); no leg between them.
        Dim line = New MultiLineString({New LineString({New CoordinateZ(0, 0, 100), New CoordinateZ(30, 40, 110)}),
                                        New LineString({New CoordinateZ(100, 0, 90), New CoordinateZ(100, 30, 90)})})
        Write("parts", {CType(New Feature(line, New AttributesTable From {{"ID", 1}}), NetTopologySuite.Features.IFeature)})
        Dim msg = ""
        Assert.NotNull(New ETS41_101.ETS_CoreClass().PolylineZCharacteristics(Open("parts"), True, Out("zp"), 0, 0, -9999, msg, False))
        Assert.Equal(Math.Sqrt(2600) + 30, CDbl(Values("zp", "LENGTH3D")(0)), 4)
        Assert.Equal(10.0, CDbl(Values("zp", "ASCENT")(0)), 4)
        Assert.Equal(0.0, CDbl(Values("zp", "DESCENT")(0)), 4)
        ' The steepest leg, taken one vertex further each way, stays within its part too.
        Assert.NotNull(New ETS41_101.ETS_CoreClass().PolylineZCharacteristics(Open("parts"), True, Out("zp1"), 0, 1, -9999, msg, False))
        Assert.Equal(Math.Atan(0.2) * 180 / Math.PI, CDbl(Values("zp1", "SLOPE_MAX")(0)), 4)
    End Sub

    <Fact>
    Public Sub WizardsStopAtTheirGateOnFinish()
        ' TIN slope: Finish is off until a surface and an output are given, then stops at the gate.
        Dim frm As New FenlaNia.frmTINSlopeAspect("Slope")
        Assert.False(frm.Wizard.CurrentPage.FinishEnabled)
        GetType(FenlaNia.frmTINSlopeAspect).GetField("FC_Details", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(frm, New Helpers.FCdetails With {.fullName = Out("gated"), .locationPath = m_dir, .baseName = "gated"})
        frm.txtResult.Text = Out("gated")
        frm.cmbLay.SelectedItem = "surf"
        Assert.True(frm.Wizard.CurrentPage.FinishEnabled)
        Dim seen = Dialogs.Dismissing(Sub() Finish(frm.Wizard))
        Assert.Equal({"TIN Slope: This tool is not licensed. Nothing has been computed."}, seen)
        Assert.False(File.Exists(Path.Combine(m_dir, "gated.shp")))
        Assert.Equal(2, Map.LayerCount)

        ' Z characteristics: its layer list is keyed by a hidden string (a placeholder), so it
        ' finds no layer, says so and closes (its command then shows nothing). Its Finish, run
        ' all the same, stops at the gate before it looks for the layer.
        Dim z As FenlaNia.frmZCharsWizard = Nothing
        seen = Dialogs.Dismissing(Sub() z = New FenlaNia.frmZCharsWizard)
        Assert.Equal({"ts208: ts91294"}, seen)
        Assert.True(z.IsDisposed)
        Assert.False(z.PageOne.FinishEnabled)
        ' A class picked for replacing with the new-class option stays when the run updates the
        ' layer's own class.
        Write("old", {New Feature(New LineString({New Coordinate(0, 0), New Coordinate(1, 1)}), New AttributesTable From {{"ID", 1}})})
        GetType(FenlaNia.frmZCharsWizard).GetField("m_PolyLinez", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(z, New Helpers.FCdetails With {.fullName = Out("old"), .locationPath = m_dir, .baseName = "old", .locationCategory = "Folder", .classReplace = True})
        Assert.True(z.SameRadioButton.Checked)
        seen = Dialogs.Dismissing(Sub() Finish(z.MainWizard))
        Assert.Equal({"Z Characteristics: This tool is not licensed. Nothing has been computed."}, seen)
        Assert.True(File.Exists(Path.Combine(m_dir, "old.shp")))
        Assert.Equal(2, Map.LayerCount)
    End Sub

    Private Shared Sub Finish(w As ETwizard.Wizard)
        GetType(ETwizard.Wizard).GetMethod("cmdFinish_Click", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(w, {Nothing, EventArgs.Empty})
    End Sub
End Class
