' Stands in for the host's API (ArcObjects): the OLE type library's stdole.IUnknown, the type the
' extension gives to raster pixel caches, and the OLE font (StdFont, IFontDisp) of text symbols.
Namespace stdole
    Public Interface IUnknown
    End Interface

    Public Interface IFontDisp
        Property Name() As String
        ''' <summary>In points.</summary>
        Property Size() As Decimal
        Property Bold() As Boolean
        Property Italic() As Boolean
        Property Underline() As Boolean
    End Interface

    ''' <summary>A font by name, size and style (a plain holder).</summary>
    Public Class StdFont
        Implements IFontDisp
        Private m_name As String = "Arial", m_size As Decimal = 8, m_bold, m_italic, m_underline As Boolean
        Public Property Name() As String Implements IFontDisp.Name
            Get
                Return m_name
            End Get
            Set(ByVal v As String)
                m_name = v
            End Set
        End Property
        Public Property Size() As Decimal Implements IFontDisp.Size
            Get
                Return m_size
            End Get
            Set(ByVal v As Decimal)
                m_size = v
            End Set
        End Property
        Public Property Bold() As Boolean Implements IFontDisp.Bold
            Get
                Return m_bold
            End Get
            Set(ByVal v As Boolean)
                m_bold = v
            End Set
        End Property
        Public Property Italic() As Boolean Implements IFontDisp.Italic
            Get
                Return m_italic
            End Get
            Set(ByVal v As Boolean)
                m_italic = v
            End Set
        End Property
        Public Property Underline() As Boolean Implements IFontDisp.Underline
            Get
                Return m_underline
            End Get
            Set(ByVal v As Boolean)
                m_underline = v
            End Set
        End Property
    End Class
End Namespace
