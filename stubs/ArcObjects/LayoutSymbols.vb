' Stands in for the host's API (ArcObjects): the marker, gradient fill and text symbols of graphic
' elements, as plain holders of their properties; a text symbol measures its text with GDI+ at 72
' dots per inch, so that sizes come out in points.
Imports ESRI.ArcGIS.esriSystem

Namespace ESRI.ArcGIS.Display

    Public Class SimpleMarkerSymbol
        Implements ISimpleMarkerSymbol, IClone
        Private m_color As IColor = New RgbColor, m_outlineColor As IColor = New RgbColor
        Private m_size As Double = 8, m_outlineSize As Double = 1, m_outline As Boolean, m_style As esriSimpleMarkerStyle
        Public Property Color() As IColor Implements IMarkerSymbol.Color
            Get
                Return m_color
            End Get
            Set(ByVal v As IColor)
                m_color = v
            End Set
        End Property
        Public Property Size() As Double Implements IMarkerSymbol.Size
            Get
                Return m_size
            End Get
            Set(ByVal v As Double)
                m_size = v
            End Set
        End Property
        Public Property Style() As esriSimpleMarkerStyle Implements ISimpleMarkerSymbol.Style
            Get
                Return m_style
            End Get
            Set(ByVal v As esriSimpleMarkerStyle)
                m_style = v
            End Set
        End Property
        Public Property Outline() As Boolean Implements ISimpleMarkerSymbol.Outline
            Get
                Return m_outline
            End Get
            Set(ByVal v As Boolean)
                m_outline = v
            End Set
        End Property
        Public Property OutlineColor() As IColor Implements ISimpleMarkerSymbol.OutlineColor
            Get
                Return m_outlineColor
            End Get
            Set(ByVal v As IColor)
                m_outlineColor = v
            End Set
        End Property
        Public Property OutlineSize() As Double Implements ISimpleMarkerSymbol.OutlineSize
            Get
                Return m_outlineSize
            End Get
            Set(ByVal v As Double)
                m_outlineSize = v
            End Set
        End Property
        Public Function Clone() As IClone Implements IClone.Clone
            ' MemberwiseClone leaves the copy sharing the original's colour objects, so changing
            ' one colour in place also changes the other's; ArcObjects' Clone gives the copy
            ' colours of its own.
            Return CType(MemberwiseClone(), IClone)
        End Function
    End Class

    Public Class GradientFillSymbol
        Implements IGradientFillSymbol, IClone
        Private m_color As IColor = New RgbColor, m_outline As ILineSymbol = New SimpleLineSymbol, m_ramp As IColorRamp
        Private m_angle, m_percentage As Double, m_intervals As Integer = 5, m_style As esriGradientFillStyle
        ''' <summary>The ramp's first colour (the ramp gives the fill its colours).</summary>
        Public Property Color() As IColor Implements IFillSymbol.Color
            Get
                Dim r = TryCast(m_ramp, IAlgorithmicColorRamp)
                Return If(r IsNot Nothing, r.FromColor, m_color)
            End Get
            Set(ByVal v As IColor)
                m_color = v
            End Set
        End Property
        Public Property Outline() As ILineSymbol Implements IFillSymbol.Outline
            Get
                Return m_outline
            End Get
            Set(ByVal v As ILineSymbol)
                m_outline = v
            End Set
        End Property
        Public Property ColorRamp() As IColorRamp Implements IGradientFillSymbol.ColorRamp
            Get
                Return m_ramp
            End Get
            Set(ByVal v As IColorRamp)
                m_ramp = v
            End Set
        End Property
        Public Property GradientAngle() As Double Implements IGradientFillSymbol.GradientAngle
            Get
                Return m_angle
            End Get
            Set(ByVal v As Double)
                m_angle = v
            End Set
        End Property
        Public Property GradientPercentage() As Double Implements IGradientFillSymbol.GradientPercentage
            Get
                Return m_percentage
            End Get
            Set(ByVal v As Double)
                m_percentage = v
            End Set
        End Property
        Public Property IntervalCount() As Integer Implements IGradientFillSymbol.IntervalCount
            Get
                Return m_intervals
            End Get
            Set(ByVal v As Integer)
                m_intervals = v
            End Set
        End Property
        Public Property Style() As esriGradientFillStyle Implements IGradientFillSymbol.Style
            Get
                Return m_style
            End Get
            Set(ByVal v As esriGradientFillStyle)
                m_style = v
            End Set
        End Property
        Public Function Clone() As IClone Implements IClone.Clone
            Return CType(MemberwiseClone(), IClone)
        End Function
    End Class

    Public Class TextSymbol
        Implements ITextSymbol, IClone
        Private m_font As stdole.IFontDisp = New stdole.StdFont, m_size As Double = 10, m_color As IColor = New RgbColor
        Private m_hAlign As esriTextHorizontalAlignment = esriTextHorizontalAlignment.esriTHACenter
        Private m_vAlign As esriTextVerticalAlignment = esriTextVerticalAlignment.esriTVABaseline
        Public Property Font() As stdole.IFontDisp Implements ITextSymbol.Font
            Get
                Return m_font
            End Get
            Set(ByVal v As stdole.IFontDisp)
                m_font = v
            End Set
        End Property
        Public Property Size() As Double Implements ITextSymbol.Size
            Get
                Return m_size
            End Get
            Set(ByVal v As Double)
                m_size = v
            End Set
        End Property
        Public Property Color() As IColor Implements ITextSymbol.Color
            Get
                Return m_color
            End Get
            Set(ByVal v As IColor)
                m_color = v
            End Set
        End Property
        Public Property HorizontalAlignment() As esriTextHorizontalAlignment Implements ITextSymbol.HorizontalAlignment
            Get
                Return m_hAlign
            End Get
            Set(ByVal v As esriTextHorizontalAlignment)
                m_hAlign = v
            End Set
        End Property
        Public Property VerticalAlignment() As esriTextVerticalAlignment Implements ITextSymbol.VerticalAlignment
            Get
                Return m_vAlign
            End Get
            Set(ByVal v As esriTextVerticalAlignment)
                m_vAlign = v
            End Set
        End Property

        ''' <summary>The symbol's font at its size (points) and style, for drawing and measuring.</summary>
        Public Function ToFont() As System.Drawing.Font
            Dim style = System.Drawing.FontStyle.Regular
            If m_font.Bold Then style = style Or System.Drawing.FontStyle.Bold
            If m_font.Italic Then style = style Or System.Drawing.FontStyle.Italic
            If m_font.Underline Then style = style Or System.Drawing.FontStyle.Underline
            Return New System.Drawing.Font(m_font.Name, CSng(Math.Max(m_size, 0.1)), style, System.Drawing.GraphicsUnit.Point)
        End Function

        ''' <summary>The text's width and height in points, measured with GDI+ at 72 dpi (spaces counted).</summary>
        Public Sub GetTextSize(ByVal hDC As Integer, ByVal Transformation As Geometry.ITransformation, ByVal Text As String, ByRef xSize As Double, ByRef ySize As Double) Implements ITextSymbol.GetTextSize
            ' The hDC and Transformation arguments are ignored in this stub, so the text is always
            ' measured with GDI+ on a 72 dpi bitmap; ArcObjects measures it through the given
            ' device context and display transformation.
            Using bmp As New System.Drawing.Bitmap(1, 1), f = ToFont(), fmt = CType(System.Drawing.StringFormat.GenericTypographic.Clone(), System.Drawing.StringFormat)
                bmp.SetResolution(72, 72)
                Using g = System.Drawing.Graphics.FromImage(bmp)
                    g.PageUnit = System.Drawing.GraphicsUnit.Point
                    fmt.FormatFlags = fmt.FormatFlags Or System.Drawing.StringFormatFlags.MeasureTrailingSpaces
                    Dim sz = g.MeasureString(If(Text, ""), f, New System.Drawing.PointF(0, 0), fmt)
                    xSize = sz.Width
                    ySize = Math.Max(sz.Height, f.GetHeight(g))
                End Using
            End Using
        End Sub
        Public Function Clone() As IClone Implements IClone.Clone
            Return CType(MemberwiseClone(), IClone)
        End Function
    End Class
End Namespace
