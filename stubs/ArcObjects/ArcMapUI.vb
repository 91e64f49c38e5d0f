' Stands in for the host's API (ArcObjects): ESRI.ArcGIS.ArcMapUI interfaces.
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase

Namespace ESRI.ArcGIS.ArcMapUI

    ''' <summary>Marks the ArcMap application; the extension only tests for it and casts to it.</summary>
    Public Interface IMxApplication
    End Interface

    Public Interface IMxDocument
        ReadOnly Property FocusMap() As IMap
        ''' <summary>The focus map in data view, the page layout in layout view.</summary>
        Property ActiveView() As IActiveView
        ReadOnly Property PageLayout() As IPageLayout
    End Interface

    Public Interface IQueryAttributes
        WriteOnly Property Application() As IApplication
        Property Layer() As IFeatureLayer
        WriteOnly Property SelectFeaturesInLayerOnOK() As Boolean
        Sub DoModal(ByVal hWnd As IntPtr)
        ReadOnly Property QueryFilter() As IQueryFilter
    End Interface
End Namespace
