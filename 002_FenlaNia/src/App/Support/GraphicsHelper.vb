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
        Dim pDoc As IMxDocument = ActiveDocument()
        Dim pGC As IGraphicsContainer = If(bInMap, CType(pDoc.FocusMap, IGraphicsContainer), CType(pDoc.PageLayout, IGraphicsContainer))
        Dim found As New List(Of IElement)
        pGC.Reset()
        Dim pElement As IElement = pGC.Next
        Do Until pElement Is Nothing
            Dim props As IElementProperties = TryCast(pElement, IElementProperties)
            If props IsNot Nothing AndAlso (props.Name = sTag OrElse (props.CustomProperty IsNot Nothing AndAlso props.CustomProperty.ToString = sTag)) Then found.Add(pElement)
            pElement = pGC.Next
        Loop
        For Each pElement In found
            pGC.DeleteElement(pElement)
        Next
        CType(pGC, IActiveView).Refresh()
    End Sub

    ''' <summary>
    ''' Shows a chart station on the map: a marker tagged sTag where the station lies along the
    ''' profile window's line, in place of the last one.
    ''' </summary>
    Public Sub CallPages(ByVal eType As CoreHolder.TiposGeometria, ByVal dStation As Double, ByVal sTag As String)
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
