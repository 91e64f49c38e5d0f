' Stands in for the host's API (ArcObjects): ESRI.ArcGIS.Display interfaces (colours, symbols).
Namespace ESRI.ArcGIS.Display

    Public Interface IColor
        ''' <summary>The colour as a Windows RGB value (red in the low byte).</summary>
        Property RGB() As Integer
    End Interface

    Public Interface IAlgorithmicColorRamp
        Property Size() As Integer
        Property FromColor() As IColor
        Property ToColor() As IColor
        Sub CreateRamp(ByRef ok As Boolean)
        ReadOnly Property Color(ByVal Index As Integer) As IColor
    End Interface

    ''' <summary>The window a view draws into; its transformation turns window pixels into map units.</summary>
    Public Interface IScreenDisplay
        ReadOnly Property DisplayTransformation() As IDisplayTransformation
    End Interface

    Public Interface IDisplayTransformation
        Function ToMapPoint(ByVal X As Integer, ByVal Y As Integer) As Geometry.IPoint
    End Interface

    Public Interface ISymbol
    End Interface

    Public Interface IFillSymbol
        Inherits ISymbol
        Property Color() As IColor
    End Interface

    Public Enum esriSimpleFillStyle
        esriSFSSolid = 0
        esriSFSNull = 1
    End Enum

    Public Interface ILineSymbol
        Inherits ISymbol
        Property Width() As Double
    End Interface

    Public Interface ISimpleFillSymbol
        Inherits IFillSymbol
        Property Style() As esriSimpleFillStyle
        Property Outline() As ILineSymbol
    End Interface

    Public Interface INewLineFeedback
        WriteOnly Property Display() As IScreenDisplay
        Sub Start(ByVal Point As Geometry.IPoint)
        Sub MoveTo(ByVal Point As Geometry.IPoint)
        Function [Stop]() As Geometry.IPolyline
    End Interface

    Public Interface IRubberBand
    End Interface
End Namespace
