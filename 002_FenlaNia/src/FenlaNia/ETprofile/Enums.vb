Namespace FenlaNia.ETprofile
    ''' <summary>How a chart area is filled.</summary>
    Public Enum fillType
        Solid
        Hatch
        Gradient
        None
    End Enum

    ''' <summary>The marker shapes of profile points.</summary>
    Public Enum symbolType
        Circle
        Square
        Diamond
        Cross
        XCross
        Plus
        Star
        Triangle
        TriangleDown
    End Enum

    ''' <summary>Label placements that are not a position 1-9: shown while the mouse is over the point.</summary>
    Public Enum esriLabelType
        MouseOver
    End Enum
End Namespace
