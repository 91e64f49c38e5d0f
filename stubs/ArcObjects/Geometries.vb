' Stands in for the host's API (ArcObjects): the geometry classes Point, Envelope, Path, Ring,
' Polyline and Polygon. As in ArcObjects, point collections store copies of the points handed to
' them and hand out copies.
Namespace ESRI.ArcGIS.Geometry

    Public Class Point
        Implements IPoint, IZAware, esriSystem.IClone
        Private m_x As Double = Double.NaN
        Private m_y As Double = Double.NaN
        Private m_z As Double = Double.NaN
        Private m_sr As ISpatialReference
        Private m_zAware As Boolean

        Public Property X() As Double Implements IPoint.X
            Get
                Return m_x
            End Get
            Set(ByVal v As Double)
                m_x = v
            End Set
        End Property
        Public Property Y() As Double Implements IPoint.Y
            Get
                Return m_y
            End Get
            Set(ByVal v As Double)
                m_y = v
            End Set
        End Property
        Public Property Z() As Double Implements IPoint.Z
            Get
                Return m_z
            End Get
            Set(ByVal v As Double)
                m_z = v
            End Set
        End Property
        Public Sub PutCoords(ByVal X As Double, ByVal Y As Double) Implements IPoint.PutCoords
            m_x = X : m_y = Y
        End Sub
        Public ReadOnly Property GeometryType() As esriGeometryType Implements IGeometry.GeometryType
            Get
                Return esriGeometryType.esriGeometryPoint
            End Get
        End Property
        Public ReadOnly Property IsEmpty() As Boolean Implements IGeometry.IsEmpty
            Get
                Return Double.IsNaN(m_x) OrElse Double.IsNaN(m_y)
            End Get
        End Property
        Public ReadOnly Property Envelope() As IEnvelope Implements IGeometry.Envelope
            Get
                Return Geometries.EnvelopeOf(New IPoint() {Me}, m_sr)
            End Get
        End Property
        Public Property SpatialReference() As ISpatialReference Implements IGeometry.SpatialReference
            Get
                Return m_sr
            End Get
            Set(ByVal v As ISpatialReference)
                m_sr = v
            End Set
        End Property
        Public Property ZAware() As Boolean Implements IZAware.ZAware
            Get
                Return m_zAware
            End Get
            Set(ByVal v As Boolean)
                m_zAware = v
            End Set
        End Property
        Public Function Clone() As esriSystem.IClone Implements esriSystem.IClone.Clone
            Return DirectCast(MemberwiseClone(), Point)
        End Function
    End Class

    ''' <summary>The coclass name of Point, as callers create it.</summary>
    Public Class PointClass
        Inherits Point
    End Class

    Public Class Envelope
        Implements IEnvelope
        Private m_xmin As Double = Double.NaN, m_ymin As Double = Double.NaN
        Private m_xmax As Double = Double.NaN, m_ymax As Double = Double.NaN
        Private m_sr As ISpatialReference

        Public Property XMin() As Double Implements IEnvelope.XMin
            Get
                Return m_xmin
            End Get
            Set(ByVal v As Double)
                m_xmin = v
            End Set
        End Property
        Public Property YMin() As Double Implements IEnvelope.YMin
            Get
                Return m_ymin
            End Get
            Set(ByVal v As Double)
                m_ymin = v
            End Set
        End Property
        Public Property XMax() As Double Implements IEnvelope.XMax
            Get
                Return m_xmax
            End Get
            Set(ByVal v As Double)
                m_xmax = v
            End Set
        End Property
        Public Property YMax() As Double Implements IEnvelope.YMax
            Get
                Return m_ymax
            End Get
            Set(ByVal v As Double)
                m_ymax = v
            End Set
        End Property
        Public Property Width() As Double Implements IEnvelope.Width
            Get
                Return If(IsEmpty, 0.0, m_xmax - m_xmin)
            End Get
            Set(ByVal v As Double)
                m_xmax = m_xmin + v
            End Set
        End Property
        Public Property Height() As Double Implements IEnvelope.Height
            Get
                Return If(IsEmpty, 0.0, m_ymax - m_ymin)
            End Get
            Set(ByVal v As Double)
                m_ymax = m_ymin + v
            End Set
        End Property
        Public ReadOnly Property LowerLeft() As IPoint Implements IEnvelope.LowerLeft
            Get
                Dim p As New Point
                p.PutCoords(m_xmin, m_ymin)
                p.SpatialReference = m_sr
                Return p
            End Get
        End Property
        Public Sub PutCoords(ByVal XMin As Double, ByVal YMin As Double, ByVal XMax As Double, ByVal YMax As Double) Implements IEnvelope.PutCoords
            m_xmin = Math.Min(XMin, XMax) : m_xmax = Math.Max(XMin, XMax)
            m_ymin = Math.Min(YMin, YMax) : m_ymax = Math.Max(YMin, YMax)
        End Sub
        ''' <summary>Keeps the common part; no overlap leaves the envelope empty.</summary>
        Public Sub Intersect(ByVal inEnvelope As IEnvelope) Implements IEnvelope.Intersect
            ' In this stub only m_xmin is set to NaN, both here and in the no-overlap branch
            ' below. XMax, YMin and YMax keep their old values while IsEmpty reports true. An
            ' empty ArcObjects envelope reports NaN for all four coordinates.
            If IsEmpty OrElse inEnvelope Is Nothing OrElse inEnvelope.IsEmpty Then
                m_xmin = Double.NaN : Return
            End If
            Dim x0 = Math.Max(m_xmin, inEnvelope.XMin), x1 = Math.Min(m_xmax, inEnvelope.XMax)
            Dim y0 = Math.Max(m_ymin, inEnvelope.YMin), y1 = Math.Min(m_ymax, inEnvelope.YMax)
            If x0 > x1 OrElse y0 > y1 Then
                m_xmin = Double.NaN
            Else
                m_xmin = x0 : m_xmax = x1 : m_ymin = y0 : m_ymax = y1
            End If
        End Sub
        Public Sub Union(ByVal inEnvelope As IEnvelope) Implements IEnvelope.Union
            If inEnvelope Is Nothing OrElse inEnvelope.IsEmpty Then Return
            If IsEmpty Then
                PutCoords(inEnvelope.XMin, inEnvelope.YMin, inEnvelope.XMax, inEnvelope.YMax)
            Else
                PutCoords(Math.Min(m_xmin, inEnvelope.XMin), Math.Min(m_ymin, inEnvelope.YMin), _
                          Math.Max(m_xmax, inEnvelope.XMax), Math.Max(m_ymax, inEnvelope.YMax))
            End If
        End Sub
        ''' <summary>
        ''' The stand-in has no coordinate transformations: projecting into the same or an unknown
        ''' system only sets the reference, any other system raises.
        ''' </summary>
        Public Sub Project(ByVal newReferenceSystem As ISpatialReference) Implements IEnvelope.Project
            If Not SpatialReferences.SameSystem(m_sr, newReferenceSystem) Then
                Throw New NotSupportedException("No coordinate transformation from " & m_sr.Name & " to " & newReferenceSystem.Name)
            End If
            m_sr = newReferenceSystem
        End Sub
        Public ReadOnly Property GeometryType() As esriGeometryType Implements IGeometry.GeometryType
            Get
                Return esriGeometryType.esriGeometryEnvelope
            End Get
        End Property
        Public ReadOnly Property IsEmpty() As Boolean Implements IGeometry.IsEmpty
            Get
                Return Double.IsNaN(m_xmin) OrElse Double.IsNaN(m_ymin) OrElse Double.IsNaN(m_xmax) OrElse Double.IsNaN(m_ymax)
            End Get
        End Property
        Public ReadOnly Property Envelope() As IEnvelope Implements IGeometry.Envelope
            Get
                Dim e As New Envelope
                e.PutCoords(m_xmin, m_ymin, m_xmax, m_ymax)
                e.SpatialReference = m_sr
                Return e
            End Get
        End Property
        Public Property SpatialReference() As ISpatialReference Implements IGeometry.SpatialReference
            Get
                Return m_sr
            End Get
            Set(ByVal v As ISpatialReference)
                m_sr = v
            End Set
        End Property
    End Class

    ''' <summary>A multipart geometry whose parts are point lists (polyline paths, polygon rings).</summary>
    Public MustInherit Class PartsGeometry
        Implements IPointCollection, IGeometryCollection, ICurve, IZAware
        Friend ReadOnly Parts As New List(Of List(Of IPoint))
        Private m_sr As ISpatialReference
        Private m_zAware As Boolean

        Protected MustOverride ReadOnly Property Kind() As esriGeometryType
        ''' <summary>The part kind AddGeometry accepts and Geometry(i) returns (Path or Ring).</summary>
        Protected MustOverride Function NewPart(ByVal pts As List(Of IPoint)) As PartsGeometry

        Friend Shared Function Copy(ByVal p As IPoint) As IPoint
            Dim c As New Point
            c.PutCoords(p.X, p.Y)
            c.Z = p.Z
            c.SpatialReference = p.SpatialReference
            Return c
        End Function

        Friend ReadOnly Property AllPoints() As IEnumerable(Of IPoint)
            Get
                Return Parts.SelectMany(Function(l) l)
            End Get
        End Property

        Public ReadOnly Property PointCount() As Integer Implements IPointCollection.PointCount
            Get
                Return Parts.Sum(Function(l) l.Count)
            End Get
        End Property
        Public ReadOnly Property Point(ByVal i As Integer) As IPoint Implements IPointCollection.Point
            Get
                For Each l In Parts
                    If i < l.Count Then Return Copy(l(i))
                    i -= l.Count
                Next
                Throw New ArgumentOutOfRangeException("i")
            End Get
        End Property
        ''' <summary>
        ''' In this stub, before and after are ignored, and the copied point always goes to the end
        ''' of the last part. ArcObjects inserts the point before or after the given index.
        ''' </summary>
        Public Sub AddPoint(ByVal inPoint As IPoint, Optional ByRef before As Object = Nothing, Optional ByRef after As Object = Nothing) Implements IPointCollection.AddPoint
            If Parts.Count = 0 Then Parts.Add(New List(Of IPoint))
            Parts(Parts.Count - 1).Add(Copy(inPoint))
        End Sub
        Public ReadOnly Property GeometryCount() As Integer Implements IGeometryCollection.GeometryCount
            Get
                Return Parts.Count
            End Get
        End Property
        Public ReadOnly Property Geometry(ByVal i As Integer) As IGeometry Implements IGeometryCollection.Geometry
            Get
                ' Each call builds a new Path or Ring from copied points, so changes made to it do
                ' not reach this geometry. ArcObjects hands back a reference to the stored part
                ' itself.
                Dim g = NewPart(Parts(i))
                g.SpatialReference = m_sr
                Return g
            End Get
        End Property
        Public Sub AddGeometry(ByVal inGeometry As IGeometry, Optional ByRef before As Object = Nothing, Optional ByRef after As Object = Nothing) Implements IGeometryCollection.AddGeometry
            ' In this stub, before and after are ignored, and the points of every part of the
            ' given geometry become one new last part. ArcObjects inserts the part before or after
            ' the given index.
            Parts.Add(DirectCast(inGeometry, PartsGeometry).AllPoints.Select(AddressOf Copy).ToList())
        End Sub
        Public Property FromPoint() As IPoint Implements ICurve.FromPoint
            Get
                Return If(PointCount = 0, New Point, Point(0))
            End Get
            Set(ByVal v As IPoint)
                If PointCount = 0 Then AddPoint(v) Else Parts(0)(0) = Copy(v)
            End Set
        End Property
        Public Property ToPoint() As IPoint Implements ICurve.ToPoint
            Get
                Return If(PointCount = 0, New Point, Point(PointCount - 1))
            End Get
            Set(ByVal v As IPoint)
                If PointCount < 2 Then
                    AddPoint(v)
                Else
                    Dim l = Parts(Parts.Count - 1)
                    l(l.Count - 1) = Copy(v)
                End If
            End Set
        End Property
        ''' <summary>The 2-D length of all parts.</summary>
        Public ReadOnly Property Length() As Double Implements ICurve.Length
            Get
                Dim d As Double = 0
                For Each l In Parts
                    For k = 1 To l.Count - 1
                        d += Math.Sqrt((l(k).X - l(k - 1).X) ^ 2 + (l(k).Y - l(k - 1).Y) ^ 2)
                    Next
                Next
                Return d
            End Get
        End Property
        ''' <summary>The point at that distance along the parts, held to the ends (no extension).</summary>
        Public Sub QueryPoint(ByVal extension As esriSegmentExtension, ByVal DistanceAlongCurve As Double, ByVal asRatio As Boolean, ByVal outPoint As IPoint) Implements ICurve.QueryPoint
            Dim d = Math.Max(0.0, Math.Min(If(asRatio, DistanceAlongCurve * Length, DistanceAlongCurve), Length))
            outPoint.SpatialReference = m_sr
            For Each l In Parts
                For k = 1 To l.Count - 1
                    Dim seg = Math.Sqrt((l(k).X - l(k - 1).X) ^ 2 + (l(k).Y - l(k - 1).Y) ^ 2)
                    If d <= seg OrElse (k = l.Count - 1 AndAlso l Is Parts(Parts.Count - 1)) Then
                        Dim t = If(seg > 0, Math.Min(d / seg, 1.0), 0.0)
                        outPoint.PutCoords(l(k - 1).X + t * (l(k).X - l(k - 1).X), l(k - 1).Y + t * (l(k).Y - l(k - 1).Y))
                        Return
                    End If
                    d -= seg
                Next
            Next
            If PointCount > 0 Then outPoint.PutCoords(FromPoint.X, FromPoint.Y)
        End Sub
        Public ReadOnly Property GeometryType() As esriGeometryType Implements IGeometry.GeometryType
            Get
                Return Kind
            End Get
        End Property
        Public ReadOnly Property IsEmpty() As Boolean Implements IGeometry.IsEmpty
            Get
                Return PointCount = 0
            End Get
        End Property
        Public ReadOnly Property Envelope() As IEnvelope Implements IGeometry.Envelope
            Get
                Return Geometries.EnvelopeOf(AllPoints, m_sr)
            End Get
        End Property
        Public Property SpatialReference() As ISpatialReference Implements IGeometry.SpatialReference
            Get
                Return m_sr
            End Get
            Set(ByVal v As ISpatialReference)
                m_sr = v
            End Set
        End Property
        Public Property ZAware() As Boolean Implements IZAware.ZAware
            Get
                Return m_zAware
            End Get
            Set(ByVal v As Boolean)
                m_zAware = v
            End Set
        End Property
    End Class

    Public Class Path
        Inherits PartsGeometry
        Implements IPath
        Protected Overrides ReadOnly Property Kind() As esriGeometryType
            Get
                Return esriGeometryType.esriGeometryPath
            End Get
        End Property
        Protected Overrides Function NewPart(ByVal pts As List(Of IPoint)) As PartsGeometry
            Return New Path().Also(pts)
        End Function
    End Class

    Public Class Ring
        Inherits PartsGeometry
        Implements IRing
        Protected Overrides ReadOnly Property Kind() As esriGeometryType
            Get
                Return esriGeometryType.esriGeometryRing
            End Get
        End Property
        Protected Overrides Function NewPart(ByVal pts As List(Of IPoint)) As PartsGeometry
            Return New Ring().Also(pts)
        End Function
        ''' <summary>Adds the first point at the end when the ring is not closed yet.</summary>
        Public Sub Close() Implements IRing.Close
            Dim a = FromPoint, b = ToPoint
            If PointCount > 1 AndAlso (a.X <> b.X OrElse a.Y <> b.Y) Then AddPoint(a)
        End Sub
    End Class

    Public Class PolylineClass
        Inherits Polyline
    End Class

    Public Class Polyline
        Inherits PartsGeometry
        Implements IPolyline
        Protected Overrides ReadOnly Property Kind() As esriGeometryType
            Get
                Return esriGeometryType.esriGeometryPolyline
            End Get
        End Property
        Protected Overrides Function NewPart(ByVal pts As List(Of IPoint)) As PartsGeometry
            Return New Path().Also(pts)
        End Function
    End Class

    Public Class Polygon
        Inherits PartsGeometry
        Implements IPolygon, ISegmentCollection
        ''' <summary>One ring: lower left, upper left, upper right, lower right, lower left (clockwise).</summary>
        Public Sub SetRectangle(ByVal inEnvelope As IEnvelope) Implements ISegmentCollection.SetRectangle
            Parts.Clear()
            Dim e = inEnvelope
            For Each xy In {({e.XMin, e.YMin}), ({e.XMin, e.YMax}), ({e.XMax, e.YMax}), ({e.XMax, e.YMin}), ({e.XMin, e.YMin})}
                Dim p As New Point
                p.PutCoords(xy(0), xy(1))
                AddPoint(p)
            Next
        End Sub
        Protected Overrides ReadOnly Property Kind() As esriGeometryType
            Get
                Return esriGeometryType.esriGeometryPolygon
            End Get
        End Property
        Protected Overrides Function NewPart(ByVal pts As List(Of IPoint)) As PartsGeometry
            Return New Ring().Also(pts)
        End Function
    End Class

    Friend Module Geometries
        <Runtime.CompilerServices.Extension()> _
        Friend Function Also(ByVal g As PartsGeometry, ByVal pts As List(Of IPoint)) As PartsGeometry
            g.Parts.Add(pts.Select(AddressOf PartsGeometry.Copy).ToList())
            Return g
        End Function

        Friend Function EnvelopeOf(ByVal pts As IEnumerable(Of IPoint), ByVal sr As ISpatialReference) As IEnvelope
            Dim e As New Envelope
            For Each p In pts
                Dim one As New Envelope
                one.PutCoords(p.X, p.Y, p.X, p.Y)
                e.Union(one)
            Next
            e.SpatialReference = sr
            Return e
        End Function
    End Module
End Namespace
