''' <summary>
''' A TIN face, reached through one of its three halfedges. inDA is True when the triangle lies
''' in the data area, not against the four bounding vertices. A triangle is in the data area
''' unless the mask says otherwise, and the mask covers only the triangles below its end index.
''' </summary>
Public Class clsTriangle
    Public he As clsHEdge
    Public inDA As Boolean = True

    ''' <summary>
    ''' The centre of the circle through the triangle's three vertices (1-based numbers into vList).
    ''' </summary>
    Public Sub getCircumcenter(ByVal vList As List(Of clsVertex), ByRef px As Double, ByRef py As Double)
        Dim a As clsVertex = vList(he.v2 - 1)
        Dim b As clsVertex = vList(he.nextHE.v2 - 1)
        Dim c As clsVertex = vList(he.nextHE.nextHE.v2 - 1)
        Dim bx As Double = b.x - a.x, by As Double = b.y - a.y
        Dim cx As Double = c.x - a.x, cy As Double = c.y - a.y
        Dim d As Double = 2.0# * (bx * cy - by * cx)
        Dim b2 As Double = bx * bx + by * by, c2 As Double = cx * cx + cy * cy
        px = a.x + (cy * b2 - by * c2) / d
        py = a.y + (bx * c2 - cx * b2) / d
    End Sub
End Class
