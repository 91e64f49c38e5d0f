' Stands in for the host's API (ArcObjects): the page layout's page (a US Letter sheet, portrait, in
' inches unless its units are changed) and the frame that shows a map on it. The frame's scale is the
' one set, or else the scale at which the map's visible extent fills the frame.
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry

Namespace ESRI.ArcGIS.Carto

    Public Class Page
        Implements IPage
        Private m_units As esriUnits = esriUnits.esriInches
        Private Const WidthInches As Double = 8.5, HeightInches As Double = 11
        ''' <summary>Changing the units keeps the sheet's size (as the host does).</summary>
        Public Property Units() As esriUnits Implements IPage.Units
            Get
                Return m_units
            End Get
            Set(ByVal v As esriUnits)
                m_units = v
            End Set
        End Property
        Public Sub QuerySize(ByRef Width As Double, ByRef Height As Double) Implements IPage.QuerySize
            Dim uc As New UnitConverterClass
            Width = uc.ConvertUnits(WidthInches, esriUnits.esriInches, m_units)
            Height = uc.ConvertUnits(HeightInches, esriUnits.esriInches, m_units)
        End Sub
    End Class

    ''' <summary>A map's frame: half an inch inside the page's edges.</summary>
    Public Class MapFrame
        Implements IMapFrame
        Private ReadOnly m_map As IMap, m_layout As PageLayout
        Private m_scale As Double
        Public Sub New(ByVal map As IMap, ByVal layout As PageLayout)
            m_map = map : m_layout = layout
        End Sub
        Public ReadOnly Property Map() As IMap Implements IMapFrame.Map
            Get
                Return m_map
            End Get
        End Property
        ''' <summary>The frame on the page, in page units.</summary>
        Public Function Bounds() As IEnvelope
            Dim w, h As Double
            m_layout.Page.QuerySize(w, h)
            Dim m = New UnitConverterClass().ConvertUnits(0.5, esriUnits.esriInches, m_layout.Page.Units)
            Dim e As New Envelope
            e.PutCoords(m, m, w - m, h - m)
            Return e
        End Function
        ''' <summary>The scale set, else the one at which the map's visible extent fits the frame.</summary>
        Public Property MapScale() As Double Implements IMapFrame.MapScale
            Get
                If m_scale > 0 Then Return m_scale
                Dim view = TryCast(m_map, IActiveView)
                If view Is Nothing Then Return 0
                Dim ext = view.Extent, f = Bounds()
                Dim pcs = TryCast(m_map.SpatialReference, IProjectedCoordinateSystem)
                Dim mpu = If(pcs IsNot Nothing, pcs.CoordinateUnit.MetersPerUnit, 1.0)
                Dim mpp = New UnitConverterClass().ConvertUnits(1, m_layout.Page.Units, esriUnits.esriMeters)
                Dim s = Math.Max(ext.Width / f.Width, ext.Height / f.Height) * mpu / mpp
                Return If(Double.IsNaN(s) OrElse Double.IsInfinity(s), 0, s)
            End Get
            Set(ByVal v As Double)
                m_scale = v
            End Set
        End Property
    End Class

    Partial Public Class PageLayout
        Private ReadOnly m_page As New Page
        Private ReadOnly m_frames As New Dictionary(Of IMap, MapFrame)
        Public ReadOnly Property Page() As IPage Implements IPageLayout.Page
            Get
                Return m_page
            End Get
        End Property
        ''' <summary>The map's frame on this page (made when first asked for).</summary>
        Public Overrides Function FindFrame(ByVal frameObject As Object) As IFrameElement
            Dim map = TryCast(frameObject, IMap)
            If map Is Nothing Then Return Nothing
            If Not m_frames.ContainsKey(map) Then m_frames(map) = New MapFrame(map, Me)
            Return m_frames(map)
        End Function
        ''' <summary>The frames made so far, for the host to outline.</summary>
        Public ReadOnly Property Frames() As IEnumerable(Of MapFrame)
            Get
                Return m_frames.Values
            End Get
        End Property
        ''' <summary>The page's extent, in page units.</summary>
        Public ReadOnly Property Extent() As IEnvelope Implements IActiveView.Extent
            Get
                Dim w, h As Double
                m_page.QuerySize(w, h)
                Dim e As New Envelope
                e.PutCoords(0, 0, w, h)
                Return e
            End Get
        End Property
        Public Sub PartialRefresh(ByVal phase As esriViewDrawPhase, ByVal data As Object, ByVal envelope As IEnvelope) Implements IActiveView.PartialRefresh
            Refresh()
        End Sub
    End Class
End Namespace
