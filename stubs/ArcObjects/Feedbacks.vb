' Stands in for the host's API (ArcObjects): the rubber-band feedbacks as plain holders (the
' stand-in host draws no feedback).
Imports ESRI.ArcGIS.Geometry

Namespace ESRI.ArcGIS.Display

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
