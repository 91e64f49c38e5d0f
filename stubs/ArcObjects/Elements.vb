' Stands in for the host's API (ArcObjects): graphic elements as plain holders of their geometry,
' name, custom property and symbol (a copy, as the host keeps: changing the symbol afterwards does not
' change the element); groups of elements; the map's graphics container raises ElementDeleted and
' ElementUpdated as the host does, and the map and page layout have a screen display.
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Geometry

Namespace ESRI.ArcGIS.Carto

    ''' <summary>What every element holds: its geometry, name and custom property.</summary>
    Public MustInherit Class ElementBase
        Implements IElement, IElementProperties2
        Private m_geometry As IGeometry, m_name As String = "", m_custom As Object
        Public Property Geometry() As IGeometry Implements IElement.Geometry
            Get
                Return m_geometry
            End Get
            Set(ByVal v As IGeometry)
                m_geometry = v
            End Set
        End Property
        Public Property Name() As String Implements IElementProperties.Name
            Get
                Return m_name
            End Get
            Set(ByVal v As String)
                m_name = v
            End Set
        End Property
        Public Property CustomProperty() As Object Implements IElementProperties.CustomProperty
            Get
                Return m_custom
            End Get
            Set(ByVal v As Object)
                m_custom = v
            End Set
        End Property
    End Class

    ''' <summary>A point marker on the map or page.</summary>
    Public Class MarkerElement
        Inherits ElementBase
        Implements IMarkerElement
        Private m_symbol As IMarkerSymbol = New SimpleMarkerSymbol
        Public Property Symbol() As IMarkerSymbol Implements IMarkerElement.Symbol
            Get
                Return m_symbol
            End Get
            Set(ByVal v As IMarkerSymbol)
                m_symbol = SymbolCopy(v)
            End Set
        End Property
    End Class

    ''' <summary>A polyline on the map or page.</summary>
    Public Class LineElement
        Inherits ElementBase
        Implements ILineElement
        Private m_symbol As ILineSymbol = New SimpleLineSymbol
        Public Property Symbol() As ILineSymbol Implements ILineElement.Symbol
            Get
                Return m_symbol
            End Get
            Set(ByVal v As ILineSymbol)
                m_symbol = SymbolCopy(v)
            End Set
        End Property
    End Class

    ''' <summary>A filled polygon (or rectangle) on the map or page.</summary>
    Public Class PolygonElement
        Inherits ElementBase
        Implements IFillShapeElement
        Private m_symbol As IFillSymbol = New SimpleFillSymbol
        Public Property Symbol() As IFillSymbol Implements IFillShapeElement.Symbol
            Get
                Return m_symbol
            End Get
            Set(ByVal v As IFillSymbol)
                m_symbol = SymbolCopy(v)
            End Set
        End Property
    End Class

    ''' <summary>A text at a point, placed by its symbol's alignment.</summary>
    Public Class TextElement
        Inherits ElementBase
        Implements ITextElement
        Private m_symbol As ITextSymbol = New TextSymbol, m_text As String = ""
        Public Property Text() As String Implements ITextElement.Text
            Get
                Return m_text
            End Get
            Set(ByVal v As String)
                m_text = v
            End Set
        End Property
        Public Property Symbol() As ITextSymbol Implements ITextElement.Symbol
            Get
                Return m_symbol
            End Get
            Set(ByVal v As ITextSymbol)
                m_symbol = SymbolCopy(v)
            End Set
        End Property
    End Class

    ''' <summary>Elements kept together, in the order added (drawn first to last).</summary>
    Public Class GroupElement
        Inherits ElementBase
        Implements IGroupElement
        Public ReadOnly Elements As New List(Of IElement)
        Public Sub AddElement(ByVal Element As IElement) Implements IGroupElement.AddElement
            Elements.Add(Element)
        End Sub
        Public ReadOnly Property ElementCount() As Integer Implements IGroupElement.ElementCount
            Get
                Return Elements.Count
            End Get
        End Property
        Public ReadOnly Property Element(ByVal Index As Integer) As IElement Implements IGroupElement.Element
            Get
                Return Elements(Index)
            End Get
        End Property
    End Class

    Friend Module ElementSymbols
        ''' <summary>A copy of the symbol (symbols that cannot copy themselves are kept as given).</summary>
        Friend Function SymbolCopy(Of T)(ByVal v As T) As T
            Dim c = TryCast(v, esriSystem.IClone)
            Return If(c Is Nothing, v, CType(c.Clone(), T))
        End Function
    End Module

    Partial Public Class GraphicsList
        Implements IGraphicsLayer, IGraphicsContainerEvents_Event
        Public Event ElementDeleted(ByVal Element As IElement) Implements IGraphicsContainerEvents_Event.ElementDeleted
        Public Event ElementUpdated(ByVal Element As IElement) Implements IGraphicsContainerEvents_Event.ElementUpdated
        Public Sub UpdateElement(ByVal Element As IElement) Implements IGraphicsContainer.UpdateElement
            If Elements.Contains(Element) Then RaiseEvent ElementUpdated(Element)
        End Sub
    End Class

    Partial Public Class Map
        ''' <summary>The map's own graphics are its basic graphics layer.</summary>
        Public ReadOnly Property BasicGraphicsLayer() As IGraphicsLayer Implements IMap.BasicGraphicsLayer
            Get
                Return Me
            End Get
        End Property
    End Class
End Namespace
