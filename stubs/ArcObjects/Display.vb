' Stands in for the host's API (ArcObjects): ESRI.ArcGIS.Display interfaces (colours, symbols).
Namespace ESRI.ArcGIS.Display

    ''' <summary>
    ''' Declares the colour, colour-ramp, screen-display, symbol, text and line-feedback interfaces,
    ''' with their style and alignment enums. They are member lists only, with no drawing or colour
    ''' arithmetic behind them. The enum values are set explicitly to the numbers shown, so code
    ''' that stores or compares them as integers gets those numbers.
    ''' </summary>
    Public Interface IColor
        ''' <summary>The colour as a Windows RGB value (red in the low byte).</summary>
        Property RGB() As Integer
    End Interface

    Public Interface IRgbColor
        Inherits IColor
        Property Red() As Integer
        Property Green() As Integer
        Property Blue() As Integer
        ''' <summary>0 is fully transparent, 255 opaque.</summary>
        Property Transparency() As Byte
    End Interface

    Public Interface IColorRamp
    End Interface

    Public Enum esriColorRampAlgorithm
        esriHSVAlgorithm = 0
        esriCIELabAlgorithm = 1
        esriLabLChAlgorithm = 2
    End Enum

    Public Interface IAlgorithmicColorRamp
        Inherits IColorRamp
        Property Algorithm() As esriColorRampAlgorithm
        Property Size() As Integer
        Property FromColor() As IColor
        Property ToColor() As IColor
        Sub CreateRamp(ByRef ok As Boolean)
        ReadOnly Property Color(ByVal Index As Integer) As IColor
    End Interface

    ''' <summary>The window a view draws into; its transformation turns window pixels into map units.</summary>
    Public Interface IScreenDisplay
        ReadOnly Property DisplayTransformation() As IDisplayTransformation
        ReadOnly Property hDC() As Integer
        ReadOnly Property ActiveCache() As Short
        Sub StartDrawing(ByVal hDC As Integer, ByVal cacheID As Short)
        Sub FinishDrawing()
    End Interface

    Public Interface IDisplayTransformation
        Inherits Geometry.ITransformation
        Function ToMapPoint(ByVal X As Integer, ByVal Y As Integer) As Geometry.IPoint
    End Interface

    Public Interface ISymbol
    End Interface

    Public Interface IFillSymbol
        Inherits ISymbol
        Property Color() As IColor
        Property Outline() As ILineSymbol
    End Interface

    Public Enum esriSimpleFillStyle
        esriSFSSolid = 0
        esriSFSNull = 1
        esriSFSHorizontal = 2
        esriSFSVertical = 3
        esriSFSForwardDiagonal = 4
        esriSFSBackwardDiagonal = 5
        esriSFSCross = 6
        esriSFSDiagonalCross = 7
    End Enum

    Public Interface ILineSymbol
        Inherits ISymbol
        Property Width() As Double
        Property Color() As IColor
    End Interface

    Public Enum esriSimpleLineStyle
        esriSLSSolid = 0
        esriSLSDash = 1
        esriSLSDot = 2
        esriSLSDashDot = 3
        esriSLSDashDotDot = 4
        esriSLSNull = 5
        esriSLSInsideFrame = 6
    End Enum

    Public Interface ISimpleLineSymbol
        Inherits ILineSymbol
        Property Style() As esriSimpleLineStyle
    End Interface

    Public Interface ISimpleFillSymbol
        Inherits IFillSymbol
        Property Style() As esriSimpleFillStyle
    End Interface

    Public Enum esriGradientFillStyle
        esriGFSLinear = 0
        esriGFSRectangular = 1
        esriGFSCircular = 2
        esriGFSBuffered = 3
    End Enum

    Public Interface IGradientFillSymbol
        Inherits IFillSymbol
        Property ColorRamp() As IColorRamp
        Property GradientAngle() As Double
        Property GradientPercentage() As Double
        Property IntervalCount() As Integer
        Property Style() As esriGradientFillStyle
    End Interface

    Public Interface IMarkerSymbol
        Inherits ISymbol
        Property Color() As IColor
        ''' <summary>In points.</summary>
        Property Size() As Double
    End Interface

    Public Enum esriSimpleMarkerStyle
        esriSMSCircle = 0
        esriSMSSquare = 1
        esriSMSCross = 2
        esriSMSX = 3
        esriSMSDiamond = 4
    End Enum

    Public Interface ISimpleMarkerSymbol
        Inherits IMarkerSymbol
        Property Style() As esriSimpleMarkerStyle
        Property Outline() As Boolean
        Property OutlineColor() As IColor
        Property OutlineSize() As Double
    End Interface

    Public Enum esriTextHorizontalAlignment
        esriTHALeft = 0
        esriTHACenter = 1
        esriTHARight = 2
        esriTHAFull = 3
    End Enum

    Public Enum esriTextVerticalAlignment
        esriTVATop = 0
        esriTVACenter = 1
        esriTVABaseline = 2
        esriTVABottom = 3
    End Enum

    Public Interface ITextSymbol
        Inherits ISymbol
        Property Font() As stdole.IFontDisp
        ''' <summary>In points.</summary>
        Property Size() As Double
        Property Color() As IColor
        Property HorizontalAlignment() As esriTextHorizontalAlignment
        Property VerticalAlignment() As esriTextVerticalAlignment
        ''' <summary>The width and height, in points, that the text takes in this symbol.</summary>
        Sub GetTextSize(ByVal hDC As Integer, ByVal Transformation As Geometry.ITransformation, ByVal Text As String, ByRef xSize As Double, ByRef ySize As Double)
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
