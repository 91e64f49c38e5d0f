Public Class clsTopEdge

    'A topological edge
    'derived from a segment and connected to a Half-Edge in P3

    Protected _n1 As String
    Protected _n2 As String
    Protected _segmentID As Integer     'this can come via its one linedef
    Protected _angle As Double          'vector angle between V1 and V2
    Protected _nextE As clsTopEdge      'edges can be linked
    Protected _twinE As clsTopEdge      'edges are linked to their twins
    Protected _edgeDirection As Boolean 'if True, V1 -> V2; if False, V2 -> V1
    Protected _polyID As Integer    'a backreference to the polygon created by Buildgon()


    Public Sub New(ByVal ver1 As String, ver2 As String, segID As Integer)

        _n1 = ver1
        _n2 = ver2

        _segmentID = segID
        ' The angle is not computed from the vertices here; it stays 0 until set through segAngle.
        _angle = 0

        ' Next and twin start as Nothing, so any walk along the links must check for Nothing
        ' before following them.
        _nextE = Nothing
        _twinE = Nothing

        ' New edges run from n1 to n2.
        _edgeDirection = True
        ' polyID stays 0 until a polygon is assigned.
        _polyID = 0

    End Sub


    Public Property n1() As String
        Get
            Return _n1
        End Get
        Set(value As String)
            _n1 = value
        End Set
    End Property

    Public Property n2() As String
        Get
            Return _n2
        End Get
        Set(value As String)
            _n2 = value
        End Set
    End Property

    Public Property segmentID() As Integer
        Get
            Return _segmentID
        End Get
        Set(value As Integer)
            _segmentID = value
        End Set
    End Property

    Public Property segAngle() As Double
        Get
            Return _angle
        End Get
        Set(value As Double)
            _angle = value
        End Set
    End Property

    Public Property nextE() As clsTopEdge
        Get
            Return _nextE
        End Get
        Set(value As clsTopEdge)
            _nextE = value
        End Set
    End Property

    ''' <summary>
    ''' Setting twinE does not set the other edge's twinE back, so both edges must be assigned for
    ''' the pair to be linked.
    ''' </summary>
    Public Property twinE() As clsTopEdge
        Get
            Return _twinE
        End Get
        Set(value As clsTopEdge)
            _twinE = value
        End Set
    End Property

    Public Property edgeDirection() As Boolean
        Get
            Return _edgeDirection
        End Get
        Set(value As Boolean)
            _edgeDirection = value
        End Set
    End Property

    Public Property polyID() As Integer
        Get
            Return _polyID
        End Get
        Set(value As Integer)
            _polyID = value
        End Set
    End Property


End Class
