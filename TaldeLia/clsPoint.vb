''' <summary>
''' A corner of a Thiessen polygon. z is a flag: 0 inside the window, -1 outside, 1 to 4 the
''' window side the point was clipped to.
''' </summary>
Public Class clsPoint
    Public x As Double
    Public y As Double
    Public z As Double

    Public Sub New(ByVal x As Double, ByVal y As Double, ByVal z As Double)
        Me.x = x
        Me.y = y
        Me.z = z
    End Sub
End Class
