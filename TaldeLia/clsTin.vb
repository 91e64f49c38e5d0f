''' <summary>
''' Holds a TIN as a halfedge structure. Vertices live in _vList and triangles in _tList; each
''' triangle points to one of its three halfedges, which are linked in a ring by nextHE. twinHE
''' gives the halfedge across the same edge in the neighbouring triangle, and Nothing marks an outer
''' edge. Vertex numbers stored in halfedges are 1-based while list positions are 0-based, so every
''' lookup subtracts 1.
''' </summary>
Public Class clsTin

    ' 1 - organization of standard ESRI binary TIN:
    ' tdenv.adf	environment file containing disk addresses and constants that control display of the TIN	clsTin.msNumNodes, msNumTriangles, mnConvHullNumpoints, msxLength, msxRec1Pos .. mskRec2Len, mnByteOrderIndicator, msDisplayVersion, mcEnvCoordinateType and all other fields in this file
    ' tnod.adf	triangle geometry (points of each triangle)	structure x.vertexindex[1..3], x.edge[1..3], (X is the relative position of the triangle in tnod.adf or in a triangle list), clsTriangle.vertex1-3, clsTriangle.edge1-3
    '    The first (and for the ESRI topological TIN format, the only) rank of this array helps store and identify clsTriangle, and triangle only has 3 edges in the ESRI TIN data model. VertexIndex[1..3] represents the three vertices of the triangle, listed in counterclockwise order. The edge indexes also listed in counterclockwise order and similar to the nodes, with Edge[x, 1] being the halfedge from Vertex[x, 1] to Vertex[x,2]. The original vertices and edges of the convex hull bounding the TIN are the first 4 triangles, clsTriangle.vertexIndex[1] is the index pointing to the value in the tnx.adf instead of an actual coordinate, which is saved in a different file, tnxy.adf
    ' 0, 1, 2, 3	These are four nodes of the convex hull bounding the TIN. vertex0 = (minX - (maxX - minX) / 20) (midY); vertex1 = (midX) (maxY + (maxY - minY) / 20); vertex2 = (maxX + (maxX - minX) / 20) (midY); vertex3 = (midx) (minY - (maxY - minY) / 20)	3 1 2, 3 4 1, 2 3 4, 4 2 1		
    ' tnb.adf	rarely used, but contains boundary coordinates (if supplied)		clsTin.vboundList
    ' tnor.adf	optional file that contains the real-world coordinate system information		clsTin.strCoordSystem
    ' tnxy.adf	Vertex locations	clsVertex.x and y for vertex with index 1-n	3.5000000000E+01 8.0000000000-01, 3.0000000000E+01 9.5000000000+01		clsVertex.x and y 
    ' tnz.adf Elevations associated with each vertex	clsVertex.z for vertex with index 1-n	5.0000000000-01, 4.5000000000+01	five hundredths../clsVertex.z 
    ' tedg.adf   Fast access to opposite triangles		clsTriangle.edge1-3
    '               in counternclockwise order, the edge indexes also in counterclocksise 
    '               x = triangle index 4 is actually index 1 in the list for index 0 and 1
    '               4  6  3  7 
    'Once again, all of the above numbers serve as indexes into a list of information (e.g., node coordinate or elevation). Also recall that X is the relative position of the triangle in the list. The first four triangles (with X <= 0 or X <= 3) correspond to the triangles listed in the previous figures. Notice that 4 and 5 are the same triangle, sharing nodes 3 and 4. Also, because 4 and 5 are triangles, they appear in the tri list (duplicated if they're displayed in the ptr list as well).

    Protected _nodes As Integer ' number of nodes in the TIN (not corresponding to the field MSNumNodes This parameter is used throughout the ARC TIN data routines to set the size of some arrays.
    Protected _triangles As Integer 'number of triangles in the triangle array
    Protected _chull As Integer ' number of points in the convex hull surrounding the TIN content, number of edges of the tin convex hull
    Protected _dnodes As Integer 'number of data nodes (non-convex hull ties)
    Protected _dtriangles As Integer 'number of data triangles
    Protected _snodes As Integer ' number of shape nodes in the TIN
    Protected _zmin As Single 'minumum z value in the TIN
    Protected _zmax As Single 'maximum z value in the TIN
    Protected _xmin As Double 'minumum x value in the TIN
    Protected _xmax As Double 'maximum x value in the TIN
    Protected _ymin As Double 'minumum y value in the TIN
    Protected _ymax As Double 'maximum y value in the TIN
    Protected _version As Integer ' version of the TIN format
    Protected _vList As List(Of clsVertex)
    Protected _tList As List(Of clsTriangle)
    ''' <summary>
    ''' Vertex numbers of the hull in file order; -1 entries are separators.
    ''' </summary>
    Protected _hList As List(Of Integer)
    ''' <summary>
    ''' Triangle from the last insertion, which locatePoint can use as its start.
    ''' </summary>
    Protected _lastTriangle As clsTriangle
    Protected _tinmarker, _msxLength, _msxRec1Pos, _msxRec1Len, _msxRec2Pos, _msxRec2Len As Integer
    Protected _mskLength, _mskRec1Num, _mskRec1Len, _mskRec1Val, _mskRec2Num, _mskRec2Len, _mskLen, _mskStartIndex, _mskEndIndex As Integer
    Protected _zNAN As Single
    ''' <summary>
    ''' Kept between locatePoint calls; see the sampling step there.
    ''' </summary>
    Protected _samples As Integer = 0
    Protected _sampleFactor As Integer = 11

    ''' <summary>
    ''' _tinmarker and _version are the values written to tmsx, tmsk and tdenv when the TIN was not
    ''' read from files. _zNAN is the elevation given to the four bounding vertices.
    ''' </summary>
    Public Sub New()
        _vList = New List(Of clsVertex)
        _tList = New List(Of clsTriangle)
        _hList = New List(Of Integer)
        _tinmarker = 9994
        _version = 70001
        Dim b(0 To 3) As Byte
        b(0) = 255
        b(1) = 127
        b(2) = 255
        b(3) = 255
        Array.Reverse(b)
        _zNAN = System.BitConverter.ToSingle(b, 0)
    End Sub

    ''' <summary>
    ''' Order matters: readEnv sets the counts that size the later reads, readTriangles needs the
    ''' vertices to attach halfedges to, readMask needs the triangles, and readHull needs _chull. A
    ''' missing environment file only shows a message, and the other files are skipped when missing.
    ''' </summary>
    Public Sub New(ByVal tName As String)
        'takes a tin directory path, reads in the 'environment file' and data contained in it.
        Me.New()
        readEnv(tName)
        readVertices(tName)
        readTriangles(tName)
        readMask(tName)
        readHull(tName)
    End Sub

    Public Property nodes() As Integer
        Get
            Return _nodes
        End Get
        Set(ByVal Value As Integer)
            _nodes = Value
        End Set
    End Property

    Public Property triangles() As Integer
        Get
            Return _triangles
        End Get
        Set(ByVal Value As Integer)
            _triangles = Value
        End Set
    End Property

    Public Property chull() As Integer
        Get
            Return _chull
        End Get
        Set(ByVal Value As Integer)
            _chull = Value
        End Set
    End Property

    Public Property dnodes() As Integer
        Get
            Return _dnodes
        End Get
        Set(ByVal Value As Integer)
            _dnodes = Value
        End Set
    End Property

    Public Property dtriangles() As Integer
        Get
            Return _dtriangles
        End Get
        Set(ByVal Value As Integer)
            _dtriangles = Value
        End Set
    End Property

    Public Property snodes() As Integer
        Get
            Return _snodes
        End Get
        Set(ByVal Value As Integer)
            _snodes = Value
        End Set
    End Property

    Public Property zMin() As Single
        Get
            Return _zmin
        End Get
        Set(ByVal Value As Single)
            _zmin = Value
        End Set
    End Property

    Public Property zMax() As Single
        Get
            Return _zmax
        End Get
        Set(ByVal Value As Single)
            _zmax = Value
        End Set
    End Property

    Public Property xMin() As Double
        Get
            Return _xmin
        End Get
        Set(ByVal Value As Double)
            _xmin = Value
        End Set
    End Property

    Public Property xMax() As Double
        Get
            Return _xmax
        End Get
        Set(ByVal Value As Double)
            _xmax = Value
        End Set
    End Property

    Public Property yMin() As Double
        Get
            Return _ymin
        End Get
        Set(ByVal Value As Double)
            _ymin = Value
        End Set
    End Property

    Public Property yMax() As Double
        Get
            Return _ymax
        End Get
        Set(ByVal Value As Double)
            _ymax = Value
        End Set
    End Property

    Public Property version() As Integer
        Get
            Return _version
        End Get
        Set(ByVal Value As Integer)
            _version = Value
        End Set
    End Property

    Public Property vList() As List(Of clsVertex)
        Get
            Return _vList
        End Get
        Set(ByVal Value As List(Of clsVertex))
            _vList = Value
        End Set
    End Property

    Public Property tList() As List(Of clsTriangle)
        Get
            Return _tList
        End Get
        Set(ByVal Value As List(Of clsTriangle))
            _tList = Value
        End Set
    End Property

    Public Property hList() As List(Of Integer)
        Get
            Return _hList
        End Get
        Set(ByVal Value As List(Of Integer))
            _hList = Value
        End Set
    End Property

    Public Property tinMarker() As Integer
        Get
            Return _tinmarker
        End Get
        Set(ByVal Value As Integer)
            _tinmarker = Value
        End Set
    End Property

    Public Property msxLength() As Integer
        Get
            Return _msxLength
        End Get
        Set(ByVal Value As Integer)
            _msxLength = Value
        End Set
    End Property

    Public Property msxRec1Pos() As Integer
        Get
            Return _msxRec1Pos
        End Get
        Set(ByVal Value As Integer)
            _msxRec1Pos = Value
        End Set
    End Property

    Public Property msxRec1Len() As Integer
        Get
            Return _msxRec1Len
        End Get
        Set(ByVal Value As Integer)
            _msxRec1Len = Value
        End Set
    End Property

    Public Property msxRec2Pos() As Integer
        Get
            Return _msxRec2Pos
        End Get
        Set(ByVal Value As Integer)
            _msxRec2Pos = Value
        End Set
    End Property

    Public Property msxRec2Len() As Integer
        Get
            Return _msxRec2Len
        End Get
        Set(ByVal Value As Integer)
            _msxRec2Len = Value
        End Set
    End Property

    Public Property mskLength() As Integer
        Get
            Return _mskLength
        End Get
        Set(ByVal Value As Integer)
            _mskLength = Value
        End Set
    End Property

    Public Property mskRec1Num() As Integer
        Get
            Return _mskRec1Num
        End Get
        Set(ByVal Value As Integer)
            _mskRec1Num = Value
        End Set
    End Property

    Public Property mskRec1Len() As Integer
        Get
            Return _mskRec1Len
        End Get
        Set(ByVal Value As Integer)
            _mskRec1Len = Value
        End Set
    End Property

    Public Property mskRec1Val() As Integer
        Get
            Return _mskRec1Val
        End Get
        Set(ByVal Value As Integer)
            _mskRec1Val = Value
        End Set
    End Property

    Public Property mskRec2Num() As Integer
        Get
            Return _mskRec2Num
        End Get
        Set(ByVal Value As Integer)
            _mskRec2Num = Value
        End Set
    End Property

    Public Property mskRec2Len() As Integer
        Get
            Return _mskRec2Len
        End Get
        Set(ByVal Value As Integer)
            _mskRec2Len = Value
        End Set
    End Property

    Public Property mskLen() As Integer
        Get
            Return _mskLen
        End Get
        Set(ByVal Value As Integer)
            _mskLen = Value
        End Set
    End Property

    Public Property mskStartIndex() As Integer
        Get
            Return _mskStartIndex
        End Get
        Set(ByVal Value As Integer)
            _mskStartIndex = Value
        End Set
    End Property

    Public Property mskEndIndex() As Integer
        Get
            Return _mskEndIndex
        End Get
        Set(ByVal Value As Integer)
            _mskEndIndex = Value
        End Set
    End Property

    ' METHODS:
    Public Function createTin(ByVal pntFileName As String) As Boolean
        Try
            If System.IO.File.Exists(pntFileName) Then
                Dim xmnDbl, ymnDbl, xmxDbl, ymxDbl, dist, dbDiff, dhDiff As Double
                Dim elev As Single
                Dim bRet As Boolean
                Dim pntFileInfo As System.IO.FileInfo = My.Computer.FileSystem.GetFileInfo(pntFileName)
                Dim lFileLength As Long = pntFileInfo.Length
                ' A trailing partial record is dropped by the integer division; 100 bytes give 5
                ' records, 3 of them points.
                Dim lNumPnt As Integer = CInt(lFileLength \ 20)
                Dim pntFile As New System.IO.FileStream(pntFileName, IO.FileMode.Open, IO.FileAccess.Read)
                'OPEN POINT BINARY FILE AND CREATE BINARY READER
                Dim binReader As New System.IO.BinaryReader(pntFile)

                'Read first and second points to find extents of data set
                xmnDbl = binReader.ReadDouble() : ymnDbl = binReader.ReadDouble() : elev = binReader.ReadSingle()
                _xmin = xmnDbl : _ymin = ymnDbl
                xmxDbl = binReader.ReadDouble() : ymxDbl = binReader.ReadDouble() : elev = binReader.ReadSingle()
                _xmax = xmxDbl : _ymax = ymxDbl
                dbDiff = _xmax - _xmin : dhDiff = _ymax - _ymin
                ' The bounding vertices sit 2000 times the larger extent beyond the box, so every
                ' data point falls well inside the starting diamond. With extents 100 by 40, dist
                ' is 200000.
                dist = Math.Max(dbDiff, dhDiff) : dist *= 2000.0#

                ' build inital triangles
                Dim i_xc_Dbl As Double = (_xmin + _xmax) / 2.0#
                Dim i_yc_Dbl As Double = (_ymin + _ymax) / 2.0#

                ' NODES [ x.tnxy.adf - 1]
                _vList.Add(New clsVertex((xMin - dist), i_yc_Dbl, _zNAN)) 'vertex1
                _vList.Add(New clsVertex(i_xc_Dbl, (yMax + dist), _zNAN)) 'vertex2
                _vList.Add(New clsVertex((xMax + dist), i_yc_Dbl, _zNAN)) 'vertex3
                _vList.Add(New clsVertex(i_xc_Dbl, (yMin - dist), _zNAN)) 'vertex4

                ' FACES ( x.tnod.adf - 1, x.tnod.adf + OFFSET )
                ' triangles:
                '   vertices (points) counterclockwise
                '   edges (halfedges)
                Dim t0 As New clsTriangle    'this triangle's vertices: nodes 3, 1, and 2
                Dim t1 As New clsTriangle    'triangle 1's vertices: nodes 3, 4, and 1

                ' this triangles halfedges
                Dim he01 As New clsHEdge(3, 1)   't0 halfedge1
                Dim he02 As New clsHEdge(1, 2)   'halfedge 2
                Dim he03 As New clsHEdge(2, 3)   'halfedge 3
                he01.triangle = t0 : he02.triangle = t0 : he03.triangle = t0
                he01.nextHE = he02 : he02.nextHE = he03 : he03.nextHE = he01

                Dim he11 As New clsHEdge(4, 1)   'triangle 1's halfedges
                Dim he12 As New clsHEdge(1, 3)
                Dim he13 As New clsHEdge(3, 4)
                he11.triangle = t1 : he12.triangle = t1 : he13.triangle = t1
                he11.nextHE = he12 : he12.nextHE = he13 : he13.nextHE = he11

                'join triangles along the diagonal by setting opposite halfedges
                he01.twinHE = he12 : he12.twinHE = he01

                ' FACES corresponding edges
                ' vertices point to the current halfedges
                _vList.Item(0).he = he11    'vertex1 (3, 4)
                _vList.Item(1).he = he02    'vertex2 (1, 2)
                _vList.Item(2).he = he03    'vertex3 (2, 3)
                _vList.Item(3).he = he13    'vertex4 (4, 3)

                ' triangles point to one of their halfedges
                t0.he = he02            ' t0 point towards he02
                t1.he = he11            ' t1 point towards he11
                ' add triangle objects to the triangle array
                _tList.Add(t0)
                _tList.Add(t1)

                ' Add point values to the hull array
                _hList.Add(3) : _hList.Add(4) : _hList.Add(1) : _hList.Add(2) : _hList.Add(-1)

                bRet = processPoints(binReader, lNumPnt - 2)
                binReader.Close()
                Return bRet
            Else
                Return False
            End If

        Catch ex As Exception
            MsgBox("Error in createTin" & ex.Message)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Adds the points of another file with the same 20-byte layout to the current TIN. The first
    ''' two records only widen the extents. The bounding vertices are not moved, so new points must
    ''' fall inside the diamond built by createTin.
    ''' </summary>
    Public Function addPoints(ByVal pntFileName As String) As Boolean
        Try
            If System.IO.File.Exists(pntFileName) Then

                Dim xmnDbl, ymnDbl, xmxDbl, ymxDbl As Double
                Dim elev As Single
                Dim bRet As Boolean
                Dim pntFileInfo As System.IO.FileInfo = My.Computer.FileSystem.GetFileInfo(pntFileName)
                Dim lFileLength As Long = pntFileInfo.Length
                Dim lNumPnt As Integer = CInt(lFileLength \ 20)
                Dim pntFile As New System.IO.FileStream(pntFileName, IO.FileMode.Open, IO.FileAccess.Read)
                'OPEN POINT BINARY FILE AND CREATE BINARY READER
                Dim binReader As New System.IO.BinaryReader(pntFile)
                'Read first and second points to find extents of data set
                xmnDbl = binReader.ReadDouble() : ymnDbl = binReader.ReadDouble() : elev = binReader.ReadSingle()
                _xmin = Math.Min(_xmin, xmnDbl) : _ymin = Math.Min(_ymin, ymnDbl)
                xmxDbl = binReader.ReadDouble() : ymxDbl = binReader.ReadDouble() : elev = binReader.ReadSingle()
                _xmax = Math.Max(_xmax, xmxDbl) : _ymax = Math.Max(_ymax, ymxDbl)
                bRet = processPoints(binReader, lNumPnt - 2)
                binReader.Close()
                Return bRet
            Else
                Return False
            End If

        Catch ex As Exception
            MsgBox("Error in addPoints" & ex.Message)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Writes one proximity polygon per data vertex, skipping the four bounding vertices, using
    ''' BinaryWriter in machine byte order. Each record is the vertex x and y, then the polygon
    ''' corners as x,y doubles, then two zero doubles.
    ''' </summary>
    Public Function writeThiesen(ByVal outFileName As String, ByVal dBuffer As Double) As Boolean
        Dim lodX, hidX, lodY, hidY, px, py, xa, ya, xbd, ybd, lastSide, x1, y1 As Double
        Dim firstInside As Boolean
        Dim voidD As Double = 0
        Dim lastTriangle As clsTriangle = Nothing
        Dim hullEdge As clsHEdge = Nothing
        Dim pCol As New List(Of clsPoint)
        Dim intPnt As clsPoint = Nothing
        Dim firstPoint As clsPoint = Nothing
        Dim lastPnt As clsPoint = Nothing
        Dim lastInside As Boolean
        Dim thiessenW As New System.IO.BinaryWriter(System.IO.File.Open(outFileName, IO.FileMode.Create))
        Try
            ' Corners are the getCircumcenter points of the triangles around the vertex, clipped to the
            ' data extents grown by dBuffer on every side. With xmin 0, xmax 100 and dBuffer 10,
            ' the window runs from -10 to 110.
            lodX = _xmin - dBuffer : lodY = _ymin - dBuffer
            hidX = _xmax + dBuffer : hidY = _ymax + dBuffer
            For cVertex As Integer = 4 To _vList.Count - 1
                Dim v1 As clsVertex = vList(cVertex)
                thiessenW.Write(v1.x) : thiessenW.Write(v1.y)
                pCol.Clear()
                lastPnt = Nothing
                Dim startEdge As clsHEdge = v1.he
                Dim firstTriangle As clsTriangle = startEdge.triangle
                firstTriangle.getCircumcenter(_vList, px, py)
                ' The comparisons are strict, so a centre exactly on the window edge counts as
                ' outside. Inside points get flag 0 and outside points -1, and outside points are
                ' never written. firstPoint keeps a copy of the first centre for closing the ring.
                If px > lodX And px < hidX And py > lodY And py < hidY Then
                    intPnt = New clsPoint(px, py, 0)
                    firstPoint = New clsPoint(px, py, 0)
                    pCol.Add(intPnt)
                    lastPnt = intPnt
                    lastInside = True
                    firstInside = True
                Else
                    intPnt = New clsPoint(px, py, -1)
                    firstPoint = New clsPoint(px, py, -1)
                    lastPnt = intPnt
                    lastInside = False
                    firstInside = False
                End If
                ' twinHE.nextHE.nextHE moves to the next halfedge arriving at v1 in the
                ' neighbouring triangle. Data vertices lie inside the bounding diamond, so every
                ' halfedge around them has a twin and the ring closes at startEdge.
                Dim countEdge As clsHEdge = startEdge.twinHE.nextHE.nextHE
                While Not countEdge Is startEdge
                    Dim curTriangle As clsTriangle = countEdge.triangle
                    curTriangle.getCircumcenter(_vList, px, py)
                    If px > lodX And px < hidX And py > lodY And py < hidY Then
                        intPnt = New clsPoint(px, py, 0)
                        If lastInside Then
                            ' Step 1 - last point was inside window
                            ' px and py are inside the window
                            ' Set the last point to px,py
                            pCol.Add(intPnt)
                            lastPnt = intPnt
                            lastInside = True
                        Else
                            'lastpnt was outside thiessen window
                            'First step
                            If lastPnt.x <= lodX Then
                                ' lastpoint x is outside LEFT side of window
                                ' find the slope and intercept of the segment
                                xa = (py - lastPnt.y) / (px - lastPnt.x)
                                ya = lastPnt.y - (xa * lastPnt.x)
                                xbd = lodX
                                ybd = ya + (xa * lodX)
                                If ybd <= lodY Then
                                    ' intersects bottom as well
                                    ybd = lodY : xbd = (lodY - ya) / xa
                                    pCol.Add(New clsPoint(xbd, ybd, 1))
                                ElseIf ybd >= hidY Then
                                    ' intersects top as well
                                    ybd = hidY : xbd = (hidY - ya) / xa
                                    pCol.Add(New clsPoint(xbd, ybd, 3))
                                Else
                                    ' doesnt intersect horizontal edges 
                                    pCol.Add(New clsPoint(xbd, ybd, 2))
                                End If
                                pCol.Add(intPnt)
                                lastPnt = intPnt
                                lastInside = True
                            ElseIf lastPnt.x >= hidX Then
                                ' lastpoint x is outside right side of window 
                                ' find the slope and intercept of the segment
                                xa = (py - lastPnt.y) / (px - lastPnt.x)
                                ya = lastPnt.y - (xa * lastPnt.x)
                                xbd = hidX
                                ybd = ya + (xa * hidX)
                                If ybd <= lodY Then
                                    ' intersects bottom as well
                                    ybd = lodY : xbd = (lodY - ya) / xa
                                    pCol.Add(New clsPoint(xbd, ybd, 1))
                                ElseIf ybd >= hidY Then
                                    ' intersects top as well
                                    ybd = hidY : xbd = (hidY - ya) / xa
                                    pCol.Add(New clsPoint(xbd, ybd, 3))
                                Else
                                    ' doesnt intersect horizontal edges
                                    pCol.Add(New clsPoint(xbd, ybd, 4))
                                End If
                                pCol.Add(intPnt)
                                lastPnt = intPnt
                                lastInside = True
                            ElseIf lastPnt.y <= lodY Then
                                ' lastpoint y is outside bottom side of window
                                If px = lastPnt.x Then
                                    x1 = px : y1 = lodY
                                    pCol.Add(New clsPoint(x1, y1, 1))
                                    pCol.Add(intPnt)
                                    lastPnt = intPnt
                                    lastInside = True
                                Else
                                    xa = (py - lastPnt.y) / (px - lastPnt.x)
                                    ya = lastPnt.y - (xa * lastPnt.x)
                                    y1 = lodY : x1 = (lodY - ya) / xa
                                    pCol.Add(New clsPoint(x1, y1, 1))
                                    pCol.Add(intPnt)
                                    lastPnt = intPnt
                                    lastInside = True
                                End If
                            ElseIf lastPnt.y >= hidY Then
                                ' lastpoint y is outside top of window
                                If px = lastPnt.x Then
                                    x1 = px : y1 = hidY
                                    pCol.Add(New clsPoint(x1, y1, 3))
                                    pCol.Add(intPnt)
                                    lastPnt = intPnt
                                    lastInside = True
                                Else
                                    xa = (py - lastPnt.y) / (px - lastPnt.x)
                                    ya = lastPnt.y - (xa * lastPnt.x)
                                    y1 = hidY : x1 = (hidY - ya) / xa
                                    pCol.Add(New clsPoint(x1, y1, 3))
                                    pCol.Add(intPnt)
                                    lastPnt = intPnt
                                    lastInside = True
                                End If
                            End If 'lastPnt outside side type

                        End If 'lastInside = True
                    Else
                        ' circumcenter is outside the window
                        intPnt = New clsPoint(px, py, -1)
                        ' Leaving the window: only the exit crossing is added, and the outside
                        ' point is kept in lastPnt for the next entry.
                        If lastInside Then
                            If px <= lodX Then
                                xa = (py - lastPnt.y) / (px - lastPnt.x)
                                ya = lastPnt.y - (xa * lastPnt.x)
                                xbd = lodX
                                ybd = ya + (xa * lodX)
                                If ybd <= lodY Then
                                    ybd = lodY : xbd = (lodY - ya) / xa
                                    pCol.Add(New clsPoint(xbd, ybd, 1))
                                ElseIf ybd >= hidY Then
                                    ybd = hidY : xbd = (hidY - ya) / xa
                                    pCol.Add(New clsPoint(xbd, ybd, 3))
                                Else
                                    pCol.Add(New clsPoint(xbd, ybd, 2))
                                End If
                                lastPnt = intPnt
                                lastInside = False
                            ElseIf px >= hidX Then
                                xa = (py - lastPnt.y) / (px - lastPnt.x)
                                ya = lastPnt.y - (xa * lastPnt.x)
                                xbd = hidX
                                ybd = ya + (xa * hidX)
                                If ybd <= lodY Then
                                    ybd = lodY : xbd = (lodY - ya) / xa : pCol.Add(New clsPoint(xbd, ybd, 1))
                                ElseIf ybd >= hidY Then
                                    ybd = hidY : xbd = (hidY - ya) / xa : pCol.Add(New clsPoint(xbd, ybd, 3))
                                Else
                                    pCol.Add(New clsPoint(xbd, ybd, 4))
                                End If
                                lastPnt = intPnt
                                lastInside = False
                            ElseIf py <= lodY Then
                                If px = lastPnt.x Then
                                    xbd = px : ybd = lodY
                                    pCol.Add(New clsPoint(xbd, ybd, 1))
                                    lastPnt = intPnt
                                    lastInside = False
                                Else
                                    xa = (py - lastPnt.y) / (px - lastPnt.x)
                                    ya = lastPnt.y - xa * lastPnt.x
                                    ybd = lodY
                                    xbd = (lodY - ya) / xa
                                    pCol.Add(New clsPoint(xbd, ybd, 1))
                                    lastPnt = intPnt
                                    lastInside = False
                                End If
                            ElseIf py >= hidY Then
                                If px = lastPnt.x Then
                                    xbd = px : ybd = hidY
                                    pCol.Add(New clsPoint(xbd, ybd, 3))
                                    lastPnt = intPnt
                                    lastInside = False
                                Else
                                    xa = (py - lastPnt.y) / (px - lastPnt.x)
                                    ya = lastPnt.y - xa * lastPnt.x
                                    ybd = hidY
                                    xbd = (hidY - ya) / xa
                                    pCol.Add(New clsPoint(xbd, ybd, 3))
                                    lastPnt = intPnt
                                    lastInside = False
                                End If
                            End If
                        Else
                            'lastinside was false
                            lastPnt = intPnt
                            lastInside = False
                        End If
                    End If
                    countEdge = countEdge.twinHE.nextHE.nextHE
                End While
                'if the lastinside and fistinside were different, two more segments are needed
                If lastInside <> firstInside Then
                    If lastInside Then
                        x1 = firstPoint.x : y1 = firstPoint.y
                    Else
                        x1 = lastPnt.x : y1 = lastPnt.y : lastPnt = firstPoint
                    End If
                    If x1 <= lodX Then
                        xa = (y1 - lastPnt.y) / (x1 - lastPnt.x) : ya = lastPnt.y - xa * lastPnt.x
                        xbd = lodX : ybd = ya + (xa * lodX)
                        If ybd <= lodY Then
                            ybd = lodY : xbd = (lodY - ya) / xa : pCol.Add(New clsPoint(xbd, ybd, 1))
                        ElseIf ybd >= hidY Then
                            ybd = hidY : xbd = (hidY - ya) / xa : pCol.Add(New clsPoint(xbd, ybd, 3))
                        Else
                            pCol.Add(New clsPoint(xbd, ybd, 2))
                        End If
                    ElseIf x1 >= hidX Then
                        xa = (y1 - lastPnt.y) / (x1 - lastPnt.x) : ya = lastPnt.y - xa * lastPnt.x
                        xbd = hidX : ybd = ya + (xa * hidX)
                        If ybd <= lodY Then
                            ybd = lodY : xbd = (lodY - ya) / xa : pCol.Add(New clsPoint(xbd, ybd, 1))
                        ElseIf ybd >= hidY Then
                            ybd = hidY : xbd = (hidY - ya) / xa : pCol.Add(New clsPoint(xbd, ybd, 3))
                        Else
                            pCol.Add(New clsPoint(xbd, ybd, 4))
                        End If
                    ElseIf y1 <= lodY Then
                        If x1 = lastPnt.x Then
                            xbd = x1 : ybd = lodY
                            pCol.Add(New clsPoint(xbd, ybd, 1))
                        Else
                            xa = (y1 - lastPnt.y) / (x1 - lastPnt.x) : ya = lastPnt.y - xa * lastPnt.x
                            ybd = lodY : xbd = (lodY - ya) / xa
                            pCol.Add(New clsPoint(xbd, ybd, 1))
                        End If
                    ElseIf y1 >= hidY Then
                        If x1 = lastPnt.x Then
                            xbd = x1 : ybd = hidY
                            pCol.Add(New clsPoint(xbd, ybd, 3))
                        Else
                            xa = (y1 - lastPnt.y) / (x1 - lastPnt.x) : ya = lastPnt.y - xa * lastPnt.x
                            ybd = hidY : xbd = (hidY - ya) / xa
                            pCol.Add(New clsPoint(xbd, ybd, 3))
                        End If
                    End If
                End If
                ' done with triangle
                ' write segments into file 
                lastSide = 0
                For cpPointID As Integer = 0 To pCol.Count - 1
                    lastPnt = pCol(cpPointID)
                    If lastPnt.z = 0 Then
                        thiessenW.Write(lastPnt.x) : thiessenW.Write(lastPnt.y) : lastSide = lastPnt.z
                    Else
                        If lastSide = 0 Then
                            thiessenW.Write(lastPnt.x) : thiessenW.Write(lastPnt.y) : lastSide = lastPnt.z
                        Else
                            If lastSide <> lastPnt.z Then
                                Select Case lastSide
                                    Case 1
                                        thiessenW.Write(lodX) : thiessenW.Write(lodY)
                                    Case 2
                                        thiessenW.Write(lodX) : thiessenW.Write(hidY)
                                    Case 3
                                        thiessenW.Write(hidX) : thiessenW.Write(hidY)
                                    Case 4
                                        thiessenW.Write(hidX) : thiessenW.Write(lodY)
                                End Select
                                thiessenW.Write(lastPnt.x) : thiessenW.Write(lastPnt.y) : lastSide = lastPnt.z
                            Else
                                thiessenW.Write(lastPnt.x) : thiessenW.Write(lastPnt.y) : lastSide = lastPnt.z
                            End If
                        End If
                    End If
                Next
                ' Closes the ring. If the last and first written points are crossings on different
                ' sides, the corner for the last side is added.
                If lastSide <> 0 Then
                    lastPnt = pCol(0)
                    If lastPnt.z <> 0 Then
                        If lastPnt.z <> lastSide Then
                            ' if the start and end points are different flag 
                            Select Case lastSide
                                Case 1
                                    thiessenW.Write(lodX)
                                    thiessenW.Write(lodY)
                                Case 2
                                    thiessenW.Write(lodX)
                                    thiessenW.Write(hidY)
                                Case 3
                                    thiessenW.Write(hidX)
                                    thiessenW.Write(hidY)
                                Case 4
                                    thiessenW.Write(hidX)
                                    thiessenW.Write(lodY)
                            End Select
                        End If
                    End If
                End If
                ' Two zero doubles end each polygon. When no centre falls in the window, only the
                ' vertex x and y come before them.
                thiessenW.Write(voidD)
                thiessenW.Write(voidD)
            Next
            thiessenW.Close()
            Return True
        Catch ex As Exception
            MsgBox("Error in writeThiessen" & ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Writes in machine byte order. A 40-byte header holds xmin and ymin as doubles and zmin as a
    ''' single, then xmax, ymax and zmax the same way. Each data triangle then takes 60 bytes: three
    ''' vertices of x and y as doubles and z as a single. Only triangles with inDA set are written,
    ''' in the order he.v2, nextHE.v2, nextHE.nextHE.v2.
    ''' </summary>
    Public Function writeTriangles(ByVal triFileName As String) As Boolean
        Dim thisTriangle As clsTriangle
        Dim triangleW As New System.IO.BinaryWriter(System.IO.File.Open(triFileName, IO.FileMode.Create))
        Try

            triangleW.Write(_xmin) : triangleW.Write(_ymin) : triangleW.Write(_zmin)
            triangleW.Write(_xmax) : triangleW.Write(_ymax) : triangleW.Write(_zmax)
            For iTriangle As Integer = 0 To _tList.Count - 1
                thisTriangle = _tList(iTriangle)
                If thisTriangle.inDA Then
                    triangleW.Write(_vList(thisTriangle.he.v2 - 1).x)
                    triangleW.Write(_vList(thisTriangle.he.v2 - 1).y)
                    triangleW.Write(_vList(thisTriangle.he.v2 - 1).z)
                    triangleW.Write(_vList(thisTriangle.he.nextHE.v2 - 1).x)
                    triangleW.Write(_vList(thisTriangle.he.nextHE.v2 - 1).y)
                    triangleW.Write(_vList(thisTriangle.he.nextHE.v2 - 1).z)
                    triangleW.Write(_vList(thisTriangle.he.nextHE.nextHE.v2 - 1).x)
                    triangleW.Write(_vList(thisTriangle.he.nextHE.nextHE.v2 - 1).y)
                    triangleW.Write(_vList(thisTriangle.he.nextHE.nextHE.v2 - 1).z)
                End If
            Next
            triangleW.Close()
            Return True
        Catch ex As Exception
            MsgBox("Error in writeTriangles" & ex.Message)
            Return False
        End Try
    End Function

    Private Function processPoints(ByRef binReader As System.IO.BinaryReader, ByVal pntNum As Integer) As Boolean
        Try
            Dim circleTest As Double
            Dim s2 As clsHEdge
            Dim xd, yd As Double
            Dim elev As Single
            For iPoint As Integer = 1 To pntNum
                ' throw points trough watson algorythm one by one
                ' A Computer Program for Determining an Areal Tessellation of GIS Data, 1984 Computers and Geosciences, Vol. 10, No. 4, pp. 373-385 or p. 226
                Dim vIntoT As Object
                xd = binReader.ReadDouble() : yd = binReader.ReadDouble() : elev = binReader.ReadSingle()
                ' The bounding vertices carry _zNAN, so the elevation range is seeded from the
                ' first real point while only those four vertices exist, and is only widened after
                ' that.
                If iPoint = 1 Then
                    If _vList.Count = 4 Then
                        _zmin = elev : _zmax = elev
                    Else
                        _zmin = Math.Min(_zmin, elev) : _zmax = Math.Max(_zmax, elev)
                    End If
                Else
                    _zmin = Math.Min(_zmin, elev) : _zmax = Math.Max(_zmax, elev)
                End If
                '------------------------------------------------------------------------
                ' Find Triangle in which to place point, or the edge in which to place point
                vIntoT = locatePoint(xd, yd)
                ' subdivide triangle or edge
                Dim thisTriangle As clsTriangle = Nothing
                Dim thisEdge As clsHEdge = Nothing
                If TypeOf vIntoT Is clsTriangle Then
                    thisTriangle = DirectCast(vIntoT, clsTriangle)
                    If thisTriangle IsNot Nothing Then
                        Dim thisVertex As New clsVertex(xd, yd, elev)
                        thisTriangle = addVertex(thisTriangle, thisVertex)
                        _lastTriangle = thisTriangle
                        '------------------------------------------------------------------------
                        ' Swap Diagonals Until All EDGES Checked
                        Dim hitSeed As Boolean = False
                        ' The new vertex is the last entry of _vList, and its he arrives at it, so
                        ' the twin leaves it. swapEdge is one spoke out of the new vertex and
                        ' counterEdge is the edge across from the new vertex in that spoke's
                        ' triangle.
                        Dim swapEdge As clsHEdge = _vList.Item(_vList.Count - 1).he.twinHE
                        Dim seedEdge As clsHEdge = swapEdge
                        ' Walks the spokes around the new vertex. After a flip swapEdge stays the
                        ' same, because the flip gives it a new opposite edge that must be tested
                        ' as well. Only a passing test moves on to the next spoke, and the loop
                        ' ends when the spoke walk gets back to seedEdge.
                        Do While hitSeed = False
                            Dim counterEdge As clsHEdge = swapEdge.nextHE
                            Dim origTriangle As clsTriangle

                            ' An opposite edge with no twin lies on the outer boundary and has no
                            ' neighbour to flip with.
                            If counterEdge.twinHE Is Nothing Then
                                swapEdge = counterEdge.nextHE.twinHE
                                If swapEdge Is seedEdge Then hitSeed = True
                            Else
                                origTriangle = swapEdge.triangle
                                ' xa and xb are the spoke triangle's corners other than the new
                                ' vertex, xc is the new vertex, and xd2 is the apex of the
                                ' neighbouring triangle across counterEdge.
                                Dim xa As Integer = counterEdge.nextHE.nextHE.v2
                                Dim xb As Integer = counterEdge.v2
                                Dim xc As Integer = counterEdge.nextHE.v2
                                s2 = counterEdge.twinHE
                                Dim s2Triangle As clsTriangle = s2.triangle
                                Dim xd2 As Integer = counterEdge.twinHE.nextHE.v2

                                circleTest = inCircle(_vList(xa - 1), _vList(xb - 1), _vList(xc - 1), _vList(xd2 - 1))
                                ' A negative inCircle result flips the shared edge so that it
                                ' joins the new vertex to xd2.
                                If circleTest < 0.0# Then
                                    Dim edge1, edge2 As clsHEdge
                                    edge1 = counterEdge.nextHE : edge2 = edge1.nextHE
                                    Dim edge3, edge4 As clsHEdge
                                    edge3 = s2.nextHE : edge4 = edge3.nextHE

                                    ' counterEdge and s2 are about to end at different vertices. A
                                    ' vertex whose he is one of them is first moved to another
                                    ' halfedge that still arrives at it; otherwise the vertex
                                    ' would point at an edge that no longer reaches it, and later
                                    ' walks around it would go wrong.
                                    If _vList(counterEdge.v2 - 1).he Is counterEdge Then _vList(counterEdge.v2 - 1).he = counterEdge.nextHE.twinHE
                                    If _vList(s2.v2 - 1).he Is s2 Then _vList(s2.v2 - 1).he = s2.nextHE.twinHE

                                    ' Relinks both triangles in place. counterEdge becomes the new
                                    ' diagonal ending at xc, and s2 its twin ending at xd2.
                                    ' Triangle and halfedge objects are reused, so no list entries
                                    ' are added or moved.
                                    counterEdge.v2 = xc : counterEdge.nextHE = edge2
                                    edge2.nextHE = edge3 : edge3.nextHE = counterEdge : edge3.triangle = origTriangle
                                    origTriangle.he = counterEdge

                                    s2.v2 = xd2 : s2.nextHE = edge4
                                    edge4.nextHE = edge1 : edge1.nextHE = s2 : edge1.triangle = s2Triangle
                                    s2Triangle.he = edge1
                                Else
                                    swapEdge = counterEdge.nextHE.twinHE
                                    If swapEdge Is seedEdge Then hitSeed = True
                                End If 'InCircle < 0.0# type
                            End If ' nullptri4fep type
                        Loop
                    End If 'if vItoT is Triangle type
                ElseIf TypeOf vIntoT Is clsHEdge Then
                    thisEdge = DirectCast(vIntoT, clsHEdge)
                    If thisEdge IsNot Nothing Then
                        Dim thisVertex As New clsVertex(xd, yd, elev)
                        thisTriangle = addEdgeVertex(thisEdge, thisVertex)
                        _lastTriangle = thisTriangle
                        '------------------------------------------------------------------------
                        ' Swap Diagonals Until All EDGES Checked
                        Dim hitSeed As Boolean = False
                        ' Same flip loop as in the triangle branch above; the two copies have to
                        ' be changed together.
                        Dim swapEdge As clsHEdge = _vList.Item(_vList.Count - 1).he.twinHE
                        Dim seedEdge As clsHEdge = swapEdge
                        Do While hitSeed = False
                            Dim counterEdge As clsHEdge = swapEdge.nextHE
                            Dim origTriangle As clsTriangle

                            If counterEdge.twinHE Is Nothing Then
                                swapEdge = counterEdge.nextHE.twinHE
                                If swapEdge Is seedEdge Then hitSeed = True
                            Else
                                origTriangle = swapEdge.triangle
                                Dim xa As Integer = counterEdge.nextHE.nextHE.v2
                                Dim xb As Integer = counterEdge.v2
                                Dim xc As Integer = counterEdge.nextHE.v2
                                s2 = counterEdge.twinHE
                                Dim s2Triangle As clsTriangle = s2.triangle
                                Dim xd2 As Integer = counterEdge.twinHE.nextHE.v2

                                circleTest = inCircle(_vList(xa - 1), _vList(xb - 1), _vList(xc - 1), _vList(xd2 - 1))
                                If circleTest < 0.0# Then
                                    Dim edge1, edge2 As clsHEdge
                                    edge1 = counterEdge.nextHE : edge2 = edge1.nextHE
                                    Dim edge3, edge4 As clsHEdge
                                    edge3 = s2.nextHE : edge4 = edge3.nextHE

                                    If _vList(counterEdge.v2 - 1).he Is counterEdge Then _vList(counterEdge.v2 - 1).he = counterEdge.nextHE.twinHE
                                    If _vList(s2.v2 - 1).he Is s2 Then _vList(s2.v2 - 1).he = s2.nextHE.twinHE

                                    counterEdge.v2 = xc : counterEdge.nextHE = edge2
                                    edge2.nextHE = edge3 : edge3.nextHE = counterEdge : edge3.triangle = origTriangle
                                    origTriangle.he = counterEdge

                                    s2.v2 = xd2 : s2.nextHE = edge4
                                    edge4.nextHE = edge1 : edge1.nextHE = s2 : edge1.triangle = s2Triangle
                                    s2Triangle.he = edge1
                                Else
                                    swapEdge = counterEdge.nextHE.twinHE
                                    If swapEdge Is seedEdge Then hitSeed = True
                                End If 'InCircle < 0.0# type
                            End If ' nullptri4fep Type
                        Loop
                    End If 'vItoT Is clsHEdge
                End If

            Next
            '------------------------------------------------------------------------
            ' Reindex triangles
            For xI As Integer = 0 To _tList.Count - 1
                _tList(xI).he.index = xI * 3 + 1
                _tList(xI).he.nextHE.index = xI * 3 + 2
                _tList(xI).he.nextHE.nextHE.index = xI * 3 + 3
            Next
            _nodes = _vList.Count
            _triangles = tList.Count
            ' The four bounding vertices count as shape nodes and everything else as data nodes.
            _snodes = 4
            _dnodes = _nodes - _snodes
            _dtriangles = 0
            Dim firstHull As Integer = 0
            For iTriangle As Integer = 0 To _tList.Count - 1
                ' Vertex numbers below 5 are the bounding vertices, so any triangle touching one
                ' is outside the data area. firstHull is overwritten for each such triangle and
                ' ends as the highest such index.
                If tList(iTriangle).he.v2 < 5 Or tList(iTriangle).he.nextHE.v2 < 5 Or tList(iTriangle).he.nextHE.nextHE.v2 < 5 Then
                    tList(iTriangle).inDA = False
                    firstHull = iTriangle
                Else
                    tList(iTriangle).inDA = True
                    _dtriangles += 1
                End If
            Next

            Dim arrayLen As Integer
            ' One mask bit per triangle, rounded up to whole 32-bit words. With 70 triangles
            ' arrayLen is 3, msxRec2Len is 12, mskRec1Val is 6, mskRec2Len is 12 and mskLength is
            ' 72.
            arrayLen = _tList.Count \ 32
            If _tList.Count Mod 32 > 0 Then arrayLen += 1
            _msxRec1Pos = 50
            _msxRec1Len = 2
            _msxRec2Pos = 56
            _msxRec2Len = (arrayLen + 3) * 2
            _msxLength = 58
            _mskRec1Num = 1
            _mskRec1Len = 2
            _mskRec1Val = arrayLen + 3
            _mskRec2Num = 2
            _mskRec2Len = _mskRec1Val * 2
            _mskLen = arrayLen
            _mskStartIndex = 0
            ' readMask applies mask bits only to triangles below this index.
            _mskEndIndex = firstHull + 1
            _mskLength = 66 + (arrayLen * 2)

            ' Points on one line give no data triangle, and so no hull to walk.
            If _dtriangles = 0 Then Return False
            '------------------------------------------------------------------------
            ' Build Convex Hull DOUBLY-CONNECTED EDGE LIST (DCEL)
            '  Start By Moving Counterclockwise Around Interior Of TIN To Next Edge That Is INSIDE
            Dim hStartVertex, hStartEdge, thn As Integer
            ' Rotates around vertex 2 until it reaches a halfedge with no twin, which lies on the
            ' outer boundary. thn is the apex of the triangle on the inner side of that edge.
            Dim hStartHE As clsHEdge = _vList.Item(1).he
            While hStartHE.twinHE IsNot Nothing
                hStartHE = hStartHE.twinHE.nextHE.nextHE                     ' Move Clockwise Around The Vertex
            End While
            hStartEdge = hStartHE.nextHE.v2
            thn = hStartEdge
            ' The data hull is walked anew, so entries after the bounding entries' -1 go first.
            _hList.RemoveRange(_hList.IndexOf(-1) + 1, _hList.Count - _hList.IndexOf(-1) - 1)
            _hList.Add(thn)
            Dim hdone As Boolean = False
            Dim thisHeadEdge As clsHEdge = vList.Item(thn - 1).he.twinHE
            While Not hdone
                ' Turns around the current vertex until the edge has a data triangle on its own
                ' side and a non-data triangle on the twin side, which makes it a boundary edge of
                ' the data area. Its end is the next hull vertex.
                While Not (thisHeadEdge.triangle.inDA And Not thisHeadEdge.twinHE.triangle.inDA) 'find next Outside Triangle
                    thisHeadEdge = thisHeadEdge.twinHE.nextHE
                End While
                hStartVertex = thisHeadEdge.v2
                If hStartVertex = thn Then
                    hdone = True
                Else
                    _hList.Add(hStartVertex)
                    ' The twin leaves the new hull vertex, so the next rotation happens around
                    ' that vertex.
                    thisHeadEdge = thisHeadEdge.twinHE
                End If
            End While
            ' Counts every entry of _hList, including the bounding vertices and the -1 added by
            ' createTin.
            _chull = _hList.Count                              'this is the highest # of the hull points in the hull list
            Return True
        Catch ex As Exception
            MsgBox("Error in processVertices" & ex.Message)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Splits triangle into three around insVertex. The passed triangle keeps triEdge1, two new
    ''' triangles take triEdge2 and triEdge3, and six new halfedges join the corners to the new
    ''' vertex. Returns the last new triangle.
    ''' </summary>
    Private Function addVertex(ByRef triangle As clsTriangle, ByRef insVertex As clsVertex) As clsTriangle
        Dim triEdge1, triEdge2, triEdge3, eij, eja As clsHEdge

        triEdge1 = triangle.he  ' find first halfedge
        triEdge2 = triEdge1.nextHE
        triEdge3 = triEdge2.nextHE

        _vList.Add(insVertex)                                   ' Add Data Point to Triangulation File
        ' nidx is the new vertex's 1-based number, equal to the list count right after the Add.
        Dim nidx As Integer = _vList.Count

        _tList.Add(New clsTriangle)
        _tList.Add(New clsTriangle)

        ' create and add new halfedge records
        eij = New clsHEdge(nidx, triEdge1.nextHE.nextHE.v2)
        Dim eji As New clsHEdge(triEdge1.nextHE.nextHE.v2, nidx)      ' Third Point of Original Triangle  
        eij.nextHE = triEdge1
        eij.twinHE = eji
        eij.triangle = triangle

        Dim ejk As New clsHEdge(nidx, triEdge1.v2)      ' Second Point of Original Triangle   
        Dim ekj As New clsHEdge(triEdge1.v2, nidx)
        ekj.nextHE = eij
        ekj.twinHE = ejk
        ekj.triangle = triangle

        eja = New clsHEdge(nidx, triEdge2.v2)
        Dim eaj As New clsHEdge(triEdge2.v2, nidx)
        eji.nextHE = eja
        eji.twinHE = eij
        eji.triangle = tList(tList.Count - 1)

        ejk.nextHE = triEdge2
        ejk.twinHE = ekj
        ejk.triangle = tList(tList.Count - 2)

        eja.nextHE = triEdge3
        eja.twinHE = eaj
        eja.triangle = tList(tList.Count - 1)

        eaj.nextHE = ejk
        eaj.twinHE = eja
        eaj.triangle = tList(tList.Count - 2)

        ' Create Triangle Doubly Connected Edge List (DCEL)
        triEdge1.nextHE = ekj
        triEdge2.nextHE = eaj
        triEdge3.nextHE = eji

        triangle.he = triEdge1
        _tList(tList.Count - 2).he = triEdge2
        _tList(tList.Count - 1).he = triEdge3

        ' add new halfedges to new triangles
        triEdge2.triangle = _tList(tList.Count - 2)
        triEdge3.triangle = _tList(tList.Count - 1)

        ' Add Vertex to Vertex to Edge Id List
        _vList(nidx - 1).he = eji
        Return _tList(_tList.Count - 1)
    End Function

    ''' <summary>
    ''' Splits the two triangles on either side of edge into four around insVertex, reusing t1 and
    ''' ta and adding two triangles; edge must have a twin. edge1 keeps its end and now starts at
    ''' the new vertex, while edge8 is cut short to end at it.
    ''' </summary>
    Private Function addEdgeVertex(ByRef edge As clsHEdge, ByRef insVertex As clsVertex) As clsTriangle
        Dim edge1, edge2 As clsHEdge
        Dim edge3, edge4 As clsHEdge
        Dim edge5, edge6 As clsHEdge
        Dim edge7, edge8 As clsHEdge
        edge1 = edge
        edge8 = edge.twinHE
        Dim t1, ta As clsTriangle
        t1 = edge1.triangle
        ta = edge8.triangle
        edge2 = edge1.nextHE
        edge3 = edge2.nextHE
        edge4 = edge8.nextHE
        edge5 = edge4.nextHE
        _vList.Add(insVertex)
        Dim i As Integer = _vList.Count
        _tList.Add(New clsTriangle)
        _tList.Add(New clsTriangle)
        edge6 = New clsHEdge(edge1.nextHE.v2, i)
        Dim edgeA As New clsHEdge(i, edge1.nextHE.v2)
        edge6.nextHE = edge1
        edge6.twinHE = edgeA
        edge6.triangle = t1
        edge7 = New clsHEdge(edge8.v2, i)
        Dim edgeB As New clsHEdge(i, edge8.v2)
        edge7.nextHE = edgeA
        edge7.twinHE = edgeB
        edge7.triangle = tList(tList.Count - 2)

        Dim edge9 As New clsHEdge(edge8.nextHE.v2, i)
        Dim edgeC As New clsHEdge(i, edge8.nextHE.v2)
        edge9.nextHE = edgeB
        edge9.twinHE = edgeC
        edge9.triangle = tList(tList.Count - 1)

        ' edge8's end changes below, so the vertex it arrives at is first moved to another
        ' halfedge that still arrives there.
        If _vList(edge8.v2 - 1).he Is edge8 Then _vList(edge8.v2 - 1).he = edge8.nextHE.twinHE

        edgeA.nextHE = edge3
        edgeA.twinHE = edge6
        edgeA.triangle = tList(tList.Count - 2)

        edgeB.nextHE = edge4
        edgeB.twinHE = edge7
        edgeB.triangle = tList(tList.Count - 1)

        edgeC.nextHE = edge5
        edgeC.twinHE = edge9
        edgeC.triangle = ta

        edge2.nextHE = edge6
        edge3.nextHE = edge7
        edge3.triangle = tList(tList.Count - 2)

        edge4.nextHE = edge9
        edge4.triangle = tList(tList.Count - 1)

        edge8.v2 = i
        edge8.nextHE = edgeC

        t1.he = edge1
        _tList(tList.Count - 2).he = edgeA
        _tList(tList.Count - 1).he = edgeB
        ta.he = edgeC
        ' edge8 now ends at the new vertex and serves as its he.
        _vList(i - 1).he = edge8
        Return _tList(_tList.Count - 1)

    End Function

    ''' <summary>
    ''' Cross product of start-minus-point and end-minus-point. It is zero when the point is on the
    ''' line through the edge and positive when the point is left of the edge direction; for an edge
    ''' (0,0) to (1,0) and point (0.5,1) it gives 0.5 - (-0.5) = 1. The start is
    ''' edge.nextHE.nextHE.v2 because the previous halfedge in a triangle ends where this one
    ''' starts.
    ''' </summary>
    Private Function RightOf(ByRef edge As clsHEdge, ByRef x As Double, ByRef y As Double) As Double
        Dim xb, xc As Integer
        xc = edge.nextHE.nextHE.v2 : xb = edge.v2
        Dim xxp, yyq As Double
        xxp = (_vList(xc - 1).x - x) * (_vList(xb - 1).y - y)
        yyq = (_vList(xc - 1).y - y) * (_vList(xb - 1).x - x)
        RightOf = xxp - yyq
    End Function

    ''' <summary>
    ''' Returns the clsTriangle containing the point, the clsHEdge the point lies on, or Nothing
    ''' when the point equals a vertex or an exception is caught (after a message box). The walk
    ''' expects the point to lie inside the bounding diamond.
    ''' </summary>
    Private Function locatePoint(ByVal x As Double, ByVal y As Double) As Object
        'This uses a straight walk to find a triangle or edge in which or on which to find the 
        'X, Y point.  Near the start of the method, some sample points are used to find the closest
        'starting point to the given point.  A random starting edge would be another approach.
        ' For an X, Y calculation, the triangle contains the point if all three edges give the same sign.
        Try
            Dim startEdge As clsHEdge
            Dim incounter As Boolean
            Dim leftright As Double

            'find coordinates of a vertex near the target point to start searching
            startEdge = _vList.Item(0).he
            Do Until (startEdge.twinHE Is Nothing)
                startEdge = startEdge.twinHE.nextHE.nextHE
            Loop
            'Begin Dynamic Sampling to find the correct starting point
            '  to speed up location of points in huge datasets
            Dim sampleIndex As Integer
            sampleIndex = 0
            ' _samples is not reset while the TIN has 100 or more triangles, so it only grows. The
            ' loop stops at the first value where 11 * s^3 * 32 is at least the triangle count;
            ' with 1000 triangles, s = 1 gives 352 and s = 2 gives 2816, so 2 samples are taken.
            If (tList.Count < 100) Then
                _samples = 0
            Else
                Do While (_sampleFactor * _samples * _samples * _samples * 32 < tList.Count)
                    _samples += 1
                Loop
            End If
            Dim seedDistance As Double, distance As Double
            ' Squared distances are compared, so no square root is needed. Each candidate is
            ' measured to the vertex its halfedge arrives at.
            seedDistance = (x - _vList.Item(startEdge.v2 - 1).x) * (x - _vList.Item(startEdge.v2 - 1).x) + (y - _vList.Item(startEdge.v2 - 1).y) * (y - _vList.Item(startEdge.v2 - 1).y)
            If _lastTriangle IsNot Nothing Then
                distance = (x - _vList.Item(_lastTriangle.he.v2 - 1).x) * (x - _vList.Item(_lastTriangle.he.v2 - 1).x) + (y - _vList.Item(_lastTriangle.he.v2 - 1).y) * (y - _vList.Item(_lastTriangle.he.v2 - 1).y)
                If (distance < seedDistance) Then       ' the last triangle added is closer
                    seedDistance = distance
                    startEdge = _lastTriangle.he
                End If
            End If
            Dim randGen As New Random()       'we randomly choose sample points
            For i As Integer = 0 To _samples - 1
                ' Random.Next excludes its upper bound, and the lower bound 4 keeps the bounding
                ' vertices out of the sample.
                sampleIndex = randGen.Next(4, _vList.Count)
                distance = (x - _vList.Item(sampleIndex).x) * (x - _vList.Item(sampleIndex).x) + (y - _vList.Item(sampleIndex).y) * (y - _vList.Item(sampleIndex).y)
                If distance < seedDistance Then                                   'find the closest to the point.
                    seedDistance = distance
                    startEdge = _vList.Item(sampleIndex).he
                End If
            Next

            'Now the line of sight crawl can begin tracking to target
            Dim startS, endS As clsVertex
            startS = _vList(startEdge.nextHE.nextHE.v2 - 1)
            endS = _vList(startEdge.v2 - 1)
            ' A point equal to a vertex returns Nothing, so duplicate points are dropped.
            If startS.x = x And startS.y = y Then Return Nothing
            If endS.x = x And endS.y = y Then Return Nothing
            Dim foundTriangle As clsTriangle = Nothing
            incounter = False
            leftright = RightOf(startEdge, x, y)
            If (leftright = 0) Then
                ' is the point on the line, but inside the line not extensions beyond
                If (((startS.x < x) = (x < endS.x)) And ((startS.y < y) = (y < endS.y))) Then
                    ' if so return
                    Return startEdge
                End If
            ElseIf leftright > 0 Then
                ' it points away in the wrong direction, so flip the segment
                startEdge = startEdge.twinHE
            End If
            Dim walkEdge As clsHEdge = startEdge
            Dim inTriangle As Boolean
            inTriangle = False

            Do While Not inTriangle
                startS = _vList(walkEdge.nextHE.nextHE.v2 - 1)
                endS = _vList(walkEdge.v2 - 1)
                Dim pointE As clsVertex = _vList(walkEdge.nextHE.v2 - 1)
                If (pointE.x = x And pointE.y = y) Then
                    ' if point is directly on top of a vertex skip everything and exit with a null
                    Return Nothing
                End If
                ' Gives the orientation of the point with respect to the other two edges
                Dim rtStart1 As Double = RightOf(walkEdge.nextHE, x, y)
                Dim rtEnde1 As Double = RightOf(walkEdge.nextHE.nextHE, x, y)
                If rtStart1 = 0 Then
                    ' if point is on the line but not inside the line extensions
                    If (((endS.x < x) = (x < pointE.x)) And ((endS.y < y) = (y < pointE.y))) Then
                        Return walkEdge.nextHE                 ' return the next edge around
                    End If
                ElseIf rtEnde1 = 0 Then
                    ' if point is on the line but not inside the line extensions
                    If (((pointE.x < x) = (x < startS.x)) And ((pointE.y < y) = (y < startS.y))) Then ' if so return
                        Return walkEdge.nextHE.nextHE            ' return the next edge up
                    End If
                End If

                ' When both other edges give non-positive values, the point lies in this triangle.
                ' Otherwise the walk crosses the edge whose value is positive. When both are
                ' positive, the sign of the dot product of the point-to-apex vector with the
                ' walkEdge direction picks one.
                If (rtStart1 > 0.0) Then
                    If (rtEnde1 > 0.0) Then
                        ' test whether the dot product decides the direction of the walk
                        incounter = ((pointE.x - x) * (endS.x - startS.x) + (pointE.y - y) * (endS.y - startS.y)) > 0.0
                    Else
                        incounter = True
                    End If
                Else
                    If (rtEnde1 > 0.0) Then
                        incounter = False
                    Else
                        ' the point is inside this triangle
                        inTriangle = True
                        foundTriangle = walkEdge.triangle
                    End If
                End If
                If incounter Then
                    ' Each move crosses into the next triangle through a twin. The crossed edge
                    ' had a positive value, so its twin is negative and the point stays on the
                    ' non-positive side of walkEdge.
                    walkEdge = walkEdge.nextHE.twinHE
                Else
                    walkEdge = walkEdge.nextHE.nextHE.twinHE
                End If
            Loop
            Return foundTriangle
        Catch ex As Exception
            MsgBox("Error in locatePoint: " & ex.Message)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Lifted 3x3 determinant with pd moved to the origin to keep the numbers small. It is positive
    ''' when pd lies inside the circle through counterclockwise pa, pb, pc and zero on the circle.
    ''' pa (1,0), pb (0,1), pc (-1,0) with pd (0,0) gives 1 + 0 + 1 = 2.
    ''' </summary>
    Private Function inCircle(ByRef pa As clsVertex, ByRef pb As clsVertex, ByRef pc As clsVertex, ByRef pd As clsVertex) As Double
        Dim adx, ady, bdx, bdy, cdx, cdy As Double
        Dim alift, blift, clift As Double
        'translate vertexes for floating error
        adx = pa.x - pd.x : ady = pa.y - pd.y
        bdx = pb.x - pd.x : bdy = pb.y - pd.y
        cdx = pc.x - pd.x : cdy = pc.y - pd.y

        alift = adx * adx + ady * ady
        blift = bdx * bdx + bdy * bdy
        clift = cdx * cdx + cdy * cdy

        inCircle = alift * (bdx * cdy - cdx * bdy) _
                 + blift * (cdx * ady - adx * cdy) _
                 + clift * (adx * bdy - bdx * ady)
        Return inCircle
    End Function

    ''' <summary>
    ''' Reads tdenv.adf as big-endian values in a fixed 104-byte order: seven ints, zmin and zmax as
    ''' singles, one int, four doubles for the extents, four ints, the version and three ints.
    ''' writeEnv writes the same order.
    ''' </summary>
    Private Sub readEnv(ByVal tName As String)
        Dim envFName As String = tName & "\tdenv.adf"
        If System.IO.File.Exists(envFName) Then
            Dim envStream As System.IO.FileStream
            Dim envData As System.IO.BinaryReader
            envStream = New System.IO.FileStream(envFName, IO.FileMode.Open, IO.FileAccess.Read)
            envData = New System.IO.BinaryReader(envStream)
            _nodes = readEndianInt(envData)           ' nodes
            _triangles = readEndianInt(envData)           ' triangles
            _chull = readEndianInt(envData)           ' convex hull
            readEndianInt(envData)           ' unused
            _dtriangles = readEndianInt(envData)           ' dtriangles
            _dnodes = readEndianInt(envData)           ' dnodes
            _snodes = readEndianInt(envData)           ' snodes
            _zmin = readEndianSng(envData)           ' zmin
            _zmax = readEndianSng(envData)           ' zmax
            readEndianInt(envData)           ' unused

            _xmin = readEndianDbl(envData)           ' xmin
            _ymin = readEndianDbl(envData)           ' ymin
            _xmax = readEndianDbl(envData)           ' xmax
            _ymax = readEndianDbl(envData)           ' ymax

            readEndianInt(envData)           ' unused
            readEndianInt(envData)           ' unused
            readEndianInt(envData)           ' unused
            readEndianInt(envData)           ' unused
            _version = readEndianInt(envData)           ' version number
            readEndianInt(envData)           ' unused
            readEndianInt(envData)           ' unused
            readEndianInt(envData)           ' unused

            envData.Close()
            envStream.Close()

        Else
            MsgBox("File not found:" & envFName)
        End If
    End Sub

    ''' <summary>
    ''' tnxy.adf holds x and y as 8-byte big-endian doubles per vertex, and tnz.adf holds one 4-byte
    ''' single per vertex, both in vertex order; _nodes records are read. The vertex list is
    ''' replaced, not appended to.
    ''' </summary>
    Private Sub readVertices(ByVal tName As String)
        Dim xyFName As String = tName & "\tnxy.adf"
        Dim zFName As String = tName & "\tnz.adf"
        If System.IO.File.Exists(xyFName) And System.IO.File.Exists(zFName) Then
            vList = New List(Of clsVertex)
            Dim b0, c0 As System.IO.FileStream
            b0 = New System.IO.FileStream(xyFName, IO.FileMode.Open, IO.FileAccess.Read)
            c0 = New System.IO.FileStream(zFName, IO.FileMode.Open, IO.FileAccess.Read)

            Dim xyData, ZData As System.IO.BinaryReader
            xyData = New System.IO.BinaryReader(b0)
            ZData = New System.IO.BinaryReader(c0)
            Dim x, y As Double
            Dim z As Single
            For i As Integer = 0 To _nodes - 1
                x = readEndianDbl(xyData)
                y = readEndianDbl(xyData)
                z = readEndianSng(ZData)
                vList.Add(New clsVertex(x, y, z))
            Next
            xyData.Close()
            ZData.Close()
            b0.Close()
            c0.Close()
        End If
    End Sub

    ''' <summary>
    ''' tnod.adf has three 1-based vertex numbers per triangle. The triangle's he is built to arrive
    ''' at the first number, so writeTri, which writes he.v2, nextHE.v2 and nextHE.nextHE.v2, gives
    ''' them back in the same order. Each vertex keeps the last halfedge read that arrives at it.
    ''' </summary>
    Private Sub readTriangles(ByVal tName As String)
        Dim nodFName As String = tName & "\tnod.adf"
        Dim edgFName As String = tName & "\tedg.adf"
        If System.IO.File.Exists(nodFName) And System.IO.File.Exists(edgFName) Then
            Dim tnodStream, tedgStream As System.IO.FileStream
            Dim tnodData, tedgData As System.IO.BinaryReader
            tnodStream = New System.IO.FileStream(nodFName, IO.FileMode.Open, IO.FileAccess.Read)
            tnodData = New System.IO.BinaryReader(tnodStream)
            ' Read Triangle Geometry
            For t As Integer = 0 To _triangles - 1
                Dim v1, v2, v3 As Integer
                v1 = readEndianInt(tnodData)
                v2 = readEndianInt(tnodData)
                v3 = readEndianInt(tnodData)
                Dim thisEdge1, thisEdge2, thisEdge3 As clsHEdge
                thisEdge1 = New clsHEdge(v3, v1)
                thisEdge2 = New clsHEdge(v1, v2)
                thisEdge3 = New clsHEdge(v2, v3)
                thisEdge1.nextHE = thisEdge2
                thisEdge2.nextHE = thisEdge3
                thisEdge3.nextHE = thisEdge1
                _tList.Add(New clsTriangle)
                _tList(t).he = thisEdge1
                thisEdge1.triangle = _tList(t)
                thisEdge2.triangle = _tList(t)
                thisEdge3.triangle = _tList(t)
                _vList(v3 - 1).he = thisEdge3
                _vList(v1 - 1).he = thisEdge1
                _vList(v2 - 1).he = thisEdge2
            Next
            tnodData.Close()
            tnodStream.Close()

            ' Twins are linked in a second pass because a code can refer to a triangle later in
            ' the file.
            tedgStream = New System.IO.FileStream(edgFName, IO.FileMode.Open, IO.FileAccess.Read)
            tedgData = New System.IO.BinaryReader(tedgStream)
            ' Read Triangle Relationships
            For t As Integer = 0 To _tList.Count - 1   ' tnum
                Dim e1 As Integer
                Dim ti, yi As Integer
                e1 = readEndianInt(tedgData)
                'Note Edges in tnod/tedg are 1 based Faces are O based. This 
                'offset allows the edges to be considered as from face ind - 1 and faced
                'otherwise they would have to be ind -1 and faced ELTSE, -1 
                If (e1 > 0) Then
                    ti = (e1 - 1) \ 3            'face less one
                    yi = (e1 - 1) Mod 3
                    If (yi = 0) Then
                        _tList(t).he.twinHE = _tList(ti).he
                    ElseIf (yi = 1) Then
                        _tList(t).he.twinHE = _tList(ti).he.nextHE
                    ElseIf (yi = 2) Then
                        _tList(t).he.twinHE = _tList(ti).he.nextHE.nextHE
                    End If

                Else
                    _tList(t).he.twinHE = Nothing
                End If
                e1 = readEndianInt(tedgData)
                If (e1 > 0) Then
                    ti = (e1 - 1) \ 3            'face
                    yi = (e1 - 1) Mod 3
                    If (yi = 0) Then
                        _tList(t).he.nextHE.twinHE = _tList(ti).he
                    ElseIf (yi = 1) Then
                        _tList(t).he.nextHE.twinHE = _tList(ti).he.nextHE
                    ElseIf (yi = 2) Then
                        _tList(t).he.nextHE.twinHE = _tList(ti).he.nextHE.nextHE
                    End If
                Else
                    _tList(t).he.nextHE.twinHE = Nothing
                End If
                e1 = readEndianInt(tedgData)
                If (e1 > 0) Then
                    ti = (e1 - 1) \ 3            'face
                    yi = (e1 - 1) Mod 3
                    If (yi = 0) Then
                        _tList(t).he.nextHE.nextHE.twinHE = _tList(ti).he
                    ElseIf (yi = 1) Then
                        _tList(t).he.nextHE.nextHE.twinHE = _tList(ti).he.nextHE
                    ElseIf (yi = 2) Then
                        _tList(t).he.nextHE.nextHE.twinHE = _tList(ti).he.nextHE.nextHE
                    End If
                Else
                    _tList(t).he.nextHE.nextHE.twinHE = Nothing
                End If
            Next
            tedgData.Close()
            tedgStream.Close()
        End If
    End Sub

    Private Sub readMask(ByVal tName As String)
        Dim tmsxFName As String = tName & "\tmsx.adf"
        Dim tmskFName As String = tName & "\tmsk.adf"

        ' Edge Status
        'These are the headers in the tmsx.adf file
        '-Int    tin_marker      // 9994
        '-Short  tin_ver
        '-Short  tin_keylen       // length of key        (0)
        '-Short  tin_datasize     // unknown          (0)
        '-Short  tin_compression  // unknown              (0)
        '-char   tin_filler1[8]   // this and following not used  (0)
        '-int    tin_length       //          (58)
        '-short  tin_unknown      //          (0)
        '-short  tin_version      //          (4)
        '-int    tin_secondaryh   //          (0)
        '-short  tin_date[6]      //          (0)
        '-short  tin_runid        //          (0)
        '-short  tin_filer
        '-int    tin_keylist      //          (0)
        '-short  rec1_num         //          (1)
        '-short  rec1_len         //          (2)
        '-int    rec1_val
        '-short  rec2_num         //          (2)
        '-short  rec2_len
        '-int    rec1_pos         //          (50)
        '-int    rec1_len         //          (2)
        '-int    rec2_pos         //          (56)
        '-int    rec2_len
        If System.IO.File.Exists(tmsxFName) And System.IO.File.Exists(tmskFName) Then

            ' Each field is read as a 4-byte big-endian int: the marker, five skipped, the length,
            ' eighteen skipped, then the record fields. writeMsk writes the same sequence, so the
            ' two have to change together.
            Dim tmsxStream As New System.IO.FileStream(tmsxFName, IO.FileMode.Open, IO.FileAccess.Read)
            Dim tmsxData As System.IO.BinaryReader = New System.IO.BinaryReader(tmsxStream)
            _tinmarker = readEndianInt(tmsxData)
            Dim dumInt As Integer
            Dim i As Integer
            For i = 0 To 4 ' tin_ver, tin_keylen, tin_datasize, tin_compression, tin_filler1[8]
                dumInt = readEndianInt(tmsxData)
            Next
            _msxLength = readEndianInt(tmsxData)
            For i = 0 To 17 'pads out to 50 bytes
                dumInt = readEndianInt(tmsxData)
            Next
            _msxRec1Pos = readEndianInt(tmsxData)
            _msxRec1Len = readEndianInt(tmsxData)
            _msxRec2Pos = readEndianInt(tmsxData)
            _msxRec2Len = readEndianInt(tmsxData)
            tmsxData.Close()

            ' We are only reading enough to populate the mask
            Dim tmskStream As New System.IO.FileStream(tmskFName, IO.FileMode.Open, IO.FileAccess.Read)
            Dim tmskData As System.IO.BinaryReader = New System.IO.BinaryReader(tmskStream)
            dumInt = readEndianInt(tmskData)
            For i = 0 To 4 ' tin_ver, tin_keylen, tin_datasize, tin_compression, tin_filler1[8]
                dumInt = readEndianInt(tmskData)
            Next
            _mskLength = readEndianInt(tmskData)
            For i = 0 To 17 'pads out to 50 bytes
                dumInt = readEndianInt(tmskData)
            Next
            _mskRec1Num = readEndianInt(tmskData)
            _mskRec1Len = readEndianInt(tmskData)
            _mskRec1Val = readEndianInt(tmskData)
            _mskRec2Num = readEndianInt(tmskData)
            _mskRec2Len = readEndianInt(tmskData)

            _mskLen = readEndianInt(tmskData)
            _mskStartIndex = readEndianInt(tmskData)
            _mskEndIndex = readEndianInt(tmskData)

            'now read the rest into an Integer array
            Dim tmskIntArr() As Int32
            ReDim tmskIntArr(0 To (_mskLen - 1))
            Dim j As Integer
            For j = 0 To _mskLen - 1
                tmskIntArr(j) = readEndianInt(tmskData)
            Next
            tmskData.Close()
            'the Int array is the quickest to build the bit array from
            Dim maskBits As System.Collections.BitArray = New System.Collections.BitArray(tmskIntArr)
            For t As Integer = 0 To _mskEndIndex - 1                               'sets the inda property for each triangle
                tList(t).inDA = Not maskBits.Get(t)
            Next
            tmsxStream.Close()
            tmskStream.Close()

        End If
    End Sub

    ''' <summary>
    ''' Reads _chull big-endian ints. Entries other than -1 are 1-based vertex numbers and flag that
    ''' vertex as on the hull, and every entry, -1 included, goes to _hList.
    ''' </summary>
    Private Sub readHull(ByVal tName As String)
        Dim hullFName As String = tName & "\thul.adf"

        If System.IO.File.Exists(hullFName) Then
            Dim hullStream As System.IO.FileStream
            Dim hullData As System.IO.BinaryReader
            Dim chidx As Integer
            hullStream = New System.IO.FileStream(hullFName, IO.FileMode.Open, IO.FileAccess.Read)
            hullData = New System.IO.BinaryReader(hullStream)
            For i As Integer = 0 To _chull - 1
                chidx = readEndianInt(hullData)
                If Not chidx = -1 Then
                    vList(chidx - 1).bHull = True
                End If
                _hList.Add(chidx)
            Next
            hullData.Close()
            hullStream.Close()
        End If
    End Sub

    ''' <summary>
    ''' Writes the files in the layout that New(tName) reads. Any exception returns False with no
    ''' message, and files written before the exception stay replaced.
    ''' </summary>
    Public Function writeTin(ByVal tName As String) As Boolean
        Try
            writeEnv(tName)
            writeXYZ(tName)
            writeTri(tName)
            writeMsk(tName)
            writeHull(tName)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Must mirror readEnv field for field.
    ''' </summary>
    Private Sub writeEnv(ByVal tName As String)
        Dim envFName As String = tName & "/tdenv.adf"
        Dim envData As New System.IO.BinaryWriter(System.IO.File.Open(envFName, IO.FileMode.Create))
        Dim zeroInt As Integer = 0
        writeEndianInt(_nodes, envData)     ' nodes
        writeEndianInt(_triangles, envData)    ' triangles
        writeEndianInt(_chull, envData)    ' convex hull
        writeEndianInt(zeroInt, envData)     ' unused
        writeEndianInt(_dtriangles, envData)    ' dtriangles
        writeEndianInt(_dnodes, envData)    ' dnodes
        writeEndianInt(_snodes, envData)    ' snodes
        writeEndianSng(_zmin, envData)     ' Smallest Z
        writeEndianSng(_zmax, envData)     ' Largest Z
        writeEndianInt(zeroInt, envData)     ' unused

        writeEndianDbl(_xmin, envData)     ' xmim
        writeEndianDbl(_ymin, envData)     ' ymin
        writeEndianDbl(_xmax, envData)     ' xmax
        writeEndianDbl(_ymax, envData)     ' ymax
        Dim cCount As Integer = 0
        For cCount = 0 To 3                 '4 ints unused
            writeEndianInt(zeroInt, envData)
        Next
        writeEndianInt(_version, envData)     ' version number
        For cCount = 0 To 2                 '3 ints unused
            writeEndianInt(zeroInt, envData)
        Next

        envData.Close()
    End Sub

    Private Sub writeXYZ(ByVal tName As String)
        Dim xyFName, zFName As String
        xyFName = tName & "/tnxy.adf"
        zFName = tName & "/tnz.adf"
        Dim xyData As New System.IO.BinaryWriter(System.IO.File.Open(xyFName, IO.FileMode.Create))
        Dim zData As New System.IO.BinaryWriter(System.IO.File.Open(zFName, IO.FileMode.Create))
        For cCount As Integer = 0 To _vList.Count - 1
            writeEndianDbl(_vList(cCount).x, xyData)
            writeEndianDbl(_vList(cCount).y, xyData)
            writeEndianSng(_vList(cCount).z, zData)
        Next
        xyData.Close()
        zData.Close()
    End Sub

    ''' <summary>
    ''' Twin codes are the halfedge index values set by processPoints, with 0 for an edge with no
    ''' neighbour.
    ''' </summary>
    Private Sub writeTri(ByVal tName As String)
        Dim triFName, edgFName As String
        triFName = tName & "/tnod.adf"
        edgFName = tName & "/tedg.adf"
        Dim triData As New System.IO.BinaryWriter(System.IO.File.Open(triFName, IO.FileMode.Create))
        Dim edgData As New System.IO.BinaryWriter(System.IO.File.Open(edgFName, IO.FileMode.Create))

        Dim edge As clsHEdge
        For cCount As Integer = 0 To _tList.Count - 1
            writeEndianInt(_tList(cCount).he.v2, triData)
            writeEndianInt(_tList(cCount).he.nextHE.v2, triData)
            writeEndianInt(_tList(cCount).he.nextHE.nextHE.v2, triData)

            edge = _tList(cCount).he.twinHE
            If edge Is Nothing Then
                writeEndianInt(0, edgData)
            Else
                writeEndianInt(edge.index, edgData)
            End If
            edge = _tList(cCount).he.nextHE.twinHE
            If edge Is Nothing Then
                writeEndianInt(0, edgData)
            Else
                writeEndianInt(edge.index, edgData)
            End If
            edge = _tList(cCount).he.nextHE.nextHE.twinHE
            If edge Is Nothing Then
                writeEndianInt(0, edgData)
            Else
                writeEndianInt(edge.index, edgData)
            End If
        Next

        triData.Close()
        edgData.Close()
    End Sub

    Private Sub writeMsk(ByVal tName As String)
        Dim msxFName, mskFName As String
        msxFName = tName & "/tmsx.adf"
        mskFName = tName & "/tmsk.adf"
        Dim msxData As New System.IO.BinaryWriter(System.IO.File.Open(msxFName, IO.FileMode.Create))
        Dim mskData As New System.IO.BinaryWriter(System.IO.File.Open(mskFName, IO.FileMode.Create))
        writeEndianInt(_tinmarker, msxData)     ' tin_marker
        Dim zeroInt As Integer = 0
        For cCount As Integer = 0 To 4
            writeEndianInt(zeroInt, msxData)
        Next
        writeEndianInt(_msxLength, msxData)
        For cCount As Integer = 0 To 17
            writeEndianInt(zeroInt, msxData)
        Next
        writeEndianInt(_msxRec1Pos, msxData)
        writeEndianInt(_msxRec1Len, msxData)
        writeEndianInt(_msxRec2Pos, msxData)
        writeEndianInt(_msxRec2Len, msxData)
        msxData.Close()

        writeEndianInt(_tinmarker, mskData)     ' tin_marker
        For cCount As Integer = 0 To 4
            writeEndianInt(zeroInt, mskData)
        Next
        writeEndianInt(_mskLength, mskData)
        For cCount As Integer = 0 To 17
            writeEndianInt(zeroInt, mskData)
        Next
        writeEndianInt(_mskRec1Num, mskData)
        writeEndianInt(_mskRec1Len, mskData)
        writeEndianInt(_mskRec1Val, mskData)
        writeEndianInt(_mskRec2Num, mskData)
        writeEndianInt(_mskRec2Len, mskData)
        writeEndianInt(_mskLen, mskData)
        writeEndianInt(_mskStartIndex, mskData)
        writeEndianInt(_mskEndIndex, mskData)
        ' Below - writing mask section
        ' maskList only holds the mask while it is built so it can be written to tmsk.adf
        Dim maskList(0 To _mskLen - 1) As Int32
        Dim tmskBitArr As New System.Collections.BitArray(maskList)
        For t As Integer = 0 To _tList.Count - 1
            tmskBitArr.Set(t, Not _tList(t).inDA)
        Next
        tmskBitArr.CopyTo(maskList, 0)
        For j As Integer = 0 To maskList.Length - 1
            writeEndianInt(maskList(j), mskData)
        Next
        mskData.Close()
    End Sub

    Private Sub writeHull(ByVal tName As String)
        Dim hullFName As String
        hullFName = tName & "/thul.adf"

        Dim hullData As New System.IO.BinaryWriter(System.IO.File.Open(hullFName, IO.FileMode.Create))
        For cCount As Integer = 0 To _hList.Count - 1
            writeEndianInt(_hList(cCount), hullData)
        Next
        hullData.Close()
    End Sub

    ''' <summary>
    ''' BitConverter works in machine byte order, and reversing the bytes gives the opposite order,
    ''' so on a little-endian machine these files are big-endian. At end of stream ReadBytes returns
    ''' fewer bytes and the conversion throws.
    ''' </summary>
    Private Function readEndianInt(ByRef r As System.IO.BinaryReader) As Integer
        Dim tmpArr() As Byte
        tmpArr = r.ReadBytes(4)
        Array.Reverse(tmpArr)
        readEndianInt = BitConverter.ToInt32(tmpArr, 0)
    End Function

    Private Function readEndianSng(ByRef r As System.IO.BinaryReader) As Single
        Dim tmpArr() As Byte
        tmpArr = r.ReadBytes(4)
        Array.Reverse(tmpArr)
        readEndianSng = BitConverter.ToSingle(tmpArr, 0)
    End Function

    Private Function readEndianDbl(ByRef r As System.IO.BinaryReader) As Double
        Dim tmpArr() As Byte
        tmpArr = r.ReadBytes(8)
        Array.Reverse(tmpArr)
        readEndianDbl = BitConverter.ToDouble(tmpArr, 0)
    End Function

    ''' <summary>
    ''' Same reversal as the read helpers, so written files match what they read.
    ''' </summary>
    Private Sub writeEndianInt(ByRef val As Integer, ByRef br As System.IO.BinaryWriter)
        Dim tmpArr() As Byte
        tmpArr = BitConverter.GetBytes(val)
        Array.Reverse(tmpArr)
        br.Write(tmpArr)
    End Sub

    Private Sub writeEndianSng(ByRef val As Single, ByRef br As System.IO.BinaryWriter)
        Dim tmpArr() As Byte
        tmpArr = BitConverter.GetBytes(val)
        Array.Reverse(tmpArr)
        br.Write(tmpArr)
    End Sub

    Private Sub writeEndianDbl(ByRef val As Double, ByRef br As System.IO.BinaryWriter)
        Dim tmpArr() As Byte
        tmpArr = BitConverter.GetBytes(val)
        Array.Reverse(tmpArr)
        br.Write(tmpArr)
    End Sub

End Class
