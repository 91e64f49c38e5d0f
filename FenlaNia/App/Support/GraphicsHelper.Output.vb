Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Geometry

Namespace App.Support
''' <summary>
''' The profile's output graphics: the elements of the chart drawn on the page layout (each named and
''' added to the drawing's group), the lines of the profile drawn along its line on the map, and the
''' grouping of named map graphics. bRefresh redraws the active view after the element is added.
''' </summary>
Partial Module GraphicsHelper

    Public Sub ETS_DrawPolygonInGroup(ByVal pGeometry As IGeometry, ByVal bRefresh As Boolean, ByVal sName As String, ByVal pSymbol As IFillSymbol, ByVal pGroup As IGroupElement)
        Dim pElement As IFillShapeElement = New PolygonElement
        pElement.Symbol = pSymbol
        AddToGroup(pElement, pGeometry, sName, pGroup, bRefresh)
    End Sub

    Public Sub ETS_DrawPolylineInGroup(ByVal pGeometry As IGeometry, ByVal bRefresh As Boolean, ByVal sName As String, ByVal pSymbol As ILineSymbol, ByVal pGroup As IGroupElement)
        Dim pElement As ILineElement = New LineElement
        pElement.Symbol = pSymbol
        AddToGroup(pElement, pGeometry, sName, pGroup, bRefresh)
    End Sub

    Public Sub ETS_DrawTextInGroup(ByVal pPoint As IPoint, ByVal sText As String, ByVal bRefresh As Boolean, ByVal sName As String, ByVal pSymbol As ITextSymbol, ByVal pGroup As IGroupElement)
        Dim pElement As ITextElement = New TextElement
        pElement.Text = sText
        pElement.Symbol = pSymbol
        AddToGroup(pElement, pPoint, sName, pGroup, bRefresh)
    End Sub

    Public Sub ETS_DrawPointInGroup(ByVal pPoint As IPoint, ByVal bRefresh As Boolean, ByVal sName As String, ByVal pSymbol As IMarkerSymbol, ByVal pGroup As IGroupElement)
        Dim pElement As IMarkerElement = New MarkerElement
        pElement.Symbol = pSymbol
        AddToGroup(pElement, pPoint, sName, pGroup, bRefresh)
    End Sub

    Private Sub AddToGroup(ByVal pElement As IElement, ByVal pGeometry As IGeometry, ByVal sName As String, ByVal pGroup As IGroupElement, ByVal bRefresh As Boolean)
        pElement.Geometry = pGeometry
        CType(pElement, IElementProperties).Name = sName
        pGroup.AddElement(pElement)
        If bRefresh Then ActiveDocument().ActiveView.Refresh()
    End Sub

    ''' <summary>
    ''' A line element named sName on the focus map: colour as ARGB, width in points, style the
    ''' index of esriSimpleLineStyle (Solid, Dash, Dot, Dash Dot, Dash Dot Dot, Null).
    ''' </summary>
    Public Sub ETS_DrawPolyline(ByVal pPolyline As IPolyline, ByVal bRefresh As Boolean, ByVal sName As String, ByVal iArgb As Integer, ByVal iWidth As Integer, ByVal iStyle As Integer)
        Dim pMap As IMap = ActiveDocument().FocusMap
        Dim c As Color = Color.FromArgb(iArgb)
        Dim pColor As IRgbColor = New RgbColor
        pColor.Red = c.R
        pColor.Green = c.G
        pColor.Blue = c.B
        Dim pSymbol As ISimpleLineSymbol = New SimpleLineSymbol
        pSymbol.Color = pColor
        pSymbol.Width = iWidth
        pSymbol.Style = CType(iStyle, esriSimpleLineStyle)
        Dim pElement As ILineElement = New LineElement
        pElement.Symbol = pSymbol
        CType(pElement, IElement).Geometry = pPolyline
        CType(pElement, IElementProperties).Name = sName
        CType(pMap, IGraphicsContainer).AddElement(CType(pElement, IElement), 0)
        If bRefresh Then CType(pMap, IActiveView).Refresh()
    End Sub

    ''' <summary>
    ''' Puts the top-level elements whose name is one of sNames into one group named sGroupName, on
    ''' the focus map (bInMap) or the page layout. Nothing happens when none is found.
    ''' </summary>
    Public Sub ETS_GroupGraphicsByName(ByVal sGroupName As String, ByVal sNames As List(Of String), ByVal bInMap As Boolean)
        Dim pGC As IGraphicsContainer = Nothing
        Dim members As List(Of IElement) = TopElements(bInMap, Function(p) sNames.Contains(p.Name), pGC)
        If members.Count = 0 Then Exit Sub
        Dim pGroup As IGroupElement = New GroupElement
        CType(pGroup, IElementProperties).Name = sGroupName
        For Each pElement As IElement In members
            pGC.DeleteElement(pElement)
            pGroup.AddElement(pElement)
        Next
        pGC.AddElement(CType(pGroup, IElement), 0)
        CType(pGC, IActiveView).Refresh()
    End Sub
End Module
End Namespace
