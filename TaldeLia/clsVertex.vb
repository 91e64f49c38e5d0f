''' <summary>
''' A TIN node: its position, its elevation (stored as 4 bytes in tnz.adf), one halfedge that
''' arrives at it, and whether it lies on the hull.
''' </summary>
Public Class clsVertex
    Public x As Double
    Public y As Double
    Public z As Single
    Public he As clsHEdge
    Public bHull As Boolean

    Public Sub New(ByVal x As Double, ByVal y As Double, ByVal z As Single)
        Me.x = x
        Me.y = y
        Me.z = z
    End Sub
End Class
