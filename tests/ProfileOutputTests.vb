Imports System.IO
Imports App.Support
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geometry
Imports FenlaNia
Imports FenlaNia.ETprofile
Imports Xunit
Imports Helpers = FenlaNia.ETHelperFunctions

''' <summary>
''' The profile window's output: a known profile drawn along its line on the map and saved as a
''' layer, and drawn as one group on the page layout at a known scale (maps in metres and in feet).
''' </summary>
Public Class ProfileOutputTests
    Private ReadOnly m_app As New MxApplication
    Private ReadOnly m_main As New frmETS_Profile

    Private ReadOnly Property Doc() As IMxDocument
        Get
            Return CType(m_app.Document, IMxDocument)
        End Get
    End Property

    Public Sub New()
        Helpers.m_App = m_app
        Doc.FocusMap.SpatialReference = SpatialReferences.FromWkt(LayerQueryTests.Utm)
        ' Along a line 100 east: heights 110, 120, 105 at stations 0, 50, 100 (bit 1 on the ends).
        Dim p As New Profile With {.Name = "p"}
        For Each s In {({0.0, 110, 1}), ({50.0, 120, 0}), ({100.0, 105, 1})}
            p.pointList.Add(New profPoint With {.Station = s(0), .Height = s(1), .Type = CInt(s(2))})
        Next
        Dim l As IPolyline = New Polyline
        l.FromPoint = Pt(0, 0)
        l.ToPoint = Pt(100, 0)
        m_main.ShowProfile(p, l)
    End Sub

    Private Shared Function Pt(x As Double, y As Double) As IPoint
        Dim p As New ESRI.ArcGIS.Geometry.Point
        p.PutCoords(x, y)
        Return p
    End Function

    Private Shared Function Coords(g As IGeometry) As String
        Dim pc = CType(g, IPointCollection)
        Return String.Join(" ", Enumerable.Range(0, pc.PointCount).Select(Function(i) Math.Round(pc.Point(i).X, 4) & "," & Math.Round(pc.Point(i).Y, 4)))
    End Function

    ''' <summary>The map dialog with a side, Z scale 2 and base height 100, shown.</summary>
    Private Function MapDialog(left As Boolean) As frmETS_ProfileOnView
        ' The dialog takes each kind's style and width from the settings (as a run may have stored them).
        For Each k In {"Line", "Cross", "Vert", "Data"}
            Global.My.Settings("Gr" & k & "Style") = "Solid"
            Global.My.Settings("Gr" & k & "Width") = "1"
        Next
        Dim v As New frmETS_ProfileOnView(m_main)
        v.pPolyline = m_main.ProfileLine
        v.cmbSurface.Items.Add("p")
        v.cmbSurface.SelectedIndex = 0
        v.txtZScale.Text = "2"
        v.txtBase.Text = "100"
        v.opLeft.Checked = left
        v.opRight.Checked = Not left
        v.Show()
        Return v
    End Function

    <Fact>
    Public Sub TheMapProfileOffsetsHeightsAlongTheLineAndSavesAsALayer()
        Dim map = CType(Doc.FocusMap, Map)
        Dim v = MapDialog(True)
        Assert.True(v.cmdPreview.Enabled)
        v.cmdPreview.PerformClick()
        ' (height - base) x 2 to the left of the eastward line: the profile line, the crosses at its
        ' ends (vertices) and at the data point, and the base line of the stations.
        Dim shapes = Function(n As String) map.Elements.Where(Function(e) CType(e, IElementProperties).Name = n).Select(Function(e) Coords(e.Geometry)).ToList()
        Assert.Equal({"0,20 50,40 100,10"}, shapes("ETSProfile_ProfileLine"))
        Assert.Equal({"0,0 0,20", "100,0 100,10"}, shapes("ETSProfile_ProfileVertex"))
        Assert.Equal({"50,0 50,40"}, shapes("ETSProfile_ProfileDataPoint"))
        Assert.Equal({"0,0 50,0 100,0"}, shapes("ETSProfile_ProfileBase"))
        ' OK keeps them as one group; closing takes away only loose profile graphics.
        v.cmdOK.PerformClick()
        Assert.Equal(5, CType(Assert.Single(map.Elements), GroupElement).ElementCount)

        ' On the right the offsets turn south; Save as Layer writes the lines with their kinds.
        v = MapDialog(False)
        Dim name = "pt" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim answer As EventHandler = Sub()
                                         For Each f In Windows.Forms.Application.OpenForms.OfType(Of frmETS_SaveGraphicsAsLayer)().Where(Function(x) x.Visible).ToList()
                                             f.txtResult.Text = name
                                             f.DialogResult = Windows.Forms.DialogResult.OK
                                         Next
                                     End Sub
        AddHandler Windows.Forms.Application.Idle, answer
        Dim seen = Dialogs.Dismissing(Sub() v.cmdSave.PerformClick())
        RemoveHandler Windows.Forms.Application.Idle, answer
        v.Close()
        Assert.Equal("Profile layer saved as:  """ & name, Assert.Single(seen).Split({": "}, 2, StringSplitOptions.None)(1))
        Dim layer = CType(map.Layer(0), IFeatureLayer)
        Assert.Equal(name, layer.Name)
        ' The file holds the records once the layer is reported saved.
        Dim file = IO.Path.Combine(PathHelper.ETG_GetDir(), name & ".shp")
        Try
            Dim rows = NetTopologySuite.IO.Esri.Shapefile.ReadAllFeatures(file).Select(
                Function(f) f.Attributes("Cmpnt_Typ").ToString() & " " & String.Join(" ", f.Geometry.Coordinates.Select(Function(c) c.X & "," & c.Y))).ToList()
            Assert.Equal({"ETSProfile_ProfileLine 0,-20 50,-40 100,-10", "ETSProfile_ProfileBase 0,0 50,0 100,0",
                          "ETSProfile_ProfileVertex 0,0 0,-20", "ETSProfile_ProfileVertex 100,0 100,-10",
                          "ETSProfile_ProfileDataPoint 50,0 50,-40"}, rows)
        Finally
            For Each f In Directory.GetFiles(PathHelper.ETG_GetDir(), name & ".*")
                IO.File.Delete(f)
            Next
        End Try
    End Sub

    <Fact>
    Public Sub AVertexWithoutDataClosesTheMapProfileLine()
        ' The last vertex has no height: the line ends on the alignment there.
        Dim p As New Profile With {.Name = "p"}
        For Each s In {({0.0, 110, 1}), ({50.0, 120, 0}), ({100.0, -1000000000.0, 1})}
            p.pointList.Add(New profPoint With {.Station = s(0), .Height = s(1), .Type = CInt(s(2))})
        Next
        m_main.ShowProfile(p, m_main.ProfileLine)
        Dim v = MapDialog(True)
        v.cmdPreview.PerformClick()
        Assert.Equal({"0,20 50,40 100,0"}, CType(Doc.FocusMap, Map).Elements.Where(Function(e) CType(e, IElementProperties).Name = "ETSProfile_ProfileLine").Select(Function(e) Coords(e.Geometry)))
        v.Close()
    End Sub

    ''' <summary>The layout group previewed at 1:10000 with Z factor 2: its frame and profile line.</summary>
    Private Function LayoutDrawing(unitWkt As String, ByRef group As GroupElement) As frmETS_ProfileOnLayout
        Doc.FocusMap.SpatialReference = SpatialReferences.FromWkt(LayerQueryTests.Utm.Replace("UNIT[""Meter"",1.0]", unitWkt))
        Dim layout = CType(Doc.PageLayout, PageLayout)
        CType(layout.FindFrame(Doc.FocusMap), IMapFrame).MapScale = 10000
        Dim frm As New frmETS_ProfileOnLayout(m_main)
        Assert.Same(layout, Doc.ActiveView)
        Assert.Equal("10000", frm.txtScale.Text)
        frm.txtZFactor.Text = "2"
        frm.Show()
        frm.cmdPreview.PerformClick()
        group = CType(Assert.Single(layout.Elements), GroupElement)
        Assert.Equal(ET_Constants.strDefaultGraphicElementName, CType(group, IElementProperties).Name)
        Return frm
    End Function

    <Fact>
    Public Sub TheLayoutDrawsTheChartAtTheScaleInMetresAndInFeet()
        Dim pane = m_main.cControl.chartPane
        For Each unit In {({"UNIT[""Meter"",1.0]", "1"}), ({"UNIT[""Foot"",0.3048]", "0.3048"})}
            Dim group As GroupElement = Nothing
            Dim frm = LayoutDrawing(unit(0), group)
            ' A map unit of the profile is MetersPerUnit m on the ground, 1/10000 of that on paper.
            Dim tCoef = 10000 * 0.0254 / CDbl(unit(1))
            Dim y = Function(z As Double) Math.Round((z - pane.chartBase) * 2 / tCoef, 4)
            Dim w = Math.Round((pane.xMax - pane.xMin) / tCoef, 4), h = Math.Round((pane.yMax - pane.yMin) * 2 / tCoef, 4)
            Assert.Equal(String.Format("0,0 0,{1} {0},{1} {0},0 0,0", w, h), Coords(group.Elements(0).Geometry))
            Assert.Contains("0," & y(110) & " " & Math.Round(50 / tCoef, 4) & "," & y(120) & " " & Math.Round(100 / tCoef, 4) & "," & y(105),
                            group.Elements.OfType(Of LineElement)().Select(Function(e) Coords(e.Geometry)))
            ' Labels are placed by their measured size; Cancel takes the drawing away again.
            Assert.NotEmpty(group.Elements.OfType(Of TextElement)())
            frm.cmdCancel.PerformClick()
            Assert.Empty(CType(Doc.PageLayout, PageLayout).Elements)
        Next
    End Sub

    <Fact>
    Public Sub TheLayoutDrawsPointFeaturesWithoutACategoryDefinition()
        ' Features with no category, or one that no definition names, keep the layer's own size.
        Dim feature = Function(st As Single, top As Single, bottom As Single, cat As String) New sPoint With {.Station = st, .pHeight = top, .bHeight = bottom, .pCategory = cat, .Description = "f"}
        Dim spots As New pPoint With {.Name = "spots", .Type = "Puntos"}
        spots.pointList.AddRange({feature(50, 120, -1000000000.0F, ""), feature(100, 105, -1000000000.0F, "x")})
        Dim wells As New pPoint With {.Name = "wells", .Type = "Línea"}
        wells.pointList.Add(feature(25, 115, 105, "x"))
        m_main.cControl.addProfile(spots)
        m_main.cControl.addProfile(wells)
        ' The layout draws vertical lines for the type its resource names; the chart styled them as lines.
        wells.Type = ResourceStrings.GetString(49695)
        Dim group As GroupElement = Nothing
        LayoutDrawing("UNIT[""Meter"",1.0]", group)
        Dim at = Function(x As Double, z As Double) Math.Round(x / 254, 4) & "," & Math.Round((z - m_main.cControl.chartPane.chartBase) * 2 / 254, 4)
        Dim markers = group.Elements.OfType(Of MarkerElement)().Select(Function(e) CType(e.Geometry, IPoint)).Select(Function(q) Math.Round(q.X, 4) & "," & Math.Round(q.Y, 4)).ToList()
        Assert.Contains(at(50, 120), markers)
        Assert.Contains(at(100, 105), markers)
        Assert.Contains(at(25, 115) & " " & at(25, 105), group.Elements.OfType(Of LineElement)().Select(Function(e) Coords(e.Geometry)))
    End Sub
End Class
