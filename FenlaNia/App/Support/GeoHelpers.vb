' Shared helpers for an ArcMap extension cover several jobs: comparing spatial references and
' reading their units, deriving a fuzzy tolerance from a dataset or envelope extent, and running
' spatial and attribute queries. They also filter keystrokes in numeric and field-name text boxes,
' build the version block added to log entries, clean names, launch the browser or mail client,
' and move older registry settings into the newer store. Layer-based functions resolve the layer
' by name through LayerQueries.ET_getLayer, and the application object comes from
' ETHelperFunctions.m_App. Error paths that log call LogWriter.ET_WriteLogEntry with
' Err.Description followed by ET_GetVerString. Most functions catch their own exceptions and
' return a fallback value (0, 1, False, Nothing, an empty string or "UNKNOWN") instead of
' throwing.
Imports System.Math

Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.DataManagementTools
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Namespace App.Support
Partial Module GeoHelpers

    ''' <summary>
    ''' Returns two things: the ByRef sVersion receives the fixed version "4.1", and the function
    ''' result is the runtime and product pair, here "ArcGIS Desktop". ET_GetVerString uses both.
    ''' </summary>
    Public Function ET_GetETSVersion(ByRef sVersion As String) As String
        Dim sProduct As String = "Desktop"
        Dim sRuntime As String = "ArcGIS"

        sVersion = "4.1"

        Return sRuntime & " " & sProduct

    End Function

    ''' <summary>
    ''' Maps the four handled geometry types to a display word; any other type gives "Unknown". An
    ''' exception, such as a Nothing feature class, gives an empty string, so callers can tell a
    ''' failure apart from an unhandled type.
    ''' </summary>
    Public Function ET_GetShapeType(ByRef pInFeatureClass As IFeatureClass) As String

        Try
            Dim sRet As String

            Select Case pInFeatureClass.ShapeType
                Case esriGeometryType.esriGeometryPolygon
                    sRet = "Polygon"
                Case esriGeometryType.esriGeometryPoint
                    sRet = "Point"
                Case esriGeometryType.esriGeometryPolyline
                    sRet = "Polyline"
                Case esriGeometryType.esriGeometryMultipoint
                    sRet = "Multipoint"
                Case Else
                    sRet = "Unknown"
            End Select

            Return sRet
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Asks a FieldChecker bound to the target workspace whether sName is a legal table name there.
    ''' A positive error code means the checker changed the name, so the corrected sValidName is
    ''' returned. Otherwise the input is returned unchanged. Any exception is logged and gives an
    ''' empty string, which callers must treat as a failure.
    ''' </summary>
    Public Function ET_ValidateFCName(ByRef sName As String, ByRef pFWS As IFeatureWorkspace) As String

        Try

            Dim pFieldChecker As IFieldChecker
            Dim sValidName As String = String.Empty

            pFieldChecker = New FieldCheckerClass
            pFieldChecker.ValidateWorkspace = pFWS
            Dim errorCode As Integer = pFieldChecker.ValidateTableName(sName, sValidName)

            ' The checker always fills sValidName, but only a positive code means it differs from
            ' the input.
            If errorCode > 0 Then
                Return sValidName
            Else
                Return sName
            End If
        Catch ex As Exception
            LogWriter.ET_WriteLogEntry(Err.Description + ET_GetVerString(), "ET_ValidateFCName", False)
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Builds the text block appended to every log entry: two blank lines, a runtime line, a
    ''' product line with the version from ET_GetETSVersion, and an app version line from
    ''' ET_App_Version. A blank app version becomes "Unknown". If building the block throws, the
    ''' whole result is just "Unknown".
    ''' </summary>
    Public Function ET_GetVerString() As String
        Dim sVersion As String = String.Empty

        Try

            Dim sArcGIS As String
            Dim sETS As String

            sETS = ET_GetETSVersion(sVersion)
            sArcGIS = ET_App_Version()

            ' Trim before Len treats a value made only of spaces the same as an empty one.
            If Len(Trim(sArcGIS)) = 0 Then sArcGIS = "Unknown"

            sETS = vbCrLf & vbCrLf & "Runtime: ESRI, " & sETS & vbCrLf & "ArcGIS Desktop Surface Editor " & sVersion & vbCrLf

            sETS = sETS & vbCrLf & "App Version: " & sArcGIS & vbCrLf

            Return sETS

        Catch ex As Exception
            Return "Unknown"
        End Try

    End Function

    ''' <summary>
    ''' Returns the upper-cased name of the coordinate unit, e.g. a unit named "Meter" gives
    ''' "METER". Projected systems report their linear unit and geographic systems their angular
    ''' unit. A Nothing reference gives "UNKNOWN".
    ''' </summary>
    Public Function ET_GetCoordUnits(ByVal inSref As ISpatialReference) As String
        Dim pGCS As IGeographicCoordinateSystem
        Dim pPCS As IProjectedCoordinateSystem
        Dim pUnit As IUnit
        Dim sUnit As String

        Try


            If inSref Is Nothing Then
                Return "UNKNOWN"
            End If

            If TypeOf inSref Is IProjectedCoordinateSystem Then
                pPCS = inSref
                pUnit = pPCS.CoordinateUnit
            Else
                pGCS = inSref
                pUnit = pGCS.CoordinateUnit
            End If

            sUnit = UCase(pUnit.Name)

            Return sUnit

        Catch ex As Exception
            Return "UNKNOWN"
        Finally
            pGCS = Nothing
            pPCS = Nothing
            pUnit = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Derives a fuzzy tolerance for the named layer as the mean of its extent width and height
    ''' divided by one million, i.e. (w + h) / 2000000. Example: 4000 by 6000 gives 10000 / 2000000
    ''' = 0.005. An empty feature class gives 0, and an empty extent gives 0.000000001. Unlike
    ''' ET_CalcFuzzyToleranceFC, the extent can first be projected into the focus map's spatial
    ''' reference, so the result is in map units.
    ''' </summary>
    Public Function ET_CalcFuzzyTolerance(ByVal sLayerName As String) As Double

        Dim pFC As IFeatureClass
        Dim pFL As IFeatureLayer
        Dim pDS As IGeoDataset
        Dim pEnvelope As IEnvelope
        Dim pEnvClone As IEnvelope
        Dim pApp As ESRI.ArcGIS.Framework.IApplication
        Dim pMxDoc As IMxDocument
        Dim pMap As IMap
        Dim dTol As Double
        Dim dTolerance As Double
        Dim dWidth As Double
        Dim dHeight As Double
        Dim pSRef As ISpatialReference
        Dim lCount As Long

        ' The document and map are fetched before the Try, so a missing application or document
        ' throws to the caller instead of returning 0.
        pApp = FenlaNia.ETHelperFunctions.m_App
        pMxDoc = pApp.Document
        pMap = pMxDoc.FocusMap

        Try
            pFL = LayerQueries.ET_getLayer(sLayerName)
            pFC = pFL.FeatureClass
            pDS = pFC

            pSRef = pDS.SpatialReference

            ' Passing Nothing counts every feature. Zero features ends the calculation before the
            ' extent is read.
            lCount = pFC.FeatureCount(Nothing)

            If lCount = 0 Then
                Return 0
            End If

            pEnvelope = pDS.Extent

            ' The extent gets the dataset's spatial reference so that Project below knows what it
            ' is converting from.
            pEnvelope.SpatialReference = pSRef
            pEnvClone = pEnvelope
            If pEnvelope.IsEmpty Then
                dTolerance = 0.000000001
            Else
                'must be in map units (meters)
                If ET_CompareSrefWithMapSref(pSRef) = False Then
                    If ET_CompareGCS(pSRef, pMap.SpatialReference) = False Then
                        pEnvClone.Project(pMap.SpatialReference)
                    End If
                End If
                dWidth = pEnvClone.Width
                dHeight = pEnvClone.Height

                ' Only negative sides return 0 here, so a zero-width extent, such as a single
                ' vertical line, still yields a tolerance from its height alone.
                If dWidth < 0 Or dHeight < 0 Then
                    Return 0
                End If
                dTolerance = (dWidth + dHeight) / 2000000
            End If

            Return dTolerance

        Catch
            LogWriter.ET_WriteLogEntry(Err.Description + ET_GetVerString(), "ET_CalcFuzzyTolerance", False)
            Return 0
        Finally
            ' Both COM references are released whether the calculation succeeded, returned early
            ' or failed.
            ET_ReleaseObject(pMxDoc)
            ET_ReleaseObject(pMap)
        End Try

    End Function

    ''' <summary>
    ''' Uses the same formula as ET_CalcFuzzyTolerance but never projects, so the result is in the
    ''' feature class's own coordinate units. Example in degrees: an extent of 2 by 1 gives 3 /
    ''' 2000000 = 0.0000015. No features gives 0, and an empty extent gives 0.000000001.
    ''' </summary>
    Public Function ET_CalcFuzzyToleranceFC(ByVal inFeatureClass As IFeatureClass) As Double

        Dim pEnvelope As IEnvelope
        Dim pEnvClone As IEnvelope
        Dim dTol As Double
        Dim dTolerance As Double
        Dim dWidth As Double
        Dim dHeight As Double
        Dim pSRef As ISpatialReference
        Dim pOutSref As ISpatialReference
        Dim lCount As Long
        Dim pDS As IGeoDataset

        Try
            pDS = inFeatureClass
            pSRef = pDS.SpatialReference
            lCount = inFeatureClass.FeatureCount(Nothing)

            If lCount = 0 Then
                Return 0
            End If

            pEnvelope = pDS.Extent

            pEnvelope.SpatialReference = pSRef
            pEnvClone = pEnvelope
            If pEnvelope.IsEmpty Then
                dTolerance = 0.000000001
            Else
                'must be in map units (meters)
                dWidth = pEnvClone.Width
                dHeight = pEnvClone.Height

                ' Here a zero side also returns 0, so point-like or perfectly straight extents
                ' give no tolerance, unlike the layer version.
                If dWidth <= 0 Or dHeight <= 0 Then
                    Return 0
                End If
                dTolerance = (dWidth + dHeight) / 2000000
            End If

            Return dTolerance

        Catch
            ' The log entry uses the label "ET_CalcFuzzyToleranceFC2", which is the string to
            ' search for in the log.
            LogWriter.ET_WriteLogEntry(Err.Description + ET_GetVerString(), "ET_CalcFuzzyToleranceFC2", False)
            Return 0
        Finally
            pEnvelope = Nothing
            pEnvClone = Nothing
            pSRef = Nothing
            pDS = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Applies the (w + h) / 2000000 formula directly to an envelope the caller has already put in
    ''' the wanted units. A Nothing envelope throws on IsEmpty and is logged, and it returns 0.
    ''' </summary>
    Public Function ET_CalcFuzzyToleranceEnvelope(ByVal inEnvelope As IEnvelope) As Double

        Dim dTol As Double
        Dim dTolerance As Double
        Dim dWidth As Double
        Dim dHeight As Double

        Try

            If inEnvelope.IsEmpty = False Then

                'must be in map units (meters)
                dWidth = inEnvelope.Width
                dHeight = inEnvelope.Height

                ' The same rules apply as in ET_CalcFuzzyToleranceFC: a zero or negative side
                ' gives 0, an empty envelope gives 0.000000001, and the result is in the
                ' envelope's own units.
                If dWidth <= 0 Or dHeight <= 0 Then
                    Return 0
                End If
                dTolerance = (dWidth + dHeight) / 2000000
            Else
                dTolerance = 0.000000001
            End If

            Return dTolerance

        Catch
            LogWriter.ET_WriteLogEntry(Err.Description + ET_GetVerString(), "ET_CalcFuzzyToleranceEnvelope", False)
            Return 0
        Finally
        End Try

    End Function

    ''' <summary>
    ''' Decides whether two spatial references share a datum by comparing datum factory codes. For a
    ''' projected system, the datum comes from its underlying geographic system. Example: a
    ''' projected system built on a datum and the plain geographic system of the same datum give
    ''' equal codes, so the result is True. Either reference Nothing gives False. Either reference
    ''' unknown gives True, so unknown data is never treated as needing projection.
    ''' </summary>
    Public Function ET_CompareGCS(ByVal pSref1 As ISpatialReference, ByVal pSref2 As ISpatialReference) As Boolean

        Dim pGCS1 As IGeographicCoordinateSystem
        Dim pGCS2 As IGeographicCoordinateSystem
        Dim sGCS1 As String
        Dim sGCS2 As String
        Dim pPCS1 As IProjectedCoordinateSystem
        Dim pPCS2 As IProjectedCoordinateSystem
        Dim lGCS1 As Long
        Dim lGCS2 As Long

        Try

            If pSref1 Is Nothing Or pSref2 Is Nothing Then Return False

            If TypeOf pSref1 Is IUnknownCoordinateSystem Or TypeOf pSref2 Is IUnknownCoordinateSystem Then
                Return True
            End If

            If TypeOf pSref1 Is IUnknownCoordinateSystem And TypeOf pSref2 Is IUnknownCoordinateSystem Then
                Return True
            End If

            ' Geographic and projected systems reach their datum by different paths, so each side
            ' is resolved separately before comparing.
            If TypeOf pSref2 Is IGeographicCoordinateSystem Then
                pGCS2 = pSref2
                lGCS2 = pGCS2.Datum.FactoryCode
                sGCS2 = pGCS2.Name
            Else
                pPCS2 = TryCast(pSref2, IProjectedCoordinateSystem)
                If Not pPCS2 Is Nothing Then
                    sGCS2 = pPCS2.GeographicCoordinateSystem.Name
                    lGCS2 = pPCS2.GeographicCoordinateSystem.Datum.FactoryCode
                End If
            End If

            If TypeOf pSref1 Is IGeographicCoordinateSystem Then
                pGCS1 = pSref1
                lGCS1 = pGCS1.Datum.FactoryCode
                sGCS1 = pGCS1.Name
            Else
                pPCS1 = TryCast(pSref1, IProjectedCoordinateSystem)
                If Not pPCS1 Is Nothing Then
                    sGCS1 = pPCS1.GeographicCoordinateSystem.Name
                    lGCS1 = pPCS1.GeographicCoordinateSystem.Datum.FactoryCode
                End If
            End If

            ' Only the datum codes are compared. The names read into sGCS1 and sGCS2 play no part
            ' in the result.
            Select Case lGCS1
                Case lGCS2
                    Return True
                Case Else
                    Return False
            End Select

        Catch
            Return False
        Finally
            pGCS1 = Nothing
            pPCS1 = Nothing
            pGCS2 = Nothing
            pPCS2 = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Opens the spatial reference dialog in edit mode, owned by the window handle hParent. It
    ''' starts from pInSref, or from a new unknown coordinate system when none is given, so the
    ''' dialog always has a reference to edit. bXY, bZ and bM are passed straight through as the
    ''' first three dialog flags. Any exception gives Nothing.
    ''' </summary>
    Public Function ET_GetUserSRef(ByVal pInSref As ISpatialReference, ByVal bXY As Boolean, ByVal bZ As Boolean, _
                            ByVal bM As Boolean, ByVal hParent As Integer) As ISpatialReference

        Dim pSpatialReferenceDialog As ISpatialReferenceDialog2
        Dim pSpatialReference As ISpatialReference

        Try
            If pInSref Is Nothing Then
                pInSref = New ESRI.ArcGIS.Geometry.UnknownCoordinateSystem
            End If

            pSpatialReferenceDialog = New SpatialReferenceDialog

            pSpatialReference = pSpatialReferenceDialog.DoModalEdit(pInSref _
                                                                              , bXY _
                                                                              , bZ _
                                                                              , bM _
                                                                              , False _
                                                                              , True _
                                                                              , True _
                                                                              , True _
                                                                              , hParent)

            Return pSpatialReference

        Catch
            Return Nothing
        Finally
            pSpatialReferenceDialog = Nothing
            ' Clearing the local after Return has been evaluated does not affect the reference
            ' already handed back.
            pSpatialReference = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Keystroke filter for integer text boxes: True means reject the character. A digit is
    ''' accepted only if the current text with the digit added at the end still passes IsNumeric.
    ''' Control keys such as backspace are accepted, and every other character is rejected,
    ''' including "-" and the decimal sign.
    ''' </summary>
    Public Function ET_CheckInteger(ByRef tBox As System.Windows.Forms.TextBox, ByVal ch As Char) As Boolean

        Dim deciSign As Char
        Dim sRegion As String
        Dim Culture As System.Globalization.CultureInfo = System.Globalization.CultureInfo.CurrentCulture

        sRegion = Culture.DisplayName
        With Culture.NumberFormat
            deciSign = .CurrencyDecimalSeparator
        End With

        If (IsNumeric(ch) And ch <> "-") Then
            ET_CheckInteger = (Not (IsNumeric(tBox.Text & ch)))
        Else
            ET_CheckInteger = Not (Char.IsControl(ch))
        End If

    End Function

    ''' <summary>
    ''' Keystroke filter for field names: True rejects the key. A character from the listed
    ''' punctuation set, the double quote or a space is rejected. Anything else returns False,
    ''' including control keys, which fall off the end with the default False.
    ''' </summary>
    Public Function ET_CheckFieldName(ByRef tBox As System.Windows.Forms.TextBox, ByVal ch As Char) As Boolean

        Dim sInvalid As String

        sInvalid = "~!@#$%^&*()`+={[}]|\:;'<,>?/"" "
        'bad characters or blank
        If InStr(sInvalid, ch) > 0 Or Len(Trim(ch)) = 0 Then
            Return True
        End If

        If Not (Char.IsControl(ch)) Then Return False

    End Function

    ''' <summary>
    ''' Keystroke filter for real numbers: True rejects the key. Digits follow the integer rule, and
    ''' other printable characters are rejected. The culture's currency decimal separator is allowed
    ''' when the text plus the separator is still numeric (e.g. "12" becomes "12.") or when the
    ''' selection is exactly the separator being replaced. A minus sign is allowed only with the
    ''' caret at position 0 and no leading minus already present. Accepted separator and minus keys
    ''' fall off the end with the default False.
    ''' </summary>
    Public Function ET_CheckReal(ByRef tBox As System.Windows.Forms.TextBox, ByVal ch As Char) As Boolean

        Dim deciSign As Char
        Dim sRegion As String
        Dim Culture As System.Globalization.CultureInfo = System.Globalization.CultureInfo.CurrentCulture

        sRegion = Culture.DisplayName
        With Culture.NumberFormat
            deciSign = .CurrencyDecimalSeparator
        End With

        If IsNumeric(ch) And ch <> "-" Then
            Return (Not (IsNumeric(tBox.Text & ch)))
        ElseIf ch = deciSign Then
            'reject unless the selection is the decimal sign or the text stays numeric
            If Not (tBox.SelectedText = deciSign Or IsNumeric(tBox.Text & ch)) Then
                Return True
            End If
        ElseIf ch = "-" Then
            'reject if the cursor is not at the start or the text already starts with -
            If Not (tBox.SelectionStart = 0) Or Left(tBox.Text, 1) = "-" Then
                Return True
            End If
        Else
            Return Not (Char.IsControl(ch))
        End If

    End Function

    ''' <summary>
    ''' Returns the current culture's currency decimal separator as a one-character string, the same
    ''' character ET_CheckReal treats as the decimal sign.
    ''' </summary>
    Public Function ET_GetDecimalSign() As String

        Dim sRegion As String
        Dim Culture As System.Globalization.CultureInfo = System.Globalization.CultureInfo.CurrentCulture
        Dim deciSign As Char

        sRegion = Culture.DisplayName
        With Culture.NumberFormat
            deciSign = .CurrencyDecimalSeparator
        End With

        Return deciSign

    End Function

    ''' <summary>
    ''' Shows the attribute query dialog for the named layer and, on OK, lets the dialog select the
    ''' matching features. It returns a one-based Collection holding the layer name at item 1 and
    ''' the dialog's query filter at item 2. If anything throws, the collection instead holds
    ''' "AttQuery" and Nothing, and the error is logged.
    ''' </summary>
    Public Function ET_AttributeQuery(ByVal sLName As String, ByVal iHwnd As IntPtr) As Collection

        Dim pApp As ESRI.ArcGIS.Framework.IApplication
        pApp = FenlaNia.ETHelperFunctions.m_App

        '**************************************************************
        '   Purpose:    Anzeige des Query Builders
        '   Input:      sLName as string - Name of the Layer
        '               iHwnd as int - Handle of the parent Window
        '   Output:     Collection - layer name and query filter
        '**************************************************************

        Dim pFl As IFeatureLayer
        Dim pQf As IQueryFilter2
        Dim colReturn As New Collection
        Dim strReturn As String = Nothing

        Try
            pFl = LayerQueries.ET_getLayer(sLName)

            Dim pqa As ESRI.ArcGIS.ArcMapUI.IQueryAttributes = New ESRI.ArcGIS.ArcMapUI.QueryAttributesClass
            pqa.Application = pApp
            pqa.Layer = pFl
            ' With this flag set, the dialog applies the selection itself, so callers only need
            ' the returned filter to repeat or record the query.
            pqa.SelectFeaturesInLayerOnOK = True

            '**************************************************************
            '   Call the QueryBuilder Dialog
            '**************************************************************
            pqa.DoModal(iHwnd)
            strReturn = pqa.Layer.Name
            pQf = pqa.QueryFilter
            colReturn.Add(strReturn)
            colReturn.Add(pQf)

            ET_AttributeQuery = colReturn
            ' Clearing the local before Finally keeps ET_ReleaseObject from receiving the
            ' collection being returned, because it then sees Nothing.
            colReturn = Nothing
        Catch
            colReturn.Add("AttQuery")
            colReturn.Add(Nothing)

            ET_AttributeQuery = colReturn
            LogWriter.ET_WriteLogEntry(Err.Description + ET_GetVerString(), "ET_AttributeQuery", False)
        Finally
            ET_ReleaseObject(colReturn)
        End Try

    End Function

    ''' <summary>
    ''' Returns the size of the layer's current selection set by viewing the feature layer through
    ''' IFeatureSelection. A missing layer or failed cast is logged and gives 0.
    ''' </summary>
    Public Function ET_CountSelected(ByVal sLName As String) As Long

        Dim pFL As IFeatureLayer
        Dim pFeatSel As IFeatureSelection

        Try
            pFL = LayerQueries.ET_getLayer(sLName)
            pFeatSel = pFL

            Return pFeatSel.SelectionSet.Count
        Catch
            ET_CountSelected = 0
            LogWriter.ET_WriteLogEntry(Err.Description + ET_GetVerString(), "ET_CountSelected", False)
        Finally
            pFL = Nothing
            pFeatSel = Nothing

        End Try

    End Function
    ''' <summary>
    ''' Counts features whose shape field has the relation relType to pGeometry. The accepted
    ''' strings are "Overlap", "Crosses", "Intersect", "Contains", "Touches" and "Within", matched
    ''' case-sensitively. Any other string sets no relation and leaves the filter's own setting. Any
    ''' exception gives 0, the same as a genuine empty result.
    ''' </summary>
    Public Function ET_CountFeaturesSpatialy(ByVal pGeometry As IGeometry, ByVal pFeatureClass As IFeatureClass, _
                                             ByVal inSref As ISpatialReference, ByVal relType As String) _
                                             As Integer

        Dim pSpatialFilter As ISpatialFilter

        Try
            pSpatialFilter = New SpatialFilter

            With pSpatialFilter
                .GeometryField = pFeatureClass.ShapeFieldName
                ' Geometries produced through this filter are expressed in inSref for the shape
                ' field.
                .OutputSpatialReference(.GeometryField) = inSref

                If relType = "Overlap" Then
                    .SpatialRel = esriSpatialRelEnum.esriSpatialRelOverlaps
                ElseIf relType = "Crosses" Then
                    .SpatialRel = esriSpatialRelEnum.esriSpatialRelCrosses
                ElseIf relType = "Intersect" Then
                    .SpatialRel = esriSpatialRelEnum.esriSpatialRelIntersects
                ElseIf relType = "Contains" Then
                    .SpatialRel = esriSpatialRelEnum.esriSpatialRelContains
                ElseIf relType = "Touches" Then
                    .SpatialRel = esriSpatialRelEnum.esriSpatialRelTouches
                ElseIf relType = "Within" Then
                    .SpatialRel = esriSpatialRelEnum.esriSpatialRelWithin
                End If

                .Geometry = pGeometry
            End With

            Return pFeatureClass.FeatureCount(pSpatialFilter)

        Catch ex As Exception
            Return 0
        Finally
            pSpatialFilter = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Builds the same spatial filter as ET_CountFeaturesSpatialy but returns a search cursor over
    ''' the matches, or Nothing if anything throws. The caller owns the cursor and must check for
    ''' Nothing before iterating.
    ''' </summary>
    Public Function ET_FindFeaturesSpatialy(ByVal pGeometry As IGeometry, ByVal pFeatureClass As IFeatureClass, _
                                            ByVal inSref As ISpatialReference, ByVal relType As String) As IFeatureCursor

        Dim pSpatialFilter As ISpatialFilter

        Try
            pSpatialFilter = New SpatialFilter

            With pSpatialFilter
                .GeometryField = pFeatureClass.ShapeFieldName
                .OutputSpatialReference(.GeometryField) = inSref

                If relType = "Overlap" Then
                    .SpatialRel = esriSpatialRelEnum.esriSpatialRelOverlaps
                ElseIf relType = "Crosses" Then
                    .SpatialRel = esriSpatialRelEnum.esriSpatialRelCrosses
                ElseIf relType = "Intersect" Then
                    .SpatialRel = esriSpatialRelEnum.esriSpatialRelIntersects
                ElseIf relType = "Contains" Then
                    .SpatialRel = esriSpatialRelEnum.esriSpatialRelContains
                ElseIf relType = "Touches" Then
                    .SpatialRel = esriSpatialRelEnum.esriSpatialRelTouches
                ElseIf relType = "Within" Then
                    .SpatialRel = esriSpatialRelEnum.esriSpatialRelWithin
                End If

                .Geometry = pGeometry

            End With

            ' Recycling is off, so each feature the cursor returns is a separate object that can
            ' be kept after the cursor moves on.
            Return pFeatureClass.Search(pSpatialFilter, False)

        Catch ex As Exception
            Return Nothing
        Finally
            pSpatialFilter = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Decrements the runtime callable wrapper count of a COM object. Any exception, such as
    ''' passing a non-COM object, is swallowed. The caller's variable is not set to Nothing even
    ''' though it is passed ByRef.
    ''' </summary>
    Public Sub ET_ReleaseObject(ByRef o As Object)

        Try
            If Not o Is Nothing Then
                System.Runtime.InteropServices.Marshal.ReleaseComObject(o)
            End If
        Catch
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Reads the geometry definition of the shape field and reports whether it stores Z values. If
    ''' the shape field is not found, FindField gives -1 and Field(-1) throws, so the error is
    ''' logged and the result is False.
    ''' </summary>
    Public Function ET_FCHasZ(ByVal pFeatureClass As IFeatureClass) As Boolean

        Dim pFields As IFields
        Dim pField As IField
        Dim pGeomDef As IGeometryDef
        Dim iIndex As Integer
        Dim sShapeField As String

        Try
            sShapeField = pFeatureClass.ShapeFieldName
            pFields = pFeatureClass.Fields
            iIndex = pFields.FindField(sShapeField)

            pField = pFields.Field(iIndex)
            pGeomDef = pField.GeometryDef

            If pGeomDef.HasZ = True Then
                Return True
            Else
                Return False
            End If
        Catch
            LogWriter.ET_WriteLogEntry(Err.Description + ET_GetVerString(), "ET_FCHasZ", False)
            Return False
        Finally
            pFields = Nothing
            pField = Nothing
            pGeomDef = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Same lookup as ET_FCHasZ but reports whether the shape field stores M values. Errors are
    ''' logged and give False.
    ''' </summary>
    Public Function ET_FCHasM(ByVal pFeatureClass As IFeatureClass) As Boolean

        Dim pFields As IFields
        Dim pField As IField
        Dim pGeomDef As IGeometryDef
        Dim iIndex As Integer
        Dim sShapeField As String

        Try
            sShapeField = pFeatureClass.ShapeFieldName
            pFields = pFeatureClass.Fields
            iIndex = pFields.FindField(sShapeField)

            pField = pFields.Field(iIndex)
            pGeomDef = pField.GeometryDef

            If pGeomDef.HasM = True Then
                Return True
            Else
                Return False
            End If
        Catch
            LogWriter.ET_WriteLogEntry(Err.Description + ET_GetVerString(), "ET_FCHasM", False)
            Return False
        Finally
            pFields = Nothing
            pField = Nothing
            pGeomDef = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Trims surrounding spaces, then strips any run of leading and trailing underscores, trimming
    ''' again after each removal so spaces exposed between underscores go too. Underscores inside
    ''' the string are kept. Example: "  __ab_c _ " becomes "__ab_c _", then "ab_c _", then "ab_c".
    ''' </summary>
    Public Function ET_CleanString(ByVal sIn As String) As String

        Dim sString As String

        sString = Trim(sIn)

        Try
            'remove leading spaces
            While Left(sString, 1) = " "
                Mid(sString, 1, 1) = ""
                sString = Trim(sString)
            End While

            While Right(sString, 1) = " "
                Mid(sString, Len(sString), 1) = ""
                sString = Trim(sString)
            End While

            If Left(sString, 1) = "_" Then
                While Left(sString, 1) = "_"
                    sString = Mid(sString, 2)
                    sString = Trim(sString)
                End While
            End If

            If Right(sString, 1) = "_" Then
                While Right(sString, 1) = "_"
                    sString = Left(sString, Len(sString) - 1)
                    sString = Trim(sString)
                End While
            End If

            ET_CleanString = sString

        Catch
            Return sString
        End Try
    End Function

    ''' <summary>
    ''' Reads the command registered under HKEY_CLASSES_ROOT\HTML\shell\open\command, lower-cases
    ''' it, drops all quotes and cuts everything after the last ".exe". Example: a value of
    ''' "c:\b\x.exe" -- "%1" with its quotes becomes c:\b\x.exe. There is no Catch, so a missing key
    ''' or value throws to the caller after Finally has closed any key that was opened.
    ''' </summary>
    Public Function GetDefaultBrowser() As String

        Dim browser As String = String.Empty
        Dim key As Microsoft.Win32.RegistryKey = Nothing
        Dim quoteChar As String = ControlChars.Quote

        Try
            'read default browser path from win xp registry key
            key = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey("HTML\shell\open\command", False)

            'get default browser path
            browser = key.GetValue(Nothing).ToString.ToLower.Replace(quoteChar, "")
            If Not browser.EndsWith("exe") Then
                'get rid of everything after the ".exe"
                browser = browser.Substring(0, browser.LastIndexOf(".exe") + 4)
            End If

        Finally
            If key Is Nothing Then
            Else
                key.Close()
            End If
        End Try

        Return browser

    End Function

    ''' <summary>
    ''' Builds a mailto URI from the address, prepending "mailto:" unless it is already there in any
    ''' case. The subject is added as ?subject= and the body as &amp;body=, or as ?body= when there
    ''' is no subject. Both are appended as given. The URI is passed to Process.Start, which opens
    ''' the default handler, and any exception gives False.
    ''' </summary>
    Public Function OpenEmail(ByVal EmailAddress As String, _
                              Optional ByVal Subject As String = "", _
                              Optional ByVal Body As String = "") As Boolean
        Dim sEmail As String
        Dim retVal As Boolean = True
        sEmail = EmailAddress
        If LCase(Left(sEmail, 7)) <> "mailto:" Then _
            sEmail = "mailto:" & sEmail
        If Subject <> "" Then _
            sEmail = sEmail & "?subject=" & Subject
        If Body <> "" Then _
            sEmail = sEmail & If(Subject <> "", "&", "?") & "body=" & Body

        Try
            System.Diagnostics.Process.Start(sEmail)
        Catch
            retVal = False
        End Try
        Return retVal
    End Function

    ''' <summary>
    ''' Migration runs only when nothing exists at the 3.0 path under the common application data
    ''' folder. A connections value under the local machine key takes precedence. Only if it is
    ''' blank is the current user key tried, and the InValued and OutValued settings are read from
    ''' the same hive that supplied the connections. If both hives are blank there is nothing to
    ''' migrate. All errors are swallowed, so a failed migration looks the same to callers as one
    ''' that was not needed.
    ''' </summary>
    Public Sub transfer20to30()

        '********************************************************
        'Purpose:   Prüft ob 3.0 Einstellungen bereits exitieren
        '           Wenn nicht, werden die 2.0er Einstellungen
        '           übernommen.
        '********************************************************

        Dim spath_30 As String                      'Environment Path of Base 3.0
        Dim spath_20 As String                      'Environment Path of Base 2.0

        spath_30 = System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) _
                   & "\MilaTro\ETS"

        Dim fi_30 As New IO.FileInfo(spath_30)      'CheckFile

        Try
            'if 3.0 file exists already - nothing to transfer
            If fi_30.Exists Then Exit Sub

            'check to see if we have any connection strings
            Dim sConnections As String

            ' The connections list is read from the value named "0", with an empty string returned
            ' when it is absent.
            sConnections = ConfigValues.bGetRegValue(Microsoft.Win32.RegistryHive.LocalMachine, "SOFTWARE\FenlaNia\Connections", "0", "")   'LM
            If sConnections = "" Then
                sConnections = ConfigValues.bGetRegValue(Microsoft.Win32.RegistryHive.CurrentUser, "Software\FenlaNia\Connections", "0", "")   'CU
                If sConnections = "" Then
                    'nothing to import from 2.0
                    Exit Sub
                Else
                    'Read the Key-Values
                    Dim invalued As String = ConfigValues.bGetRegValue(Microsoft.Win32.RegistryHive.CurrentUser, "Software\FenlaNia", "InValued", "")
                    Dim outvalued As String = ConfigValues.bGetRegValue(Microsoft.Win32.RegistryHive.CurrentUser, "Software\FenlaNia", "OutValued", "")

                    'write to registry
                    Dim bSuc As Boolean = PathHelper.bWriteSettings30(sConnections, invalued, outvalued) 'write 3.0 OK
                End If
            Else
                'Read the Key-Values
                Dim invalued As String = ConfigValues.bGetRegValue(Microsoft.Win32.RegistryHive.LocalMachine, "SOFTWARE\FenlaNia", "InValued", "")
                Dim outvalued As String = ConfigValues.bGetRegValue(Microsoft.Win32.RegistryHive.LocalMachine, "SOFTWARE\FenlaNia", "OutValued", "")

                'write to registry
                Dim bSuc As Boolean = PathHelper.bWriteSettings30(sConnections, invalued, outvalued) 'write 3.0 OK
            End If

        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Treats two spatial references as matching when their factory codes are equal. Unlike
    ''' ET_CompareGCS, a Nothing reference counts as a match, as does an unknown coordinate system
    ''' on either side. Only an exception gives False, after logging.
    ''' </summary>
    Public Function ET_CompareSrefs(ByVal pSRef1 As ISpatialReference, _
                                    ByVal pSRef2 As ISpatialReference) As Boolean

        Try
            If pSRef2 Is Nothing Or pSRef1 Is Nothing Then Return True

            If TypeOf (pSRef2) Is IUnknownCoordinateSystem Or _
                TypeOf pSRef1 Is IUnknownCoordinateSystem Then Return True

            If pSRef2.FactoryCode = pSRef1.FactoryCode Then
                Return True
            Else
                Return False
            End If

        Catch
            LogWriter.ET_WriteLogEntry(Err.Description + ET_GetVerString(), "ET_CompareSrefs", False)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns the factor that turns an area in squared coordinate units into sUnitOut. The factor
    ''' is MetersPerUnit squared divided by the square meters in one target unit, rounded to 10
    ''' decimals. Example: a foot-based system has 0.3048 meters per unit, giving 0.09290304, so
    ''' "SQUARE FOOT" gives 1 and "HECTARE" gives 0.0000092903. A Nothing reference, a geographic
    ''' system, an unlisted unit name or an exception all give 1.
    ''' </summary>
    Public Function ET_ConvertAreaUnits(ByVal inSref As ISpatialReference, ByVal sUnitOut As String) As Double

        Dim pPcs As IProjectedCoordinateSystem
        Dim pLUnit As ILinearUnit
        Dim dConvOut As Double
        Dim dConvIn As Double
        Dim dConvert As Double
        Dim dConv As Double

        Try


            If inSref Is Nothing Then
                Return 1
            End If

            If TypeOf inSref Is IProjectedCoordinateSystem Then
                pPcs = inSref
                pLUnit = pPcs.CoordinateUnit
                dConvIn = pLUnit.MetersPerUnit
                dConvert = dConvIn ^ 2
                ' Unit names must match exactly in upper case, the form ET_GetCoordUnits produces.
                Select Case sUnitOut
                    Case "SQUARE METER"
                        dConvOut = 1
                    Case "SQUARE KILOMETER"
                        dConvOut = 1000000
                    Case "HECTARE"
                        dConvOut = 10000
                    Case "SQUARE FOOT"
                        dConvOut = 0.092903040000001
                    Case "SQUARE MILE"
                        dConvOut = 2589988.1103
                    Case "ACRE"
                        dConvOut = 4046.856
                    Case "SQUARE YARD"
                        dConvOut = 0.836127360000002
                    Case "DECARE"
                        dConvOut = 1000
                    Case "ARE"
                        dConvOut = 100
                    Case Else
                        Return 1
                End Select

                dConv = System.Math.Round((dConvert / dConvOut), 10)
            Else
                dConv = 1
            End If

            Return dConv

        Catch
            Return 1
        End Try

    End Function

    ''' <summary>
    ''' Picks a step size from the count by powers of ten, about one step per hundredth of the
    ''' count: up to 100 gives 1, up to 1000 gives 10, up to 10000 gives 100, up to 100000 gives
    ''' 1000, and anything larger gives 10000. Example: 5000 gives 100, i.e. fifty steps. Zero and
    ''' negative counts give 1.
    ''' </summary>
    Public Function ET_GetStep(ByVal lCount As Long) As Integer

        Dim iStep As Integer

        Try
            If lCount <= 100 Then
                iStep = 1
            ElseIf lCount > 100 And lCount <= 1000 Then
                iStep = 10
            ElseIf lCount > 1000 And lCount <= 10000 Then
                iStep = 100
            ElseIf lCount > 10000 And lCount <= 100000 Then
                iStep = 1000
            ElseIf lCount > 100000 Then
                iStep = 10000
            End If

            Return iStep
        Catch
            Return 1
        End Try
    End Function
End Module
End Namespace
