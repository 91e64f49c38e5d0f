' Stands in for the host's API (ArcObjects): ESRI.ArcGIS.Geometry interfaces and enums.
Namespace ESRI.ArcGIS.Geometry

    ''' <summary>
    ''' Only some of the library's geometry types are declared here; members such as the line,
    ''' circular arc and bag types are absent, so code that switches on this enum can meet no other
    ''' value.
    ''' </summary>
    Public Enum esriGeometryType
        esriGeometryNull = 0
        esriGeometryPoint = 1
        esriGeometryMultipoint = 2
        esriGeometryPolyline = 3
        esriGeometryPolygon = 4
        esriGeometryEnvelope = 5
        esriGeometryPath = 6
        esriGeometryAny = 7
        esriGeometryMultiPatch = 9
        esriGeometryRing = 11
    End Enum

    Public Interface IGeometry
        ReadOnly Property GeometryType() As esriGeometryType
        ReadOnly Property IsEmpty() As Boolean
        ReadOnly Property Envelope() As IEnvelope
        Property SpatialReference() As ISpatialReference
    End Interface

    Public Interface IZAware
        Property ZAware() As Boolean
    End Interface

    Public Interface IPoint
        Inherits IGeometry
        Property X() As Double
        Property Y() As Double
        Property Z() As Double
        Sub PutCoords(ByVal X As Double, ByVal Y As Double)
    End Interface

    Public Interface IEnvelope
        Inherits IGeometry
        Property XMin() As Double
        Property YMin() As Double
        Property XMax() As Double
        Property YMax() As Double
        ''' <summary>Setting it moves XMax (Height: YMax).</summary>
        Property Width() As Double
        Property Height() As Double
        ReadOnly Property LowerLeft() As IPoint
        Sub PutCoords(ByVal XMin As Double, ByVal YMin As Double, ByVal XMax As Double, ByVal YMax As Double)
        Sub Intersect(ByVal inEnvelope As IEnvelope)
        Sub Union(ByVal inEnvelope As IEnvelope)
        Sub Project(ByVal newReferenceSystem As ISpatialReference)
    End Interface

    Public Interface IPointCollection
        ReadOnly Property PointCount() As Integer
        ReadOnly Property Point(ByVal i As Integer) As IPoint
        Sub AddPoint(ByVal inPoint As IPoint, Optional ByRef before As Object = Nothing, Optional ByRef after As Object = Nothing)
    End Interface

    Public Interface IGeometryCollection
        ReadOnly Property GeometryCount() As Integer
        ReadOnly Property Geometry(ByVal i As Integer) As IGeometry
        Sub AddGeometry(ByVal inGeometry As IGeometry, Optional ByRef before As Object = Nothing, Optional ByRef after As Object = Nothing)
    End Interface

    Public Interface ISegmentCollection
        ''' <summary>Makes the geometry the envelope's outline (a polygon: one closed ring).</summary>
        Sub SetRectangle(ByVal inEnvelope As IEnvelope)
    End Interface

    ''' <summary>A transformation between coordinate spaces (a display's is one).</summary>
    Public Interface ITransformation
    End Interface

    ''' <summary>
    ''' The library's enum also has values that extend a curve beyond its ends; this one has only
    ''' esriNoExtension, so QueryPoint callers here can ask only for points on the curve itself.
    ''' </summary>
    Public Enum esriSegmentExtension
        esriNoExtension = 0
    End Enum

    Public Interface ICurve
        Inherits IGeometry
        Property FromPoint() As IPoint
        Property ToPoint() As IPoint
        ReadOnly Property Length() As Double
        ''' <summary>Puts into outPoint the point at that distance along the curve (or that ratio of its length).</summary>
        Sub QueryPoint(ByVal extension As esriSegmentExtension, ByVal DistanceAlongCurve As Double, ByVal asRatio As Boolean, ByVal outPoint As IPoint)
    End Interface

    Public Interface IPath
        Inherits ICurve
    End Interface

    Public Interface IRing
        Inherits ICurve
        Sub Close()
    End Interface

    Public Interface IPolyline
        Inherits ICurve
    End Interface

    Public Interface IPolygon
        Inherits ICurve
    End Interface

    Public Interface ISpatialReference
        ReadOnly Property Name() As String
        ReadOnly Property FactoryCode() As Integer
    End Interface

    Public Interface ISpatialReference2
        Inherits ISpatialReference
    End Interface

    Public Interface IUnknownCoordinateSystem
        Inherits ISpatialReference
    End Interface

    Public Interface IUnit
        ReadOnly Property Name() As String
        ReadOnly Property FactoryCode() As Integer
    End Interface

    Public Interface ILinearUnit
        Inherits IUnit
        ReadOnly Property MetersPerUnit() As Double
    End Interface

    Public Interface IAngularUnit
        Inherits IUnit
        ReadOnly Property RadiansPerUnit() As Double
    End Interface

    Public Interface IDatum
        ReadOnly Property Name() As String
        ReadOnly Property FactoryCode() As Integer
    End Interface

    Public Interface IGeographicCoordinateSystem
        Inherits ISpatialReference
        ReadOnly Property Datum() As IDatum
        ReadOnly Property CoordinateUnit() As IAngularUnit
    End Interface

    Public Interface IProjectedCoordinateSystem
        Inherits ISpatialReference
        ReadOnly Property GeographicCoordinateSystem() As IGeographicCoordinateSystem
        ReadOnly Property CoordinateUnit() As ILinearUnit
    End Interface

    Public Interface ISpatialReferenceDialog2
        Function DoModalEdit(ByVal spatialReference As ISpatialReference, ByVal isXYOnly As Boolean, ByVal isZOnly As Boolean, _
                             ByVal isMOnly As Boolean, ByVal isXYDomainOnly As Boolean, ByVal isZDomainOnly As Boolean, _
                             ByVal isMDomainOnly As Boolean, ByVal isDomainEditable As Boolean, ByVal hParentWnd As Integer) As ISpatialReference
    End Interface
End Namespace
