Imports ESRI.ArcGIS.Geometry

Namespace App.Support
Partial Module CoreHolder

    ''' <summary>The kind of geometry a chart station is shown on (GraphicsHelper.ShowStationOnMap).</summary>
    Public Enum TiposGeometria
        pPolyline
    End Enum

    ''' <summary>The profile window, made by ProfileGeometry.ET_DrawProfile; Nothing until the first profile.</summary>
    Public g_frmParent As FenlaNia.frmETS_Profile

    ''' <summary>The sight line's observer and target, set by the sight-line tools; Nothing when its marker is deleted.</summary>
    Public RasterStartPoint As IPoint
    Public RasterEndPoint As IPoint
End Module
End Namespace
