' A plain stand-in for the host program (ArcMap): the drawing of the map's graphic elements, all in
' this one place. Today an element is drawn by its geometry (point, polyline, polygon, envelope's
' outline); a later element kind (text, marker, group, ...) gets its own branch in DrawElement.
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geometry

Partial Friend Class MapPanel

    ''' <summary>The map's graphic elements in drawing order, over the layers.</summary>
    Private Sub DrawElements(ByVal g As Graphics)
        For Each el In m_map.Elements.ToList()
            Try
                DrawElement(g, el)
            Catch ex As Exception
                If Report IsNot Nothing Then Report("Drawing an element: " & Extension.Describe(ex))
            End Try
        Next
    End Sub

    ''' <summary>One element, plainly: its geometry in black.</summary>
    Private Sub DrawElement(ByVal g As Graphics, ByVal el As IElement)
        Dim shape = el.Geometry
        If TypeOf shape Is IEnvelope Then
            Dim e = CType(shape, IEnvelope)
            Dim a = Transformation.FromMap(e.XMin, e.YMax), b = Transformation.FromMap(e.XMax, e.YMin)
            g.DrawRectangle(Pens.Black, a.X, a.Y, b.X - a.X, b.Y - a.Y)
        Else
            DrawShape(g, shape, Color.Black)
        End If
    End Sub
End Class
