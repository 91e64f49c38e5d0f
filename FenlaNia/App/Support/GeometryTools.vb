Imports ESRI.ArcGIS.Geometry

Namespace App.Support
''' <summary>Constructions on map geometry for the profile's output.</summary>
Module GeometryTools

    ''' <summary>
    ''' A line from pBase at right angles to the direction pBase → pToward, dLength long, on the
    ''' sLeftRight side ("Left" or "Right") seen looking along that direction; a negative length
    ''' goes to the other side. Its ToPoint is the offset end. bFromBase: the callers all pass True
    ''' (the line starts at pBase); it is not read.
    ''' </summary>
    Public Function ET_PerpLine(ByVal pBase As IPoint, ByVal pToward As IPoint, ByVal sLeftRight As String, ByVal dLength As Double, ByVal bFromBase As Boolean) As IPolyline
        Dim dx As Double = pToward.X - pBase.X
        Dim dy As Double = pToward.Y - pBase.Y
        Dim d As Double = Math.Sqrt(dx * dx + dy * dy)
        If d > 0 Then
            dx = dx / d
            dy = dy / d
        End If
        ' The left normal of (dx, dy) is (-dy, dx); the right one is (dy, -dx).
        Dim sign As Double = If(sLeftRight = "Right", -1.0, 1.0)
        Dim pEnd As IPoint = New Point
        pEnd.PutCoords(pBase.X - sign * dy * dLength, pBase.Y + sign * dx * dLength)
        Dim pLine As IPolyline = New Polyline
        pLine.FromPoint = pBase
        pLine.ToPoint = pEnd
        pLine.SpatialReference = pBase.SpatialReference
        Return pLine
    End Function
End Module
End Namespace
