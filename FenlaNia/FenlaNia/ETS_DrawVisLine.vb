' An ArcMap tool lets the user drag a line on the focus map to set both ends of a visibility
' profile. OnClick caches the focus map's view and display transformation, which the mouse
' handlers need, so it has to run before any drag. Mouse down starts a rubber-band feedback line
' and records the start point, mouse move stretches it, and mouse up checks the surface
' resolution, replaces the tagged start and end markers, stores both points in CoreHolder and asks
' ProfileGeometry to draw a 3D profile. The Enabled getter also hooks the focus map's basic
' graphics layer, so deleting or moving a tagged marker later clears or updates the shared point
' and refreshes the open profile form.
Imports System.Runtime.InteropServices
Imports stdole
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.Geoprocessing
Imports App.Support

Namespace FenlaNia
	<ComClass(ETS_DrawVisLine.ClassId, ETS_DrawVisLine.InterfaceId, ETS_DrawVisLine.EventsId), _
	ProgId("FenlaNia.ETS_DrawVisLine")> _
	Public NotInheritable Class ETS_DrawVisLine
		Inherits BaseTool

		''' <summary>
		''' COM class, interface and events identifiers fed to the ComClass attribute; changing them
		''' makes the tool register as a different COM component.
		''' </summary>
		Public Const ClassId As String = "744FC2D5-9403-406e-B3D4-8D2F09335A97"
		Public Const InterfaceId As String = "EDCD6BDE-C779-482c-8857-56BB3D2FC45E"
		Public Const EventsId As String = "7EA138CA-335A-400b-AA3F-B8C04888568C"

		''' <summary>
		''' Application, document and map references are re-read from ETHelperFunctions.m_App on
		''' each mouse down rather than kept from OnClick.
		''' </summary>
		Dim m_app As IApplication
		Dim m_doc As IMxDocument
		Dim m_map As IMap
		''' <summary>
		''' Holds the result of the last Enabled poll and also seeds the base class's enabled flag
		''' in OnCreate.
		''' </summary>
		Private m_bEnabled As Boolean = True
		Private m_pActiveView As IActiveView
		''' <summary>
		''' Captured in OnClick and used by all three mouse handlers to turn screen pixels into map
		''' coordinates.
		''' </summary>
		Private m_pDisplayTransformation As IDisplayTransformation
		''' <summary>
		''' Set only between mouse down and mouse up, so OnMouseMove treats a non-Nothing value as a
		''' drag in progress.
		''' </summary>
		Private m_pLineFeedback As INewLineFeedback
        Private m_StartPoint As IPoint
        Private m_endpoint As IPoint
        ''' <summary>
        ''' Assigning this WithEvents field attaches the ElementDeleted and ElementUpdated handlers
        ''' below to whatever object it refers to.
        ''' </summary>
        Private WithEvents m_pGraphicsContainerEvents As IGraphicsContainerEvents_Event

        ''' <summary>
        ''' Sets the command's caption, tooltip, category, help and bitmap from shared resources; if
        ''' the custom cursor can't be built, the error is logged and the tool is still created
        ''' without it.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            MyBase.m_category = GlobalStrings.ET_CommandCategory
            MyBase.m_caption = GlobalStrings.seVisibility_Line_Caption
            MyBase.m_message = GlobalStrings.seVisibility_Line_Caption
            MyBase.m_toolTip = GlobalStrings.seVisibility_Line_Caption
            MyBase.m_name = GlobalStrings.seVisibility_Line
            MyBase.m_helpID = 1054
            MyBase.m_helpFile = ETLHelpFile
            MyBase.m_bitmap = EmbeddedResources.draw_VisTool

            Try

                ' The cursor is read from embedded resource bytes through a memory stream.
                Me.m_cursor = New Cursor(New IO.MemoryStream(EmbeddedResources.cursorProfile))

            Catch ex As Exception
                Dim msg As String = ex.Message & GeoHelpers.ET_GetVerString()
                Dim msgTitle As String = GlobalStrings.ModuleTitle
                Dim msgAppender As Boolean = False
                Dim resultMsg As Boolean = LogWriter.ET_WriteLogEntry(msg, msgTitle, msgAppender)

            End Try


        End Sub

        ''' <summary>
        ''' Called by COM registration; both register and unregister route to MxCommands using the
        ''' class's CLSID key, and ComVisible(False) keeps them off the COM interface.
        ''' </summary>
        <ComRegisterFunction(), ComVisible(False)> _
        Public Shared Sub RegisterFunction(ByVal registerType As Type)
            ' Required for ArcGIS Component Category Registrar support
            ArcGISCategoryRegistration(registerType)
        End Sub

        <ComUnregisterFunction(), ComVisible(False)> _
        Public Shared Sub UnregisterFunction(ByVal registerType As Type)
            ' Required for ArcGIS Component Category Unregistrar support
            ArcGISCategoryUnregistration(registerType)
        End Sub

        Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
            ' The tripled braces escape to literal braces around the GUID, giving a key such as
            ' HKEY_CLASSES_ROOT\CLSID\{744FC2D5-...}.
            Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
            MxCommands.Register(regKey)

        End Sub
        Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
            Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
            MxCommands.Unregister(regKey)
        End Sub

        ''' <summary>
        ''' Stores the ArcMap application in the shared ETHelperFunctions.m_App, which Enabled,
        ''' OnClick and the mouse handlers read later; a hook that isn't an IMxApplication disables
        ''' the tool, and a Nothing hook leaves the enabled state as it was.
        ''' </summary>
        Public Overrides Sub OnCreate(ByVal hook As Object)
            Try

                If hook Is Nothing Then
                    Exit Sub
                Else
                    ' Test if the hook is a reference to the ArcMap application
                    If TypeOf hook Is IMxApplication Then
                        ' Hook is a reference the Application object
                        Dim app As IMxApplication = TryCast(hook, IMxApplication)
                        If app Is Nothing Then
                            Exit Sub
                        Else
                            ETHelperFunctions.m_App = CType(hook, IMxApplication)
                            MyBase.m_enabled = m_bEnabled
                        End If
                    Else
                        ' Hook is not a reference to the application
                        MyBase.m_enabled = False
                    End If
                End If

            Catch ex As Exception
                Dim msg As String = ex.Message & GeoHelpers.ET_GetVerString()
                Dim msgTitle As String = GlobalStrings.seVisibility_Line_OnCreate
                Dim msgAppender As Boolean = False
                Dim resultMsg As Boolean = LogWriter.ET_WriteLogEntry(msg, msgTitle, msgAppender)

            End Try

        End Sub

        ''' <summary>
        ''' Enabled only when the active view is a map rather than a layout, an active surface layer
        ''' is named and isn't a "Raster Layer", and the parent profile form is absent, disposed or
        ''' showing the 3D display type; for example, a named surface with the form open in another
        ''' display type gives False.
        ''' </summary>
        Public Overrides ReadOnly Property Enabled() As Boolean
            Get

                Dim pApplication As IApplication = CType(ETHelperFunctions.m_App, IApplication)
                Dim pMxDoc As IMxDocument = CType(pApplication.Document, IMxDocument)
                Dim pActiveView As IActiveView = pMxDoc.ActiveView
                If TypeOf (pActiveView) Is IMap Then

                    If Not CoreHolder.g_strActiveLayer = String.Empty Then
                        If LayerQueries.ET_SurfaceLayerType(CoreHolder.g_strActiveLayer) = "Raster Layer" Then
                            m_bEnabled = False
                        ElseIf CoreHolder.g_frmParent Is Nothing Then
                            m_bEnabled = True
                        ElseIf CoreHolder.g_frmParent.IsDisposed Then
                            m_bEnabled = True
                        ElseIf CoreHolder.g_frmParent.DisplayType = GlobalStrings.g_fprofile_strDisplayType_3D Then
                            m_bEnabled = True
                        Else
                            m_bEnabled = False
                        End If
                    Else
                        m_bEnabled = False
                    End If


                Else
                    m_bEnabled = False
                End If
                ' Runs on every poll whatever the result; reassigning a WithEvents field unhooks
                ' the previous graphics layer and hooks the current focus map's, so switching the
                ' focus map moves the subscription with it.
                m_pGraphicsContainerEvents = CType(pMxDoc.FocusMap.BasicGraphicsLayer, ESRI.ArcGIS.Carto.IGraphicsContainerEvents_Event)

                Return m_bEnabled

            End Get
        End Property

        ''' <summary>
        ''' Caches the focus map, not the document's active view, as the view whose screen display
        ''' and transformation the drag uses.
        ''' </summary>
        Public Overrides Sub OnClick()
            Try
                m_app = CType(ETHelperFunctions.m_App, IApplication)
                m_doc = CType(m_app.Document, IMxDocument)
                m_pActiveView = CType(m_doc.FocusMap, IActiveView)
                m_pDisplayTransformation = m_pActiveView.ScreenDisplay.DisplayTransformation


            Catch ex As Exception
                Dim UserResponse As MsgBoxResult = MsgBox(GlobalStrings.msg_error & ex.Message)
                Dim msg As String = ex.Message & GeoHelpers.ET_GetVerString()
                Dim msgTitle As String = GlobalStrings.seVisibility_Line_OnClick
                Dim msgAppender As Boolean = False
                Dim resultMsg As Boolean = LogWriter.ET_WriteLogEntry(msg, msgTitle, msgAppender)
            Finally
                GeoHelpers.ET_ReleaseObject(CObj(m_doc))

            End Try

        End Sub

        ''' <summary>
        ''' Starts a drag: the feedback line is drawn on the cached view's screen display, so if
        ''' OnClick hasn't run yet this throws and the error is shown and logged.
        ''' </summary>
        Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, _
                                 ByVal X As Integer, ByVal Y As Integer)

            m_app = CType(ETHelperFunctions.m_App, IApplication)
            m_doc = CType(m_app.Document, IMxDocument)
            m_map = m_doc.FocusMap

            Dim pRubberLine As IRubberBand
            pRubberLine = New RubberLine


            Try
                m_pLineFeedback = New NewLineFeedback
                m_pLineFeedback.Display = m_pActiveView.ScreenDisplay
                m_pLineFeedback.Start(m_pDisplayTransformation.ToMapPoint(X, Y))

                ' The start point is converted again and given the map's spatial reference before
                ' being kept for mouse up.
                m_StartPoint = m_pDisplayTransformation.ToMapPoint(X, Y)
                m_StartPoint.SpatialReference = m_map.SpatialReference

            Catch ex As Exception
                Dim UserResponse As MsgBoxResult = MsgBox(GlobalStrings.msg_error & ex.Message)
                Dim msg As String = ex.Message & GeoHelpers.ET_GetVerString()
                Dim msgTitle As String = GlobalStrings.seVisibility_Line_OnMouseDown
                Dim msgAppender As Boolean = False
                Dim resultMsg As Boolean = LogWriter.ET_WriteLogEntry(msg, msgTitle, msgAppender)
            Finally
                GeoHelpers.ET_ReleaseObject(CObj(m_doc))

            End Try

        End Sub

        ''' <summary>
        ''' Mouse moves with no drag in progress, such as hovering before a press or after a
        ''' release, are ignored.
        ''' </summary>
        Public Overrides Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, _
                                 ByVal X As Integer, ByVal Y As Integer)

            Try
                If m_pLineFeedback Is Nothing Then
                    Exit Sub
                End If
                m_pLineFeedback.MoveTo(m_pDisplayTransformation.ToMapPoint(X, Y))

            Catch ex As Exception
                Dim UserResponse As MsgBoxResult = MsgBox(GlobalStrings.msg_error & ex.Message)
                Dim msg As String = ex.Message & GeoHelpers.ET_GetVerString()
                Dim msgTitle As String = GlobalStrings.seVisibility_Line_OnMouseMove
                Dim msgAppender As Boolean = False
                Dim resultMsg As Boolean = LogWriter.ET_WriteLogEntry(msg, msgTitle, msgAppender)
            End Try
        End Sub

        ''' <summary>
        ''' Ends the drag: the feedback is stopped and cleared first, so later moves are ignored
        ''' even if a check below exits early.
        ''' </summary>
        Public Overrides Sub OnMouseUp(ByVal Button As Integer, ByVal Shift As Integer, _
                                 ByVal X As Integer, ByVal Y As Integer)

            Try

                Dim pFeedbackLine As IPolyline
                m_pLineFeedback.MoveTo(m_pDisplayTransformation.ToMapPoint(X, Y))
                pFeedbackLine = m_pLineFeedback.Stop()
                m_pLineFeedback = Nothing

                ' If the active layer reports NO_DATA at the start point, the user is warned and
                ' nothing is stored or redrawn.
                Dim resolution As Double = ProfileGeometry.ET_GfenlaNiaHorizontalResolution(CoreHolder.g_strActiveLayer, m_StartPoint)
                If resolution = ProfileGeometry.NO_DATA Then
                    Dim UserResponse As MsgBoxResult = MsgBox(GlobalStrings.ET_InvalidResolutionString, MsgBoxStyle.Critical)
                    Exit Sub
                End If



                'create a new polyline with start and observation points
                m_endpoint = m_pDisplayTransformation.ToMapPoint(X, Y)
                m_endpoint.SpatialReference = m_map.SpatialReference
                Dim pProfileLine As IPolyline
                pProfileLine = New Polyline
                pProfileLine.FromPoint = m_StartPoint
                pProfileLine.ToPoint = m_endpoint
                ' A click without a drag gives a zero-length line, which exits here before the old
                ' markers are deleted, so the previous start, end and profile stay as they were.
                If Not pProfileLine Is Nothing Then
                    If pProfileLine.Length > 0 Then
                        ' Old tagged markers are removed before the shared points are set, so if a
                        ' deletion raises ElementDeleted, its handler's clearing of the points
                        ' can't wipe out the new values assigned after it.
                        GraphicsHelper.ETS_DeleteGraphicElements(GlobalStrings.embStartPointCustomProperty, True, False)
                        GraphicsHelper.ETS_DeleteGraphicElements(GlobalStrings.embEndPointCustomProperty, True, False)

                        'redraw observation points
                        CoreHolder.RasterStartPoint = m_StartPoint
                        CoreHolder.RasterEndPoint = m_endpoint

                        ' Markers are drawn with the same custom-property tags that the graphics
                        ' event handlers match on.
                        GraphicsHelper.ETS_DrawVisibilitySymbol(CoreHolder.RasterStartPoint, GlobalStrings.embStartPointCustomProperty)
                        GraphicsHelper.ETS_DrawVisibilitySymbol(CoreHolder.RasterEndPoint, GlobalStrings.embEndPointCustomProperty)

                    Else
                        Exit Sub
                    End If

                Else
                    Exit Sub
                End If

                ' The profile is drawn from the new start-to-end line in the 3D display type.
                ProfileGeometry.ET_DrawProfile(pProfileLine, GlobalStrings.g_fprofile_strDisplayType_3D)

            Catch ex As Exception
                Dim UserResponse As MsgBoxResult = MsgBox(GlobalStrings.msg_error & ex.Message)
                Dim msg As String = ex.Message & GeoHelpers.ET_GetVerString()
                Dim msgTitle As String = GlobalStrings.seVisibility_Line_OnMouseUp
                Dim msgAppender As Boolean = False
                Dim resultMsg As Boolean = LogWriter.ET_WriteLogEntry(msg, msgTitle, msgAppender)
            End Try

        End Sub

        ''' <summary>
        ''' Reads the deleted element's custom property as its tag; untagged elements and other tags
        ''' have no effect, while a start or end tag clears the matching shared point so
        ''' ET_DrawProfile no longer uses it.
        ''' </summary>
        Private Sub m_pGraphicsContainerEvents_ElementDeleted(ByVal element As ESRI.ArcGIS.Carto.IElement) Handles m_pGraphicsContainerEvents.ElementDeleted
            Try

                Dim eProperties As ESRI.ArcGIS.Carto.IElementProperties2 = CType(element, ESRI.ArcGIS.Carto.IElementProperties2)
                Dim tagName As String
                Dim resultObj As Object

                resultObj = eProperties.CustomProperty
                If resultObj Is Nothing Then
                    Exit Sub
                Else
                    tagName = resultObj.ToString

                    Select Case tagName
                        Case GlobalStrings.embStartPointCustomProperty
                            CoreHolder.RasterStartPoint = Nothing
                        Case GlobalStrings.embEndPointCustomProperty
                            CoreHolder.RasterEndPoint = Nothing
                    End Select
                End If


            Catch ex As Exception
                Dim msg As String = ex.Message & GeoHelpers.ET_GetVerString()
                Dim msgTitle As String = GlobalStrings.seVisibility_Line_PointDeleted
                Dim msgAppender As Boolean = False
                Dim resultMsg As Boolean = LogWriter.ET_WriteLogEntry(msg, msgTitle, msgAppender)
            End Try

        End Sub

        ''' <summary>
        ''' When a tagged marker is moved, its new geometry replaces the matching shared point and
        ''' the profile is rebuilt; for example, dragging the end marker sets RasterEndPoint and
        ''' redraws from the current start to the new end.
        ''' </summary>
        Private Sub m_pGraphicsContainerEvents_ElementUpdated(ByVal element As ESRI.ArcGIS.Carto.IElement) Handles m_pGraphicsContainerEvents.ElementUpdated
            Try
                Dim eProperties As ESRI.ArcGIS.Carto.IElementProperties2 = CType(element, ESRI.ArcGIS.Carto.IElementProperties2)
                Dim tagName As String
                Dim resultObj As Object

                resultObj = eProperties.CustomProperty
                If resultObj Is Nothing Then
                    Exit Sub
                Else
                    tagName = resultObj.ToString
                    If tagName = GlobalStrings.embStartPointCustomProperty Then
                        CoreHolder.RasterStartPoint = CType(element.Geometry, IPoint)
                        ET_DrawProfile()
                    ElseIf tagName = GlobalStrings.embEndPointCustomProperty Then
                        CoreHolder.RasterEndPoint = CType(element.Geometry, IPoint)
                        ET_DrawProfile()
                    End If
                End If


            Catch ex As Exception
                Dim msg As String = ex.Message & GeoHelpers.ET_GetVerString()
                Dim msgTitle As String = GlobalStrings.seVisibility_Line_PointChanged
                Dim msgAppender As Boolean = False
                Dim resultMsg As Boolean = LogWriter.ET_WriteLogEntry(msg, msgTitle, msgAppender)
            End Try

        End Sub

        ''' <summary>
        ''' Refreshes the open parent form with a line between the two shared points; it does
        ''' nothing unless both points are set, the line has length above zero and the form isn't
        ''' disposed.
        ''' </summary>
        Private Sub ET_DrawProfile()
            Try
                If Not (CoreHolder.RasterStartPoint Is Nothing) And Not (CoreHolder.RasterEndPoint Is Nothing) Then
                    Dim pProfileLine As IPolyline
                    pProfileLine = New Polyline
                    pProfileLine.FromPoint = CoreHolder.RasterStartPoint
                    pProfileLine.ToPoint = CoreHolder.RasterEndPoint
                    If Not (pProfileLine Is Nothing) Then
                        If pProfileLine.Length > 0 Then
                            ' If g_frmParent is Nothing, reading IsDisposed throws and the
                            ' exception is logged.
                            If CoreHolder.g_frmParent.IsDisposed Then
                            Else
                                CoreHolder.g_frmParent.newVisibilityProfile(pProfileLine)
                            End If
                        End If
                    End If

                End If

            Catch ex As Exception
                Dim msg As String = ex.Message & GeoHelpers.ET_GetVerString()
                Dim msgTitle As String = GlobalStrings.seVisibility_Line_DrawProfile
                Dim msgAppender As Boolean = False
                Dim resultMsg As Boolean = LogWriter.ET_WriteLogEntry(msg, msgTitle, msgAppender)
            End Try

        End Sub

    End Class

End Namespace
