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

    ''' <summary>The default label placement of the chart's series: above right of the point, where a
    ''' label under the mouse pointer would sit (position 3 of the 1-9 grid, anchored at a line's
    ''' start), so the chart and the layout place it alike.</summary>
    Public Enum esriLabelType
        MouseOver = 3
    End Enum
End Namespace
