' Draws a surface profile directly on the map view: each sampled height becomes a perpendicular
' offset from an alignment polyline, so the profile shows as a line running beside the alignment.
' The constructor copies the Z scale and base from the main profile form, and the text and combo
' events enable the action buttons once a surface, scale and base are entered. Preview stores the
' symbology in My.Settings, removes the previous temporary graphics, rebuilds the geometry lists
' in makeLayoutGraphics and draws them. Save rebuilds the same lists and writes the chosen kinds
' to a new shapefile layer. The four graphic name constants tie together drawing, deleting,
' grouping on OK and the component-type value stored with each saved feature.
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geometry
Imports App.Support
Imports ETS41_101
Namespace FenlaNia
Public Class frmETS_ProfileOnView

    ' Public variable holding the alignment line the profile is drawn along
    Public pPolyline As IPolyline

    ' Private variables for the form
    Private pForm As frmETS_Profile
    ''' <summary>
    ''' Profile height that maps onto the alignment itself, so a point at this height gets a
    ''' zero-length offset; it is read from txtBase on each build.
    ''' </summary>
    Private pBase As Double = 0
    ''' <summary>
    ''' Holds "Left" or "Right" from the option buttons and is passed to GeometryTools.ET_PerpLine
    ''' to choose the side of the alignment the offsets go to.
    ''' </summary>
    Private pSide As String
    Private pBaseLine As IPolyline
    ''' <summary>
    ''' Pieces of the profile line, one per alignment segment, each closed off at the cross built at
    ''' an alignment vertex.
    ''' </summary>
    Private pLines As List(Of IPolyline)
    ''' <summary>
    ''' Crosses at the first station and at alignment vertices that carry a height; an inner vertex
    ''' with a height gets two.
    ''' </summary>
    Private pRightAngleCrosses As List(Of IPolyline)
    ''' <summary>
    ''' Crosses at profile points that are not alignment vertices.
    ''' </summary>
    Private pDataAngleCrosses As List(Of IPolyline)
    ''' <summary>
    ''' This field and the four flags below are set only from the save dialog and read only by
    ''' CreateLayer.
    ''' </summary>
    Private pResultLayerName As String
    Private pAddCrosses As Boolean
    Private pAddVertices As Boolean
    Private pAddLine As Boolean
    Private pAddDataAngles As Boolean

    ''' <summary>
    ''' Element names for each graphic kind; the same strings are used to draw, delete and group the
    ''' graphics and are written into the Cmpnt_Typ field of saved features.
    ''' </summary>
    Private Const PROFILE_LINE As String = "ETSProfile_ProfileLine"
    Private Const PROFILE_BASE As String = "ETSProfile_ProfileBase"
    Private Const PROFILE_VERTEX As String = "ETSProfile_ProfileVertex"
    Private Const PROFILE_DATAPOINT As String = "ETSProfile_ProfileDataPoint"


    Public Sub New(ByRef mainForm As frmETS_Profile)
        MyBase.New()
        Me.InitializeComponent()
        Try
            Me.pForm = mainForm
            ' Prepare the graphic line symbology comboBoxes
            Me.setupStyleStrings()
            Me.opLeft.Checked = True
            ' Copy values from the main form to this form GUI
            Me.txtZScale.Text = Me.pForm.cControl.zScale.ToString("0")
            Me.txtBase.Text = Me.pForm.cControl.chartPane.chartBase.ToString("0")
            ' The text assignments above raise TextChanged and run checkInputs; disabling here
            ' leaves all three action buttons off until a later edit runs checkInputs again.
            Me.cmdSave.Enabled = False
            Me.cmdPreview.Enabled = False
            Me.cmdOK.Enabled = False
        Catch ex As Exception
            ' Construction errors are logged with the version string and not rethrown, so the
            ' dialog still opens with whatever setup finished.
            Dim eMsg As String = ex.Message & GeoHelpers.ET_GetVerString()
            Dim source As String = Me.Name & ":INI"
            Call LogWriter.ET_WriteLogEntry(eMsg, source, False)
        End Try
    End Sub

    ''' <summary>
    ''' Both typing and picking a list entry re-evaluate the button state.
    ''' </summary>
    Private Sub cmbSurface_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbSurface.TextChanged, cmbSurface.SelectedIndexChanged
        Try
            Me.checkInputs()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub txtZScale_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtZScale.KeyPress
        Try
            Dim txt As TextBox = CType(sender, TextBox)
            ' A True result from ET_CheckDouble sets Handled and drops the keystroke, so only
            ' characters it accepts reach the box.
            e.Handled = GeoHelpers.ET_CheckDouble(txt, e.KeyChar, False)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub txtBase_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBase.TextChanged
        Try
            Me.checkInputs()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub txtBase_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtBase.KeyPress
        Try
            Dim txt As TextBox = CType(sender, TextBox)
            ' Same keystroke filter as the Z scale box.
            e.Handled = GeoHelpers.ET_CheckDouble(txt, e.KeyChar, False)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub txtZScale_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtZScale.TextChanged
        Try
            Me.checkInputs()
        Catch ex As Exception

        End Try
    End Sub

    ' Let the user pick the color of a symbology button
    Private Sub cmdColor_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdDataColor.Click, cmdVertColor.Click, cmdCrossColor.Click, cmdLineColor.Click
        Try
            Dim btn As Button = CType(sender, Button)
            ' The dialog opens on the button's current color and Cancel leaves it unchanged; the
            ' button's BackColor is the value that drawing and the saved settings read.
            optionColorDialog.Color = btn.BackColor
            If optionColorDialog.ShowDialog() <> System.Windows.Forms.DialogResult.Cancel Then
                btn.BackColor = optionColorDialog.Color
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub cmdPreview_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPreview.Click
        Try
            ' Order matters: settings are saved, old graphics with the four names are removed so
            ' previews do not pile up, and the lists are rebuilt before drawProfile reads them. A
            ' failed build throws into the catch below and nothing is drawn.
            Me.UpdateLayoutParams()
            Me.deleteProfileGraphics()
            Me.makeLayoutGraphics()
            Me.drawProfile()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub cmdSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSave.Click
        Try
            ' Each checkbox starts checked unless the matching style is "None"; the user's choices
            ' are kept in the pAdd fields for CreateLayer.
            Dim saveForm As New frmETS_SaveGraphicsAsLayer()
            saveForm.txtSurface.Text = cmbSurface.Text
            saveForm.chkLine.Checked = Not (cmbLineStyle.Text = "None")
            saveForm.chkCrosses.Checked = Not (cmbCrossStyle.Text = "None")
            saveForm.chkVertices.Checked = Not (cmbVertStyle.Text = "None")
            saveForm.chkDataPoints.Checked = Not (cmbDataStyle.Text = "None")
            If saveForm.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                Me.pResultLayerName = saveForm.txtResult.Text
                Me.pAddLine = saveForm.chkLine.Checked
                Me.pAddCrosses = saveForm.chkCrosses.Checked
                Me.pAddVertices = saveForm.chkVertices.Checked
                Me.pAddDataAngles = saveForm.chkDataPoints.Checked
                ' The lists are rebuilt from the current inputs rather than reused from the last
                ' preview, so a save works without a preview; a failed build throws into the catch
                ' below and CreateLayer is skipped.
                Me.makeLayoutGraphics()
                Me.CreateLayer()
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Try
            Dim graphicNames As New List(Of String)
            graphicNames.Add(PROFILE_LINE)
            graphicNames.Add(PROFILE_BASE)
            graphicNames.Add(PROFILE_VERTEX)
            graphicNames.Add(PROFILE_DATAPOINT)
            ' Groups the elements carrying the four profile names through GraphicsHelper before
            ' closing; the FormClosed handler still runs after Close.
            GraphicsHelper.ETS_GroupGraphicsByName("", graphicNames, True)
            Me.Close()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Try
            ' Cancel only sets the result and closes; the temporary graphics are removed by the
            ' FormClosed handler.
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.Close()
        Catch ex As Exception

        End Try
    End Sub

    ' Set up the line symbology comboBoxes and color buttons
    Private Sub setupStyleStrings()

        Try
            Dim styleStrings() As String

            Me.cmbLineStyle.Items.Clear()
            Me.cmbCrossStyle.Items.Clear()
            Me.cmbVertStyle.Items.Clear()
            Me.cmbDataStyle.Items.Clear()

            ' The order fixes the style code: drawProfile passes SelectedIndex, so Solid is 0
            ' through Dash Dot Dot at 4, and None at 5 is never drawn because drawProfile checks
            ' its text first.
            styleStrings = New String() {"Solid", "Dash", "Dot", "Dash Dot", "Dash Dot Dot", "None"}
            Me.cmbLineStyle.Items.AddRange(styleStrings)
            Me.cmbCrossStyle.Items.AddRange(styleStrings)
            Me.cmbVertStyle.Items.AddRange(styleStrings)
            Me.cmbDataStyle.Items.AddRange(styleStrings)

            ' SelectedItem, not Text: under Mono a drop-down list's Text selects no item.
            Me.cmbLineStyle.SelectedItem = My.Settings.GrLineStyle
            Me.cmbCrossStyle.SelectedItem = My.Settings.GrCrossStyle
            Me.cmbVertStyle.SelectedItem = My.Settings.GrVertStyle
            Me.cmbDataStyle.SelectedItem = My.Settings.GrDataStyle

            Me.cmbLineWidth.Items.Clear()
            Me.cmbCrossWidth.Items.Clear()
            Me.cmbVertWidth.Items.Clear()
            Me.cmbDataWidth.Items.Clear()

            ' Widths are stored as the strings "1" to "5" so SelectedItem can match the string
            ' settings, and drawProfile turns the chosen text back into a number with CInt.
            For w As Integer = 1 To 5
                Me.cmbLineWidth.Items.Add(w.ToString())
                Me.cmbCrossWidth.Items.Add(w.ToString())
                Me.cmbVertWidth.Items.Add(w.ToString())
                Me.cmbDataWidth.Items.Add(w.ToString())
            Next

            Me.cmbLineWidth.SelectedItem = My.Settings.GrLineWidth
            Me.cmbCrossWidth.SelectedItem = My.Settings.GrCrossWidth
            Me.cmbVertWidth.SelectedItem = My.Settings.GrVertWidth
            Me.cmbDataWidth.SelectedItem = My.Settings.GrDataWidth

            Me.cmdLineColor.BackColor = My.Settings.GrLineColor
            Me.cmdCrossColor.BackColor = My.Settings.GrCrossColor
            Me.cmdVertColor.BackColor = My.Settings.GrVertColor
            Me.cmdDataColor.BackColor = My.Settings.GrDataColor

        Catch ex As Exception

        End Try

    End Sub

    ' Build the profile geometry along the alignment for the selected surface profile
    Private Sub makeLayoutGraphics()

        Dim vDistance As Double
        Dim pPointColl, pProfileSegment As IPointCollection
        Dim i, j As Integer
        Dim profileName As String
        Dim sPoint, tPoint, dPoint As IPoint
        Dim vScale As Double = 10
        Dim pLine As IPolyline

        Try
            ' The surface text is the key into the main form's ColProfiles, so it must match a
            ' stored profile name.
            profileName = Me.cmbSurface.Text
            sPoint = New Point
            dPoint = New Point
            tPoint = New Point
            pProfileSegment = Nothing
            vScale = 10

            ' The same alignment is used as a point collection so its vertices can supply the
            ' direction for the crosses.
            pPointColl = Me.pPolyline
            ' All three lists are replaced on every build, so nothing from an earlier preview
            ' carries into a later one.
            pLines = New List(Of IPolyline)
            pRightAngleCrosses = New List(Of IPolyline)
            pDataAngleCrosses = New List(Of IPolyline)
            Dim thisProfile As ETprofile.Profile = Me.pForm.cControl.ColProfiles(profileName)
            Dim pPoint As ETprofile.profPoint

            i = 0
            If opLeft.Checked = True Then
                pSide = "Left"

            Else
                pSide = "Right"

            End If

            ' Grab control settings for the profile
            vScale = CDbl(Me.txtZScale.Text)
            ' This parse and the Z scale parse above throw on text such as "-" or "."; the catch
            ' logs it and throws it on, so neither Preview nor Save goes on with the lists.
            Me.pBase = CDbl(Me.txtBase.Text)


            Dim pStationLine As New PolylineClass
            For Each pPoint In thisProfile.pointList
                ' With the ratio flag False the station is a distance from the alignment's start,
                ' and esriNoExtension keeps the returned point on the alignment for stations past
                ' its end.
                Me.pPolyline.QueryPoint(esriSegmentExtension.esriNoExtension, pPoint.Station, False, sPoint)

                ' dPoint holds the previous station and tPoint the current one; for the first
                ' point tPoint instead takes the alignment's second vertex, giving the direction
                ' of the first segment.
                If i = 0 Then
                    dPoint.PutCoords(sPoint.X, sPoint.Y)
                    tPoint = pPointColl.Point(1)
                    ' A point without data starts the profile segment on the alignment itself,
                    ' with no cross.
                    If pPoint.Height = ProfileGeometry.NO_DATA Then
                        pStationLine.AddPoint(dPoint)
                        pProfileSegment = New Polyline
                        pProfileSegment.AddPoint(dPoint)
                    Else
                        ' Offset length is height above the base times the Z scale: height 105,
                        ' base 100 and scale 10 give a cross 50 map units long, and the profile
                        ' segment starts at its far end.
                        vDistance = (pPoint.Height - Me.pBase) * vScale
                        pLine = GeometryTools.ET_PerpLine(dPoint, tPoint, Me.pSide, vDistance, True)
                        Me.pRightAngleCrosses.Add(pLine)
                        pStationLine.AddPoint(dPoint)
                        pProfileSegment = New Polyline
                        pProfileSegment.AddPoint(pLine.ToPoint)
                    End If
                    j = 0
                Else
                    ' The current station goes into tPoint; dPoint is moved to it after each point
                    ' so the next cross can look back along the alignment.
                    tPoint.PutCoords(sPoint.X, sPoint.Y)
                    If pPoint.Height = ProfileGeometry.NO_DATA Then
                        ' A no-data point is placed on the alignment, so the profile line drops
                        ' back to the baseline there.
                        If (pPoint.Type And 1) = 1 Then
                            pStationLine.AddPoint(tPoint)
                            pProfileSegment.AddPoint(tPoint)
                            dPoint.PutCoords(tPoint.X, tPoint.Y)
                            ' j counts alignment segments already passed, and the guard keeps
                            ' Point(j + 2) inside the collection. With three vertices, the first
                            ' inner vertex moves j from 0 to 1; the last vertex closes the
                            ' profile segment into pLines.
                            If j + 2 < pPointColl.PointCount Then
                                j = j + 1
                            Else
                                Me.pLines.Add(pProfileSegment)
                            End If
                        Else
                            pStationLine.AddPoint(tPoint)
                            pProfileSegment.AddPoint(tPoint)
                        End If
                    Else
                        ' Here the direction runs backward from tPoint to dPoint, so the side name
                        ' passed to ET_PerpLine is the opposite of pSide, while the first cross
                        ' above is built forward with pSide itself.
                        vDistance = (pPoint.Height - Me.pBase) * vScale
                        If Me.pSide = "Right" Then
                            pLine = GeometryTools.ET_PerpLine(tPoint, dPoint, "Left", vDistance, True)
                        Else
                            pLine = GeometryTools.ET_PerpLine(tPoint, dPoint, "Right", vDistance, True)
                        End If

                        ' At an alignment vertex the current piece of profile line ends at this
                        ' cross and is stored; a second cross at the same vertex, perpendicular to
                        ' the next segment, then starts a new piece.
                        If (pPoint.Type And 1) = 1 Then 'Vertices
                            Me.pRightAngleCrosses.Add(pLine)
                            pStationLine.AddPoint(tPoint)
                            pProfileSegment.AddPoint(pLine.ToPoint)
                            dPoint.PutCoords(tPoint.X, tPoint.Y)
                            Me.pLines.Add(pProfileSegment)
                            ' With a four-vertex alignment, the vertex at index 1 takes Point(2)
                            ' as the next direction and the vertex at index 2 takes Point(3); at
                            ' the last vertex j + 2 equals the count and no new piece starts.
                            If j + 2 < pPointColl.PointCount Then
                                tPoint = pPointColl.Point(j + 2)
                                pLine = GeometryTools.ET_PerpLine(dPoint, tPoint, Me.pSide, vDistance, True)
                                pProfileSegment = New Polyline
                                pProfileSegment.AddPoint(pLine.ToPoint)
                                Me.pRightAngleCrosses.Add(pLine)
                                j = j + 1
                            End If

                        Else
                            ' Other data points add a cross and extend the current piece, which is
                            ' stored in pLines only when a vertex point is reached.
                            Me.pDataAngleCrosses.Add(pLine)
                            pStationLine.AddPoint(tPoint)
                            pProfileSegment.AddPoint(pLine.ToPoint)
                            dPoint.PutCoords(tPoint.X, tPoint.Y)

                        End If
                    End If
                End If

                ' i only tells the first point from the rest.
                i = i + 1
            Next pPoint
            ' pStationLine holds every station on the alignment itself, in profile order; it is drawn and
            ' saved as the PROFILE_BASE graphic.
            Me.pBaseLine = pStationLine

        Catch ex As Exception
            ' The error is logged and rethrown so that Preview and Save stop before using partly
            ' built lists.
            Dim eMsg As String = ex.Message & GeoHelpers.ET_GetVerString()
            Dim source As String = Me.Name & ":makeSymGraphics"
            Call LogWriter.ET_WriteLogEntry(eMsg, source, False)
            Throw
        End Try

    End Sub

    ' This routine draws the new profile
    Private Sub drawProfile()
        ' Temporary graphics are drawn to preview prior to save
        Try
            ' Each kind is drawn only if its style is not "None"; the color goes as an ARGB
            ' integer, the width from its combo and the style as the list index.
            If cmbDataStyle.Text <> "None" Then
                For Each pLine As IPolyline In Me.pDataAngleCrosses
                    GraphicsHelper.ETS_DrawPolyline(pLine, True, PROFILE_DATAPOINT, cmdDataColor.BackColor.ToArgb, CInt(Me.cmbDataWidth.Text), Me.cmbDataStyle.SelectedIndex)
                Next
            End If
            ' Paint the graphics layout
            If Me.cmbVertStyle.Text <> "None" Then
                For Each pLine As IPolyline In Me.pRightAngleCrosses
                    GraphicsHelper.ETS_DrawPolyline(pLine, True, PROFILE_VERTEX, cmdVertColor.BackColor.ToArgb, CInt(Me.cmbVertWidth.Text), Me.cmbVertStyle.SelectedIndex)
                Next
            End If

            ' The station baseline uses the cross controls' style, color and width, and the save
            ' dialog's Crosses option likewise saves this baseline.
            If cmbCrossStyle.Text <> "None" Then
                GraphicsHelper.ETS_DrawPolyline(Me.pBaseLine, True, PROFILE_BASE, cmdCrossColor.BackColor.ToArgb, CInt(Me.cmbCrossWidth.Text), Me.cmbCrossStyle.SelectedIndex)
            End If
            ' Paint the graphics layout
            If Me.cmbLineStyle.Text <> "None" Then
                For Each pLine As IPolyline In Me.pLines
                    GraphicsHelper.ETS_DrawPolyline(pLine, True, PROFILE_LINE, cmdLineColor.BackColor.ToArgb, CInt(Me.cmbLineWidth.Text), Me.cmbLineStyle.SelectedIndex)
                Next
            End If

        Catch ex As Exception

        End Try

    End Sub

    ' Create the results layer, using the dialog to name and control settings
    Private Sub CreateLayer()

        ' The map is the host application's focused map; its spatial reference is given to each
        ' polyline before insert.
        Dim pApp As IApplication = ETHelperFunctions.m_App
        Dim pMxDoc As IMxDocument = pApp.Document
        Dim pMap As IMap = pMxDoc.FocusMap

        Dim pGenSTE As STE_GenFR = New STE_GenFRClass()
        Dim pCursor As IFeatureCursor = Nothing

        Try
            ' The shapefile class is created under the name the user entered; the insert cursor
            ' buffers writes, and one feature buffer is reused for every feature, its shape and
            ' type value overwritten before each insert.
            Dim pFClass As IFeatureClass = pGenSTE.PE_CreateProfileFClass(pResultLayerName, "ESRI Shapefile", pApp)
            pCursor = pFClass.Insert(True)
            Dim pFBuff As IFeatureBuffer = pFClass.CreateFeatureBuffer

            ' Build the features, assign appropriate LayoutGraphic to a Field in the shapfileClass
            Dim graphicTypeFieldIndex As Integer = pFClass.FindField("Cmpnt_Typ")
            Dim currentPolyline As IPolyline

            ' See which graphic components are checked
            ' Draw the parallel lines
            If Me.pAddLine = True Then
                For l As Integer = 0 To Me.pLines.Count - 1
                    currentPolyline = Me.pLines(l)
                    ' This sets the spatial reference on the polyline held in the list itself;
                    ' each build creates fresh polylines, so it does not carry over.
                    currentPolyline.SpatialReference = pMap.SpatialReference
                    pFBuff.Shape = currentPolyline

                    If graphicTypeFieldIndex <> -1 Then
                        pFBuff.Value(graphicTypeFieldIndex) = PROFILE_LINE
                    End If
                    pCursor.InsertFeature(pFBuff)

                Next
            End If

            ' Draw the baseline crosses
            If Me.pAddCrosses = True Then
                currentPolyline = Me.pBaseLine
                currentPolyline.SpatialReference = pMap.SpatialReference
                pFBuff.Shape = currentPolyline

                If graphicTypeFieldIndex <> -1 Then
                    pFBuff.Value(graphicTypeFieldIndex) = PROFILE_BASE
                End If
                pCursor.InsertFeature(pFBuff)
            End If

            ' Draw the vertex intermediary lines
            If Me.pAddVertices = True Then
                For l As Integer = 0 To Me.pRightAngleCrosses.Count - 1
                    currentPolyline = pRightAngleCrosses.Item(l)
                    currentPolyline.SpatialReference = pMap.SpatialReference
                    pFBuff.Shape = currentPolyline
                    If graphicTypeFieldIndex <> -1 Then
                        pFBuff.Value(graphicTypeFieldIndex) = PROFILE_VERTEX
                    End If
                    pCursor.InsertFeature(pFBuff)
                Next
            End If

            ' Draw the dataAngle lines
            If Me.pAddDataAngles = True Then
                For l As Integer = 0 To Me.pDataAngleCrosses.Count - 1
                    currentPolyline = pDataAngleCrosses.Item(l)
                    currentPolyline.SpatialReference = pMap.SpatialReference
                    pFBuff.Shape = currentPolyline
                    If graphicTypeFieldIndex <> -1 Then
                        pFBuff.Value(graphicTypeFieldIndex) = PROFILE_DATAPOINT
                    End If
                    pCursor.InsertFeature(pFBuff)
                Next
            End If

            ' The buffered inserts are written before the layer is added and reported.
            pCursor.Flush()
            ' Add the layer to the current map
            LayerQueries.ET_AddLayerToMap(pFClass, pMap)
            ' Reports the layer name only after the flush and the add to the map have finished.
            MsgBox("Profile layer saved as:  """ & Me.pResultLayerName)

        Catch ex As Exception
            ' Errors are logged and not rethrown; the Finally releases the insert cursor whether
            ' or not the save finished.
            Dim eMsg As String = ex.Message & GeoHelpers.ET_GetVerString()
            Dim source As String = Me.Name & ":SaveResults_Click"
            Call LogWriter.ET_WriteLogEntry(eMsg, source, False)
        Finally
            GeoHelpers.ET_ReleaseObject(pCursor)
            pMxDoc = Nothing
            pMap = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Writes the current symbology to My.Settings, which setupStyleStrings reads when
    ''' the dialog opens again. Only Preview calls this.
    ''' </summary>
    Private Sub UpdateLayoutParams()

        Try
            ' Text values are stored, matching the string items that setupStyleStrings selects
            ' when the dialog opens again.
            My.Settings.GrLineStyle = cmbLineStyle.Text
            My.Settings.GrCrossStyle = cmbCrossStyle.Text
            My.Settings.GrVertStyle = cmbVertStyle.Text
            My.Settings.GrDataStyle = cmbDataStyle.Text
            My.Settings.GrLineWidth = cmbLineWidth.Text
            My.Settings.GrCrossWidth = cmbCrossWidth.Text
            My.Settings.GrVertWidth = cmbVertWidth.Text
            My.Settings.GrDataWidth = cmbDataWidth.Text
            My.Settings.GrLineColor = cmdLineColor.BackColor
            My.Settings.GrCrossColor = cmdCrossColor.BackColor
            My.Settings.GrVertColor = cmdVertColor.BackColor
            My.Settings.GrDataColor = cmdDataColor.BackColor

        Catch ex As Exception

        End Try

    End Sub

    ' Enable the action buttons only when all inputs are filled in
    Private Sub checkInputs()

        Try
            ' The buttons are switched off first, so they end up enabled only when all three
            ' fields have text.
            Me.cmdSave.Enabled = False
            Me.cmdPreview.Enabled = False
            Me.cmdOK.Enabled = False
            ' Only emptiness is checked here. Numeric parsing happens in makeLayoutGraphics, where
            ' a failed parse is logged and stops the preview or save.
            If cmbSurface.Text <> String.Empty AndAlso txtZScale.Text <> String.Empty AndAlso txtBase.Text <> String.Empty Then
                Me.cmdSave.Enabled = True
                Me.cmdPreview.Enabled = True
                Me.cmdOK.Enabled = True
            End If
        Catch ex As Exception

        End Try

    End Sub

    ' Remove the temporary profile graphics from the view
    Private Sub deleteProfileGraphics()

        Try
            ' Elements are addressed by the four profile names, the same ones drawProfile gives
            ' them.
            GraphicsHelper.ETS_DeleteGraphicElements(PROFILE_DATAPOINT, True, False)
            GraphicsHelper.ETS_DeleteGraphicElements(PROFILE_VERTEX, True, False)
            GraphicsHelper.ETS_DeleteGraphicElements(PROFILE_BASE, True, False)
            GraphicsHelper.ETS_DeleteGraphicElements(PROFILE_LINE, True, False)
        Catch ex As Exception

        End Try

    End Sub

    Private Sub frmETS_ProfileOnView_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Try
            ' Runs on every close, after OK's grouping as well as after Cancel.
            Me.deleteProfileGraphics()
        Catch ex As Exception

        End Try
    End Sub

End Class
End Namespace
