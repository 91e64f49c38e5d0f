' Looks up layers in the focus map of the running ArcMap application and reports them either as
' collections of layer names or as single layer objects. Layers are selected by shape type, Z and
' M capability, visibility, event data source, coordinate-system validity, raster pixel type and
' surface kind. Every query fetches the application from FenlaNia.ETHelperFunctions.m_App, takes
' the document's FocusMap, enumerates layers filtered by a class-ID UID with recursion into group
' layers, and tests each layer in turn. Surface queries combine raster and TIN layers with
' Z-enabled polygon feature layers that carry a STIN_ID field and an A or E field;
' ETS_GetETTINLayers finds these and ET_GfenlaNiaLayers merges them by name. Most functions return
' Nothing on an exception, and their Finally blocks pass the document and map to ET_ReleaseObject.
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.GeoAnalyst
Imports ESRI.ArcGIS.DataManagementTools
Imports ESRI.ArcGIS.ArcMapUI

Namespace App.Support
Partial Module LayerQueries


#Region "General Layer Functions"
    ''' <summary>
    ''' Returns the names of valid feature layers in the focus map whose shape type fits the pTyp
    ''' selector, optionally limited to layers that are switched on. Selectors are literal strings
    ''' compared exactly, and a selector not listed in the Select Case produces an empty collection
    ''' rather than Nothing. Nothing comes back when the map has no layers or when any call in the
    ''' loop throws.
    ''' </summary>
    Function ET_GetFeatureLayers(ByRef pTyp As String, Optional ByVal bVis As Boolean = False) As Collection
        'returns all featurelayers of given geometry, e.g. point or polyline
        'if bVis True: only visible layers , otherwise all
        Dim iLCount As Integer
        ' The application, document and focus map are fetched before the Try, so an exception here
        ' reaches the caller instead of being turned into Nothing.
        Dim m_application As ESRI.ArcGIS.Framework.IApplication
        m_application = FenlaNia.ETHelperFunctions.m_App
        Dim pMxDoc As IMxDocument = m_application.Document
        Dim pMap As IMap = pMxDoc.FocusMap
        Dim pLayer As IFeatureLayer = Nothing
        Dim pGLResultsCol As New Collection
        Dim pEnumLayer As IEnumLayer = Nothing
        Dim pUID As UID = Nothing

        Try

            'get the number of layers in the current active map
            iLCount = pMap.LayerCount
            ' An empty map returns Nothing rather than an empty collection, so callers need to
            ' test for both Nothing and Count = 0.
            If iLCount = 0 Then
                Return Nothing
            End If

            pUID = New UID
            ' The UID is the feature-layer class ID, labelled CLSID_FeatureLayer elsewhere in this
            ' module. Passing True to Layers makes the enumeration recurse into group layers, so
            ' nested feature layers are found too.
            pUID.Value = "{40A9E885-5533-11d0-98BE-00805F7CED21}"
            pEnumLayer = pMap.Layers(pUID, True)

            ' Reset positions the enumerator before the first layer, so the first Next returns it.
            pEnumLayer.Reset()
            pLayer = pEnumLayer.Next
            'loop through the layers
            Do Until pLayer Is Nothing
                ' Layers whose data source is not valid are skipped before FeatureClass is
                ' touched, so broken layers never appear in the result.
                If pLayer.Valid Then
                    Select Case pTyp
                        Case "esriGeometryPolygon"
                            ' VB And evaluates both sides, so ShapeType and FeatureType are both
                            ' read for every valid layer. Annotation classes are excluded even
                            ' when their shape type matches.
                            If pLayer.FeatureClass.ShapeType = esriGeometryType.esriGeometryPolygon And pLayer.FeatureClass.FeatureType <> esriFeatureType.esriFTAnnotation Then
                                'Oct 2010: CHANGE, use only visible layers
                                If bVis Then
                                    If pLayer.Visible Then
                                        ' Names are added without a key, so two layers sharing a
                                        ' name, for example in different group layers, both appear
                                        ' in the result.
                                        pGLResultsCol.Add(pLayer.Name)
                                    End If
                                Else
                                    pGLResultsCol.Add(pLayer.Name)
                                End If
                            End If
                        Case "esriGeometryPolyline"
                            If pLayer.FeatureClass.ShapeType = esriGeometryType.esriGeometryPolyline And pLayer.FeatureClass.FeatureType <> esriFeatureType.esriFTAnnotation Then
                                'exclude annotation layers
                                If bVis Then
                                    If pLayer.Visible Then
                                        pGLResultsCol.Add(pLayer.Name)
                                    End If
                                Else
                                    pGLResultsCol.Add(pLayer.Name)
                                End If
                            End If

                        ' "esriGeometryAny" accepts polygon or polyline layers; a point or
                        ' multipoint layer is left out.
                        Case "esriGeometryAny"
                            If (pLayer.FeatureClass.ShapeType = esriGeometryType.esriGeometryPolygon Or pLayer.FeatureClass.ShapeType = esriGeometryType.esriGeometryPolyline) And pLayer.FeatureClass.FeatureType <> esriFeatureType.esriFTAnnotation Then
                                'exclude annotation layers
                                If bVis Then
                                    If pLayer.Visible Then
                                        pGLResultsCol.Add(pLayer.Name)
                                    End If
                                Else
                                    pGLResultsCol.Add(pLayer.Name)
                                End If
                            End If
                        ' "esriGeometryAnyPoint" accepts polyline, polygon and multipoint layers
                        ' but not single-point layers: for example, a polyline layer is listed
                        ' while a point layer is not.
                        Case "esriGeometryAnyPoint"
                            If (pLayer.FeatureClass.ShapeType = esriGeometryType.esriGeometryPolyline Or pLayer.FeatureClass.ShapeType = esriGeometryType.esriGeometryPolygon Or pLayer.FeatureClass.ShapeType = esriGeometryType.esriGeometryMultipoint) And pLayer.FeatureClass.FeatureType <> esriFeatureType.esriFTAnnotation Then
                                'exclude annotation layers
                                If bVis Then
                                    If pLayer.Visible Then
                                        pGLResultsCol.Add(pLayer.Name)
                                    End If
                                Else
                                    pGLResultsCol.Add(pLayer.Name)
                                End If
                            End If

                        Case "esriGeometryPoint"
                            If pLayer.FeatureClass.ShapeType = esriGeometryType.esriGeometryPoint And pLayer.FeatureClass.FeatureType <> esriFeatureType.esriFTAnnotation Then
                                'exclude annotation layers
                                If bVis Then
                                    If pLayer.Visible Then
                                        pGLResultsCol.Add(pLayer.Name)
                                    End If
                                Else
                                    pGLResultsCol.Add(pLayer.Name)
                                End If
                            End If
                        Case "esriGeometryMultipoint"
                            If pLayer.FeatureClass.ShapeType = esriGeometryType.esriGeometryMultipoint And pLayer.FeatureClass.FeatureType <> esriFeatureType.esriFTAnnotation Then
                                'exclude annotation layers
                                If bVis Then
                                    If pLayer.Visible Then
                                        pGLResultsCol.Add(pLayer.Name)
                                    End If
                                Else
                                    pGLResultsCol.Add(pLayer.Name)
                                End If
                            End If
                        ' "esriGeometryLine" rejects only multipoint layers and has no annotation
                        ' test, so point, polyline, polygon, multipatch and annotation layers all
                        ' pass.
                        Case "esriGeometryLine"
                            If pLayer.FeatureClass.ShapeType <> esriGeometryType.esriGeometryMultipoint Then
                                If bVis Then
                                    If pLayer.Visible Then
                                        pGLResultsCol.Add(pLayer.Name)
                                    End If
                                Else
                                    pGLResultsCol.Add(pLayer.Name)
                                End If
                            End If
                        ' "esriGeometryCollection" applies no shape test and lists every valid
                        ' feature layer, subject only to the visibility option.
                        Case "esriGeometryCollection"
                            If bVis Then
                                If pLayer.Visible Then
                                    pGLResultsCol.Add(pLayer.Name)
                                End If
                            Else
                                pGLResultsCol.Add(pLayer.Name)
                            End If

                    End Select

                End If
                ' Advancing here, outside the Valid test, keeps the loop moving past invalid
                ' layers; the loop ends when Next returns Nothing.
                pLayer = pEnumLayer.Next
            Loop

            Return pGLResultsCol

        Catch ex As Exception
            ' Any exception discards the partly filled collection and yields Nothing.
            Return Nothing
        Finally
            ' The Finally block runs on every exit, including the early Return for an empty map
            ' and the Return inside the Catch.
            ET_ReleaseObject(pMxDoc)
            ET_ReleaseObject(pMap)
        End Try

    End Function

    ''' <summary>
    ''' Returns the names of valid feature layers of the requested shape whose shape field is
    ''' M-aware. Unlike ET_GetFeatureLayers, there is no layer-count check and no visibility option,
    ''' and only four selectors are handled. Any other selector, such as "esriGeometryAny", yields
    ''' an empty collection.
    ''' </summary>
    Function ET_GetMFeatureLayers(ByVal pTyp As String) As Collection
        'returns a collection of all M-enabled layers
        'Line events can be of type esriGeometryPolygon, esriGeometryPolyline
        Dim iLCount As Integer

        Dim m_application As ESRI.ArcGIS.Framework.IApplication
        m_application = FenlaNia.ETHelperFunctions.m_App
        Dim pMxDoc As IMxDocument = m_application.Document
        Dim pMap As IMap = pMxDoc.FocusMap
        Dim pLayer As IFeatureLayer = Nothing
        Dim pGeometryDef As IGeometryDef = Nothing
        Dim pFClass As IFeatureClass = Nothing
        Dim sShapeField As String
        Dim pGLResultsCol As New Collection
        Dim pFields As IFields
        Dim pField As IField
        Dim pEnumLayer As IEnumLayer = Nothing
        Dim pUID As UID
        Dim lPos As Integer

        Try
            pUID = New UID
            pUID.Value = "{40A9E885-5533-11d0-98BE-00805F7CED21}"
            pEnumLayer = pMap.Layers(pUID, True)

            pEnumLayer.Reset()
            pLayer = pEnumLayer.Next
            'loop through the layers
            Do Until pLayer Is Nothing
                If pLayer.Valid Then

                    pFClass = pLayer.FeatureClass
                    sShapeField = pFClass.ShapeFieldName
                    pFields = pFClass.Fields
                    ' The shape field is located by name so that its GeometryDef, which carries
                    ' the HasZ and HasM flags, can be read. If this lookup throws, the Catch turns
                    ' the whole call into Nothing.
                    lPos = pFields.FindField(sShapeField)
                    pField = pFields.Field(lPos)
                    ' The GeometryDef is read for every valid layer before the selector is
                    ' examined, so a failing layer aborts the call even if its shape type would
                    ' not have matched.
                    pGeometryDef = pField.GeometryDef

                    Select Case pTyp
                        Case "esriGeometryPolygon"
                            If pLayer.FeatureClass.ShapeType = esriGeometryType.esriGeometryPolygon And pLayer.FeatureClass.FeatureType <> esriFeatureType.esriFTAnnotation Then
                                ' HasM is True when the shape field stores measure values; for
                                ' example, a polygon layer without measures is skipped here even
                                ' though its type matches.
                                If pGeometryDef.HasM Then
                                    pGLResultsCol.Add(pLayer.Name)
                                End If
                            End If
                        Case "esriGeometryPolyline"
                            If pLayer.FeatureClass.ShapeType = esriGeometryType.esriGeometryPolyline And pLayer.FeatureClass.FeatureType <> esriFeatureType.esriFTAnnotation Then
                                'exlcude annotation layers
                                If pGeometryDef.HasM Then
                                    pGLResultsCol.Add(pLayer.Name)
                                End If
                            End If
                        Case "esriGeometryPoint"
                            If pLayer.FeatureClass.ShapeType = esriGeometryType.esriGeometryPoint And pLayer.FeatureClass.FeatureType <> esriFeatureType.esriFTAnnotation Then
                                'exlcude annotation layers
                                If pGeometryDef.HasM Then
                                    pGLResultsCol.Add(pLayer.Name)
                                End If
                            End If

                        ' "esriGeometryLine" requires M values and rejects only multipoint, with
                        ' no annotation test, so an M-aware point or polygon layer also qualifies.
                        Case "esriGeometryLine"
                            If pGeometryDef.HasM Then
                                If pLayer.FeatureClass.ShapeType <> esriGeometryType.esriGeometryMultipoint Then
                                    pGLResultsCol.Add(pLayer.Name)
                                End If
                            End If
                    End Select
                End If
                pLayer = pEnumLayer.Next
            Loop

            Return pGLResultsCol


        Catch ex As Exception
            ' Partial results are dropped on any exception.
            Return Nothing
        Finally
            ET_ReleaseObject(pMxDoc)
            ET_ReleaseObject(pMap)
        End Try

    End Function

    ''' <summary>
    ''' Returns the first feature layer in enumeration order whose Name equals etLayName, or Nothing
    ''' when none matches or an exception occurs. There is no Valid test here, so a layer with a
    ''' broken data source can still be returned.
    ''' </summary>
    Function ET_getLayer(ByRef etLayName As String) As IFeatureLayer
        Dim iLCount As Integer

        Dim m_application As ESRI.ArcGIS.Framework.IApplication
        m_application = FenlaNia.ETHelperFunctions.m_App
        Dim pMxDoc As IMxDocument = m_application.Document
        Dim pMap As IMap = pMxDoc.FocusMap
        Dim pLayer As IFeatureLayer = Nothing
        Dim pReturnLayer As IFeatureLayer = Nothing
        Dim pEnumLayer As IEnumLayer = Nothing
        Dim pUID As UID = Nothing
        Try

            pUID = New UID
            pUID.Value = "{40A9E885-5533-11d0-98BE-00805F7CED21}"
            pEnumLayer = pMap.Layers(pUID, True)

            pEnumLayer.Reset()
            pLayer = pEnumLayer.Next
            'loop through the layers
            Do Until pLayer Is Nothing
                If TypeOf pLayer Is IFeatureLayer Then
                    ' The first match ends the search, so later layers with the same name, such as
                    ' a copy inside a group layer, are never reached.
                    If pLayer.Name = etLayName Then
                        pReturnLayer = pLayer
                        Return pReturnLayer
                    End If
                End If
                pLayer = pEnumLayer.Next
            Loop
            ' Reached only when the loop finds no match, so pReturnLayer is still Nothing at this
            ' point.
            Return pReturnLayer

        Catch ex As Exception
            Return Nothing
        Finally
            ET_ReleaseObject(pMxDoc)
            ET_ReleaseObject(pMap)
        End Try

    End Function

    ''' <summary>
    ''' Wraps pFeatureClass in a new FeatureLayer named after the class alias, adds it to pMap and
    ''' redraws the view. Errors are written to the log with ET_WriteLogEntry and are not rethrown,
    ''' so the caller cannot tell from the call whether the layer was added.
    ''' </summary>
    Sub ET_AddLayerToMap(ByVal pFeatureClass As IFeatureClass, ByVal pMap As IMap)
        Try
            Dim pActiveView As IActiveView
            ' The map object is used through its IActiveView interface only to refresh the display
            ' after the add.
            pActiveView = pMap
            Dim pFeatureLayer As IFeatureLayer
            pFeatureLayer = New FeatureLayer
            pFeatureLayer.FeatureClass = pFeatureClass
            ' The layer's Name comes from the feature class alias, which is the string that
            ' name-based lookups in this module, such as ET_getLayer, compare against.
            pFeatureLayer.Name = pFeatureLayer.FeatureClass.AliasName

            ' AddLayer places the layer in the given map, and the refresh that follows redraws it
            ' at once.
            pMap.AddLayer(pFeatureLayer)

            'Refresh Active View
            pActiveView.Refresh()
        Catch ex As Exception
            ' Err.Description holds the message of the exception caught here, so the log entry
            ' records it with the version string appended.
            ET_WriteLogEntry(Err.Description & ET_GetVerString(), "", False)
        End Try

    End Sub

    ''' <summary>
    ''' Returns the names of valid feature layers of the requested shape whose shape field has Z
    ''' values, M values or both. An empty map gives Nothing, and an unknown selector gives an empty
    ''' collection.
    ''' </summary>
    Function ET_GetZMFeatureLayers(ByVal pTyp As String) As Collection
        Dim iLCount As Integer

        Dim m_application As ESRI.ArcGIS.Framework.IApplication
        m_application = FenlaNia.ETHelperFunctions.m_App
        Dim pMxDoc As IMxDocument = m_application.Document
        Dim pMap As IMap = pMxDoc.FocusMap
        Dim pLayer As IFeatureLayer = Nothing
        Dim pGLResultsCol As Collection = New Collection
        Dim pGeometryDef As IGeometryDef = Nothing
        Dim pFClass As IFeatureClass = Nothing
        Dim sShapeField As String
        Dim pFields As IFields
        Dim pField As IField
        Dim pEnumLayer As IEnumLayer = Nothing
        Dim pUID As UID
        Dim lPos As Integer

        Try

            'get the number of layers in the current active map
            iLCount = pMap.LayerCount
            If iLCount = 0 Then
                Return Nothing
            End If

            pUID = New UID
            pUID.Value = "{40A9E885-5533-11d0-98BE-00805F7CED21}"
            pEnumLayer = pMap.Layers(pUID, True)

            pEnumLayer.Reset()
            pLayer = pEnumLayer.Next
            'loop through the layers
            Do Until pLayer Is Nothing
                If pLayer.Valid Then

                    pFClass = pLayer.FeatureClass
                    sShapeField = pFClass.ShapeFieldName
                    pFields = pFClass.Fields
                    lPos = pFields.FindField(sShapeField)
                    pField = pFields.Field(lPos)
                    pGeometryDef = pField.GeometryDef

                    Select Case pTyp
                        Case "esriGeometryPolygon"
                            If pLayer.FeatureClass.ShapeType = esriGeometryType.esriGeometryPolygon And pLayer.FeatureClass.FeatureType <> esriFeatureType.esriFTAnnotation Then
                                ' Or evaluates both flags and a layer qualifies with either one;
                                ' for example, HasZ True with HasM False is listed.
                                If pGeometryDef.HasZ Or pGeometryDef.HasM Then
                                    pGLResultsCol.Add(pLayer.Name)
                                End If
                            End If
                        Case "esriGeometryPolyline"
                            If pLayer.FeatureClass.ShapeType = esriGeometryType.esriGeometryPolyline And pLayer.FeatureClass.FeatureType <> esriFeatureType.esriFTAnnotation Then
                                If pGeometryDef.HasZ Or pGeometryDef.HasM Then
                                    pGLResultsCol.Add(pLayer.Name)
                                End If
                            End If
                        Case "esriGeometryPoint"
                            If pLayer.FeatureClass.ShapeType = esriGeometryType.esriGeometryPoint And pLayer.FeatureClass.FeatureType <> esriFeatureType.esriFTAnnotation Then
                                If pGeometryDef.HasZ Or pGeometryDef.HasM Then
                                    pGLResultsCol.Add(pLayer.Name)
                                End If
                            End If
                        ' Here "esriGeometryLine" has no multipoint or annotation test, so any
                        ' valid layer with Z or M passes. This includes a Z-enabled multipoint
                        ' layer that the M-only and no-Z/M variants would reject.
                        Case "esriGeometryLine"
                            If pGeometryDef.HasZ Or pGeometryDef.HasM Then
                                pGLResultsCol.Add(pLayer.Name)
                            End If
                    End Select
                End If
                pLayer = pEnumLayer.Next
            Loop

            Return pGLResultsCol

        Catch ex As Exception
            Return Nothing
        Finally
            ET_ReleaseObject(pMxDoc)
            ET_ReleaseObject(pMap)
        End Try

    End Function

    ''' <summary>
    ''' Returns the names of valid feature layers of the requested shape whose shape field has Z
    ''' values, ignoring M. An empty map gives Nothing, and an unknown selector gives an empty
    ''' collection.
    ''' </summary>
    Function ET_GetZFeatureLayers(ByVal pTyp As String, Optional ByVal bSilent As Boolean = False) As Collection
        Dim iLCount As Integer

        Dim m_application As ESRI.ArcGIS.Framework.IApplication
        m_application = FenlaNia.ETHelperFunctions.m_App
        Dim pMxDoc As IMxDocument = m_application.Document
        Dim pMap As IMap = pMxDoc.FocusMap
        Dim pLayer As IFeatureLayer = Nothing
        Dim pGLResultsCol As New Collection
        Dim pGeometryDef As IGeometryDef = Nothing
        Dim pFClass As IFeatureClass = Nothing
        Dim sShapeField As String
        Dim pFields As IFields
        Dim pField As IField
        Dim pEnumLayer As IEnumLayer = Nothing
        Dim pUID As UID = Nothing
        Dim lPos As Integer


        Try

            'this first gets ALL the layers regardless of whether the 
            'layers are visible
            'get the number of layers in the current active map
            iLCount = pMap.LayerCount
            If iLCount = 0 Then
                Return Nothing
            End If

            pUID = New UID
            pUID.Value = "{40A9E885-5533-11d0-98BE-00805F7CED21}"
            pEnumLayer = pMap.Layers(pUID, True)

            pEnumLayer.Reset()
            pLayer = pEnumLayer.Next
            'loop through the layers
            Do Until pLayer Is Nothing
                If pLayer.Valid Then

                    pFClass = pLayer.FeatureClass
                    sShapeField = pFClass.ShapeFieldName
                    pFields = pFClass.Fields
                    lPos = pFields.FindField(sShapeField)
                    pField = pFields.Field(lPos)
                    pGeometryDef = pField.GeometryDef

                    Select Case pTyp
                        Case "esriGeometryPolygon"
                            If pLayer.FeatureClass.ShapeType = esriGeometryType.esriGeometryPolygon And pLayer.FeatureClass.FeatureType <> esriFeatureType.esriFTAnnotation Then
                                ' Only HasZ decides here: a layer with HasM True and HasZ False is
                                ' left out.
                                If pGeometryDef.HasZ Then
                                    pGLResultsCol.Add(pLayer.Name)
                                End If
                            End If
                        Case "esriGeometryPolyline"
                            If pLayer.FeatureClass.ShapeType = esriGeometryType.esriGeometryPolyline And pLayer.FeatureClass.FeatureType <> esriFeatureType.esriFTAnnotation Then
                                If pGeometryDef.HasZ Then
                                    pGLResultsCol.Add(pLayer.Name)
                                End If
                            End If

                        Case "esriGeometryPoint"
                            If pLayer.FeatureClass.ShapeType = esriGeometryType.esriGeometryPoint And pLayer.FeatureClass.FeatureType <> esriFeatureType.esriFTAnnotation Then
                                If pGeometryDef.HasZ Then
                                    pGLResultsCol.Add(pLayer.Name)
                                End If
                            End If

                        ' "esriGeometryLine" accepts any valid Z-enabled layer, with no shape or
                        ' annotation test.
                        Case "esriGeometryLine"
                            If pGeometryDef.HasZ Then
                                pGLResultsCol.Add(pLayer.Name)
                            End If
                    End Select
                End If
                pLayer = pEnumLayer.Next
            Loop

            Return pGLResultsCol

        Catch ex As Exception
            Return Nothing
        Finally
            ET_ReleaseObject(pMxDoc)
            ET_ReleaseObject(pMap)
            ' Besides the document and map, the enumerator is also passed to ET_ReleaseObject
            ' here.
            ET_ReleaseObject(pEnumLayer)
        End Try

    End Function

    ''' <summary>
    ''' Returns the names of valid feature layers of the requested shape whose shape field has
    ''' neither Z nor M values. There is no empty-map check, and an unknown selector yields an empty
    ''' collection.
    ''' </summary>
    Function ET_GetNoZMFeatureLayers(ByVal pTyp As String) As Collection
        'returns all layers that do not have M or Z
        Dim iLCount As Integer

        Dim m_application As ESRI.ArcGIS.Framework.IApplication
        m_application = FenlaNia.ETHelperFunctions.m_App
        Dim pMxDoc As IMxDocument = m_application.Document
        Dim pMap As IMap = pMxDoc.FocusMap
        Dim pLayer As IFeatureLayer = Nothing
        Dim pGLResultsCol As New Collection
        Dim pGeometryDef As IGeometryDef = Nothing
        Dim pFClass As IFeatureClass = Nothing
        Dim sShapeField As String
        Dim pFields As IFields
        Dim pField As IField
        Dim pEnumLayer As IEnumLayer = Nothing
        Dim pUID As UID = Nothing
        Dim lPos As Integer

        Try

            pUID = New UID
            pUID.Value = "{40A9E885-5533-11d0-98BE-00805F7CED21}"
            pEnumLayer = pMap.Layers(pUID, True)

            pEnumLayer.Reset()
            pLayer = pEnumLayer.Next
            'loop through the layers
            Do Until pLayer Is Nothing
                If pLayer.Valid Then

                    pFClass = pLayer.FeatureClass
                    sShapeField = pFClass.ShapeFieldName
                    pFields = pFClass.Fields
                    lPos = pFields.FindField(sShapeField)
                    pField = pFields.Field(lPos)
                    pGeometryDef = pField.GeometryDef

                    Select Case pTyp
                        Case "esriGeometryPolygon"
                            If pLayer.FeatureClass.ShapeType = esriGeometryType.esriGeometryPolygon And pLayer.FeatureClass.FeatureType <> esriFeatureType.esriFTAnnotation Then
                                ' Not binds tighter than And, so this reads (Not HasZ) And (Not
                                ' HasM). For example, HasZ False with HasM True gives True And
                                ' False, and the layer is excluded.
                                If Not pGeometryDef.HasZ And Not pGeometryDef.HasM Then
                                    pGLResultsCol.Add(pLayer.Name)
                                End If
                            End If
                        Case "esriGeometryPolyline"
                            If pLayer.FeatureClass.ShapeType = esriGeometryType.esriGeometryPolyline And pLayer.FeatureClass.FeatureType <> esriFeatureType.esriFTAnnotation Then
                                If Not pGeometryDef.HasZ And Not pGeometryDef.HasM Then
                                    pGLResultsCol.Add(pLayer.Name)
                                End If
                            End If
                        Case "esriGeometryPoint"
                            If pLayer.FeatureClass.ShapeType = esriGeometryType.esriGeometryPoint And pLayer.FeatureClass.FeatureType <> esriFeatureType.esriFTAnnotation Then
                                If Not pGeometryDef.HasZ And Not pGeometryDef.HasM Then
                                    pGLResultsCol.Add(pLayer.Name)
                                End If
                            End If
                        Case "esriGeometryLine"
                            If Not pGeometryDef.HasZ And Not pGeometryDef.HasM Then
                                ' With "esriGeometryLine", multipoint layers are rejected but
                                ' annotation is not tested, so a plain annotation layer can be
                                ' listed.
                                If pLayer.FeatureClass.ShapeType <> esriGeometryType.esriGeometryMultipoint Then
                                    pGLResultsCol.Add(pLayer.Name)
                                End If
                            End If
                    End Select
                End If
                pLayer = pEnumLayer.Next
            Loop

            Return pGLResultsCol


        Catch ex As Exception
            Return Nothing
        Finally
            ET_ReleaseObject(pMxDoc)
            ET_ReleaseObject(pMap)
            ET_ReleaseObject(pEnumLayer)
        End Try

    End Function
#End Region

#Region "Surface Layer"

    ''' <summary>
    ''' Returns the names of surface layers: raster and TIN layers that pass ETG_IsValidRasterCS,
    ''' optionally only visible ones, where rasters must also not report the "CHAR" pixel type. For
    ''' some selectors, the feature layers found by ETS_GetETTINLayers are added as well. Names are
    ''' used as Collection keys, so each name appears once, and lInvalidCount reports how many
    ''' considered raster or TIN layers were rejected.
    ''' </summary>
    Function ET_GfenlaNiaLayers(ByVal pTyp As String, Optional ByVal bVis As Boolean = False, Optional ByRef lInvalidCount As Integer = 0) As Collection
        'Returns the layers that are in a geographic spatial reference 
        'PLUS all ET created TIN layers
        Dim bVisibility As Boolean
        Dim bValid As Boolean
        Dim iPos1 As Integer
        Dim bIsSurface As Boolean

        Dim m_application As ESRI.ArcGIS.Framework.IApplication
        m_application = FenlaNia.ETHelperFunctions.m_App
        Dim pMxDoc As IMxDocument = m_application.Document
        Dim pMap As IMap = pMxDoc.FocusMap
        Dim pSurfaceLayDefCol As New Collection
        Dim pETTINCol As New Collection
        Dim pEnumLayer As IEnumLayer = Nothing
        Dim pLayer As ILayer
        Dim pRaster As IRaster
        Dim sPixelType As String
        Dim pRasterLayer As IRasterLayer
        Dim iPixelType As Short
        Dim pUID As UID = Nothing
        Try

            'get the number of layers in the current active map
            If pMap.LayerCount() = 0 Then
                Return Nothing
            End If

            'get all raster layers first
            pUID = New UID()
            ' This UID selects the layer enumeration used for surfaces. Each returned layer is
            ' then tested with TypeOf for IRasterLayer or ITinLayer, so any other kinds it yields
            ' are ignored.
            pUID.Value = "{6CA416B1-E160-11D2-9F4E-00C04F6BC78E}"
            ' This first enumeration is only tested for Nothing; the loop walks the second one
            ' obtained below.
            Dim enumLayer As IEnumLayer = pMap.Layers(pUID, True)
            If enumLayer Is Nothing Then
                Return Nothing
            End If

            pEnumLayer = pMap.Layers(pUID, True)
            pEnumLayer.Reset()
            pLayer = pEnumLayer.Next
            ' The ByRef counter is reset before the loop, so any value the caller passed in is
            ' overwritten.
            lInvalidCount = 0
            Do Until pLayer Is Nothing

                'from the ArcMap Help: ]
                '...Layer.Visible ...whether the layer is turned on or off 
                '(in addition to whether the layer is in scale).
                If bVis Then
                    ' When bVis is True, hidden layers are skipped entirely and are not counted as
                    ' invalid.
                    If pLayer.Visible = True Then
                        bVisibility = True
                    Else
                        bVisibility = False
                    End If
                Else
                    bVisibility = True
                End If

                If bVisibility Then
                    'check if this is a numeric raster or a TIN, we don't want anything else
                    If ETG_IsValidRasterCS(pLayer) Then
                        If (TypeOf pLayer Is IRasterLayer) Then
                            pRasterLayer = pLayer
                            ' For rasters, the data is opened to read the pixel type, and a "CHAR"
                            ' result counts as invalid. For example, one such raster plus one
                            ' layer failing the coordinate check gives lInvalidCount = 2.
                            pRaster = ETG_OpenRasterFromLayer(pRasterLayer)
                            sPixelType = ETG_GetPixelType(pRaster, iPixelType)
                            If sPixelType = "CHAR" Then
                                lInvalidCount = lInvalidCount + 1
                                bIsSurface = False
                            Else
                                bIsSurface = True
                            End If
                        Else
                            bIsSurface = True
                        End If
                    Else
                        lInvalidCount = lInvalidCount + 1
                        bIsSurface = False
                    End If
                Else
                    bIsSurface = False
                End If

                If bIsSurface Then
                    ' "Raster" keeps raster layers, "TIN" keeps TIN layers, and "Either" and "All"
                    ' keep both. "TINID" matches no case here, so for that selector only the
                    ' feature layers merged below are returned.
                    Select Case pTyp
                        Case "Raster"
                            If TypeOf pLayer Is IRasterLayer Then
                                'add it to collection
                                If Not pSurfaceLayDefCol.Contains(pLayer.Name.ToString()) Then
                                    ' The name doubles as the key, and Contains checks the key
                                    ' first, so a second layer with the same name is skipped
                                    ' instead of raising a duplicate-key error.
                                    pSurfaceLayDefCol.Add(pLayer.Name.ToString(), pLayer.Name.ToString())
                                End If
                            End If
                        Case "TIN"
                            If TypeOf pLayer Is ITinLayer Then
                                If Not pSurfaceLayDefCol.Contains(pLayer.Name.ToString()) Then
                                    pSurfaceLayDefCol.Add(pLayer.Name.ToString(), pLayer.Name.ToString())
                                End If
                            End If
                        Case "TIN"
                            If TypeOf pLayer Is ITinLayer Then
                                If Not pSurfaceLayDefCol.Contains(pLayer.Name.ToString()) Then
                                    pSurfaceLayDefCol.Add(pLayer.Name.ToString(), pLayer.Name.ToString())
                                End If
                            End If
                        Case "Either"
                            If TypeOf pLayer Is IRasterLayer Or TypeOf pLayer Is ITinLayer Then
                                If Not pSurfaceLayDefCol.Contains(pLayer.Name.ToString()) Then
                                    pSurfaceLayDefCol.Add(pLayer.Name.ToString(), pLayer.Name.ToString())
                                End If
                            End If
                        Case "All"
                            If (TypeOf pLayer Is IRasterLayer Or TypeOf pLayer Is ITinLayer) Then
                                If Not pSurfaceLayDefCol.Contains(pLayer.Name.ToString()) Then
                                    pSurfaceLayDefCol.Add(pLayer.Name.ToString(), pLayer.Name.ToString())
                                End If
                            End If
                    End Select
                End If

                pLayer = pEnumLayer.Next
            Loop

            '...and also return all ET TIN Layers
            If pTyp = "All" Or pTyp = "TINID" Or pTyp = "TIN" Then
                pETTINCol = ETS_GetETTINLayers(bVis)
                Dim i As Integer
                If pETTINCol IsNot Nothing Then
                    If pETTINCol.Count > 0 Then
                        For i = 1 To pETTINCol.Count
                            'check for duplicates
                            If Not pSurfaceLayDefCol.Contains(pETTINCol.Item(i).ToString()) Then
                                pSurfaceLayDefCol.Add(pETTINCol.Item(i).ToString(), pETTINCol.Item(i).ToString())
                            End If
                        Next i
                    End If
                End If
            End If
            ET_GfenlaNiaLayers = pSurfaceLayDefCol

            Return pSurfaceLayDefCol

        Catch ex As Exception
            ' On an exception the result is Nothing, while lInvalidCount keeps whatever was
            ' counted before the failure, since it is updated in place.
            Return Nothing
        Finally
            ET_ReleaseObject(pMxDoc)
            ET_ReleaseObject(pMap)
            ET_ReleaseObject(pEnumLayer)
        End Try

    End Function

    ''' <summary>
    ''' Classifies the layer named sName, returning "Raster" or "TIN" when a matching raster or TIN
    ''' layer is found in the surface enumeration. Otherwise it returns a TIN marker when a matching
    ''' feature layer has the TIN field pattern, and "None" when nothing matches. An exception
    ''' returns Nothing rather than "None".
    ''' </summary>
    Function ET_SurfaceLayerType(ByVal sName As String) As String
        Dim MyApp As ESRI.ArcGIS.Framework.IApplication
        MyApp = FenlaNia.ETHelperFunctions.m_App
        Dim pMxDoc As IMxDocument = MyApp.Document
        Dim pMap As IMap = pMxDoc.FocusMap
        Dim pLayer As ILayer = Nothing
        Dim pEnumLayer As IEnumLayer = Nothing

        Try

            Dim pUID As UID
            pUID = New UID
            pUID.Value = "{6CA416B1-E160-11D2-9F4E-00C04F6BC78E}"

            pEnumLayer = pMap.Layers(pUID, True)
            pEnumLayer.Reset()
            pLayer = pEnumLayer.Next
            'loop through the layers
            Do Until pLayer Is Nothing
                ' The name is compared first. A same-named layer that is neither raster nor TIN
                ' does not stop the search, which continues through later layers and then the
                ' feature-layer pass.
                If pLayer.Name = sName Then
                    If TypeOf pLayer Is IRasterLayer Then
                        ET_SurfaceLayerType = "Raster"
                        ' Exit Function returns the value assigned to the function name, and the
                        ' Finally block still runs.
                        Exit Function
                    Else
                        If TypeOf pLayer Is ITinLayer Then
                            ET_SurfaceLayerType = "TIN"
                            Exit Function
                        End If
                    End If
                End If
                pLayer = pEnumLayer.Next
            Loop

            'check for ET TINIDs
            pUID = New UID
            pUID.Value = "{40A9E885-5533-11d0-98BE-00805F7CED21}"
            pEnumLayer = pMap.Layers(pUID, True)
            pEnumLayer.Reset()
            Dim pFLayer As IFeatureLayer = pEnumLayer.Next
            'loop through the layers
            Do Until pFLayer Is Nothing
                If pFLayer.Valid Then
                    If TypeOf pFLayer Is IFeatureLayer Then
                        Dim pFClass As IFeatureClass = pFLayer.FeatureClass
                        ' Only valid, non-annotation polygon layers are candidates, and the name
                        ' is checked after the shape test.
                        If pFClass.ShapeType = esriGeometryType.esriGeometryPolygon And pFClass.FeatureType <> esriFeatureType.esriFTAnnotation Then
                            If pFLayer.Name = sName Then
                                Dim pFields As IFields
                                Dim pField As IField
                                Dim pGeometryDef As IGeometryDef
                                Dim sShapeField As String = pFClass.ShapeFieldName
                                pFields = pFClass.Fields
                                Dim lPos As Integer = pFields.FindField(sShapeField)
                                pField = pFields.Field(lPos)
                                pGeometryDef = pField.GeometryDef
                                If pGeometryDef.HasZ Then
                                    Dim lPosA As Integer = pFClass.FindField("A")
                                    Dim lPosE As Integer = pFClass.FindField("E")
                                    Dim lPosStinID As Integer = pFClass.FindField("STIN_ID")
                                    ' FindField returns -1 for a missing field, so a Z-enabled
                                    ' polygon class qualifies when it has STIN_ID plus A or E. For
                                    ' example, fields A and STIN_ID match, while E alone without
                                    ' STIN_ID does not. Unlike ETS_GetETTINLayers, no visibility
                                    ' or coordinate-system test is applied.
                                    If (lPosA > -1 Or lPosE > -1) And (lPosStinID > -1) Then
                                        ET_SurfaceLayerType = "TIN "
                                        Exit Function
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
                pFLayer = pEnumLayer.Next
            Loop
            ' Reached only after both passes find nothing.
            ET_SurfaceLayerType = "None"
        Catch ex As Exception
            Return Nothing
        Finally
            ET_ReleaseObject(pMxDoc)
            ET_ReleaseObject(pMap)
            ET_ReleaseObject(pEnumLayer)
        End Try

    End Function

    'GetEventLayers: Returns a collection of surface event layers
    Function ET_GetEventLayers(ByVal pTyp As String) As Collection
        ' Returns the names of valid feature layers matched with the same selectors as
        ' ET_GetFeatureLayers, further limited to layers whose DataSourceType is exactly "Event
        ' Layers". There is no visibility option.
        Dim iLCount As Integer

        Dim m_application As ESRI.ArcGIS.Framework.IApplication
        m_application = FenlaNia.ETHelperFunctions.m_App
        Dim pMxDoc As IMxDocument = m_application.Document
        Dim pMap As IMap = pMxDoc.FocusMap
        Dim pLayer As IFeatureLayer = Nothing
        Dim pGLResultsCol As New Collection
        Dim pEnumLayer As IEnumLayer = Nothing
        Dim pUID As UID = Nothing

        Try

            'get the number of layers in the current active map
            iLCount = pMap.LayerCount
            If iLCount = 0 Then
                Return Nothing
            End If

            pUID = New UID
            pUID.Value = "{40A9E885-5533-11d0-98BE-00805F7CED21}"
            pEnumLayer = pMap.Layers(pUID, True)

            pEnumLayer.Reset()
            pLayer = pEnumLayer.Next
            'loop through the layers
            Do Until pLayer Is Nothing
                If pLayer.Valid Then
                    Select Case pTyp
                        Case "esriGeometryPolygon"
                            If pLayer.FeatureClass.ShapeType = esriGeometryType.esriGeometryPolygon And pLayer.FeatureClass.FeatureType <> esriFeatureType.esriFTAnnotation Then
                                ' DataSourceType is compared as a literal string, so only that
                                ' exact text qualifies.
                                If pLayer.DataSourceType = "Event Layers" Then
                                    pGLResultsCol.Add(pLayer.Name)
                                End If
                            End If
                        Case "esriGeometryPolyline"
                            If pLayer.FeatureClass.ShapeType = esriGeometryType.esriGeometryPolyline And pLayer.FeatureClass.FeatureType <> esriFeatureType.esriFTAnnotation Then
                                If pLayer.DataSourceType = "Event Layers" Then
                                    pGLResultsCol.Add(pLayer.Name)
                                End If
                            End If

                        Case "esriGeometryAny"
                            If (pLayer.FeatureClass.ShapeType = esriGeometryType.esriGeometryPolygon Or pLayer.FeatureClass.ShapeType = esriGeometryType.esriGeometryPolyline) And pLayer.FeatureClass.FeatureType <> esriFeatureType.esriFTAnnotation Then
                                If pLayer.DataSourceType = "Event Layers" Then
                                    pGLResultsCol.Add(pLayer.Name)
                                End If
                            End If
                        Case "esriGeometryAnyPoint"
                            If (pLayer.FeatureClass.ShapeType = esriGeometryType.esriGeometryPolyline Or pLayer.FeatureClass.ShapeType = esriGeometryType.esriGeometryPolygon Or pLayer.FeatureClass.ShapeType = esriGeometryType.esriGeometryMultipoint) And pLayer.FeatureClass.FeatureType <> esriFeatureType.esriFTAnnotation Then
                                If pLayer.DataSourceType = "Event Layers" Then
                                    pGLResultsCol.Add(pLayer.Name)
                                End If
                            End If
                        Case "esriGeometryPoint"
                            If pLayer.FeatureClass.ShapeType = esriGeometryType.esriGeometryPoint And pLayer.FeatureClass.FeatureType <> esriFeatureType.esriFTAnnotation Then
                                If pLayer.DataSourceType = "Event Layers" Then
                                    pGLResultsCol.Add(pLayer.Name)
                                End If
                            End If
                        Case "esriGeometryMultipoint"
                            If pLayer.FeatureClass.ShapeType = esriGeometryType.esriGeometryMultipoint And pLayer.FeatureClass.FeatureType <> esriFeatureType.esriFTAnnotation Then
                                If pLayer.DataSourceType = "Event Layers" Then
                                    pGLResultsCol.Add(pLayer.Name)
                                End If
                            End If
                        ' As elsewhere, "esriGeometryLine" rejects only multipoint and does not
                        ' exclude annotation.
                        Case "esriGeometryLine"
                            If pLayer.FeatureClass.ShapeType <> esriGeometryType.esriGeometryMultipoint Then
                                If pLayer.DataSourceType = "Event Layers" Then
                                    pGLResultsCol.Add(pLayer.Name)
                                End If
                            End If
                        ' "esriGeometryCollection" keeps every valid event layer regardless of
                        ' shape.
                        Case "esriGeometryCollection"
                            If pLayer.DataSourceType = "Event Layers" Then
                                pGLResultsCol.Add(pLayer.Name)
                            End If
                    End Select
                End If
                pLayer = pEnumLayer.Next
            Loop

            Return pGLResultsCol

        Catch ex As Exception
            ' Exceptions yield Nothing and discard the partial list.
            Return Nothing
        Finally
            ET_ReleaseObject(pMxDoc)
            ET_ReleaseObject(pMap)
        End Try

    End Function

    Function ET_GetTinLayer(ByVal sTLName As String) As ITinLayer
        'Returns the TIN layer
        'modified Sept 2010: needs to return TIN layer regardless 
        'of spatial reference (Projected/Unprojected)
        Dim pEnumLayer As IEnumLayer = Nothing
        ' These are declared as Nothing and assigned inside the Try, so a failure getting the
        ' document or map is caught and returns Nothing. Functions that fetch them before the Try
        ' behave differently.
        Dim pLayerDef As ILayer
        Dim pMap As IMap = Nothing
        Dim pMxDoc As IMxDocument = Nothing

        Try
            Dim MyApp As ESRI.ArcGIS.Framework.IApplication
            MyApp = FenlaNia.ETHelperFunctions.m_App
            pMxDoc = MyApp.Document
            pMap = pMxDoc.FocusMap


            'First, get a list of all the raster layers
            Dim pUID As UID
            pUID = New UID()
            pUID.Value = "{6CA416B1-E160-11D2-9F4E-00C04F6BC78E}"
            ' Layers are enumerated with the surface UID and recursion into group layers, and the
            ' TypeOf test below keeps only TINs.
            pEnumLayer = pMap.Layers(pUID, True)
            pEnumLayer.Reset()


            pLayerDef = pEnumLayer.Next()
            Do Until pLayerDef Is Nothing
                ' The first TIN in enumeration order with the exact name is returned; a raster
                ' with the same name is passed over.
                If TypeOf pLayerDef Is ITinLayer Then
                    If pLayerDef.Name = sTLName Then
                        ET_GetTinLayer = pLayerDef
                        Exit Function
                    End If
                End If
                pLayerDef = pEnumLayer.Next()
            Loop


            ' No match gives Nothing.
            ET_GetTinLayer = Nothing
            Exit Function


        Catch
            Return Nothing
        Finally
            ET_ReleaseObject(pMxDoc)
            ET_ReleaseObject(pMap)
        End Try

    End Function

    ''' <summary>
    ''' Returns the names of valid feature layers of the requested shape that pass
    ''' ETG_IsValidRasterCS, and sets bInvalid to True when at least one layer of that shape fails
    ''' the check. It supports "esriGeometryMultiPatch" but not "esriGeometryAnyPoint", which yields
    ''' an empty collection.
    ''' </summary>
    Function ET_GetProjectedFL(ByVal pTyp As String, ByRef bInvalid As Boolean) As Collection
        'Purpose to only return projected feauture layer that are valid
        Dim iLCount As Integer

        Dim pGLResultsCol As New Collection
        Dim pLayer As IFeatureLayer = Nothing
        Dim pEnumLayer As IEnumLayer = Nothing
        Dim pUID As UID = Nothing
        Dim m_application As ESRI.ArcGIS.Framework.IApplication
        m_application = FenlaNia.ETHelperFunctions.m_App
        Dim pMxDoc As IMxDocument = m_application.Document
        Dim pMap As IMap = pMxDoc.FocusMap

        Try

            'get the number of layers in the current active map
            iLCount = pMap.LayerCount
            If iLCount = 0 Then
                ' On these early returns, bInvalid has not been reset yet, so it keeps whatever
                ' value the caller passed in.
                Return Nothing
            End If

            pUID = New UID
            pUID.Value = "{40A9E885-5533-11d0-98BE-00805F7CED21}"
            ' The first Layers call only tests for Nothing; the enumerator actually walked is
            ' requested again below.
            If pMap.Layers(pUID, True) Is Nothing Then
                Return Nothing
            End If

            pEnumLayer = pMap.Layers(pUID, True)


            pEnumLayer.Reset()
            pLayer = pEnumLayer.Next
            'loop through the layers
            bInvalid = False
            Do Until pLayer Is Nothing
                If pLayer.Valid Then
                    If TypeOf pLayer Is IFeatureLayer Then
                        Select Case pTyp
                            Case "esriGeometryPolygon"
                                If pLayer.FeatureClass.ShapeType = esriGeometryType.esriGeometryPolygon And pLayer.FeatureClass.FeatureType <> esriFeatureType.esriFTAnnotation Then
                                    'Check if the layer is in a geographic Coord system
                                    If ETG_IsValidRasterCS(pLayer) Then
                                        pGLResultsCol.Add(pLayer.Name)
                                    Else
                                        bInvalid = True
                                    End If
                                End If
                            Case "esriGeometryPolyline"
                                If pLayer.FeatureClass.ShapeType = esriGeometryType.esriGeometryPolyline And pLayer.FeatureClass.FeatureType <> esriFeatureType.esriFTAnnotation Then
                                    If ETG_IsValidRasterCS(pLayer) Then
                                        pGLResultsCol.Add(pLayer.Name)
                                    Else
                                        bInvalid = True
                                    End If
                                End If
                            Case "esriGeometryPoint"
                                If pLayer.FeatureClass.ShapeType = esriGeometryType.esriGeometryPoint And pLayer.FeatureClass.FeatureType <> esriFeatureType.esriFTAnnotation Then
                                    If ETG_IsValidRasterCS(pLayer) Then
                                        pGLResultsCol.Add(pLayer.Name)
                                    Else
                                        bInvalid = True
                                    End If
                                End If
                            Case "esriGeometryAny"
                                If (pLayer.FeatureClass.ShapeType = esriGeometryType.esriGeometryPolygon Or pLayer.FeatureClass.ShapeType = esriGeometryType.esriGeometryPolyline) And pLayer.FeatureClass.FeatureType <> esriFeatureType.esriFTAnnotation Then
                                    If ETG_IsValidRasterCS(pLayer) Then
                                        pGLResultsCol.Add(pLayer.Name)
                                    Else
                                        bInvalid = True
                                    End If
                                End If
                            Case "esriGeometryMultipoint"
                                If pLayer.FeatureClass.ShapeType = esriGeometryType.esriGeometryMultipoint And pLayer.FeatureClass.FeatureType <> esriFeatureType.esriFTAnnotation Then
                                    If ETG_IsValidRasterCS(pLayer) Then
                                        pGLResultsCol.Add(pLayer.Name)
                                    Else
                                        bInvalid = True
                                    End If
                                End If
                            Case "esriGeometryMultiPatch"
                                If pLayer.FeatureClass.ShapeType = esriGeometryType.esriGeometryMultiPatch And pLayer.FeatureClass.FeatureType <> esriFeatureType.esriFTAnnotation Then
                                    If ETG_IsValidRasterCS(pLayer) Then
                                        pGLResultsCol.Add(pLayer.Name)
                                    Else
                                        bInvalid = True
                                    End If
                                End If
                            Case "esriGeometryLine"
                                ' "esriGeometryLine" leaves out multipoint and multipatch layers
                                ' through this empty branch and has no annotation test.
                                If pLayer.FeatureClass.ShapeType = esriGeometryType.esriGeometryMultipoint Or pLayer.FeatureClass.ShapeType = esriGeometryType.esriGeometryMultiPatch Then
                                    'exclude these two layer types
                                Else
                                    If ETG_IsValidRasterCS(pLayer) Then
                                        pGLResultsCol.Add(pLayer.Name)
                                    Else
                                        bInvalid = True
                                    End If
                                End If
                            ' "esriGeometryCollection" applies only the coordinate-system test, to
                            ' every valid feature layer.
                            Case "esriGeometryCollection"
                                If ETG_IsValidRasterCS(pLayer) Then
                                    pGLResultsCol.Add(pLayer.Name)
                                Else
                                    bInvalid = True
                                End If
                        End Select
                    End If
                End If
                pLayer = pEnumLayer.Next
            Loop
            ET_GetProjectedFL = pGLResultsCol


        Catch
            ' On an exception the result is Nothing, and bInvalid holds whatever the loop had set
            ' before the failure.
            ET_GetProjectedFL = Nothing
            Exit Function
        Finally
            ET_ReleaseObject(pMxDoc)
            ET_ReleaseObject(pMap)
        End Try

    End Function
    ''' <summary>
    ''' Returns the names of feature layers that look like TIN surfaces: valid, optionally visible,
    ''' passing ETG_IsValidRasterCS, and non-annotation polygon classes whose shape field has Z
    ''' values. Each must also have a STIN_ID field plus an A or E field. lInvalidCount counts
    ''' coordinate-system failures.
    ''' </summary>
    Function ETS_GetETTINLayers(Optional ByVal bVis As Boolean = False, _
        Optional ByRef lInvalidCount As Integer = 0) As Collection
        'returns a list of ET TINID surface layers
        Dim bVisibility As Boolean
        Dim bValid As Boolean
        Dim iPos1 As Integer
        Dim bIsSurface As Boolean

        Dim m_application As ESRI.ArcGIS.Framework.IApplication
        m_application = FenlaNia.ETHelperFunctions.m_App
        Dim pMxDoc As IMxDocument = m_application.Document
        Dim pMap As IMap = pMxDoc.FocusMap
        Dim pSurfaceLayCol As New Collection
        Dim pSurfaceLayDefCol As New Collection
        Dim pEnumLayer As IEnumLayer = Nothing
        Dim pLayer As IFeatureLayer
        Dim pFClass As IFeatureClass
        Dim pUID As UID = Nothing

        Try


            'get the number of layers in the current active map
            If pMap.LayerCount() = 0 Then
                Return Nothing
            End If

            pUID = New UID()
            pUID.Value = "{40A9E885-5533-11d0-98BE-00805F7CED21}" 'CLSID_FeatureLayer
            ' This enumeration is only tested for Nothing; the loop uses the second one obtained
            ' below.
            Dim enumLayer As IEnumLayer = pMap.Layers(pUID, True)
            If enumLayer Is Nothing Then
                Return Nothing
            End If

            pEnumLayer = pMap.Layers(pUID, True)
            pEnumLayer.Reset()
            pLayer = pEnumLayer.Next
            ' The ByRef counter is reset so that each call counts afresh.
            lInvalidCount = 0

            Do Until pLayer Is Nothing
                If pLayer.Valid Then
                    If TypeOf pLayer Is IFeatureLayer Then
                        If bVis Then
                            If pLayer.Visible = True Then
                                bVisibility = True
                            Else
                                bVisibility = False
                            End If
                        Else
                            bVisibility = True
                        End If

                        If bVisibility Then
                            ' The coordinate test runs before any shape test, so lInvalidCount
                            ' counts every considered feature layer that fails it. This includes
                            ' point or line layers that could never qualify as TIN surfaces.
                            If ETG_IsValidRasterCS(pLayer) Then
                                bIsSurface = True
                            Else
                                lInvalidCount = lInvalidCount + 1
                                bIsSurface = False
                            End If
                        Else
                            bIsSurface = False
                        End If

                        If bIsSurface Then
                            pFClass = pLayer.FeatureClass
                            ' Annotation is excluded, and only polygon classes go on to the field
                            ' checks.
                            If pFClass.ShapeType = esriGeometryType.esriGeometryPolygon And pFClass.FeatureType <> esriFeatureType.esriFTAnnotation Then
                                Dim pFields As IFields
                                Dim pField As IField
                                Dim pGeometryDef As IGeometryDef
                                Dim sShapeField As String = pFClass.ShapeFieldName
                                pFields = pFClass.Fields
                                Dim lPos As Integer = pFields.FindField(sShapeField)
                                pField = pFields.Field(lPos)
                                pGeometryDef = pField.GeometryDef
                                ' The Z flag comes from the shape field's GeometryDef, which is
                                ' found by name as in the other functions here.
                                If pGeometryDef.HasZ Then
                                    Dim lPosA As Integer = pFClass.FindField("A")
                                    Dim lPosE As Integer = pFClass.FindField("E")
                                    Dim lPosStinID As Integer = pFClass.FindField("STIN_ID")
                                    ' For example, a Z-enabled polygon class with fields E and
                                    ' STIN_ID passes as (False Or True) And True, while one with A
                                    ' and E but no STIN_ID fails.
                                    If (lPosA > -1 Or lPosE > -1) And (lPosStinID > -1) Then
                                        ' Names are added without a key, so duplicates are kept.
                                        ' ET_GfenlaNiaLayers removes them when merging.
                                        pSurfaceLayDefCol.Add(pLayer.Name)
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
                pLayer = pEnumLayer.Next
            Loop

            Return pSurfaceLayDefCol

        Catch ex As Exception
            Return Nothing
        Finally
            ET_ReleaseObject(pMxDoc)
            ET_ReleaseObject(pMap)
            ET_ReleaseObject(pEnumLayer)
        End Try
    End Function

#Region "Raster Layer"

    ''' <summary>
    ''' Returns the names of raster layers that pass ETG_IsValidRasterCS and whose pixel type is not
    ''' "CHAR", filtered by sType on the numeric pixel code. When bSingle is True, the result is
    ''' limited to single-band rasters. lInvalidCount counts coordinate-system failures and "CHAR"
    ''' rasters.
    ''' </summary>
    Function ETG_GetRasterLayers(Optional ByVal bSingle As Boolean = False, Optional ByRef lInvalidCount As Integer = 0, Optional ByVal sType As String = "All") As Collection
        'This gets only valid layers, i.e. the data sets that need not be 
        'converted to UTM. lInvalidCount returns the number of the others.
        Dim pRasterLayer As IRasterLayer
        Dim iPixelType As Short
        Dim pRasterBandCol As IRasterBandCollection
        Dim lBNum As Long

        Dim sPixelType As String
        Dim m_application As ESRI.ArcGIS.Framework.IApplication
        m_application = FenlaNia.ETHelperFunctions.m_App
        Dim pMxDoc As IMxDocument = m_application.Document
        Dim pMap As IMap = pMxDoc.FocusMap
        Dim pLayerCol As New Collection
        Dim pRasterLayerCol As New Collection
        Dim pLayer As ILayer
        Dim pEnumLayer As IEnumLayer = Nothing
        Dim pRaster As IRaster
        Dim pUID As UID = Nothing


        Try
            'get the number of layers in the current active map
            If pMap.LayerCount() = 0 Then
                Return Nothing
            End If

            pUID = New UID()
            pUID.Value = "{6CA416B1-E160-11D2-9F4E-00C04F6BC78E}"
            Dim enumLayer As IEnumLayer = pMap.Layers(pUID, True)
            If enumLayer Is Nothing Then
                Return Nothing
            End If

            pEnumLayer = pMap.Layers(pUID, True)
            pEnumLayer.Reset()
            pLayer = pEnumLayer.Next
            ' The counter is reset before the loop, so the caller's incoming value is overwritten.
            lInvalidCount = 0
            'loop through all raster layers to check which raster layers are 
            'not in geographic coord. system
            Do Until pLayer Is Nothing

                If pLayer.Valid Then
                    ' Layers from this enumeration that are not rasters, such as TINs, are neither
                    ' listed nor counted.
                    If TypeOf pLayer Is IRasterLayer Then
                        If ETG_IsValidRasterCS(pLayer) Then
                            pRasterLayer = pLayer
                            ' The raster is opened so that ETG_GetPixelType can report both a type
                            ' name and the numeric code in iPixelType, which the sType filters
                            ' use.
                            pRaster = ETG_OpenRasterFromLayer(pRasterLayer)
                            sPixelType = ETG_GetPixelType(pRaster, iPixelType)
                            If sPixelType = "CHAR" Then
                                lInvalidCount = lInvalidCount + 1
                            Else
                                'this checks the Pixel Type
                                If bSingle Then
                                    'it's assumed that an ET DEM is a one-band raster
                                    'Check if the raster is not a multi-bands image/raster

                                    pRasterBandCol = pRaster
                                    ' The band count comes from the raster's IRasterBandCollection
                                    ' interface, and only Count = 1 has a case. So with bSingle
                                    ' True, a three-band image is dropped without adding to
                                    ' lInvalidCount.
                                    Select Case pRasterBandCol.Count
                                        Case 1
                                            'only accept specific Pixel Type
                                            Select Case sType
                                                ' "All" takes any pixel code, "Fink" takes codes up
                                                ' to 9, and "Float" takes codes 10 and 11. For
                                                ' example, code 9 goes under "Fink", code 10 under
                                                ' "Float" and code 12 under neither, and any other
                                                ' sType adds nothing.
                                                Case "All"
                                                    pLayerCol.Add(pLayer.Name)
                                                Case "Fink"
                                                    If iPixelType <= 9 Then
                                                        pLayerCol.Add(pLayer.Name)
                                                    End If
                                                Case "Float"
                                                    If iPixelType > 9 And iPixelType <= 11 Then
                                                        pLayerCol.Add(pLayer.Name)
                                                    End If
                                            End Select

                                    End Select
                                Else
                                    'don't check if multi-band raster layer
                                    Select Case sType
                                        Case "All"
                                            pLayerCol.Add(pLayer.Name)
                                        Case "Fink"
                                            If iPixelType <= 9 Then
                                                pLayerCol.Add(pLayer.Name)
                                            End If
                                        Case "Float"
                                            If iPixelType > 9 And iPixelType <= 11 Then
                                                pLayerCol.Add(pLayer.Name)
                                            End If
                                    End Select
                                End If

                            End If

                        Else
                            lInvalidCount = lInvalidCount + 1
                            ' The jump lands on the label that advances the enumerator, so it
                            ' behaves like reaching the end of the loop body.
                            GoTo SkipLayer
                        End If
                    End If
                End If
SkipLayer:      pLayer = pEnumLayer.Next
            Loop

            lBNum = 5

            ' Assigning the function name and then leaving with Exit Function returns the
            ' collection, and the Finally block still runs.
            ETG_GetRasterLayers = pLayerCol

            Exit Function

        Catch ex As Exception
            ' The error description is logged with the version string before Nothing is returned.
            ET_WriteLogEntry(Err.Description & ET_GetVerString(), "ETG_GetRasterLayers Stopped working at band with number: " & lBNum, False)
            Return Nothing
        Finally

            ET_ReleaseObject(pMxDoc)
            ET_ReleaseObject(pMap)
            ET_ReleaseObject(pEnumLayer)
        End Try

    End Function

    ''' <summary>
    ''' Returns the first raster layer in enumeration order with the exact name sRLName, or Nothing
    ''' when none matches. An exception is logged and also yields Nothing.
    ''' </summary>
    Function ET_GetRasterLayer(ByVal sRLName As String) As IRasterLayer
        'Returns the Raster layer
        Dim m_application As ESRI.ArcGIS.Framework.IApplication
        m_application = FenlaNia.ETHelperFunctions.m_App
        Dim pMxDoc As IMxDocument = m_application.Document
        Dim pMap As IMap = pMxDoc.FocusMap
        Dim pEnumLayer As IEnumLayer
        Dim pLayerDef As ILayer
        Dim pRLayer As IRasterLayer = Nothing

        Try
            'First, get a list of all the rasterBitMaps
            Dim pUID As UID
            pUID = New UID()
            pUID.Value = "{6CA416B1-E160-11D2-9F4E-00C04F6BC78E}"
            pEnumLayer = pMap.Layers(pUID, True)
            pEnumLayer.Reset()

            pLayerDef = pEnumLayer.Next()
            Do Until pLayerDef Is Nothing
                ' Non-raster layers jump straight to the advance step, so a TIN sharing the name
                ' is never returned.
                If Not TypeOf pLayerDef Is IRasterLayer Then GoTo SkipLayer
                If pLayerDef.Name = sRLName Then
                    pRLayer = pLayerDef
                    ET_GetRasterLayer = pRLayer
                    ' Exit Do leaves the loop early, and the assignment after the loop then
                    ' returns the match, or Nothing when pRLayer was never set.
                    Exit Do
                End If
SkipLayer:      pLayerDef = pEnumLayer.Next()
            Loop

            ET_GetRasterLayer = pRLayer

        Catch
            ET_WriteLogEntry(Err.Description & ET_GetVerString(), "Runtime error caught in GetRaster_Layers", False)

            ET_GetRasterLayer = Nothing
            Exit Function
        Finally
            ET_ReleaseObject(pMxDoc)
            ET_ReleaseObject(pMap)
        End Try

    End Function
#End Region

#Region "Tin Layer"
    ''' <summary>
    ''' Classifies sName as "Raster" or "TIN" from the surface enumeration, otherwise as "Event"
    ''' when any valid feature layer has that name, and otherwise as "None". The "Event" answer does
    ''' not look at DataSourceType, so a plain feature layer with that name also gets it.
    ''' </summary>
    Function ET_GetLayerType(ByVal sName As String) As String
        'returns Raster, Tin or Event for a Surface layer,,
        '
        Dim m_application As ESRI.ArcGIS.Framework.IApplication
        m_application = FenlaNia.ETHelperFunctions.m_App
        Dim pMxDoc As IMxDocument = m_application.Document
        Dim pMap As IMap = pMxDoc.FocusMap
        Dim pLayer As IFeatureLayer
        Dim pEnumLayer As IEnumLayer
        Dim pLayerDef As ILayer
        Dim pUID As UID

        Try
            'First, get a list of all the raster layers
            pUID = New UID()
            pUID.Value = "{6CA416B1-E160-11D2-9F4E-00C04F6BC78E}"
            pEnumLayer = pMap.Layers(pUID, True)
            pEnumLayer.Reset()

            pLayerDef = pEnumLayer.Next()
            Do Until pLayerDef Is Nothing
                ' Only valid layers are matched, so an invalid raster with the name falls through
                ' to the feature-layer pass.
                If pLayerDef.Valid Then
                    If pLayerDef.Name = sName Then
                        If TypeOf pLayerDef Is IRasterLayer Then
                            ET_GetLayerType = "Raster"
                            Exit Function
                        End If
                        If TypeOf pLayerDef Is ITinLayer Then
                            ET_GetLayerType = "TIN"
                            Exit Function
                        End If
                    End If
                End If
                pLayerDef = pEnumLayer.Next()
            Loop

            pUID = New UID()
            pUID.Value = "{40A9E885-5533-11d0-98BE-00805F7CED21}" 'CLSID_FeatureLayer
            pEnumLayer = pMap.Layers(pUID, True)
            pEnumLayer.Reset()
            pLayer = pEnumLayer.Next
            'loop through the layers
            Do Until pLayer Is Nothing
                If pLayer.Valid Then
                    ' Any valid feature layer whose name matches, of any shape, ends the search
                    ' with "Event".
                    If pLayer Is Nothing OrElse pLayer.Name <> sName Then GoTo SkipLayer
                    ET_GetLayerType = "Event"
                    Exit Function
                End If
SkipLayer:      pLayer = pEnumLayer.Next
            Loop
            ' Reached only when neither pass finds the name.
            ET_GetLayerType = "None"

        Catch
            pMap = Nothing
            pLayerDef = Nothing
            pEnumLayer = Nothing
            pUID = Nothing
            ' Exceptions give "None" rather than Nothing, so callers of this function receive a
            ' string on every path.
            ET_GetLayerType = "None"
            Exit Function
        Finally
            ET_ReleaseObject(pMxDoc)
            ET_ReleaseObject(pMap)
        End Try

    End Function

#End Region

#End Region

End Module
End Namespace
