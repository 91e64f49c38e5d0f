' Stands in for the host's API (ArcObjects): colours, symbols, colour ramps, raster and unique-value
' renderers as plain holders of their properties (the stand-in host draws plainly), and the cancel
' tracker.
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase

Namespace ESRI.ArcGIS.Display

    Public Class RgbColor
        Implements IColor, IRgbColor
        Private m_rgb As Integer, m_transparency As Byte = 255
        Public Property RGB() As Integer Implements IColor.RGB
            Get
                Return m_rgb
            End Get
            Set(ByVal v As Integer)
                m_rgb = v
            End Set
        End Property
        Public Property Red() As Integer Implements IRgbColor.Red
            Get
                Return m_rgb And &HFF
            End Get
            Set(ByVal v As Integer)
                m_rgb = (m_rgb And &HFFFF00) Or (v And &HFF)
            End Set
        End Property
        Public Property Green() As Integer Implements IRgbColor.Green
            Get
                Return (m_rgb >> 8) And &HFF
            End Get
            Set(ByVal v As Integer)
                m_rgb = (m_rgb And &HFF00FF) Or ((v And &HFF) << 8)
            End Set
        End Property
        Public Property Blue() As Integer Implements IRgbColor.Blue
            Get
                Return (m_rgb >> 16) And &HFF
            End Get
            Set(ByVal v As Integer)
                m_rgb = (m_rgb And &HFFFF) Or ((v And &HFF) << 16)
            End Set
        End Property
        Public Property Transparency() As Byte Implements IRgbColor.Transparency
            Get
                Return m_transparency
            End Get
            Set(ByVal v As Byte)
                m_transparency = v
            End Set
        End Property
        ''' <summary>The colour for drawing (Transparency as alpha).</summary>
        Public Shared Function ToColor(ByVal c As IColor) As System.Drawing.Color
            If c Is Nothing Then Return System.Drawing.Color.Black
            Dim a = If(TypeOf c Is IRgbColor, CInt(CType(c, IRgbColor).Transparency), 255)
            Return System.Drawing.Color.FromArgb(a, c.RGB And &HFF, (c.RGB >> 8) And &HFF, (c.RGB >> 16) And &HFF)
        End Function
    End Class

    ''' <summary>Colours from FromColor to ToColor in Size steps (straight RGB blend).</summary>
    Public Class AlgorithmicColorRamp
        Implements IAlgorithmicColorRamp
        Private m_size As Integer, m_from As IColor = New RgbColor, m_to As IColor = New RgbColor
        Private m_algorithm As esriColorRampAlgorithm
        ''' <summary>
        ''' Only stored: Color always blends straight in RGB, whereas in ArcObjects the algorithm
        ''' chooses the colour space of the blend.
        ''' </summary>
        Public Property Algorithm() As esriColorRampAlgorithm Implements IAlgorithmicColorRamp.Algorithm
            Get
                Return m_algorithm
            End Get
            Set(ByVal v As esriColorRampAlgorithm)
                m_algorithm = v
            End Set
        End Property
        Public Property Size() As Integer Implements IAlgorithmicColorRamp.Size
            Get
                Return m_size
            End Get
            Set(ByVal v As Integer)
                m_size = v
            End Set
        End Property
        Public Property FromColor() As IColor Implements IAlgorithmicColorRamp.FromColor
            Get
                Return m_from
            End Get
            Set(ByVal v As IColor)
                m_from = v
            End Set
        End Property
        Public Property ToColor() As IColor Implements IAlgorithmicColorRamp.ToColor
            Get
                Return m_to
            End Get
            Set(ByVal v As IColor)
                m_to = v
            End Set
        End Property
        ''' <summary>
        ''' Computes nothing and reports success for any positive Size; Color blends each colour
        ''' when it is read.
        ''' </summary>
        Public Sub CreateRamp(ByRef ok As Boolean) Implements IAlgorithmicColorRamp.CreateRamp
            ok = m_size > 0
        End Sub
        Public ReadOnly Property Color(ByVal Index As Integer) As IColor Implements IAlgorithmicColorRamp.Color
            Get
                ' t runs from 0 at Index 0 to 1 at Index Size - 1: with Size 3, FromColor red (RGB
                ' 255) and ToColor blue (RGB 255 << 16), Index 1 gives t 0.5, so red and blue are
                ' 127.5 each, which CInt rounds to 128.
                Dim t = If(m_size > 1, Index / (m_size - 1), 0.0)
                Dim mix = Function(shift As Integer) CInt(((m_from.RGB >> shift) And &HFF) * (1 - t) + ((m_to.RGB >> shift) And &HFF) * t)
                Return New RgbColor With {.RGB = mix(0) Or (mix(8) << 8) Or (mix(16) << 16)}
            End Get
        End Property
    End Class

    Public Class SimpleFillSymbol
        Implements ISimpleFillSymbol, IClone
        Private m_color As IColor = New RgbColor
        Private m_style As esriSimpleFillStyle, m_outline As ILineSymbol = New SimpleLineSymbol
        Public Property Color() As IColor Implements IFillSymbol.Color
            Get
                Return m_color
            End Get
            Set(ByVal v As IColor)
                m_color = v
            End Set
        End Property
        Public Property Style() As esriSimpleFillStyle Implements ISimpleFillSymbol.Style
            Get
                Return m_style
            End Get
            Set(ByVal v As esriSimpleFillStyle)
                m_style = v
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
        ''' <summary>
        ''' MemberwiseClone is shallow, so the clone shares its Color and Outline objects with the
        ''' original, whereas an ArcObjects clone gets copies of its own.
        ''' </summary>
        Public Function Clone() As IClone Implements IClone.Clone
            Return CType(MemberwiseClone(), IClone)
        End Function
    End Class

    Public Class SimpleLineSymbol
        Implements ISimpleLineSymbol, IClone
        Private m_width As Double = 1, m_color As IColor = New RgbColor, m_style As esriSimpleLineStyle
        Public Property Width() As Double Implements ILineSymbol.Width
            Get
                Return m_width
            End Get
            Set(ByVal v As Double)
                m_width = v
            End Set
        End Property
        Public Property Color() As IColor Implements ILineSymbol.Color
            Get
                Return m_color
            End Get
            Set(ByVal v As IColor)
                m_color = v
            End Set
        End Property
        Public Property Style() As esriSimpleLineStyle Implements ISimpleLineSymbol.Style
            Get
                Return m_style
            End Get
            Set(ByVal v As esriSimpleLineStyle)
                m_style = v
            End Set
        End Property
        ''' <summary>
        ''' Shallow as in SimpleFillSymbol: the clone shares its Color object with the original.
        ''' </summary>
        Public Function Clone() As IClone Implements IClone.Clone
            Return CType(MemberwiseClone(), IClone)
        End Function
    End Class

    ''' <summary>Continue is True until Cancel is called.</summary>
    Public Class CancelTracker
        Implements ITrackCancel
        Private m_checkTime As Integer, m_cancelled As Boolean
        ''' <summary>
        ''' Stored but never read, so Continue answers only to Cancel; in ArcObjects CheckTime sets
        ''' the milliseconds between checks.
        ''' </summary>
        Public Property CheckTime() As Integer Implements ITrackCancel.CheckTime
            Get
                Return m_checkTime
            End Get
            Set(ByVal v As Integer)
                m_checkTime = v
            End Set
        End Property
        Public Function [Continue]() As Boolean Implements ITrackCancel.Continue
            Return Not m_cancelled
        End Function
        Public Sub Cancel() Implements ITrackCancel.Cancel
            m_cancelled = True
        End Sub
    End Class
End Namespace

Namespace ESRI.ArcGIS.Carto

    ''' <summary>The symbol, heading and label of each value of one text field, and the default symbol.</summary>
    Public Class UniqueValueRenderer
        Implements IFeatureRenderer, IUniqueValueRenderer
        Private m_fieldCount As Integer, m_default As Display.ISymbol, m_useDefault As Boolean
        Private ReadOnly m_fields As New Dictionary(Of Integer, String), m_fieldTypes As New Dictionary(Of Integer, Boolean)
        ''' <summary>The values in the order added, with their symbols.</summary>
        Public ReadOnly Symbols As New Dictionary(Of String, Display.ISymbol)
        Private ReadOnly m_headings As New Dictionary(Of String, String), m_labels As New Dictionary(Of String, String)
        Public Property FieldCount() As Integer Implements IUniqueValueRenderer.FieldCount
            Get
                Return m_fieldCount
            End Get
            Set(ByVal v As Integer)
                m_fieldCount = v
            End Set
        End Property
        Public Property Field(ByVal Index As Integer) As String Implements IUniqueValueRenderer.Field
            Get
                Return If(m_fields.ContainsKey(Index), m_fields(Index), "")
            End Get
            Set(ByVal v As String)
                m_fields(Index) = v
            End Set
        End Property
        Public Property FieldType(ByVal Index As Integer) As Boolean Implements IUniqueValueRenderer.FieldType
            Get
                Return m_fieldTypes.ContainsKey(Index) AndAlso m_fieldTypes(Index)
            End Get
            Set(ByVal v As Boolean)
                m_fieldTypes(Index) = v
            End Set
        End Property
        Public Property DefaultSymbol() As Display.ISymbol Implements IUniqueValueRenderer.DefaultSymbol
            Get
                Return m_default
            End Get
            Set(ByVal v As Display.ISymbol)
                m_default = v
            End Set
        End Property
        Public Property UseDefaultSymbol() As Boolean Implements IUniqueValueRenderer.UseDefaultSymbol
            Get
                Return m_useDefault
            End Get
            Set(ByVal v As Boolean)
                m_useDefault = v
            End Set
        End Property
        Public Sub AddValue(ByVal Value As String, ByVal Heading As String, ByVal Symbol As Display.ISymbol) Implements IUniqueValueRenderer.AddValue
            Symbols(Value) = Symbol
            m_headings(Value) = Heading
        End Sub
        Public Property Label(ByVal sValue As String) As String Implements IUniqueValueRenderer.Label
            Get
                Return If(m_labels.ContainsKey(sValue), m_labels(sValue), sValue)
            End Get
            Set(ByVal v As String)
                m_labels(sValue) = v
            End Set
        End Property
    End Class

    Public Class RasterClassifyColorRampRenderer
        Implements IRasterRenderer, IRasterClassifyColorRampRenderer
        Private m_raster As IRaster
        Private ReadOnly m_symbols As New Dictionary(Of Integer, Display.ISymbol), m_breaks As New Dictionary(Of Integer, Double)
        Private ReadOnly m_labels As New Dictionary(Of Integer, String)
        Private m_count As Integer
        Public Property Raster() As IRaster Implements IRasterRenderer.Raster
            Get
                Return m_raster
            End Get
            Set(ByVal v As IRaster)
                m_raster = v
            End Set
        End Property
        ''' <summary>
        ''' Empty here: breaks, symbols and labels stay as callers set them, whereas in ArcObjects
        ''' Update brings the renderer up to date with its raster and settings.
        ''' </summary>
        Public Sub Update() Implements IRasterRenderer.Update
        End Sub
        Public Property ClassCount() As Integer Implements IRasterClassifyColorRampRenderer.ClassCount
            Get
                Return m_count
            End Get
            Set(ByVal v As Integer)
                m_count = v
            End Set
        End Property
        Public Property Symbol(ByVal Index As Integer) As Display.ISymbol Implements IRasterClassifyColorRampRenderer.Symbol
            Get
                Return If(m_symbols.ContainsKey(Index), m_symbols(Index), Nothing)
            End Get
            Set(ByVal v As Display.ISymbol)
                m_symbols(Index) = v
            End Set
        End Property
        Public Property Break(ByVal Index As Integer) As Double Implements IRasterClassifyColorRampRenderer.Break
            Get
                Return If(m_breaks.ContainsKey(Index), m_breaks(Index), 0.0)
            End Get
            Set(ByVal v As Double)
                m_breaks(Index) = v
            End Set
        End Property
        Public Property Label(ByVal Index As Integer) As String Implements IRasterClassifyColorRampRenderer.Label
            Get
                Return If(m_labels.ContainsKey(Index), m_labels(Index), "")
            End Get
            Set(ByVal v As String)
                m_labels(Index) = v
            End Set
        End Property
    End Class
End Namespace
