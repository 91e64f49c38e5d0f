' Stands in for the host's API (ArcObjects): the application and its document, which a host program
' (or a test) creates: New MxApplication gives an application whose Document is an MxDocument with
' an empty focus map (data view active) and a page layout.
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase

Namespace ESRI.ArcGIS.ArcMapUI

    Public Class MxDocument
        Implements IMxDocument, IDocument
        Private ReadOnly m_map As New Map, m_layout As New PageLayout
        Private m_active As IActiveView
        Public Sub New()
            m_active = m_map
        End Sub
        Public ReadOnly Property FocusMap() As IMap Implements IMxDocument.FocusMap
            Get
                Return m_map
            End Get
        End Property
        Public Property ActiveView() As IActiveView Implements IMxDocument.ActiveView
            Get
                Return m_active
            End Get
            Set(ByVal v As IActiveView)
                m_active = v
            End Set
        End Property
        Public ReadOnly Property PageLayout() As IPageLayout Implements IMxDocument.PageLayout
            Get
                Return m_layout
            End Get
        End Property
    End Class

    Public Class MxApplication
        Implements IApplication, IMxApplication
        Private ReadOnly m_doc As New MxDocument
        ''' <summary>The handle of the host's main window, which the host sets.</summary>
        Public WindowHandle As Integer
        Public ReadOnly Property Document() As IDocument Implements IApplication.Document
            Get
                Return m_doc
            End Get
        End Property
        Public ReadOnly Property hWnd() As Integer Implements IApplication.hWnd
            Get
                Return WindowHandle
            End Get
        End Property
    End Class

    ''' <summary>The query builder: the stand-in shows none, and its filter selects every feature.</summary>
    Public Class QueryAttributesClass
        Implements IQueryAttributes
        Private m_layer As IFeatureLayer
        Public WriteOnly Property Application() As IApplication Implements IQueryAttributes.Application
            Set(ByVal v As IApplication)
            End Set
        End Property
        Public Property Layer() As IFeatureLayer Implements IQueryAttributes.Layer
            Get
                Return m_layer
            End Get
            Set(ByVal v As IFeatureLayer)
                m_layer = v
            End Set
        End Property
        Public WriteOnly Property SelectFeaturesInLayerOnOK() As Boolean Implements IQueryAttributes.SelectFeaturesInLayerOnOK
            Set(ByVal v As Boolean)
            End Set
        End Property
        Public Sub DoModal(ByVal hWnd As IntPtr) Implements IQueryAttributes.DoModal
        End Sub
        Public ReadOnly Property QueryFilter() As IQueryFilter Implements IQueryAttributes.QueryFilter
            Get
                Return New QueryFilter
            End Get
        End Property
    End Class
End Namespace
