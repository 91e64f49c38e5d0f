' Stands in for the host's API (ArcObjects): the map (layers, graphics, standalone tables) and the
' page layout. IMap.Layers filters by the interface that the UID names, as the host does.
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry

Namespace ESRI.ArcGIS.Carto

    Friend Class EnumLayer
        Implements IEnumLayer
        Private ReadOnly m_layers As List(Of ILayer)
        Private m_pos As Integer
        Public Sub New(ByVal layers As IEnumerable(Of ILayer))
            m_layers = layers.ToList()
        End Sub
        Public Sub Reset() Implements IEnumLayer.Reset
            m_pos = 0
        End Sub
        Public Function [Next]() As ILayer Implements IEnumLayer.Next
            If m_pos >= m_layers.Count Then Return Nothing
            m_pos += 1
            Return m_layers(m_pos - 1)
        End Function
    End Class

    ''' <summary>Graphic elements kept in drawing order, walked with Reset and Next.</summary>
    Partial Public Class GraphicsList
        Implements IGraphicsContainer
        Public ReadOnly Elements As New List(Of IElement)
        Private m_pos As Integer
        Public Sub AddElement(ByVal Element As IElement, ByVal zorder As Integer) Implements IGraphicsContainer.AddElement
            Elements.Add(Element)
        End Sub
        Public Sub DeleteElement(ByVal Element As IElement) Implements IGraphicsContainer.DeleteElement
            If Elements.Remove(Element) Then RaiseEvent ElementDeleted(Element)
        End Sub
        Public Sub DeleteAllElements() Implements IGraphicsContainer.DeleteAllElements
            Elements.Clear()
        End Sub
        Public Sub Reset() Implements IGraphicsContainer.Reset
            m_pos = 0
        End Sub
        Public Function [Next]() As IElement Implements IGraphicsContainer.Next
            If m_pos >= Elements.Count Then Return Nothing
            m_pos += 1
            Return Elements(m_pos - 1)
        End Function
        Public Overridable Function FindFrame(ByVal frameObject As Object) As IFrameElement Implements IGraphicsContainer.FindFrame
            Return Nothing
        End Function
    End Class

    Partial Public Class Map
        Inherits GraphicsList
        Implements IMap, IActiveView, IStandaloneTableCollection
        ''' <summary>The layers, top of the table of contents first.</summary>
        Public ReadOnly LayerList As New List(Of ILayer)
        Private m_name As String = "Layers", m_sr As ISpatialReference = New UnknownCoordinateSystem
        ''' <summary>Raised by Refresh, for the host to redraw.</summary>
        Public Event Refreshed As EventHandler

        Public Property Name() As String Implements IMap.Name
            Get
                Return m_name
            End Get
            Set(ByVal v As String)
                m_name = v
            End Set
        End Property
        Public ReadOnly Property LayerCount() As Integer Implements IMap.LayerCount
            Get
                Return LayerList.Count
            End Get
        End Property
        Public ReadOnly Property Layer(ByVal Index As Integer) As ILayer Implements IMap.Layer
            Get
                Return LayerList(Index)
            End Get
        End Property
        ''' <summary>
        ''' The recursive argument is ignored in this stub, so only the map's top-level layers are
        ''' listed; ArcObjects also lists the layers inside group layers when recursive is True.
        ''' </summary>
        Public ReadOnly Property Layers(Optional ByVal uid As UID = Nothing, Optional ByVal recursive As Boolean = False) As IEnumLayer Implements IMap.Layers
            Get
                If uid Is Nothing OrElse uid.Value Is Nothing Then Return New EnumLayer(LayerList)
                Dim iid As New Guid(CStr(uid.Value))
                Return New EnumLayer(LayerList.Where(Function(l) l.GetType().GetInterfaces().Any(Function(t) t.GUID = iid)))
            End Get
        End Property
        ''' <summary>Adds the layer on top; the first layer with a known reference gives the map its own.</summary>
        Public Sub AddLayer(ByVal Layer As ILayer) Implements IMap.AddLayer
            LayerList.Insert(0, Layer)
            Dim gds = TryCast(Layer, Geodatabase.IGeoDataset)
            If TypeOf m_sr Is IUnknownCoordinateSystem AndAlso gds IsNot Nothing AndAlso gds.SpatialReference IsNot Nothing Then m_sr = gds.SpatialReference
        End Sub
        Public Sub DeleteLayer(ByVal Layer As ILayer) Implements IMap.DeleteLayer
            LayerList.Remove(Layer)
        End Sub
        Public Property SpatialReference() As ISpatialReference Implements IMap.SpatialReference
            Get
                Return m_sr
            End Get
            Set(ByVal v As ISpatialReference)
                m_sr = v
            End Set
        End Property
        Public Sub Refresh() Implements IActiveView.Refresh
            RaiseEvent Refreshed(Me, EventArgs.Empty)
        End Sub
        ''' <summary>
        ''' Phase, data and envelope are ignored in this stub, which always raises a full Refresh;
        ''' ArcObjects redraws only the given phase within the given area.
        ''' </summary>
        Public Sub PartialRefresh(ByVal phase As esriViewDrawPhase, ByVal data As Object, ByVal envelope As IEnvelope) Implements IActiveView.PartialRefresh
            Refresh()
        End Sub
        Public ReadOnly Property Extent() As IEnvelope Implements IActiveView.Extent
            Get
                Return Screen.Transformation.VisibleBounds()
            End Get
        End Property
        ''' <summary>The host's map window; the host keeps its transformation in step with the window.</summary>
        Public ReadOnly Property ScreenDisplay() As Display.IScreenDisplay Implements IActiveView.ScreenDisplay
            Get
                Return Screen
            End Get
        End Property
        Public ReadOnly Screen As New Display.ScreenDisplay
        ''' <summary>
        ''' Always 0 in this stub, and StandaloneTable throws for any index; an ArcObjects map can
        ''' hold standalone tables.
        ''' </summary>
        Public ReadOnly Property StandaloneTableCount() As Integer Implements IStandaloneTableCollection.StandaloneTableCount
            Get
                Return 0
            End Get
        End Property
        Public ReadOnly Property StandaloneTable(ByVal Index As Integer) As IStandaloneTable Implements IStandaloneTableCollection.StandaloneTable
            Get
                Throw New ArgumentOutOfRangeException("Index", "The stand-in's maps hold no standalone tables.")
            End Get
        End Property
    End Class

    ''' <summary>The page layout: its page, the map frames and graphics in page units (PageLayouts.vb).</summary>
    Partial Public Class PageLayout
        Inherits GraphicsList
        Implements IPageLayout, IActiveView
        ''' <summary>Raised by Refresh, for the host to redraw the layout view.</summary>
        Public Event Refreshed As EventHandler
        Public Sub Refresh() Implements IActiveView.Refresh
            RaiseEvent Refreshed(Me, EventArgs.Empty)
        End Sub
        Public ReadOnly Property ScreenDisplay() As Display.IScreenDisplay Implements IActiveView.ScreenDisplay
            Get
                Return Screen
            End Get
        End Property
        Public ReadOnly Screen As New Display.ScreenDisplay
    End Class
End Namespace
