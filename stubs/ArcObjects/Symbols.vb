' Stands in for the host's API (ArcObjects): colours, symbols, colour ramps and raster renderers as
' plain holders of their properties (the stand-in host draws plainly), and the cancel tracker.
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase

Namespace ESRI.ArcGIS.Display

    Public Class RgbColor
        Implements IColor
        Private m_rgb As Integer
        Public Property RGB() As Integer Implements IColor.RGB
            Get
                Return m_rgb
            End Get
            Set(ByVal v As Integer)
                m_rgb = v
            End Set
        End Property
    End Class

    ''' <summary>Colours from FromColor to ToColor in Size steps (straight RGB blend).</summary>
    Public Class AlgorithmicColorRamp
        Implements IAlgorithmicColorRamp
        Private m_size As Integer, m_from As IColor = New RgbColor, m_to As IColor = New RgbColor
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
        Public Sub CreateRamp(ByRef ok As Boolean) Implements IAlgorithmicColorRamp.CreateRamp
            ok = m_size > 0
        End Sub
        Public ReadOnly Property Color(ByVal Index As Integer) As IColor Implements IAlgorithmicColorRamp.Color
            Get
                Dim t = If(m_size > 1, Index / (m_size - 1), 0.0)
                Dim mix = Function(shift As Integer) CInt(((m_from.RGB >> shift) And &HFF) * (1 - t) + ((m_to.RGB >> shift) And &HFF) * t)
                Return New RgbColor With {.RGB = mix(0) Or (mix(8) << 8) Or (mix(16) << 16)}
            End Get
        End Property
    End Class

    Public Class SimpleFillSymbol
        Implements ISimpleFillSymbol
        Private m_color As IColor = New RgbColor
        Public Property Color() As IColor Implements IFillSymbol.Color
            Get
                Return m_color
            End Get
            Set(ByVal v As IColor)
                m_color = v
            End Set
        End Property
    End Class

    ''' <summary>Continue is True until Cancel is called.</summary>
    Public Class CancelTracker
        Implements ITrackCancel
        Private m_checkTime As Integer, m_cancelled As Boolean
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
