' Stands in for the host's API (ArcObjects): ESRI.ArcGIS.Carto interfaces. The layer interfaces that
' the extension names by UID carry the host's interface IDs, which IMap.Layers filters by.
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Namespace ESRI.ArcGIS.Carto

    Public Interface ILayer
        Property Name() As String
        ReadOnly Property Valid() As Boolean
        Property Visible() As Boolean
    End Interface

    <Guid("6CA416B1-E160-11D2-9F4E-00C04F6BC78E")> _
    Public Interface IDataLayer
    End Interface

    <Guid("40A9E885-5533-11D0-98BE-00805F7CED21")> _
    Public Interface IFeatureLayer
        Inherits ILayer
        Property FeatureClass() As IFeatureClass
        ReadOnly Property DataSourceType() As String
    End Interface

    <Guid("E156D7E5-22AF-11D3-9F99-00C04F6BC78E")> _
    Public Interface IGeoFeatureLayer
        Inherits IFeatureLayer
        Property Renderer() As IFeatureRenderer
        Property DisplayField() As String
    End Interface

    Public Interface IFeatureRenderer
    End Interface

    Public Interface IUniqueValueRenderer
        Property FieldCount() As Integer
        Property Field(ByVal Index As Integer) As String
        Property FieldType(ByVal Index As Integer) As Boolean
        Property DefaultSymbol() As Display.ISymbol
        Property UseDefaultSymbol() As Boolean
        Sub AddValue(ByVal Value As String, ByVal Heading As String, ByVal Symbol As Display.ISymbol)
        Property Label(ByVal sValue As String) As String
    End Interface

    Public Interface IRasterLayer
        Inherits ILayer
        ReadOnly Property FilePath() As String
        ReadOnly Property Raster() As IRaster
        Property Renderer() As IRasterRenderer
        Sub CreateFromFilePath(ByVal sFilePath As String)
    End Interface

    Public Interface ITinLayer
        Inherits ILayer
        Property Dataset() As ITin
    End Interface

    Public Interface IEnumLayer
        Sub Reset()
        Function [Next]() As ILayer
    End Interface

    Public Interface IMap
        Property Name() As String
        ReadOnly Property LayerCount() As Integer
        ReadOnly Property Layer(ByVal Index As Integer) As ILayer
        ''' <summary>The layers that implement the interface whose ID uid names (all layers for Nothing).</summary>
        ReadOnly Property Layers(Optional ByVal uid As UID = Nothing, Optional ByVal recursive As Boolean = False) As IEnumLayer
        Sub AddLayer(ByVal Layer As ILayer)
        Sub DeleteLayer(ByVal Layer As ILayer)
        Property SpatialReference() As ISpatialReference
        ''' <summary>The layer holding the map's own graphics.</summary>
        ReadOnly Property BasicGraphicsLayer() As IGraphicsLayer
    End Interface

    Public Enum esriViewDrawPhase
        esriViewNone = 0
        esriViewBackground = 1
        esriViewGeography = 2
        esriViewGeoSelection = 4
        esriViewGraphics = 8
        esriViewGraphicSelection = 16
        esriViewForeground = 32
    End Enum

    Public Interface IActiveView
        Sub Refresh()
        ReadOnly Property ScreenDisplay() As Display.IScreenDisplay
        ''' <summary>The visible extent (map units; page units for the page layout).</summary>
        ReadOnly Property Extent() As IEnvelope
        ''' <summary>Redraws a phase of the view (the stand-in redraws it all).</summary>
        Sub PartialRefresh(ByVal phase As esriViewDrawPhase, ByVal data As Object, ByVal envelope As IEnvelope)
    End Interface

    Public Interface IElement
        Property Geometry() As IGeometry
    End Interface

    Public Interface IElementProperties
        Property Name() As String
        Property CustomProperty() As Object
    End Interface

    Public Interface IElementProperties2
        Inherits IElementProperties
    End Interface

    Public Interface IGraphicsLayer
    End Interface

    ''' <summary>An element holding other elements, drawn and moved as one.</summary>
    Public Interface IGroupElement
        Sub AddElement(ByVal Element As IElement)
        ReadOnly Property ElementCount() As Integer
        ReadOnly Property Element(ByVal Index As Integer) As IElement
    End Interface

    Public Interface ILineElement
        Property Symbol() As Display.ILineSymbol
    End Interface

    Public Interface IFillShapeElement
        Property Symbol() As Display.IFillSymbol
    End Interface

    Public Interface IMarkerElement
        Property Symbol() As Display.IMarkerSymbol
    End Interface

    Public Interface ITextElement
        Property Text() As String
        Property Symbol() As Display.ITextSymbol
    End Interface

    Public Interface IFrameElement
    End Interface

    ''' <summary>The frame of a map on the page layout.</summary>
    Public Interface IMapFrame
        Inherits IFrameElement
        ReadOnly Property Map() As IMap
        ''' <summary>The scale the map is drawn at in its frame (1 : MapScale).</summary>
        Property MapScale() As Double
    End Interface

    ''' <summary>The graphics container's events (a graphics layer raises them).</summary>
    Public Interface IGraphicsContainerEvents_Event
        Event ElementDeleted(ByVal Element As IElement)
        Event ElementUpdated(ByVal Element As IElement)
    End Interface

    Public Interface IGraphicsContainer
        Sub AddElement(ByVal Element As IElement, ByVal zorder As Integer)
        Sub DeleteElement(ByVal Element As IElement)
        ''' <summary>Tells the container that the element changed (it raises ElementUpdated).</summary>
        Sub UpdateElement(ByVal Element As IElement)
        Sub DeleteAllElements()
        Sub Reset()
        Function [Next]() As IElement
        ''' <summary>The frame element showing the map (Nothing where the container has none).</summary>
        Function FindFrame(ByVal frameObject As Object) As IFrameElement
    End Interface

    Public Interface IStandaloneTable
        ReadOnly Property Name() As String
    End Interface

    Public Interface IStandaloneTableCollection
        ReadOnly Property StandaloneTableCount() As Integer
        ReadOnly Property StandaloneTable(ByVal Index As Integer) As IStandaloneTable
    End Interface

    Public Interface IPageLayout
        ReadOnly Property Page() As IPage
    End Interface

    ''' <summary>The printed page: its size in its units.</summary>
    Public Interface IPage
        Property Units() As esriUnits
        Sub QuerySize(ByRef Width As Double, ByRef Height As Double)
    End Interface

    Public Interface IFeatureSelection
        ReadOnly Property SelectionSet() As ISelectionSet
    End Interface

    Public Interface IRasterRenderer
        Property Raster() As IRaster
        Sub Update()
    End Interface

    Public Interface IRasterClassifyColorRampRenderer
        Property ClassCount() As Integer
        Property Symbol(ByVal Index As Integer) As Display.ISymbol
        Property Break(ByVal Index As Integer) As Double
        Property Label(ByVal Index As Integer) As String
    End Interface
End Namespace
