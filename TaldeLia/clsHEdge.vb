''' <summary>
''' A halfedge of a TIN triangle. v2 is the 1-based number of the vertex it arrives at; nextHE
''' runs round its triangle and twinHE is the halfedge across the edge (Nothing on the outside).
''' index is the edge code written to tedg.adf (triangle * 3 + 1..3).
''' </summary>
Public Class clsHEdge
    Public v2 As Integer
    Public nextHE As clsHEdge
    Public twinHE As clsHEdge
    Public triangle As clsTriangle
    Public index As Integer

    Public Sub New(ByVal fromVertex As Integer, ByVal toVertex As Integer)
        v2 = toVertex
    End Sub
End Class
