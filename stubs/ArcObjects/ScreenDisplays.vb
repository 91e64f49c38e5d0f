' Stands in for the host's API (ArcObjects): a view's screen display and its display transformation,
' which turns window pixels into map coordinates. The host program sets the visible map extent and
' the window size (Fit); the view shows the extent whole, centred, at one scale on both axes.
Imports ESRI.ArcGIS.Geometry

Namespace ESRI.ArcGIS.Display

    Public Class ScreenDisplay
        Implements IScreenDisplay
        Public ReadOnly Transformation As New DisplayTransformation
        Public ReadOnly Property DisplayTransformation() As IDisplayTransformation Implements IScreenDisplay.DisplayTransformation
            Get
                Return Transformation
            End Get
        End Property
        ''' <summary>No device context: text symbols measure with GDI+ themselves.</summary>
        Public ReadOnly Property hDC() As Integer Implements IScreenDisplay.hDC
            Get
                Return 0
            End Get
        End Property
        Public ReadOnly Property ActiveCache() As Short Implements IScreenDisplay.ActiveCache
            Get
                Return 0
            End Get
        End Property
        Public Sub StartDrawing(ByVal hDC As Integer, ByVal cacheID As Short) Implements IScreenDisplay.StartDrawing
        End Sub
        Public Sub FinishDrawing() Implements IScreenDisplay.FinishDrawing
        End Sub
    End Class

    Public Class DisplayTransformation
        Implements IDisplayTransformation
        Private m_cx, m_cy As Double, m_scale As Double = 1, m_w, m_h As Integer
        ''' <summary>Map units per pixel.</summary>
        Public ReadOnly Property Resolution() As Double
            Get
                Return m_scale
            End Get
        End Property
        ''' <summary>Shows the extent whole in a window of width x height pixels.</summary>
        Public Sub Fit(ByVal extent As IEnvelope, ByVal width As Integer, ByVal height As Integer)
            m_w = Math.Max(width, 1) : m_h = Math.Max(height, 1)
            m_cx = (extent.XMin + extent.XMax) / 2 : m_cy = (extent.YMin + extent.YMax) / 2
            m_scale = Math.Max(extent.Width / m_w, extent.Height / m_h)
            If m_scale <= 0 OrElse Double.IsNaN(m_scale) Then m_scale = 1
        End Sub
        Public Function ToMapPoint(ByVal X As Integer, ByVal Y As Integer) As IPoint Implements IDisplayTransformation.ToMapPoint
            Dim p As New Point
            p.PutCoords(m_cx + (X - m_w / 2) * m_scale, m_cy - (Y - m_h / 2) * m_scale)
            Return p
        End Function
        ''' <summary>The map extent the window shows.</summary>
        Public Function VisibleBounds() As IEnvelope
            Dim e As New Envelope
            e.PutCoords(m_cx - m_w / 2 * m_scale, m_cy - m_h / 2 * m_scale, m_cx + m_w / 2 * m_scale, m_cy + m_h / 2 * m_scale)
            Return e
        End Function
        ''' <summary>The window position (pixels, fractional) of a map position.</summary>
        Public Function FromMap(ByVal x As Double, ByVal y As Double) As System.Drawing.PointF
            Return New System.Drawing.PointF(CSng(m_w / 2 + (x - m_cx) / m_scale), CSng(m_h / 2 - (y - m_cy) / m_scale))
        End Function
    End Class
End Namespace
