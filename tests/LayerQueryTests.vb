Imports System.IO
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
''' The layer queries, the output rules and adding output to the map, on a map of small data made
''' here: shapefiles with a projected or geographic .prj, an ASCII grid and a TIN folder.
''' </summary>
Public Class LayerQueryTests
    Friend Const Utm As String = "PROJCS[""WGS_1984_UTM_Zone_31N"",GEOGCS[""GCS_WGS_1984"",DATUM[""D_WGS_1984"",SPHEROID[""WGS_1984"",6378137.0,298.257223563]],PRIMEM[""Greenwich"",0.0],UNIT[""Degree"",0.0174532925199433]],PROJECTION[""Transverse_Mercator""],PARAMETER[""False_Easting"",500000.0],PARAMETER[""Central_Meridian"",3.0],PARAMETER[""Scale_Factor"",0.9996],UNIT[""Meter"",1.0]]"
    Friend Const Wgs As String = "GEOGCS[""GCS_WGS_1984"",DATUM[""D_WGS_1984"",SPHEROID[""WGS_1984"",6378137.0,298.257223563]],PRIMEM[""Greenwich"",0.0],UNIT[""Degree"",0.0174532925199433]]"

    Private ReadOnly m_dir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "lq" & Guid.NewGuid().ToString("N"))).FullName
    Private ReadOnly m_app As New MxApplication

    Private Sub WriteShapefile(name As String, geoms As Geometry(), prj As String)
        Shapefile.WriteAllFeatures(geoms.Select(Function(g) CType(New Feature(g, New AttributesTable From {{"ID", 1}}), NetTopologySuite.Features.IFeature)), Path.Combine(m_dir, name & ".shp"))
        If prj IsNot Nothing Then File.WriteAllText(Path.Combine(m_dir, name & ".prj"), prj)
    End Sub

    Private Function Open(name As String) As IFeatureClass
        Return CType(New ShapefileWorkspaceFactory().OpenFromFile(m_dir, 0), IFeatureWorkspace).OpenFeatureClass(name)
    End Function

    Private Function Layer(name As String) As ILayer
        Return New FeatureLayer With {.FeatureClass = Open(name), .Name = name}
    End Function

    Private ReadOnly Property Map() As IMap
        Get
            Return CType(m_app.Document, IMxDocument).FocusMap
        End Get
    End Property

    Public Sub New()
        Helpers.m_App = m_app
        Dim pz = New Point(New CoordinateZ(500100, 4600100, 12.5))
        WriteShapefile("heights", {pz}, Utm)
        WriteShapefile("roads", {New LineString({New Coordinate(500000, 4600000), New Coordinate(500200, 4600300)})}, Utm)
        WriteShapefile("gps", {New Point(New CoordinateZ(3.1, 41.5, 7))}, Wgs)
        File.WriteAllText(Path.Combine(m_dir, "dem.asc"), "ncols 2" & vbLf & "nrows 2" & vbLf & "xllcorner 500000" & vbLf & "yllcorner 4600000" & vbLf &
                          "cellsize 100" & vbLf & "NODATA_value -9999" & vbLf & "10 11.5" & vbLf & "12 -9999" & vbLf)
        File.WriteAllText(Path.Combine(m_dir, "dem.prj"), Utm)
        File.Copy(Path.Combine(m_dir, "dem.asc"), Path.Combine(m_dir, "raw.asc"))
        Dim tin As New TaldeLia.clsTin()
        tin.createTin(TinTests.WritePointFile({{500000, 4600000, 1}, {500300, 4600000, 2}, {500300, 4600300, 3}, {500000, 4600300, 4}}))
        Directory.CreateDirectory(Path.Combine(m_dir, "surf"))
        tin.writeTin(Path.Combine(m_dir, "surf"))
        File.WriteAllText(Path.Combine(m_dir, "surf", "prj.adf"), Utm)
    End Sub

    <Fact>
    Public Sub QueriesListTheMapsLayersByKind()
        For Each n In {"heights", "roads", "gps"}
            Map.AddLayer(Layer(n))
        Next
        For Each n In {"dem.asc", "raw.asc"}
            Dim r As New RasterLayer
            r.CreateFromFilePath(Path.Combine(m_dir, n))
            Map.AddLayer(r)
        Next
        Map.AddLayer(New TinLayer With {.Name = "surf", .Dataset = CType(New TinWorkspaceFactory().OpenFromFile(m_dir, 0), ITinWorkspace).OpenTin("surf")})

        ' Surfaces: the projected raster and the TIN; the raster without a .prj is left out.
        Assert.Equal({"dem.asc", "surf"}, LayerQueries.ET_GfenlaNiaLayers("All").Cast(Of String)().OrderBy(Function(s) s))
        Assert.Equal("Raster", LayerQueries.ET_SurfaceLayerType("dem.asc"))
        Assert.Equal("TIN", LayerQueries.ET_SurfaceLayerType("surf"))
        Assert.Equal("None", LayerQueries.ET_SurfaceLayerType("heights"))
        ' Projected point layers: the geographic one is skipped and reported.
        Dim bInvalid As Boolean
        Assert.Equal({"heights"}, LayerQueries.ET_GetProjectedFL("esriGeometryPoint", bInvalid).Cast(Of String)())
        Assert.True(bInvalid)
        LayerQueries.ET_GetProjectedFL("esriGeometryPolyline", bInvalid)
        Assert.False(bInvalid)
        ' Z layers of any kind: the two PointZ layers, not the 2-D lines.
        Assert.Equal({"gps", "heights"}, LayerQueries.ET_GetZFeatureLayers("esriGeometryLine").Cast(Of String)().OrderBy(Function(s) s))
        ' Rasters of any pixel type by default; the one without a .prj is counted as invalid.
        Dim lInvalid As Integer
        Assert.Equal({"dem.asc"}, LayerQueries.ETG_GetRasterLayers(False, lInvalid).Cast(Of String)())
        Assert.Equal(1, lInvalid)
        ' A feature layer is an event layer only under its own name.
        Assert.Equal("Event", LayerQueries.ET_GetLayerType("heights"))
        Assert.Equal("None", LayerQueries.ET_GetLayerType("nowhere"))

        ' The toolbar's layer combo lists the surfaces; the one chosen becomes the active layer.
        Helpers.formCommand.Application = m_app
        Helpers.formCommand.ListSurfaceLayers()
        Helpers.formCommand.LayerCombo.SelectedItem = "surf"
        Assert.Equal("surf", CoreHolder.g_strActiveLayer)
    End Sub

    <Fact>
    Public Sub AddLayerToMapAddsAFeatureLayerNamedAfterTheClass()
        LayerQueries.ET_AddLayerToMap(Open("roads"), Map)
        Assert.Equal(1, Map.LayerCount)
        Dim pLayer = LayerQueries.ET_getLayer("roads")
        Assert.NotNull(pLayer)
        Assert.Equal(2, pLayer.FeatureClass.FindField("ID"))
        Assert.Equal(1, pLayer.FeatureClass.FeatureCount(Nothing))
    End Sub

    <Fact>
    Public Sub DbfFieldNamesTakeNoColonWhenMadeUnique()
        Dim Names = Function(sNames As String(), sOut As String)
                        Dim pFields As New Fields
                        For Each n In sNames
                            pFields.AddField(New Field With {.Name = n})
                        Next
                        Dim out = FieldConversion.ET_ConvertToDbfFields(pFields, New Dictionary(Of String, String), sOut)
                        Return Enumerable.Range(0, out.FieldCount).Select(Function(i) out.Field(i).Name).ToArray()
                    End Function
        ' Two long names cut to the same ten characters; two short ones alike but for the colon.
        Assert.Equal({"AB_CDEFGHI", "AB_CDEFG1"}, Names({"AB:CDEFGHIJ_1", "AB:CDEFGHIJ_2"}, "out"))
        Assert.Equal({"A_B", "A_B1"}, Names({"A_B", "A:B"}, "out.dbf"))
    End Sub

    <Fact>
    Public Sub OutputRulesOnAFolder()
        Dim ws = CType(New ShapefileWorkspaceFactory().OpenFromFile(m_dir, 0), IFeatureWorkspace)
        ' Names are made valid for the workspace.
        Assert.Equal("roads2", GeoHelpers.ET_ValidateFCName("roads2", ws))
        Assert.Equal("T2_new_roads", GeoHelpers.ET_ValidateFCName("2 new-roads", ws))
        ' An existing class is seen through any of its files, as the picker builds the path.
        Assert.True(Helpers.ET_DoesShapeFileExist(m_dir & "\" & "roads.shp"))
        Assert.False(Helpers.ET_DoesShapeFileExist(m_dir & "\" & "roads2.shp"))
        ' A class loaded in the map may not be written over.
        Dim fc As New Helpers.FCdetails With {.locationPath = m_dir, .baseName = "roads"}
        Assert.False(Helpers.ET_IsItInTheMap(fc))
        Map.AddLayer(Layer("roads"))
        Assert.True(Helpers.ET_IsItInTheMap(fc))
        fc.baseName = "heights"
        Assert.False(Helpers.ET_IsItInTheMap(fc))
        ' Replacing an output deletes the old class first.
        Assert.True(Helpers.ET_DeleteFC(m_dir, "heights", "Folder"))
        Assert.False(Helpers.ET_DoesShapeFileExist(m_dir & "\" & "heights.shp"))
    End Sub
End Class
