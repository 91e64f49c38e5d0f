' Stands in for the host's API (ArcObjects): graphic elements as plain holders of their geometry,
' name and custom property; the map's graphics container raises ElementDeleted and ElementUpdated
' as the host does, and the map and page layout have a screen display.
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
    End Class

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
