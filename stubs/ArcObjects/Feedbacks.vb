' Stands in for the host's API (ArcObjects): the screen display with its display transformation
' (window pixels to map coordinates), and the rubber-band feedbacks as plain holders (the stand-in
' host draws no feedback).
Imports ESRI.ArcGIS.Geometry

Namespace ESRI.ArcGIS.Display

    Public Class ScreenDisplay
        Implements IScreenDisplay
        Private ReadOnly m_transformation As New DisplayTransformation
        Public ReadOnly Property DisplayTransformation() As IDisplayTransformation Implements IScreenDisplay.DisplayTransformation
            Get
                Return m_transformation
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Shows VisibleBounds in DeviceFrame at one scale for both axes, centred, as the host does;
    ''' pixel rows grow downward. Without bounds or frame a pixel is one map unit.
    ''' </summary>
    Public Class DisplayTransformation
        Implements IDisplayTransformation
        Private m_bounds As IEnvelope = New Envelope, m_frame As tagRECT
        Public Property VisibleBounds() As IEnvelope Implements IDisplayTransformation.VisibleBounds
            Get
                Return m_bounds
            End Get
            Set(ByVal v As IEnvelope)
                m_bounds = v
            End Set
        End Property
        Public Property DeviceFrame() As tagRECT Implements IDisplayTransformation.DeviceFrame
            Get
                Return m_frame
            End Get
            Set(ByVal v As tagRECT)
                m_frame = v
            End Set
        End Property
        Public Function ToMapPoint(ByVal X As Integer, ByVal Y As Integer) As IPoint Implements IDisplayTransformation.ToMapPoint
            Dim p As New Point
            Dim fw = m_frame.right - m_frame.left, fh = m_frame.bottom - m_frame.top
            If m_bounds Is Nothing OrElse m_bounds.IsEmpty OrElse fw <= 0 OrElse fh <= 0 Then
                p.PutCoords(X, -Y)
            Else
                Dim s = Math.Max(m_bounds.Width / fw, m_bounds.Height / fh)
                p.PutCoords((m_bounds.XMin + m_bounds.XMax) / 2 + (X - (m_frame.left + m_frame.right) / 2) * s, _
                            (m_bounds.YMin + m_bounds.YMax) / 2 - (Y - (m_frame.top + m_frame.bottom) / 2) * s)
            End If
            If m_bounds IsNot Nothing Then p.SpatialReference = m_bounds.SpatialReference
            Return p
        End Function
    End Class

    ''' <summary>Follows the line being dragged; Stop hands back its start and last position.</summary>
    Public Class NewLineFeedback
        Implements INewLineFeedback
        Private m_line As Polyline
        Public WriteOnly Property Display() As IScreenDisplay Implements INewLineFeedback.Display
            Set(ByVal v As IScreenDisplay)
            End Set
        End Property
        Public Sub Start(ByVal Point As IPoint) Implements INewLineFeedback.Start
            m_line = New Polyline
            m_line.FromPoint = Point
        End Sub
        Public Sub MoveTo(ByVal Point As IPoint) Implements INewLineFeedback.MoveTo
            If m_line IsNot Nothing Then m_line.ToPoint = Point
        End Sub
        Public Function [Stop]() As IPolyline Implements INewLineFeedback.Stop
            Dim l = m_line
            m_line = Nothing
            Return l
        End Function
    End Class

    Public Class RubberLine
        Implements IRubberBand
    End Class
End Namespace
