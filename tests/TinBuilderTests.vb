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
''' The TIN builders behind the licence gate, on spot heights and lines made here, and the two
''' wizards stopping at the gate.
''' </summary>
Public Class TinBuilderTests
    Private ReadOnly m_dir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "tb" & Guid.NewGuid().ToString("N"))).FullName
    Private ReadOnly m_app As New MxApplication
    Private Const X0 As Double = 500000, Y0 As Double = 4600000

    ' A square of four spot heights with one inside, one far to the east and one 0.36 from a corner.
    Private Shared ReadOnly Spots As Double(,) = {{0, 0, 1}, {10, 0, 2}, {10, 10, 3}, {0, 10, 4}, {4, 6, 5}, {100, 5, 6}, {10.2, 0.3, 9}}

    Public Sub New()
        Helpers.m_App = m_app
    End Sub

    Private Function Shp(name As String, features As IEnumerable(Of Feature)) As IFeatureClass
        Shapefile.WriteAllFeatures(features.Cast(Of NetTopologySuite.Features.IFeature)(), Path.Combine(m_dir, name & ".shp"))
        File.WriteAllText(Path.Combine(m_dir, name & ".prj"), LayerQueryTests.Utm)
        Return CType(New ShapefileWorkspaceFactory().OpenFromFile(m_dir, 0), IFeatureWorkspace).OpenFeatureClass(name)
    End Function

    Private Function SpotHeights(name As String, n As Integer) As IFeatureClass
        Return Shp(name, Enumerable.Range(0, n).Select(Function(i) New Feature(New Nts.Point(New Nts.CoordinateZ(X0 + Spots(i, 0), Y0 + Spots(i, 1), Spots(i, 2))), New AttributesTable From {{"HEIGHT", 10 * Spots(i, 2)}})))
    End Function

    Private Shared Function Heights(t As ITin) As Single()
        Dim d = CType(t, Tin).TinData
        Return d.vList.Skip(4).Select(Function(v) v.z).OrderBy(Function(z) z).ToArray()
    End Function

    Private Sub AddLayer(fc As IFeatureClass, name As String)
        CType(m_app.Document, IMxDocument).FocusMap.AddLayer(New FeatureLayer With {.FeatureClass = fc, .Name = name})
    End Sub

    <Fact>
    Public Sub CreateTinFromSpotHeightsAndLines()
        Dim err As String = ""
        ' Shape Z: the square and its inner point give four triangles around the inner point.
        Dim t = TinBuilder.ET_CreateTIN(SpotHeights("spots", 5), m_dir & "\surf", "None", "None", err)
        Assert.NotNull(t)
        Assert.Equal(4, CType(t, Tin).TinData.dtriangles)
        Assert.Equal({1.0F, 2.0F, 3.0F, 4.0F, 5.0F}, Heights(t))
        ' The TIN folder opens again in its workspace, in the source's coordinate system.
        Dim again = CType(New TinWorkspaceFactory().OpenFromFile(m_dir, 0), ITinWorkspace).OpenTin("surf")
        Assert.Equal("WGS_1984_UTM_Zone_31N", CType(again, IGeoDataset).SpatialReference.Name)
        Assert.Equal(0.0, CType(again, IGeoDataset).Extent.XMin - X0)

        ' A Z field: every vertex of a line takes the line's value, a shared vertex counts once.
        Dim lines = Shp("lines", {New Feature(New Nts.LineString({New Nts.Coordinate(X0, Y0), New Nts.Coordinate(X0 + 10, Y0), New Nts.Coordinate(X0 + 10, Y0 + 10)}), New AttributesTable From {{"HEIGHT", 7.0}}),
                                  New Feature(New Nts.LineString({New Nts.Coordinate(X0 + 10, Y0 + 10), New Nts.Coordinate(X0, Y0 + 10)}), New AttributesTable From {{"HEIGHT", 9.0}})})
        t = TinBuilder.ET_CreateTIN(lines, m_dir & "\lsurf", "HEIGHT", "None", err)
        Assert.Equal(2, CType(t, Tin).TinData.dtriangles)
        Assert.Equal({7.0F, 7.0F, 7.0F, 9.0F}, Heights(t))

        ' Two points make no TIN: nothing is written and the reason is given.
        err = ""
        Assert.Null(TinBuilder.ET_CreateTIN(SpotHeights("two", 2), m_dir & "\none", "None", "None", err))
        Assert.Contains("three", err)
        Assert.False(Directory.Exists(Path.Combine(m_dir, "none")))
    End Sub

    <Fact>
    Public Sub EtTinHasOnePolygonZPerDataTriangleAndRebuildsATin()
        Dim err As String = ""
        Dim spotsFc = SpotHeights("spots", 7)
        ' Pixel resolution 1 takes the point 0.36 from the corner (10,0) as that corner; edge
        ' length 50 leaves out the triangle reaching the far point: the square's four remain.
        Dim fc = TinBuilder.ET_CreateGrid(spotsFc, m_dir & "\ettin.shp", "None", 50, 1, err)
        Assert.NotNull(fc)
        Assert.Equal(Geo.esriGeometryType.esriGeometryPolygon, fc.ShapeType)
        Assert.True(fc.Fields.Field(fc.FindField(fc.ShapeFieldName)).GeometryDef.HasZ)
        Assert.Equal(4, fc.FeatureCount(Nothing))
        Dim ids As New List(Of Integer)
        Dim c = fc.Search(Nothing, False)
        Dim f = c.NextFeature
        Do Until f Is Nothing
            ids.Add(CInt(f.Value(fc.FindField("STIN_ID"))))
            Dim pts = CType(f.Shape, Geo.IPointCollection)
            Dim zs = Enumerable.Range(0, 3).Select(Function(i) pts.Point(i).Z).ToArray()
            ' Corners keep their spot height; E is their mean; every triangle has the inner point.
            For i = 0 To 2
                Dim p = pts.Point(i)
                Dim k = Enumerable.Range(0, 5).Single(Function(j) X0 + Spots(j, 0) = p.X AndAlso Y0 + Spots(j, 1) = p.Y)
                Assert.Equal(Spots(k, 2), p.Z)
            Next
            Assert.Contains(5.0, zs)
            Assert.Equal(zs.Average(), CDbl(f.Value(fc.FindField("E"))), 6)
            f = c.NextFeature
        Loop
        Assert.Equal({1, 2, 3, 4}, ids.OrderBy(Function(i) i))
        ' The layer queries see it as an ET TIN surface.
        AddLayer(fc, "ettin")
        Assert.Equal("TIN ", LayerQueries.ET_SurfaceLayerType("ettin"))

        ' ET_CreateTINFromPolygonZ: the ET TIN's vertices make the same TIN again.
        Dim t = TinBuilder.ET_CreateTINFromPolygonZ(fc, m_dir & "\back", err)
        Assert.NotNull(t)
        Assert.Equal(4, CType(t, Tin).TinData.dtriangles)
        Assert.Equal({1.0F, 2.0F, 3.0F, 4.0F, 5.0F}, Heights(t))
    End Sub

    <Fact>
    Public Sub PointsOnOneLineMakeNoTin()
        Dim err As String = ""
        Dim pts = Shp("oneline", Enumerable.Range(0, 4).Select(Function(i) New Feature(New Nts.Point(New Nts.CoordinateZ(X0 + 10 * i, Y0 + 10 * i, i)), New AttributesTable From {{"HEIGHT", i}})))
        Assert.Null(TinBuilder.ET_CreateTIN(pts, m_dir & "\oneline", "None", "None", err))
        Assert.Equal("No triangle can be built from the nodes: they lie on one line.", err)
    End Sub

    Private Shared Sub Finish(frm As Object, handler As String, field As String, outPath As String)
        Dim t = frm.GetType()
        t.GetField(field, BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(frm, New Helpers.FWdetails With {.wsName = outPath, .wsValid = True})
        t.GetMethod(handler, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(frm, Nothing)
    End Sub

    <Fact>
    Public Sub WizardsStopAtTheLicenceGate()
        Dim err As String = ""
        AddLayer(SpotHeights("spots", 5), "spots")
        AddLayer(TinBuilder.ET_CreateGrid(SpotHeights("more", 5), m_dir & "\ettin.shp", "None", 50, 1, err), "ettin")
        Dim outBuild = Path.Combine(m_dir, "built"), outPolyZ = Path.Combine(m_dir, "fromz")
        Dim seen = Dialogs.Dismissing(Sub()
                                          Dim b As New FenlaNia.frmBuildTINWizard
                                          b.LayerComboBox.SelectedItem = "spots"
                                          b.ZFieldComboBox.SelectedIndex = 0
                                          Finish(b, "Wizard1_Click_FinishClick", "TextFWdetails", outBuild)
                                          Dim p As New FenlaNia.frmPolygonZToESRITINWizard
                                          p.cmbLay.SelectedItem = "ettin"
                                          Finish(p, "MainWizard_FinishClick", "m_FWdetails", outPolyZ)
                                      End Sub)
        Assert.Equal({"CREATE TIN Wizard: " & GeoHelpers.sNotLicensedMsg,
                      "Surface Creation Wizard - Create TIN from Polygon Z Class: " & GeoHelpers.sNotLicensedMsg}, seen)
        Assert.False(Directory.Exists(outBuild))
        Assert.False(Directory.Exists(outPolyZ))
    End Sub

    <Fact>
    Public Sub GridOutputFinishesOnlyWithNumericSizes()
        AddLayer(SpotHeights("spots", 5), "spots")
        Dim b As New FenlaNia.frmBuildTINWizard
        b.LayerComboBox.SelectedItem = "spots"
        b.PolygonZRadio.Checked = True
        GetType(ETwizard.Wizard).GetMethod("cmdNext_Click", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(b.TinWizard, {Nothing, EventArgs.Empty})
        b.ZFieldComboBox.SelectedIndex = 0
        Assert.True(b.SecondPage.FinishEnabled)
        For Each box In {b.AltitudeBox, b.AzimuthBox}
            Dim kept = box.Text
            box.Text = ""
            Assert.False(b.SecondPage.FinishEnabled)
            box.Text = "fifty"
            Assert.False(b.SecondPage.FinishEnabled)
            box.Text = kept
            Assert.True(b.SecondPage.FinishEnabled)
        Next
    End Sub

    <Fact>
    Public Sub CommandOpensNoWizardThatClosedItself()
        ' No ET TIN layer in the map: the PolygonZ wizard tells so and closes in its constructor,
        ' and the command does not show it.
        AddLayer(SpotHeights("spots", 5), "spots")
        Dim cmd As New FenlaNia.ETSPolygonZToTIN
        cmd.OnCreate(m_app)
        Dim seen = Dialogs.Dismissing(AddressOf cmd.OnClick)
        Assert.Single(seen)
        Assert.StartsWith("One way objects scaffolding error - INtoTINWizard: No TIN", seen(0))
    End Sub
End Class
