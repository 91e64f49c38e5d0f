Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geometry

Namespace App.Support
''' <summary>
''' Graphics that the tools and the profile window put on the focus map or the page layout.
''' </summary>
Partial Module GraphicsHelper

    Private Function ActiveDocument() As IMxDocument
        Return CType(CType(FenlaNia.ETHelperFunctions.m_App, IApplication).Document, IMxDocument)
    End Function

    ''' <summary>Adds a marker at the point to the focus map's graphics, tagged with its custom property.</summary>
    Public Sub ETS_DrawVisibilitySymbol(ByVal pPoint As IPoint, ByVal sTag As String)
        Dim pMap As IMap = ActiveDocument().FocusMap
        Dim pElement As IElement = New MarkerElement
        pElement.Geometry = pPoint
        CType(pElement, IElementProperties2).CustomProperty = sTag
        CType(pMap, IGraphicsContainer).AddElement(pElement, 0)
        CType(pMap, IActiveView).Refresh()
    End Sub

    ''' <summary>
    ''' Deletes the top-level elements whose name or custom property is sTag, from the focus map
    ''' (bInMap) or from the page layout. The callers all pass False as the last argument.
    ''' </summary>
    Public Sub ETS_DeleteGraphicElements(ByVal sTag As String, ByVal bInMap As Boolean, ByVal bLast As Boolean)
        Dim pGC As IGraphicsContainer = Nothing
        For Each pElement As IElement In TopElements(bInMap, Function(p) p.Name = sTag OrElse (p.CustomProperty IsNot Nothing AndAlso p.CustomProperty.ToString = sTag), pGC)
            pGC.DeleteElement(pElement)
        Next
        CType(pGC, IActiveView).Refresh()
    End Sub

    ''' <summary>The top-level elements of the focus map (bInMap) or the page layout that match; pGC is that container.</summary>
    Private Function TopElements(ByVal bInMap As Boolean, ByVal match As Func(Of IElementProperties, Boolean), ByRef pGC As IGraphicsContainer) As List(Of IElement)
        Dim pDoc As IMxDocument = ActiveDocument()
        pGC = If(bInMap, CType(pDoc.FocusMap, IGraphicsContainer), CType(pDoc.PageLayout, IGraphicsContainer))
        Dim found As New List(Of IElement)
        pGC.Reset()
        Dim pElement As IElement = pGC.Next
        Do Until pElement Is Nothing
            Dim props As IElementProperties = TryCast(pElement, IElementProperties)
            If props IsNot Nothing AndAlso match(props) Then found.Add(pElement)
            pElement = pGC.Next
        Loop
        Return found
    End Function

    ''' <summary>
    ''' Shows a chart station on the map: a marker tagged sTag where the station lies along the
    ''' profile window's line, in place of the last one.
    ''' </summary>
    Public Sub ShowStationOnMap(ByVal eType As CoreHolder.TiposGeometria, ByVal dStation As Double, ByVal sTag As String)
        If eType <> CoreHolder.TiposGeometria.pPolyline OrElse CoreHolder.g_frmParent Is Nothing Then Exit Sub
        Dim pLine As IPolyline = CoreHolder.g_frmParent.ProfileLine
        If pLine Is Nothing Then Exit Sub
        Dim pPoint As IPoint = New Point
        pLine.QueryPoint(esriSegmentExtension.esriNoExtension, dStation, False, pPoint)
        ETS_DeleteGraphicElements(sTag, True, False)
        ETS_DrawVisibilitySymbol(pPoint, sTag)
    End Sub
End Module
End Namespace
