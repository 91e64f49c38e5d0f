' A plain stand-in for the host program (ArcMap): the layout view. While the document's active view
' is the page layout, the map window shows the page (its sheet and the map frame's outline) with the
' layout's graphic elements, in page units scaled to fit the window.
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geometry

Partial Friend Class MapPanel
    ''' <summary>The page layout shown instead of the map (Nothing: the data view).</summary>
    Public Layout As PageLayout

    ''' <summary>The page and the layout's elements, with a margin.</summary>
    Private Function LayoutExtent() As IEnvelope
        Dim e As New Envelope
        Dim page = Layout.Extent
        e.PutCoords(page.XMin, page.YMin, page.XMax, page.YMax)
        For Each el In Layout.Elements
            Dim x = ElementExtent(el)
            If x IsNot Nothing AndAlso Not x.IsEmpty Then e.Union(x)
        Next
        Dim m = Math.Max(e.Width, e.Height) * 0.03
        e.PutCoords(e.XMin - m, e.YMin - m, e.XMax + m, e.YMax + m)
        Return e
    End Function

    Private Function ElementExtent(ByVal el As IElement) As IEnvelope
        If TypeOf el Is GroupElement Then
            Dim e As New Envelope
            For Each child In CType(el, GroupElement).Elements
                Dim x = ElementExtent(child)
                If x IsNot Nothing AndAlso Not x.IsEmpty Then e.Union(x)
            Next
            Return e
        End If
        Return If(el.Geometry Is Nothing, Nothing, el.Geometry.Envelope)
    End Function

    ''' <summary>The sheet (white on grey, with a shadow) and the map frames' outlines.</summary>
    Private Sub PaintPage(ByVal g As Graphics)
        g.Clear(Color.Gainsboro)
        Dim p = Layout.Extent
        Dim a = Transformation.FromMap(p.XMin, p.YMax), b = Transformation.FromMap(p.XMax, p.YMin)
        g.FillRectangle(Brushes.DimGray, a.X + 4, a.Y + 4, b.X - a.X, b.Y - a.Y)
        g.FillRectangle(Brushes.White, a.X, a.Y, b.X - a.X, b.Y - a.Y)
        For Each f In Layout.Frames
            Dim r = f.Bounds()
            Dim c = Transformation.FromMap(r.XMin, r.YMax), d = Transformation.FromMap(r.XMax, r.YMin)
            g.DrawRectangle(Pens.Gray, c.X, c.Y, d.X - c.X, d.Y - c.Y)
        Next
    End Sub
End Class
