Imports System.IO
Imports System.Reflection
Imports App.Support
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.Geodatabase
Imports Geo = ESRI.ArcGIS.Geometry
Imports NetTopologySuite.Features
Imports Nts = NetTopologySuite.Geometries
Imports NetTopologySuite.IO.Esri
Imports Xunit
Imports Helpers = FenlaNia.ETHelperFunctions

''' <summary>
''' The Modify TIN builders behind the licence gate, on a TIN, an ET TIN and layers made here, and
''' the wizard stopping at the gate.
''' </summary>
Public Class ModifyTinTests
    Private ReadOnly m_dir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "mt" & Guid.NewGuid().ToString("N"))).FullName
    Private ReadOnly m_app As New MxApplication
    Private Const X0 As Double = 500000, Y0 As Double = 4600000

    Public Sub New()
        Helpers.m_App = m_app
    End Sub

    Private Function Shp(name As String, geoms As Nts.Geometry(), heights As Double()) As IFeatureClass
        Shapefile.WriteAllFeatures(geoms.Select(Function(g, i) CType(New Feature(g, New AttributesTable From {{"H", heights(i)}}), NetTopologySuite.Features.IFeature)), Path.Combine(m_dir, name & ".shp"))
        File.WriteAllText(Path.Combine(m_dir, name & ".prj"), LayerQueryTests.Utm)
        Return CType(New ShapefileWorkspaceFactory().OpenFromFile(m_dir, 0), IFeatureWorkspace).OpenFeatureClass(name)
    End Function

    ' A square of 20 m and its centre, on the plane z = f(x, y) (x, y from the square's corner).
    Private Function Spots(name As String, f As Func(Of Double, Double, Double)) As IFeatureClass
        Dim xy = {{0, 0}, {20, 0}, {20, 20}, {0, 20}, {10, 10}}
        Return Shp(name, Enumerable.Range(0, 5).Select(Function(i) CType(New Nts.Point(New Nts.CoordinateZ(X0 + xy(i, 0), Y0 + xy(i, 1), f(xy(i, 0), xy(i, 1)))), Nts.Geometry)).ToArray(), {0, 0, 0, 0, 0})
    End Function

    Private Shared Function Nodes(t As ITin) As List(Of Double())
        Return CType(t, Tin).TinData.vList.Skip(4).Select(Function(v) New Double() {v.x - X0, v.y - Y0, v.z}).ToList()
    End Function

    <Fact>
    Public Sub ModifyTinAddsTheLinesVerticesAtTheirHeights()
        Dim err As String = ""
        Dim plane = Function(x As Double, y As Double) x + 2 * y
        Dim src = TinBuilder.ET_CreateTIN(Spots("spots", plane), m_dir & "\src", "None", "None", err)
        ' A 2D line, three vertices on the surface and one east of it.
        Dim line = Shp("line", {New Nts.LineString({New Nts.Coordinate(X0 + 5, Y0 + 5), New Nts.Coordinate(X0 + 15, Y0 + 8), New Nts.Coordinate(X0 + 12, Y0 + 16), New Nts.Coordinate(X0 + 30, Y0 + 10)})}, {100})
        Dim onSurface = {New Double() {5, 5}, New Double() {15, 8}, New Double() {12, 16}}

        ' A method with a Z field: every vertex at the field's height, the source's nodes kept.
        Dim t = TinBuilder.ET_ModifyTin("src", line, m_dir & "\zmod", src, "H", "cdl_70492", err)
        Assert.NotNull(t)
        Dim n = Nodes(t)
        Assert.Equal(9, n.Count)
        For Each p In onSurface.Append({30.0, 10.0})
            Assert.Equal(100.0, n.Single(Function(v) v(0) = p(0) AndAlso v(1) = p(1))(2))
        Next
        Assert.Equal("WGS_1984_UTM_Zone_31N", CType(CType(New TinWorkspaceFactory().OpenFromFile(m_dir, 0), ITinWorkspace).OpenTin("zmod"), IGeoDataset).SpatialReference.Name)

        ' The method without a Z field: heights from the source surface; the vertex off it is left out.
        t = TinBuilder.ET_ModifyTin("src", line, m_dir & "\smod", src, "str71642", "cdl_70493", err)
        n = Nodes(t)
        Assert.Equal(8, n.Count)
        For Each p In onSurface
            Assert.Equal(plane(p(0), p(1)), n.Single(Function(v) v(0) = p(0) AndAlso v(1) = p(1))(2), 4)
        Next

        ' A missing field: nothing written, the reason given.
        err = ""
        Assert.Null(TinBuilder.ET_ModifyTin("src", line, m_dir & "\bad", src, "NOFIELD", "cdl_70492", err))
        Assert.Contains("NOFIELD", err)
        Assert.False(Directory.Exists(Path.Combine(m_dir, "bad")))
    End Sub

    <Fact>
    Public Sub ModifyEtTinAddsThePointsAndShadesFromTheHillside()
        Dim err As String = ""
        ' An ET TIN on the plane z = -x, which faces east; two points on it with their heights.
        Dim etTin = TinBuilder.ET_CreateGrid(Spots("spots", Function(x, y) -x), m_dir & "\ettin.shp", "None", 100, 0.5, err)
        Dim pts = Shp("pts", {New Nts.Point(X0 + 5, Y0 + 12), New Nts.Point(X0 + 14, Y0 + 4)}, {-5, -14})

        For Each c In {(90.0, 255), (270.0, 0)}
            Dim fc = TinBuilder.ET_ModifyTINSelection(etTin, pts, m_dir & "\out" & c.Item1 & ".shp", "H", c.Item1, 45, err)
            Assert.NotNull(fc)
            ' Seven nodes in a square: eight triangles, each lit fully from the east, not from the west.
            Assert.Equal(8, fc.FeatureCount(Nothing))
            Dim corners As New List(Of Geo.IPoint)
            Dim cur = fc.Search(Nothing, False)
            Dim f = cur.NextFeature
            Do Until f Is Nothing
                Assert.Equal(c.Item2, CInt(f.Value(fc.FindField("A"))))
                Dim ring = CType(f.Shape, Geo.IPointCollection)
                corners.AddRange(Enumerable.Range(0, 3).Select(Function(i) ring.Point(i)))
                f = cur.NextFeature
            Loop
            Assert.Contains(corners, Function(p) p.X = X0 + 5 AndAlso p.Y = Y0 + 12 AndAlso p.Z = -5)
            Assert.Contains(corners, Function(p) p.X = X0 + 14 AndAlso p.Y = Y0 + 4 AndAlso p.Z = -14)
            CType(m_app.Document, IMxDocument).FocusMap.AddLayer(New FeatureLayer With {.FeatureClass = fc, .Name = "out" & c.Item1})
            Assert.Equal("TIN ", LayerQueries.ET_SurfaceLayerType("out" & c.Item1))
        Next
    End Sub

    <Fact>
    Public Sub WizardClosesOnItsEmptyListAndItsFinishStopsAtTheGate()
        Dim pts = Shp("pts", {New Nts.Point(X0 + 5, Y0 + 15)}, {1})
        Dim map = CType(m_app.Document, IMxDocument).FocusMap
        map.AddLayer(New FeatureLayer With {.FeatureClass = pts, .Name = "pts"})
        ' Its surface list is keyed by a hidden string (a placeholder) and stays empty: the wizard
        ' says so and closes, and its command shows nothing more.
        Dim cmd As New FenlaNia.ETSModifyTIN
        cmd.OnCreate(m_app)
        Dim seen = Dialogs.Dismissing(AddressOf cmd.OnClick)
        Assert.Single(seen)
        Assert.EndsWith(": gs91294", seen(0))

        Dim w As FenlaNia.frmModifyTINWizard = Nothing
        Dialogs.Dismissing(Sub() w = New FenlaNia.frmModifyTINWizard)
        Assert.True(w.IsDisposed)
        w.TargetLayerComboBox.Items.Add("pts")
        w.TargetLayerComboBox.SelectedIndex = 0
        Dim outPath = Path.Combine(m_dir, "aligned")
        GetType(FenlaNia.frmModifyTINWizard).GetField("m_FWdetails", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(w, New Helpers.FWdetails With {.wsName = outPath, .wsValid = True})
        seen = Dialogs.Dismissing(Sub() GetType(ETwizard.Wizard).GetMethod("cmdFinish_Click", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(w.SurfaceWizard, {Nothing, EventArgs.Empty}))
        Assert.Equal({"Align a TIN layer or Shapefile to another feature layer: " & GeoHelpers.sNotLicensedMsg}, seen)
        Assert.False(Directory.Exists(outPath))
        Assert.Equal(1, map.LayerCount)
    End Sub
End Class
