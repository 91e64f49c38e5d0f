' An ArcMap tool places the observer, or start, point of a visibility profile with a single click
' on the focus map. Mouse down turns the click into map coordinates, checks the surface resolution
' there, swaps the tagged start marker for a new one and stores the point in
' CoreHolder.RasterStartPoint. If an end point is already stored in CoreHolder, for example by the
' line tool, it then draws a 3D profile between the two. It uses the same start-marker tag and
' shared CoreHolder points as ETS_DrawVisLine, but it doesn't subscribe to graphics events itself.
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

Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.DataSourcesFile
Imports App.Support

Namespace FenlaNia
    <ComClass(ETS_DrawVisObserver.ClassId, ETS_DrawVisObserver.InterfaceId, ETS_DrawVisObserver.EventsId), _
    ProgId("FenlaNia.ETS_DrawVisObserver")> _
    Public NotInheritable Class ETS_DrawVisObserver
        Inherits BaseTool

        ''' <summary>
        ''' COM class, interface and events identifiers fed to the ComClass attribute; changing them
        ''' makes the tool register as a different COM component.
        ''' </summary>
        Public Const ClassId As String = "D17A402D-739E-4fb7-9703-C10543F2BB73"
        Public Const InterfaceId As String = "B79A2CF8-60AE-4163-81A5-E7CB1B83D6D5"
        Public Const EventsId As String = "E0B71CA8-6FBE-4420-BB2C-D9FD50E5DD85"

        ''' <summary>
        ''' Application, document, map and view references are refreshed on each Enabled poll and
        ''' mouse down.
        ''' </summary>
        Dim m_app As IApplication
        Dim m_doc As IMxDocument
        Dim m_map As IMap
        Private m_bEnabled As Boolean = True
        Private m_pActiveView As IActiveView

        ''' <summary>
        ''' Sets the command's caption, tooltip, category, help and bitmap; a failure to build the
        ''' embedded observer cursor is logged and the tool is created without it.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            MyBase.m_category = GlobalStrings.ET_CommandCategory
            MyBase.m_caption = GlobalStrings.seSetVisibilityObserver_Caption
            MyBase.m_message = GlobalStrings.seSetVisibilityObserver_Caption
            MyBase.m_toolTip = GlobalStrings.seSetVisibilityObserver_Caption
            MyBase.m_name = GlobalStrings.seVisibilityObserver
            MyBase.m_helpID = 1054
            MyBase.m_helpFile = ETLHelpFile
            MyBase.m_bitmap = EmbeddedResources.visObserver


            Try

                Me.m_cursor = New Cursor(New IO.MemoryStream(EmbeddedResources.cursorObserver))

            Catch ex As Exception
                Dim msg As String = ex.Message & GeoHelpers.ET_GetVerString()
                Dim msgTitle As String = GlobalStrings.seVisibility_Observer_NewClass
                Dim msgAppender As Boolean = False
                Dim resultMsg As Boolean = LogWriter.ET_WriteLogEntry(msg, msgTitle, msgAppender)

            End Try

        End Sub

        ''' <summary>
        ''' Called by COM registration; register and unregister both go through MxCommands under the
        ''' class's CLSID key.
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
            ' The tripled braces escape to literal braces, so the key ends in the GUID wrapped in
            ' {}.
            Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
            MxCommands.Register(regKey)

        End Sub
        Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
            Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
            MxCommands.Unregister(regKey)
        End Sub

        ''' <summary>
        ''' Stores the ArcMap application in the shared ETHelperFunctions.m_App for later use; a
        ''' hook that isn't an IMxApplication disables the tool.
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
                Dim msgTitle As String = GlobalStrings.seVisibility_Observer_OnCreate
                Dim msgAppender As Boolean = False
                Dim resultMsg As Boolean = LogWriter.ET_WriteLogEntry(msg, msgTitle, msgAppender)
            End Try

        End Sub

        ''' <summary>
        ''' Uses the same conditions as the line tool: a map view, a named active surface that isn't
        ''' a "Raster Layer", and a parent form that is absent, disposed or in the 3D display type.
        ''' </summary>
        Public Overrides ReadOnly Property Enabled() As Boolean
            Get
                m_app = CType(ETHelperFunctions.m_App, IApplication)
                m_doc = CType(m_app.Document, IMxDocument)
                m_pActiveView = m_doc.ActiveView
                If TypeOf (m_pActiveView) Is IMap Then
                    If Not CoreHolder.g_strActiveLayer = String.Empty Then
                        If LayerQueries.ET_SurfaceLayerType(CoreHolder.g_strActiveLayer) = "Raster Layer" Then
                            m_bEnabled = False
                        ElseIf CoreHolder.g_frmParent Is Nothing Then
                            m_bEnabled = True
                        Else
                            If CoreHolder.g_frmParent.IsDisposed Then
                                m_bEnabled = True
                            Else
                                If CoreHolder.g_frmParent.DisplayType = GlobalStrings.g_fprofile_strDisplayType_3D Then
                                    m_bEnabled = True
                                Else
                                    m_bEnabled = False
                                End If
                            End If

                        End If
                    Else
                        m_bEnabled = False
                    End If
                Else
                    m_bEnabled = False
                End If
                Return m_bEnabled
            End Get

        End Property

        ''' <summary>
        ''' Caches the focus map as the active view; OnMouseDown fetches its own view again, so
        ''' placing a point doesn't depend on this step.
        ''' </summary>
        Public Overrides Sub OnClick()
            Try
                m_app = CType(ETHelperFunctions.m_App, IApplication)
                m_doc = CType(m_app.Document, IMxDocument)
                m_pActiveView = CType(m_doc.FocusMap, IActiveView)

            Catch ex As Exception
                Dim UserResponse As MsgBoxResult = MsgBox(GlobalStrings.msg_error & ex.Message)
                Dim msg As String = ex.Message & GeoHelpers.ET_GetVerString()
                Dim msgTitle As String = GlobalStrings.seVisibility_Observer_OnClick
                Dim msgAppender As Boolean = False
                Dim resultMsg As Boolean = LogWriter.ET_WriteLogEntry(msg, msgTitle, msgAppender)
            Finally
                GeoHelpers.ET_ReleaseObject(CObj(m_doc))

            End Try

        End Sub

        ''' <summary>
        ''' Each click re-reads the document's focus map and its display transformation, so the
        ''' point lands in the map's current coordinates.
        ''' </summary>
        Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, _
                                 ByVal X As Integer, ByVal Y As Integer)

            Try

                m_app = CType(ETHelperFunctions.m_App, IApplication)
                m_doc = CType(m_app.Document, IMxDocument)
                m_map = m_doc.FocusMap

                m_pActiveView = CType(m_map, IActiveView)
                Dim pPointObserver As IPoint
                pPointObserver = m_pActiveView.ScreenDisplay.DisplayTransformation.ToMapPoint(X, Y)
                ' A NO_DATA resolution at the clicked point warns the user and leaves the existing
                ' marker and shared start point untouched.
                Dim resolution As Double = ProfileGeometry.ET_GfenlaNiaHorizontalResolution(CoreHolder.g_strActiveLayer, pPointObserver)
                If resolution = ProfileGeometry.NO_DATA Then
                    Dim UserResponse As MsgBoxResult = MsgBox(GlobalStrings.ET_InvalidResolutionString, MsgBoxStyle.Critical)
                    Exit Sub
                End If
                'delete all observer points from maps
                GraphicsHelper.ETS_DeleteGraphicElements(GlobalStrings.embStartPointCustomProperty, True, False)
                'get the observer point
                CoreHolder.RasterStartPoint = m_pActiveView.ScreenDisplay.DisplayTransformation.ToMapPoint(X, Y)
                CoreHolder.RasterStartPoint.SpatialReference = m_map.SpatialReference
                GraphicsHelper.ETS_DrawVisibilitySymbol(CoreHolder.RasterStartPoint, GlobalStrings.embStartPointCustomProperty)

                ' With no stored end point, as on first use before any line is drawn, only the
                ' marker is placed and no profile is drawn.
                If Not (CoreHolder.RasterEndPoint Is Nothing) Then
                    Dim pProfileLine As IPolyline
                    pProfileLine = New Polyline
                    pProfileLine.FromPoint = CoreHolder.RasterStartPoint
                    pProfileLine.ToPoint = CoreHolder.RasterEndPoint

                    If pProfileLine Is Nothing Then
                        Exit Sub
                    Else
                        ' Clicking exactly on the stored end point gives a zero-length line, so no
                        ' profile is drawn.
                        If pProfileLine.Length > 0 Then
                            ProfileGeometry.ET_DrawProfile(pProfileLine, GlobalStrings.g_fprofile_strDisplayType_3D)
                        End If
                    End If

                End If

            Catch ex As Exception
                Dim UserResponse As MsgBoxResult = MsgBox(GlobalStrings.msg_error & ex.Message)
                Dim msg As String = ex.Message & GeoHelpers.ET_GetVerString()
                Dim msgTitle As String = GlobalStrings.seVisibility_Observer_OnMouseDown
                Dim msgAppender As Boolean = False
                Dim resultMsg As Boolean = LogWriter.ET_WriteLogEntry(msg, msgTitle, msgAppender)

            Finally
                GeoHelpers.ET_ReleaseObject(CObj(m_doc))
                GeoHelpers.ET_ReleaseObject(CObj(m_map))
            End Try

        End Sub


    End Class

End Namespace
