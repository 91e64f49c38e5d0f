' Re-creates the chart of the profile window on the page layout as graphic elements gathered in
' one named group element. The constructor reads the focus data frame's scale, the map-to-page
' unit factor and the page units, and picks a group name not yet on the layout. Preview deletes
' the previous group and builds a new one through drawLayoutChart. drawLayoutChart fixes the
' shared scale fields first, then draws the frame, the X and Y grids, each visible profile and, in
' 3D mode, the visibility lines. Stations become page x by dividing by tCoef; heights have
' dYOffset subtracted and are multiplied by dZ/tCoef. Closing without OK deletes the group.
Imports System.Drawing.Drawing2D
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display
Imports App.Support
Namespace FenlaNia
''' <summary>
''' The frame's lower-left corner sits at page point 0,0, and every drawing helper places its
''' elements relative to that same origin; ticks and labels that reach below or left of the frame
''' use negative page coordinates.
''' </summary>
Public Class frmETS_ProfileOnLayout

    ' Draws the profile chart of the profile window onto the page layout as a group of graphic elements.

    Private Structure LabelInfo
        ''' <summary>
        ''' LabelInfo stores one pending label: its text and the page point of the profile vertex it
        ''' belongs to. ETS_DrawContour fills a list of these while walking the profile and places
        ''' every label in a second pass, once the marker size and text symbol are known, so each
        ''' label rectangle can be measured with ETS_GetTextSize.
        ''' </summary>
        Dim labeltext As String
        Dim labelPoint As IPoint
    End Structure

    Public pPolyline As IPolyline
    ''' <summary>
    ''' The profile window whose chart control (cControl) supplies every input here: pane bounds,
    ''' axis settings, profiles, symbology and display type. Nothing in this form writes back to it.
    ''' It is kept for the life of the dialog, so each Preview reads the chart's current state.
    ''' </summary>
    Dim mainForm As frmETS_Profile
    Dim dZeroLevel As Double = 0
    Dim sDisplay As String
    Dim pPolylineRoute As IPolyline
    Dim pPolylineList As List(Of IPolyline)
    Dim pPolygonList As List(Of IPolyline)
    Dim pFillList As List(Of IPolyline)
    Dim outFilename As String
    Dim scaleByWidth As Boolean
    Dim scaleByHeight As Boolean
    Dim proportionalScale As Boolean
    Dim stratchScale As Boolean
    Const cZgraphicsLayerName As String = "ETSProfile_LayoutGraphics"
    ''' <summary>
    ''' Vertical exaggeration from txtZFactor, set at the start of each drawLayoutChart. Every
    ''' height conversion multiplies by it after subtracting dYOffset, so a value of 2 doubles the
    ''' page height of the frame, the Y grid spacing and every profile vertex alike.
    ''' </summary>
    Dim dZ As Double
    ''' <summary>
    ''' Chart units per page unit: the output scale from txtScale times sCoef. Stations and heights
    ''' are divided by it to get page coordinates, so it must be set before any drawing helper runs.
    ''' </summary>
    Dim tCoef As Double
    ''' <summary>
    ''' Page unit code of the layout, taken from the page in getDataframeScale. It is the target
    ''' unit whenever a size given in points (tick length, marker size, bar width, text extent) is
    ''' converted with uCon, so those sizes keep their printed size whatever units the page uses.
    ''' </summary>
    Dim pUnitOfMeasure As Integer
    ''' <summary>
    ''' sCoef is set by getDataframeScale: map units per meter times meters per page unit.
    ''' </summary>
    Dim sCoef As Double
    ''' <summary>
    ''' Frame size in page units, computed in drawLayoutChart from the pane bounds: (xMax −
    ''' xMin)/tCoef for the width and (yMax − yMin)·dZ/tCoef for the height. The grids use these as
    ''' line lengths, and the contour fill closes its ring along the bottom edge out to dChartWidth.
    ''' </summary>
    Dim dChartHeight As Double
    Dim dChartWidth As Double
    ''' <summary>
    ''' Chart height value that lands on page y = 0, copied from the pane's chartBase. Every height
    ''' conversion subtracts it first, so with chartBase 100 a height of 100 sits on the frame's
    ''' bottom edge and lower heights go below it.
    ''' </summary>
    Dim dYOffset As Double
    ''' <summary>
    ''' Group element that collects every graphic of one drawing. cmdPreview_Click creates a fresh
    ''' one before calling drawLayoutChart, and every drawing helper adds into it, so the helpers
    ''' depend on that call order.
    ''' </summary>
    Dim pgElement As IGroupElement
    ''' <summary>
    ''' Name of the group element, made unique in the constructor. deleteLayoutGraphics removes
    ''' elements by this name, which is how a new Preview replaces the last drawing and how closing
    ''' without OK clears the layout.
    ''' </summary>
    Dim strGraphicElementName As String
    ''' <summary>
    ''' One shared converter serves every point-to-page-unit conversion in this form.
    ''' </summary>
    Dim uCon As IUnitConverter = New UnitConverterClass


    ''' <summary>
    ''' The profile window must already hold a chart, since the Z scale is read from it here.
    ''' getDataframeScale runs first because it fills sCoef and pUnitOfMeasure, which later drawing
    ''' needs. The element name search that follows only reads the layout and adds nothing to it.
    ''' </summary>
    Public Sub New(ByRef mainForm As frmETS_Profile)
        MyBase.New()
        InitializeComponent()
        Try
            Me.mainForm = mainForm
            Dim pElementName As String
            Dim pFound As Boolean
            Dim dfScale As Double

            ' dfScale receives the focus data frame's map scale, and sCoef is filled through the
            ' ByRef argument of the same call. If the data frame cannot be read, the function
            ' returns 0 and the box shows a scale of 0.
            dfScale = getDataframeScale(sCoef)
            txtDataframe.Text = "Dataframe scale is " & dfScale.ToString("0")

            ' Filling txtScale and txtZFactor raises their TextChanged events, so checkInputs has
            ' already run by the time the buttons are enabled below. The default output scale
            ' equals the data frame scale, so the chart is first drawn at the same scale as the
            ' map.
            txtScale.Text = dfScale.ToString(ET_Constants.sDblFormat)
            txtZFactor.Text = Me.mainForm.cControl.zScale.ToString(ET_Constants.sDblFormat)

            Dim iSuffix As Integer
            Dim activeView As IActiveView
            Dim pApp As ESRI.ArcGIS.Framework.IApplication = ETHelperFunctions.m_App
            Dim pGraphicsContainer As IGraphicsContainer
            Dim pElement As IElement
            Dim pElementProperties As IElementProperties
            Dim pMxDoc As ESRI.ArcGIS.ArcMapUI.IMxDocument = pApp.Document
            activeView = pMxDoc.PageLayout
            pGraphicsContainer = CType(pMxDoc.PageLayout, IGraphicsContainer)

            ' The search starts from the default element name and appends a growing number until
            ' no element on the layout carries it. Example: with elements named default and
            ' default1 present, pass one finds default and moves to default1, pass two finds that
            ' and moves to default2, and pass three finds nothing and keeps default2.
            pFound = True
            pElementName = ET_Constants.strDefaultGraphicElementName
            strGraphicElementName = pElementName
            iSuffix = 1
            Do While pFound
                'compare each graphic in pageLayout with pElementName
                pGraphicsContainer.Reset()
                pElement = pGraphicsContainer.Next
                pFound = False
                Do While Not pElement Is Nothing
                    pElementProperties = pElement
                    If pElementProperties.Name = strGraphicElementName Then
                        pFound = True
                        Exit Do
                    End If
                    pElement = pGraphicsContainer.Next
                Loop
                If pFound = True Then
                    'if name already exists, add a number at the end of pElementName
                    strGraphicElementName = pElementName & iSuffix.ToString
                    iSuffix = iSuffix + 1
                End If
            Loop

            ' Both buttons are enabled once setup succeeds, and later edits of either box go
            ' through checkInputs. If an exception occurs earlier, these lines are skipped and the
            ' buttons keep whatever state checkInputs left.
            cmdPreview.Enabled = True
            cmdOK.Enabled = True

        Catch ex As Exception
            ' Failures here are only written to the log. The dialog still opens, possibly with an
            ' empty scale box or with the default element name never checked against the layout.
            Dim Message As String = "An error occurred. The error is: " & ex.Message _
                    & GeoHelpers.ET_GetVerString()
            Dim ModuleName As String = Me.Name & ":" & "New"
            Dim bDebug As Boolean = False
            LogWriter.ET_WriteLogEntry(Message, ModuleName, bDebug)
        End Try
    End Sub


    ''' <summary>
    ''' Keystroke filter for the Z-factor box. Any exception in the check is swallowed, so a key
    ''' press never ends the dialog.
    ''' </summary>
    Private Sub txtZFactor_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles txtZFactor.KeyPress
        Try
            Dim txtBox As System.Windows.Forms.TextBox

            txtBox = CType(eventSender, System.Windows.Forms.TextBox)
            ' The result of ET_CheckDouble becomes Handled, so True drops the keystroke. Text
            ' pasted into the box never passes through this handler.
            eventArgs.Handled = GeoHelpers.ET_CheckDouble(txtBox, eventArgs.KeyChar, False)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Every edit of the scale box re-evaluates whether Preview and OK may be used.
    ''' </summary>
    Private Sub txtScale_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtScale.TextChanged
        Try
            checkInputs()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Same keystroke filter as the Z-factor box, applied to the output scale.
    ''' </summary>
    Private Sub txtScale_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles txtScale.KeyPress
        Try
            Dim txtBox As System.Windows.Forms.TextBox

            txtBox = CType(eventSender, System.Windows.Forms.TextBox)
            eventArgs.Handled = GeoHelpers.ET_CheckDouble(txtBox, eventArgs.KeyChar, False)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Every edit of the Z-factor box re-evaluates whether Preview and OK may be used.
    ''' </summary>
    Private Sub txtZFactor_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtZFactor.TextChanged
        Try
            checkInputs()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Each Preview replaces the previous drawing. Old elements with the group name are deleted,
    ''' then a new named group is filled by drawLayoutChart and only after that added to the layout.
    ''' </summary>
    Private Sub cmdPreview_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPreview.Click
        Dim pApp As ESRI.ArcGIS.Framework.IApplication = ETHelperFunctions.m_App
        Dim pMxDoc As ESRI.ArcGIS.ArcMapUI.IMxDocument = pApp.Document
        Try
            Dim activeView As IActiveView = pMxDoc.PageLayout
            Dim pGraphicsContainer As IGraphicsContainer = CType(pMxDoc.PageLayout, IGraphicsContainer)
            Dim pEnvelope As IEnvelope
            ' The refresh area is the layout's visible extent taken before anything changes, so
            ' the redraw covers the whole visible page.
            pEnvelope = activeView.Extent
            deleteLayoutGraphics() 'delete old graphics
            pgElement = New GroupElement
            Dim pElementProp As IElementProperties = pgElement
            ' deleteLayoutGraphics looks for this name later. The elements created by the drawing
            ' helpers carry the default name instead.
            pElementProp.Name = strGraphicElementName

            ' drawLayoutChart swallows its own errors, so the group is added even when drawing
            ' stopped part way; it then holds whatever was drawn up to the failure.
            drawLayoutChart()
            'refresh the Layout view
            pGraphicsContainer.AddElement(pgElement, 0)
            activeView.PartialRefresh(esriViewDrawPhase.esriViewBackground, Nothing, pEnvelope)
        Catch ex As Exception
            Dim Message As String = "An error occurred. The error is: " & ex.Message _
                    & GeoHelpers.ET_GetVerString()
            Dim ModuleName As String = Me.Name & ":" & "cmdPreview_Click"
            Dim bDebug As Boolean = False
            LogWriter.ET_WriteLogEntry(Message, ModuleName, bDebug)
        End Try
    End Sub

    ''' <summary>
    ''' OK draws nothing itself. It keeps whatever the last Preview put on the layout, because the
    ''' FormClosed handler deletes the group only for results other than OK.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        Try
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        Catch ex As Exception

        End Try

    End Sub


    ''' <summary>
    ''' Cancel closes with a Cancel result, which makes the FormClosed handler remove any previewed
    ''' drawing.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        Try
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.Close()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Sets the shared scale fields, then draws in a fixed order: frame, X grid, Y grid, profiles,
    ''' and visibility lines in 3D mode. The order matters because every later step reads dZ, tCoef,
    ''' dYOffset, dChartWidth and dChartHeight set here. Each step adds into pgElement, which
    ''' cmdPreview_Click must have created first.
    ''' </summary>
    Private Sub drawLayoutChart()
        Dim chartRight As Double
        Dim chartHeight As Double
        Dim chartWidth As Double
        Dim chartTop As Double
        Dim chartLeft As Double
        Dim chartBottom As Double
        Dim backgroundColor As Integer
        Dim frameColor As Integer
        Dim frameWidth As Integer
        Try
            'get list of parameters
            chartWidth = mainForm.cControl.chartPane.paneWidth
            chartHeight = mainForm.cControl.chartPane.paneHeight
            ' The pane's value bounds, with stations from xMin to xMax and heights from yMin to
            ' yMax, define both the frame size and the ranges the grids cover.
            chartLeft = mainForm.cControl.chartPane.xMin
            chartRight = mainForm.cControl.chartPane.xMax
            chartBottom = mainForm.cControl.chartPane.yMin
            chartTop = mainForm.cControl.chartPane.yMax
            backgroundColor = mainForm.cControl.chartFill.pColor.ToArgb
            frameColor = mainForm.cControl.chartLine.color.ToArgb
            frameWidth = CInt(mainForm.cControl.chartLine.width)
            ' chartBase becomes dYOffset, the height that every conversion in this form maps to
            ' page y = 0, the bottom edge of the frame.
            dYOffset = mainForm.cControl.chartPane.chartBase

            Dim lineSymbol As ILineSymbol
            Dim fillSymbol As IFillSymbol

            'define symbols to display polylines
            fillSymbol = createChartFill(mainForm.cControl.chartFill)
            lineSymbol = createChartLine(mainForm.cControl.chartLine)
            fillSymbol.Outline = lineSymbol

            ' Set the vertical exaggeration and scales of the profile graph; zscale is entered by user
            dZ = CDbl(txtZFactor.Text)
            ' Worked example: a data frame in meters on a page in centimeters gives sCoef = 1 ×
            ' 0.01. With an output scale of 5000, tCoef = 50, so 50 m of station become one
            ' centimeter on the page.
            tCoef = CDbl(txtScale.Text) * sCoef

            ' Worked example with tCoef 50 and dZ 2: a pane from 100 to 350 in height gives (250 ×
            ' 2)/50 = 10 page units of frame height. A pane from 0 to 2000 in station gives
            ' 2000/50 = 40 page units of frame width.
            dChartHeight = (chartTop - chartBottom) * dZ / tCoef  'one unit of height =1/tCoef, dZ: the exaggeration factor
            dChartWidth = (chartRight - chartLeft) / tCoef  'one unit of width

            Dim pRing As IRing
            Dim pPoly As IPointCollection
            Dim pPolygon As IGeometryCollection
            Dim pPoint As IPoint
            ' The frame is one ring with its lower-left corner at page point 0,0, built from (0,0)
            ' up, across and down. Close adds the segment back to the start.
            pPoly = New Ring
            pPolygon = New ESRI.ArcGIS.Geometry.Polygon

            'define polygon and point graphics
            pPoint = New ESRI.ArcGIS.Geometry.Point
            pPoint.PutCoords(0, 0)
            pPoly.AddPoint(pPoint)

            pPoint = New ESRI.ArcGIS.Geometry.Point
            pPoint.PutCoords(0, dChartHeight)
            pPoly.AddPoint(pPoint)

            pPoint = New ESRI.ArcGIS.Geometry.Point
            pPoint.PutCoords(dChartWidth, dChartHeight)
            pPoly.AddPoint(pPoint)

            pPoint = New ESRI.ArcGIS.Geometry.Point
            pPoint.PutCoords(dChartWidth, 0)
            pPoly.AddPoint(pPoint)
            pRing = pPoly
            pRing.Close()

            'display graphics
            pPolygon.AddGeometry(pRing)

            ' The frame is drawn with the chart fill and outline before the grids and profiles are
            ' added to the same group.
            GraphicsHelper.ETS_DrawPolygonInGroup(pPolygon, False, ET_Constants.strDefaultGraphicElementName, fillSymbol, pgElement)

            'Display the grids and scales
            ETS_DisplayResizableGrids()
            ETS_DisplayResizableScales()

            ' Display the profiles
            ' --------------------
            Dim i As Integer
            Dim col As String
            Dim pPI As ETprofile.Profile
            Dim pD As ETprofile.profileSymbology

            ' Columns are taken from last to first, and each name keys ColProfiles and
            ' ColSymbology alike. Only profiles whose symbology is visible are drawn, and entries
            ' of any other type are passed over.
            For i = mainForm.cControl.colNames.Count - 1 To 0 Step -1

                col = mainForm.cControl.colNames.Item(i).pName
                ' The runtime type of the stored profile picks the drawing method: Profile for
                ' elevation lines, pInter for intersections and pPoint for point features. Each
                ' branch casts the same collection item to its type.
                If TypeOf mainForm.cControl.ColProfiles.Item(col) Is ETprofile.Profile Then
                    pD = mainForm.cControl.ColSymbology(col)
                    If pD.visible Then
                        pPI = mainForm.cControl.ColProfiles(col)
                        ETS_DrawContour(col, pPI, pD)
                    End If

                ElseIf TypeOf mainForm.cControl.ColProfiles.Item(col) Is ETprofile.pInter Then
                    pD = mainForm.cControl.ColSymbology(col)
                    If pD.visible Then
                        Dim pInter As ETprofile.pInter
                        pInter = mainForm.cControl.ColProfiles(col)
                        ETS_DrawIntersectProfile(col, pInter, pD)
                    End If
                ElseIf TypeOf mainForm.cControl.ColProfiles.Item(col) Is ETprofile.pPoint Then
                    pD = mainForm.cControl.ColSymbology(col)
                    If pD.visible Then
                        Dim pPoint1 As ETprofile.pPoint
                        pPoint1 = mainForm.cControl.ColProfiles(col)
                        ETS_DrawPointProfile(col, pPoint1, pD)
                    End If
                End If
            Next

            'Add vEnclosures
            If mainForm.DisplayType = ET_Constants.strDisplayType3D Then
                ETS_CollectionProfileLayout(mainForm.cControl.visCollection, mainForm.cControl.visSymbology)
            End If

        Catch ex As Exception
            Dim Message As String = "An error occurred. The error is: " & ex.Message _
                & GeoHelpers.ET_GetVerString()
            Dim ModuleName As String = Me.Name & ":" & "getLayoutProperties"
            Dim bDebug As Boolean = False
            LogWriter.ET_WriteLogEntry(Message, ModuleName, bDebug)
        End Try
    End Sub

    ' Enables drawing only when both the Z-factor and the output scale are given
    Private Sub checkInputs()
        Try
            cmdPreview.Enabled = False
            cmdOK.Enabled = False
            ' This only tests for non-empty text. Whether the text parses as a number is first
            ' found out by CDbl in drawLayoutChart.
            If txtZFactor.Text <> "" AndAlso txtScale.Text <> "" Then
                cmdPreview.Enabled = True
                cmdOK.Enabled = True
            End If
        Catch ex As Exception

        End Try
    End Sub

    ' Creates a fill symbol based on a profile chart fill object
    Private Function createChartFill(ByVal chartFill As ETprofile.Fill) As IFillSymbol
        Try
            ' Only R, G and B are copied into each color, so any alpha in the chart's color is
            ' dropped for every fill type. Types outside the four listed return Nothing, which
            ' callers have to test before use.
            Select Case chartFill.pType
                Case ETprofile.fillType.Solid
                    Dim pFillSymbol As ISimpleFillSymbol = New SimpleFillSymbol
                    Dim pRGB As IRgbColor = New RgbColor
                    pRGB.Red = chartFill.pColor.R
                    pRGB.Green = chartFill.pColor.G
                    pRGB.Blue = chartFill.pColor.B
                    pFillSymbol.Color = pRGB
                    pFillSymbol.Style = ESRI.ArcGIS.Display.esriSimpleFillStyle.esriSFSSolid
                    createChartFill = pFillSymbol

                Case ETprofile.fillType.Hatch
                    Dim pFillSymbol As ISimpleFillSymbol = New SimpleFillSymbol
                    Dim pRGB As IRgbColor = New RgbColor
                    pRGB.Red = chartFill.pColor.R
                    pRGB.Green = chartFill.pColor.G
                    pRGB.Blue = chartFill.pColor.B
                    pFillSymbol.Color = pRGB
                    ' Hatch styles other than these six leave the new symbol's starting style in
                    ' place.
                    Select Case chartFill.pHatch
                        Case System.Drawing.Drawing2D.HatchStyle.Horizontal
                            pFillSymbol.Style = ESRI.ArcGIS.Display.esriSimpleFillStyle.esriSFSHorizontal
                        Case System.Drawing.Drawing2D.HatchStyle.Vertical
                            pFillSymbol.Style = ESRI.ArcGIS.Display.esriSimpleFillStyle.esriSFSVertical
                        Case System.Drawing.Drawing2D.HatchStyle.ForwardDiagonal
                            pFillSymbol.Style = ESRI.ArcGIS.Display.esriSimpleFillStyle.esriSFSForwardDiagonal
                        Case System.Drawing.Drawing2D.HatchStyle.BackwardDiagonal
                            pFillSymbol.Style = ESRI.ArcGIS.Display.esriSimpleFillStyle.esriSFSBackwardDiagonal
                        Case System.Drawing.Drawing2D.HatchStyle.Cross
                            pFillSymbol.Style = ESRI.ArcGIS.Display.esriSimpleFillStyle.esriSFSCross
                        Case System.Drawing.Drawing2D.HatchStyle.DiagonalCross
                            pFillSymbol.Style = ESRI.ArcGIS.Display.esriSimpleFillStyle.esriSFSDiagonalCross
                    End Select

                    createChartFill = pFillSymbol

                ' The color ramp runs from pColor2 to pColor and is spread in HSV. The four
                ' LinearGradientMode values map to 0, 90, 45 and −45 degrees below.
                Case ETprofile.fillType.Gradient
                    Dim pGradientFill As IGradientFillSymbol = New GradientFillSymbol
                    Dim pFromRGB As IRgbColor = New RgbColor
                    pFromRGB.Red = chartFill.pColor.R
                    pFromRGB.Green = chartFill.pColor.G
                    pFromRGB.Blue = chartFill.pColor.B
                    Dim pToRGB As IRgbColor = New RgbColor
                    pToRGB.Red = chartFill.pColor2.R
                    pToRGB.Green = chartFill.pColor2.G
                    pToRGB.Blue = chartFill.pColor2.B
                    Dim pGrType As System.Drawing.Drawing2D.LinearGradientMode
                    pGrType = chartFill.pGradientMode
                    Dim pAlgorithmic As IAlgorithmicColorRamp = New AlgorithmicColorRamp
                    pAlgorithmic.FromColor = pToRGB
                    pAlgorithmic.ToColor = pFromRGB
                    pAlgorithmic.Algorithm = esriColorRampAlgorithm.esriHSVAlgorithm
                    pGradientFill.ColorRamp = pAlgorithmic
                    Select Case pGrType
                        Case System.Drawing.Drawing2D.LinearGradientMode.Horizontal
                            pGradientFill.GradientAngle = 0
                        Case System.Drawing.Drawing2D.LinearGradientMode.Vertical
                            pGradientFill.GradientAngle = 90
                        Case System.Drawing.Drawing2D.LinearGradientMode.BackwardDiagonal
                            pGradientFill.GradientAngle = 45
                        Case System.Drawing.Drawing2D.LinearGradientMode.ForwardDiagonal
                            pGradientFill.GradientAngle = -45
                    End Select
                    pGradientFill.GradientPercentage = 0.75
                    pGradientFill.IntervalCount = 32
                    pGradientFill.Style = esriGradientFillStyle.esriGFSLinear
                    createChartFill = pGradientFill

                Case ETprofile.fillType.None
                    Dim pFillSymbol As ISimpleFillSymbol = New SimpleFillSymbol
                    Dim pRGB As IRgbColor = New RgbColor
                    pRGB.Red = chartFill.pColor.R
                    pRGB.Green = chartFill.pColor.G
                    pRGB.Blue = chartFill.pColor.B
                    ' transparency
                    pRGB.Transparency = 0
                    pFillSymbol.Color = pRGB
                    pFillSymbol.Style = ESRI.ArcGIS.Display.esriSimpleFillStyle.esriSFSSolid
                    createChartFill = pFillSymbol

                ' ETS_DrawContour tests for this Nothing and leaves its fill out. drawLayoutChart
                ' and the bar drawing use the result directly.
                Case Else
                    createChartFill = Nothing

            End Select

        Catch ex As Exception

            Dim Message As String = "An error occurred. The error is: " & ex.Message _
            & GeoHelpers.ET_GetVerString()
            Dim ModuleName As String = Me.Name & ":" & "createChartFill"
            Dim bDebug As Boolean = False
            LogWriter.ET_WriteLogEntry(Message, ModuleName, bDebug)
            ' A failure also yields Nothing and is logged under this method's name.
            createChartFill = Nothing


        End Try
    End Function

    ' Creates a solid fill symbol with an outline from a graph definition
    Private Function createDefinitionFill(ByVal pDef As ETprofile.graphDefinition) As IFillSymbol
        Try

            ' Builds a solid fill for a graph definition: pColor fills it and pColor2 outlines it
            ' at width 1. The bar drawing uses it for features whose category matches the
            ' definition.
            Dim pFillSymbol As ISimpleFillSymbol = New SimpleFillSymbol
            Dim pLineSymbol As ISimpleLineSymbol = New SimpleLineSymbol
            Dim pRGB As IRgbColor = New RgbColor
            Dim pRGB2 As IRgbColor = New RgbColor
            pRGB.Red = pDef.pColor.R
            pRGB.Green = pDef.pColor.G
            pRGB.Blue = pDef.pColor.B
            pFillSymbol.Color = pRGB
            pRGB2.Red = pDef.pColor2.R
            pRGB2.Green = pDef.pColor2.G
            pRGB2.Blue = pDef.pColor2.B
            pLineSymbol.Color = pRGB2
            pLineSymbol.Style = ESRI.ArcGIS.Display.esriSimpleLineStyle.esriSLSSolid
            pLineSymbol.Width = 1
            pFillSymbol.Outline = pLineSymbol
            pFillSymbol.Style = ESRI.ArcGIS.Display.esriSimpleFillStyle.esriSFSSolid
            createDefinitionFill = pFillSymbol
        Catch ex As Exception

            Dim Message As String = "An error occurred. The error is: " & ex.Message _
            & GeoHelpers.ET_GetVerString()
            Dim ModuleName As String = Me.Name & ":" & "createWindowFill"
            Dim bDebug As Boolean = False
            LogWriter.ET_WriteLogEntry(Message, ModuleName, bDebug)
            createDefinitionFill = Nothing
        End Try
    End Function

    ' Creates a line symbol based on a profile chart line object
    Private Function createChartLine(ByVal chartLine As ETprofile.BaseLine) As ILineSymbol

        ' The line symbol copies only R, G and B from the chart line, plus its width as given.
        ' DashStyle values other than the five listed, such as Custom, keep the new symbol's
        ' starting style. Each call returns a new symbol, which matters because
        ' ETS_DrawIntersectProfile and ETS_CollectionProfileLayout change the color and width of
        ' what they get back.
        Dim lWidth As Single
        Dim lStyle As System.Drawing.Drawing2D.DashStyle

        Try
            Dim pLineSymbol As ISimpleLineSymbol = New SimpleLineSymbol
            Dim pRGB As IRgbColor = New RgbColor
            pRGB.Red = chartLine.color.R
            pRGB.Green = chartLine.color.G
            pRGB.Blue = chartLine.color.B
            pLineSymbol.Color = pRGB


            lWidth = chartLine.width
            pLineSymbol.Width = lWidth

            'determine line type
            lStyle = chartLine.style
            Select Case lStyle
                Case System.Drawing.Drawing2D.DashStyle.Solid
                    pLineSymbol.Style = ESRI.ArcGIS.Display.esriSimpleLineStyle.esriSLSSolid
                Case System.Drawing.Drawing2D.DashStyle.Dash
                    pLineSymbol.Style = ESRI.ArcGIS.Display.esriSimpleLineStyle.esriSLSDash
                Case System.Drawing.Drawing2D.DashStyle.Dot
                    pLineSymbol.Style = ESRI.ArcGIS.Display.esriSimpleLineStyle.esriSLSDot
                Case System.Drawing.Drawing2D.DashStyle.DashDot
                    pLineSymbol.Style = ESRI.ArcGIS.Display.esriSimpleLineStyle.esriSLSDashDot
                Case System.Drawing.Drawing2D.DashStyle.DashDotDot
                    pLineSymbol.Style = ESRI.ArcGIS.Display.esriSimpleLineStyle.esriSLSDashDotDot

            End Select
            createChartLine = pLineSymbol
        Catch ex As Exception
            Dim Message As String = "An error occurred. The error is: " & ex.Message _
               & GeoHelpers.ET_GetVerString()
            Dim ModuleName As String = Me.Name & ":" & "createChartLine"
            Dim bDebug As Boolean = False
            LogWriter.ET_WriteLogEntry(Message, ModuleName, bDebug)
            createChartLine = Nothing
        End Try

    End Function

    ' Creates a line symbol based on a graph definition
    Private Function createDefinitionLine(ByVal pDef As ETprofile.graphDefinition) As ILineSymbol

        Dim lWidth As Single
        Dim lStyle As System.Drawing.Drawing2D.DashStyle
        Try
            Dim pLineSymbol As ISimpleLineSymbol = New SimpleLineSymbol

            Dim pRGB As IRgbColor = New RgbColor
            pRGB.Red = pDef.pColor.R
            pRGB.Green = pDef.pColor.G
            pRGB.Blue = pDef.pColor.B
            pLineSymbol.Color = pRGB
            lWidth = pDef.pSize
            pLineSymbol.Width = lWidth
            ' The definition stores its line type as text, which StyleParsingModule turns into a
            ' DashStyle before the same mapping as in createChartLine. The width comes from pSize,
            ' the number the vertical-line drawing also uses to decide whether to draw and how far
            ' to offset labels.
            lStyle = StyleParsingModule.getDashStyle(pDef.lineType)

            'determine line type

            Select Case lStyle
                Case System.Drawing.Drawing2D.DashStyle.Solid
                    pLineSymbol.Style = ESRI.ArcGIS.Display.esriSimpleLineStyle.esriSLSSolid
                Case System.Drawing.Drawing2D.DashStyle.Dash
                    pLineSymbol.Style = ESRI.ArcGIS.Display.esriSimpleLineStyle.esriSLSDash
                Case System.Drawing.Drawing2D.DashStyle.Dot
                    pLineSymbol.Style = ESRI.ArcGIS.Display.esriSimpleLineStyle.esriSLSDot
                Case System.Drawing.Drawing2D.DashStyle.DashDot
                    pLineSymbol.Style = ESRI.ArcGIS.Display.esriSimpleLineStyle.esriSLSDashDot
                Case System.Drawing.Drawing2D.DashStyle.DashDotDot
                    pLineSymbol.Style = ESRI.ArcGIS.Display.esriSimpleLineStyle.esriSLSDashDotDot
            End Select
            createDefinitionLine = pLineSymbol
        Catch ex As Exception
            Dim Message As String = "An error occurred. The error is: " & ex.Message _
             & GeoHelpers.ET_GetVerString()
            Dim ModuleName As String = Me.Name & ":" & "createWindowLine"
            Dim bDebug As Boolean = False
            LogWriter.ET_WriteLogEntry(Message, ModuleName, bDebug)
            createDefinitionLine = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Marker for profile symbology: the fill color becomes the marker color and the border color
    ''' its outline, with a fixed outline size of 1 and the marker size taken straight from Size.
    ''' Symbol types without a case fall back to a circle.
    ''' </summary>
    Private Function createMarkerSymbol(ByVal pD As ETprofile.Symbol) As IMarkerSymbol
        Try

            Dim markerSymbol As ISimpleMarkerSymbol = New SimpleMarkerSymbol
            Dim pRGB As IRgbColor = New RgbColor
            Dim pRGB2 As IRgbColor = New RgbColor
            pRGB.Red = pD.Fill.pColor.R
            pRGB.Green = pD.Fill.pColor.G
            pRGB.Blue = pD.Fill.pColor.B
            markerSymbol.Color = pRGB
            pRGB2.Red = pD.Border.color.R
            pRGB2.Green = pD.Border.color.G
            pRGB2.Blue = pD.Border.color.B
            markerSymbol.OutlineColor = pRGB2
            markerSymbol.Outline = True
            markerSymbol.OutlineSize = 1
            markerSymbol.Size = pD.Size
            Select Case pD.Type
                Case ETprofile.symbolType.Circle
                    markerSymbol.Style = ESRI.ArcGIS.Display.esriSimpleMarkerStyle.esriSMSCircle

                Case ETprofile.symbolType.Square
                    markerSymbol.Style = ESRI.ArcGIS.Display.esriSimpleMarkerStyle.esriSMSSquare

                Case ETprofile.symbolType.Diamond
                    markerSymbol.Style = ESRI.ArcGIS.Display.esriSimpleMarkerStyle.esriSMSDiamond

                Case ETprofile.symbolType.Cross
                    markerSymbol.Style = ESRI.ArcGIS.Display.esriSimpleMarkerStyle.esriSMSCross

                Case ETprofile.symbolType.XCross
                    markerSymbol.Style = ESRI.ArcGIS.Display.esriSimpleMarkerStyle.esriSMSX

                Case Else
                    markerSymbol.Style = ESRI.ArcGIS.Display.esriSimpleMarkerStyle.esriSMSCircle

            End Select
            createMarkerSymbol = markerSymbol
        Catch ex As Exception
            Dim Message As String = "An error occurred. The error is: " & ex.Message _
            & GeoHelpers.ET_GetVerString()
            Dim ModuleName As String = Me.Name & ":" & "createLineSymbol"
            Dim bDebug As Boolean = False
            LogWriter.ET_WriteLogEntry(Message, ModuleName, bDebug)
            createMarkerSymbol = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Overload for graph definitions, chosen by argument type. pColor fills, pColor2 outlines and
    ''' pSize sizes the marker. The symbol name in pSymbol is parsed to a symbol type, with a circle
    ''' for anything not matched.
    ''' </summary>
    Private Function createMarkerSymbol(ByVal pD As ETprofile.graphDefinition) As IMarkerSymbol
        Try
            Dim markerSymbol As ISimpleMarkerSymbol = New SimpleMarkerSymbol
            Dim pRGB As IRgbColor = New RgbColor
            Dim pRGB2 As IRgbColor = New RgbColor
            pRGB.Red = pD.pColor.R
            pRGB.Green = pD.pColor.G
            pRGB.Blue = pD.pColor.B
            markerSymbol.Color = pRGB
            pRGB2.Red = pD.pColor2.R
            pRGB2.Green = pD.pColor2.G
            pRGB2.Blue = pD.pColor2.B
            markerSymbol.OutlineColor = pRGB2
            markerSymbol.Outline = True
            markerSymbol.OutlineSize = 1
            markerSymbol.Size = pD.pSize
            Select Case StyleParsingModule.getSymbolType(pD.pSymbol)
                Case ETprofile.symbolType.Circle
                    markerSymbol.Style = ESRI.ArcGIS.Display.esriSimpleMarkerStyle.esriSMSCircle

                Case ETprofile.symbolType.Square
                    markerSymbol.Style = ESRI.ArcGIS.Display.esriSimpleMarkerStyle.esriSMSSquare

                Case ETprofile.symbolType.Diamond
                    markerSymbol.Style = ESRI.ArcGIS.Display.esriSimpleMarkerStyle.esriSMSDiamond

                Case ETprofile.symbolType.Cross
                    markerSymbol.Style = ESRI.ArcGIS.Display.esriSimpleMarkerStyle.esriSMSCross

                Case ETprofile.symbolType.XCross
                    markerSymbol.Style = ESRI.ArcGIS.Display.esriSimpleMarkerStyle.esriSMSX

                Case Else
                    markerSymbol.Style = ESRI.ArcGIS.Display.esriSimpleMarkerStyle.esriSMSCircle

            End Select
            createMarkerSymbol = markerSymbol
        Catch ex As Exception
            Dim Message As String = "An error occurred. The error is: " & ex.Message _
            & GeoHelpers.ET_GetVerString()
            Dim ModuleName As String = Me.Name & ":" & "createLineSymbol"
            Dim bDebug As Boolean = False
            LogWriter.ET_WriteLogEntry(Message, ModuleName, bDebug)
            createMarkerSymbol = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Fill for the rectangle drawn behind a label when labelBackDisplay is set. labelBackground
    ''' fills it and labelBorder outlines it at width 1, both without alpha.
    ''' </summary>
    Private Function createLabelBackground(ByVal pD As ETprofile.Symbol) As IFillSymbol
        Try
            Dim fillSymbol As ISimpleFillSymbol = New SimpleFillSymbol
            Dim lineSymbol As ISimpleLineSymbol = New SimpleLineSymbol
            Dim pRGB As IRgbColor = New RgbColor
            Dim pRGB1 As IRgbColor
            Dim color1 As System.Drawing.Color
            color1 = pD.labelBackground
            pRGB.Red = color1.R
            pRGB.Green = color1.G
            pRGB.Blue = color1.B
            fillSymbol.Color = pRGB
            color1 = pD.labelBorder
            pRGB1 = New RgbColor
            pRGB1.Red = color1.R
            pRGB1.Green = color1.G
            pRGB1.Blue = color1.B
            lineSymbol.Color = pRGB1
            lineSymbol.Width = 1
            lineSymbol.Style = ESRI.ArcGIS.Display.esriSimpleLineStyle.esriSLSSolid
            fillSymbol.Outline = lineSymbol
            fillSymbol.Style = ESRI.ArcGIS.Display.esriSimpleFillStyle.esriSFSSolid
            createLabelBackground = fillSymbol
        Catch ex As Exception
            Dim Message As String = "An error occurred. The error is: " & ex.Message _
                    & GeoHelpers.ET_GetVerString()
            Dim ModuleName As String = Me.Name & ":" & "createLabelBackground"
            Dim bDebug As Boolean = False
            LogWriter.ET_WriteLogEntry(Message, ModuleName, bDebug)
            createLabelBackground = Nothing
        End Try
    End Function

    ' function creates TextSymbol for point labels
    ' Dependent on the translation of a font into a GDI font
    Private Function createSymbolFont(ByVal pD As ETprofile.Symbol) As ITextSymbol
        Try
            Dim fnt As System.Drawing.Font
            Dim pTextSymbol As ITextSymbol = New TextSymbol
            Dim color1 As System.Drawing.Color
            Dim pRGB As IRgbColor
            ' The .NET font is rebuilt as a stdole font from its name and style only; its size
            ' goes to the text symbol instead. Left and bottom alignment make the anchor point the
            ' lower-left corner of the text, the corner the label placement code computes.
            Dim gf As stdole.IFontDisp = New stdole.StdFont
            fnt = pD.labelFont
            gf.Name = fnt.Name
            gf.Bold = fnt.Bold
            gf.Italic = fnt.Italic
            gf.Underline = fnt.Underline
            pTextSymbol.Font = gf
            pTextSymbol.Size = pD.labelFont.Size
            color1 = pD.labelColor
            pRGB = New RgbColor
            pRGB.Red = color1.R
            pRGB.Green = color1.G
            pRGB.Blue = color1.B
            pTextSymbol.Color = pRGB
            pTextSymbol.HorizontalAlignment = esriTextHorizontalAlignment.esriTHALeft
            pTextSymbol.VerticalAlignment = esriTextVerticalAlignment.esriTVABottom

            createSymbolFont = pTextSymbol
        Catch ex As Exception
            Dim Message As String = "An error occurred. The error is: " & ex.Message _
                    & GeoHelpers.ET_GetVerString()
            Dim ModuleName As String = Me.Name & ":" & "createSymbolFont"
            Dim bDebug As Boolean = False
            LogWriter.ET_WriteLogEntry(Message, ModuleName, bDebug)
            createSymbolFont = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same conversion from an explicit font and color. The axis methods use it and then override
    ''' the alignment for their labels.
    ''' </summary>
    Private Function createSymbolFont(ByVal fnt As System.Drawing.Font, ByVal color1 As System.Drawing.Color) As ITextSymbol
        Try
            Dim pTextSymbol As ITextSymbol = New TextSymbol
            Dim pRGB As IRgbColor
            Dim gf As stdole.IFontDisp = New stdole.StdFont
            gf.Name = fnt.Name
            gf.Bold = fnt.Bold
            gf.Italic = fnt.Italic
            gf.Underline = fnt.Underline
            pTextSymbol.Font = gf
            pTextSymbol.Size = fnt.Size
            pRGB = New RgbColor
            pRGB.Red = color1.R
            pRGB.Green = color1.G
            pRGB.Blue = color1.B
            pTextSymbol.Color = pRGB
            pTextSymbol.HorizontalAlignment = esriTextHorizontalAlignment.esriTHALeft
            pTextSymbol.VerticalAlignment = esriTextVerticalAlignment.esriTVABottom

            createSymbolFont = pTextSymbol
        Catch ex As Exception
            Dim Message As String = "An error occurred. The error is: " & ex.Message _
                    & GeoHelpers.ET_GetVerString()
            Dim ModuleName As String = Me.Name & ":" & "createSymbolFont"
            Dim bDebug As Boolean = False
            LogWriter.ET_WriteLogEntry(Message, ModuleName, bDebug)
            createSymbolFont = Nothing
        End Try
    End Function


    Public Function ETS_GetTextSize(ByVal pPoint As ESRI.ArcGIS.Geometry.IPoint, ByVal sText As String, ByRef pTextSymbol As ESRI.ArcGIS.Display.ITextSymbol) As ESRI.ArcGIS.Geometry.IEnvelope
        '************************************************************************************************************************************
        '*  PURPOSE:     Returns the envelope of a text string as it is drawn on the page layout, in page units.
        '*               The envelope takes into account the actual TextSymbol being used.
        '*               Returns Nothing if the operation fails.
        '************************************************************************************************************************************
        Dim app As ESRI.ArcGIS.Framework.IApplication = ETHelperFunctions.m_App
        Dim doc As ESRI.ArcGIS.ArcMapUI.IMxDocument = CType(app.Document, ESRI.ArcGIS.ArcMapUI.IMxDocument)
        Dim view As ESRI.ArcGIS.Carto.IActiveView = CType(doc.PageLayout, ESRI.ArcGIS.Carto.IActiveView)
        Dim pScreenDisplay As ESRI.ArcGIS.Display.IScreenDisplay = view.ScreenDisplay
        Dim dHeight As Double
        Dim dWidth As Double
        Try
            Dim width, height As Double
            Dim pLayout As IPageLayout
            Dim pPage As IPage
            pLayout = doc.PageLayout
            pPage = pLayout.Page
            ' GetTextSize needs a device context, so the layout's screen display is opened for
            ' drawing and closed right after. The width and height it returns are treated as
            ' points and converted to page units. For example, 36 by 12 points become 0.5 by about
            ' 0.167 on a page in inches.
            pScreenDisplay.StartDrawing(pScreenDisplay.hDC, pScreenDisplay.ActiveCache)
            pTextSymbol.GetTextSize(pScreenDisplay.hDC, pScreenDisplay.DisplayTransformation, sText, dWidth, dHeight)
            pScreenDisplay.FinishDrawing()
            width = uCon.ConvertUnits(dWidth, esriUnits.esriPoints, pUnitOfMeasure)
            height = uCon.ConvertUnits(dHeight, esriUnits.esriPoints, pUnitOfMeasure)
            Dim pEnvelope As IEnvelope = New ESRI.ArcGIS.Geometry.Envelope
            ' The envelope starts at pPoint as its lower-left corner, but callers use only its
            ' width and height and position the label themselves.
            pEnvelope.XMin = pPoint.X
            pEnvelope.YMin = pPoint.Y
            pEnvelope.Width = width
            pEnvelope.Height = height

            ETS_GetTextSize = pEnvelope
        Catch ex As Exception
            Dim Message As String = "An error occurred. The error is: " & ex.Message _
            & GeoHelpers.ET_GetVerString()
            Dim ModuleName As String = Me.Name & ":" & "ETS_GetTextSize"

            Dim bDebug As Boolean = False
            LogWriter.ET_WriteLogEntry(Message, ModuleName, bDebug)
            ETS_GetTextSize = Nothing

        Finally
            doc = Nothing
            view = Nothing
            pScreenDisplay = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Draws the vertical grid lines and the X-axis ticks and labels. Line positions come from a
    ''' rounded label step. Every minorScale-th line, counted from a multiple of that step, is major
    ''' and gets the major grid, a long tick and a label; the others get the minor grid and short
    ''' ticks.
    ''' </summary>
    Private Sub ETS_DisplayResizableGrids()
        Dim chartLeft As Single
        Dim chartRight As Single
        Dim pStart As Single
        Dim gridValue As Double
        Dim labelInterval As Double
        Dim labelStep As Single
        Dim subDiv As Integer
        Dim numScales As Single
        Dim lCounter As Integer
        Dim majorScale As Double
        Dim preScale As Double
        Dim sPower As Double
        Dim minorScale As Single

        Dim pTextSymbol As ITextSymbol
        Dim pMajorGrid As ILineSymbol
        Dim pMinorGrid As ILineSymbol
        Dim pMajorTick As ILineSymbol
        Dim pMinorTick As ILineSymbol
        Dim pPolyline As IPolyline
        Dim pPolyline1 As IPolyline
        Dim pPoint As ESRI.ArcGIS.Geometry.IPoint

        Dim powerOfTen As Double
        Dim pLabelEnv As ESRI.ArcGIS.Geometry.IEnvelope
        Try
            'create reference line symbols for the grids
            pPoint = New ESRI.ArcGIS.Geometry.Point

            'Define canvas area
            chartLeft = mainForm.cControl.chartPane.xMin
            chartRight = mainForm.cControl.chartPane.xMax
            pStart = chartLeft
            'Define the location for default X axis labels.
            numScales = mainForm.cControl.xAxis.numLabels
            'interval between two labels.
            labelInterval = (chartRight - chartLeft) / numScales

            'identify the first digit and round-up to the nearest whole number.
            preScale = System.Math.Log10(labelInterval)
            ' Worked example: stations 0 to 2350 with 5 labels give an interval of 470. Log10 is
            ' about 2.67, floored to 2, so powerOfTen = 100 and majorScale = 4.7. majorScale lies
            ' in [1, 10) and is rounded up to 2, 5 or 10, or stays 1 when exactly 1. Here 4.7
            ' becomes 5, so the label step is 500.
            sPower = Math.Floor(preScale)
            powerOfTen = 10 ^ sPower
            majorScale = labelInterval / powerOfTen

            If majorScale > 5 Then
                majorScale = 10
            ElseIf majorScale > 2 Then
                majorScale = 5
            ElseIf majorScale > 1 Then
                majorScale = 2
            End If

            labelStep = CSng(majorScale * powerOfTen)
            minorScale = mainForm.cControl.xAxis.minorScale
            ' CInt rounds to the nearest whole number, so CInt(x) − 1 is always below x and the
            ' first line lands on a multiple of labelStep below chartLeft. Example: chartLeft 760
            ' with step 500 gives CInt(1.52) − 1 = 1 and a start of 500. chartLeft 0 gives −1 and
            ' a start of −500; lines below chartLeft are counted but not drawn.
            subDiv = CInt(chartLeft / labelStep) - 1
            pStart = labelStep * subDiv
            gridValue = labelStep * subDiv

            'display grids
            pMajorGrid = createChartLine(mainForm.cControl.xAxis.majorGrid)
            pMinorGrid = createChartLine(mainForm.cControl.xAxis.minorGrid)
            pMajorTick = createChartLine(mainForm.cControl.xAxis.majorTick)
            pMinorTick = createChartLine(mainForm.cControl.xAxis.minorTick)
            'create the font for the grid labels
            pTextSymbol = createSymbolFont(mainForm.cControl.xAxis.axisFont, mainForm.cControl.xAxis.tColor)
            pTextSymbol.HorizontalAlignment = esriTextHorizontalAlignment.esriTHACenter
            pTextSymbol.VerticalAlignment = esriTextVerticalAlignment.esriTVATop

            lCounter = 0
            ' Each pass advances by labelStep/minorScale and counts lines, resetting the counter
            ' at minorScale, so counter 0 marks the major lines. Example: step 500 and minorScale
            ' 5 give lines every 100, with majors at 0, 500 and 1000. The counter also advances
            ' for lines outside the chart, which keeps the majors on multiples of the step.
            Do While gridValue < chartRight
                'draw only the lines that fall within the chart
                If gridValue >= chartLeft And gridValue <= chartRight Then
                    'create gridlines
                    pPolyline = New ESRI.ArcGIS.Geometry.Polyline
                    pPolyline1 = New ESRI.ArcGIS.Geometry.Polyline
                    Dim pX As Double
                    ' Stations become page x by division alone, the same rule the profile methods
                    ' use, so grid lines and profile vertices at the same station coincide.
                    pX = gridValue / tCoef

                    pPoint = New ESRI.ArcGIS.Geometry.Point
                    pPoint.PutCoords(pX, 0)
                    pPolyline.FromPoint = pPoint
                    pPolyline1.FromPoint = pPoint
                    pPoint = New ESRI.ArcGIS.Geometry.Point
                    pPoint.PutCoords(pX, dChartHeight)
                    pPolyline.ToPoint = pPoint

                    Dim mTickLength As Double
                    Dim mMinorTickLength As Double
                    mTickLength = mainForm.cControl.xAxis.majorTickLength
                    mMinorTickLength = mainForm.cControl.xAxis.minorTickLength
                    ' Tick lengths are given in points and converted to page units, so they print
                    ' at a fixed length at any scale.
                    mTickLength = uCon.ConvertUnits(mainForm.cControl.xAxis.majorTickLength, esriUnits.esriPoints, pUnitOfMeasure)
                    mMinorTickLength = uCon.ConvertUnits(mainForm.cControl.xAxis.minorTickLength, esriUnits.esriPoints, pUnitOfMeasure)

                    'create long ticks
                    Select Case lCounter
                        Case 0
                            pPoint = New ESRI.ArcGIS.Geometry.Point
                            ' Ticks extend below the frame, from y = 0 down by the tick length.
                            pPoint.PutCoords(pX, -mTickLength)
                            pPolyline1.ToPoint = pPoint
                            If mainForm.cControl.xAxis.majorGrid.visible Then
                                GraphicsHelper.ETS_DrawPolylineInGroup(pPolyline, False, ET_Constants.strDefaultGraphicElementName, pMajorGrid, pgElement)
                            End If 'end of "if major greed lines visible then"

                            If mainForm.cControl.xAxis.majorTick.visible Then
                                GraphicsHelper.ETS_DrawPolylineInGroup(pPolyline1, False, ET_Constants.strDefaultGraphicElementName, pMajorTick, pgElement)
                            End If 'end of "if major tick marks are visible then"

                            ' The label uses the shared number format. Centered top alignment
                            ' hangs it centered under the end of the long tick.
                            Dim txtString As String = gridValue.ToString(ET_Constants.sDblFormat)
                            pLabelEnv = ETS_GetTextSize(pPoint, txtString, pTextSymbol)
                            GraphicsHelper.ETS_DrawTextInGroup(pPoint, txtString, False, ET_Constants.strDefaultGraphicElementName, pTextSymbol, pgElement)

                        Case Else
                            pPoint = New ESRI.ArcGIS.Geometry.Point
                            pPoint.PutCoords(pX, -mMinorTickLength)
                            pPolyline1.ToPoint = pPoint

                            'if the gridline visible is on, then create grid line
                            If mainForm.cControl.xAxis.minorGrid.visible Then
                                GraphicsHelper.ETS_DrawPolylineInGroup(pPolyline, False, ET_Constants.strDefaultGraphicElementName, pMinorGrid, pgElement)
                            End If 'end of "if minor gridlines are visible, then"

                            'if the ticks visible is on, then create tick marks
                            If mainForm.cControl.xAxis.minorTick.visible Then
                                GraphicsHelper.ETS_DrawPolylineInGroup(pPolyline1, False, ET_Constants.strDefaultGraphicElementName, pMinorTick, pgElement)
                            End If 'end of "if minor tick marks are visible, then"
                    End Select
                End If 'end of "if the gridlines fit within the chart, then"

                lCounter = lCounter + 1

                If lCounter = minorScale Then lCounter = 0

                gridValue = gridValue + (labelStep / minorScale) ' go to place a line at another location
            Loop

        Catch ex As Exception
            Dim Message As String = "An error occurred. The error is: " & ex.Message _
                & GeoHelpers.ET_GetVerString()
            Dim ModuleName As String = Me.Name & "ETS_DisplayResizableGrids"
            Dim bDebug As Boolean = False
            LogWriter.ET_WriteLogEntry(Message, ModuleName, bDebug)

        End Try
    End Sub

    ''' <summary>
    ''' Draws the horizontal grid lines and the Y-axis ticks and labels. It uses the same step
    ''' rounding and major/minor counting as the X grid, but along heights, with each height shifted
    ''' by dYOffset and scaled by dZ.
    ''' </summary>
    Private Sub ETS_DisplayResizableScales()
        Dim chartBottom As Single
        Dim chartTop As Single
        Dim sPower As Double
        Dim numScales As Single
        Dim lCounter As Integer
        Dim majorScale As Double
        Dim preScale As Double
        Dim powerOfTen As Double
        Dim minorScale As Single
        Dim subDiv As Integer

        Dim pMajorGrid As ILineSymbol
        Dim pMinorGrid As ILineSymbol
        Dim pMajorTick As ILineSymbol
        Dim pMinorTick As ILineSymbol
        Dim pPolyline As IPolyline
        Dim pPolyline1 As IPolyline
        Dim pPoint As ESRI.ArcGIS.Geometry.IPoint

        Dim pStart As Single
        Dim gridValue As Double
        Dim labelInterval As Double
        Dim labelStep As Single

        Dim pTextSymbol As ITextSymbol

        Try
            'create reference line symbols for the grids

            pPoint = New ESRI.ArcGIS.Geometry.Point

            'Define canvas area
            chartBottom = mainForm.cControl.chartPane.yMin
            chartTop = mainForm.cControl.chartPane.yMax
            pStart = chartBottom
            'Define the location for default Y axis labels.
            numScales = mainForm.cControl.yAxis.numLabels
            'interval between two labels.
            labelInterval = (chartTop - chartBottom) / numScales
            'identify the first digit and round-up to the nearest whole number.
            preScale = System.Math.Log10(labelInterval)
            ' Worked example: heights 120 to 380 with 4 labels give an interval of 65, Log10 ≈
            ' 1.81, powerOfTen 10 and majorScale 6.5, which rounds to 10, so the label step is
            ' 100. With minorScale 2, CInt(1.2) − 1 = 0 starts the lines at 0, every 50. Those
            ' from 150 to 350 are drawn, and 200 and 300 are major.
            sPower = Math.Floor(preScale)
            powerOfTen = 10 ^ sPower
            majorScale = labelInterval / powerOfTen

            Select Case majorScale
                Case Is > 5
                    majorScale = 10
                Case Is > 2
                    majorScale = 5
                Case Is > 1
                    majorScale = 2

            End Select

            labelStep = CSng(majorScale * powerOfTen)
            minorScale = mainForm.cControl.yAxis.minorScale
            subDiv = CInt(chartBottom / labelStep) - 1
            pStart = labelStep * subDiv
            gridValue = labelStep * subDiv

            'display grids
            pMajorGrid = createChartLine(mainForm.cControl.yAxis.majorGrid)
            pMinorGrid = createChartLine(mainForm.cControl.yAxis.minorGrid)
            pMajorTick = createChartLine(mainForm.cControl.yAxis.majorTick)
            pMinorTick = createChartLine(mainForm.cControl.yAxis.minorTick)
            'create the font for the grid labels
            pTextSymbol = createSymbolFont(mainForm.cControl.yAxis.axisFont, mainForm.cControl.yAxis.tColor)
            ' Right and center alignment put each label left of its tick end, centered on the
            ' line's height.
            pTextSymbol.HorizontalAlignment = esriTextHorizontalAlignment.esriTHARight
            pTextSymbol.VerticalAlignment = esriTextVerticalAlignment.esriTVACenter
            lCounter = 0
            Do While gridValue < chartTop
                'draw only the lines that fall within the chart
                If gridValue >= chartBottom And gridValue <= chartTop Then
                    'create gridlines
                    pPolyline = New ESRI.ArcGIS.Geometry.Polyline
                    pPolyline1 = New ESRI.ArcGIS.Geometry.Polyline
                    Dim pY As Double
                    ' Here we intoduce the offset of the zero on the Y axis
                    pY = (gridValue - dYOffset) * dZ / tCoef

                    ' Worked example with dYOffset 100, dZ 2 and tCoef 50: the grid line for
                    ' height 200 lies at (200 − 100) × 2 / 50 = 4 page units above the frame
                    ' bottom and runs across the full frame width.
                    pPoint = New ESRI.ArcGIS.Geometry.Point
                    pPoint.PutCoords(0, pY)

                    pPolyline.FromPoint = pPoint
                    pPolyline1.FromPoint = pPoint

                    pPoint = New ESRI.ArcGIS.Geometry.Point
                    pPoint.PutCoords(dChartWidth, pY)

                    pPolyline.ToPoint = pPoint
                    'create ticks
                    Dim mTickLength As Double
                    Dim mMinorTickLength As Double
                    mTickLength = mainForm.cControl.yAxis.majorTickLength
                    mMinorTickLength = mainForm.cControl.yAxis.minorTickLength

                    mTickLength = uCon.ConvertUnits(mainForm.cControl.yAxis.majorTickLength, esriUnits.esriPoints, pUnitOfMeasure)
                    mMinorTickLength = uCon.ConvertUnits(mainForm.cControl.yAxis.minorTickLength, esriUnits.esriPoints, pUnitOfMeasure)
                    'create long ticks
                    Select Case lCounter
                        Case 0
                            pPoint = New ESRI.ArcGIS.Geometry.Point
                            ' Y ticks run left of the frame, from x = 0 outward by the tick
                            ' length.
                            pPoint.PutCoords(-mTickLength, pY)
                            pPolyline1.ToPoint = pPoint
                            'if the gridline visible is on, then create grid line
                            If mainForm.cControl.yAxis.majorGrid.visible Then
                                GraphicsHelper.ETS_DrawPolylineInGroup(pPolyline, False, ET_Constants.strDefaultGraphicElementName, pMajorGrid, pgElement)
                            End If 'end of "if major gridlines are visible, then"

                            'if the ticks visible is on, then create tick marks
                            If mainForm.cControl.yAxis.majorTick.visible Then
                                GraphicsHelper.ETS_DrawPolylineInGroup(pPolyline1, False, ET_Constants.strDefaultGraphicElementName, pMajorTick, pgElement)
                            End If 'end of "if major tick marks are visible then"

                            Dim txtString As String = gridValue.ToString(ET_Constants.sDblFormat)
                            Dim pLabelEnv As ESRI.ArcGIS.Geometry.IEnvelope = ETS_GetTextSize(pPoint, txtString, pTextSymbol)
                            GraphicsHelper.ETS_DrawTextInGroup(pPoint, txtString, False, ET_Constants.strDefaultGraphicElementName, pTextSymbol, pgElement)
                        Case Else
                            pPoint = New ESRI.ArcGIS.Geometry.Point
                            pPoint.PutCoords(-mMinorTickLength, pY)
                            pPolyline1.ToPoint = pPoint

                            'if the gridline visible is on, then create grid line
                            If mainForm.cControl.yAxis.minorGrid.visible Then
                                GraphicsHelper.ETS_DrawPolylineInGroup(pPolyline, False, ET_Constants.strDefaultGraphicElementName, pMinorGrid, pgElement)
                            End If 'end of "if minor gridlines are visible, then"

                            'if the ticks visible is on, then create tick marks
                            If mainForm.cControl.yAxis.minorTick.visible Then
                                GraphicsHelper.ETS_DrawPolylineInGroup(pPolyline1, False, ET_Constants.strDefaultGraphicElementName, pMinorTick, pgElement)
                            End If 'end of "if minor tick marks are visible, then"
                    End Select
                End If 'end of "if the gridlines fit within the chart, then"
                lCounter = lCounter + 1

                If lCounter = minorScale Then lCounter = 0
                gridValue = gridValue + (labelStep / minorScale) ' go to place a line at another location

            Loop

        Catch ex As Exception

            Dim Message As String = "An error occurred. The error is: " & ex.Message _
                & GeoHelpers.ET_GetVerString()
            Dim ModuleName As String = Me.Name & ":" & "ETS_DisplayResizableScales"
            Dim bDebug As Boolean = False
            LogWriter.ET_WriteLogEntry(Message, ModuleName, bDebug)
        End Try
    End Sub

    ''' <summary>
    ''' Builds all geometry in one pass over pointList, collecting verticals, markers and labels in
    ''' lists. It then draws in this order: fill, profile line, verticals, labels, markers, and
    ''' finally the extra label points registered for this profile in ColLabelPoints.
    ''' </summary>
    Private Sub ETS_DrawContour(ByVal ckey As String, ByVal pPI As ETprofile.Profile, ByVal pD As ETprofile.profileSymbology)

        'Draw the elevation profile: its line, filled area, vertical lines, point symbols and labels
        Dim prevX As Double
        Dim pX As Double
        Dim pY As Double
        Dim cLabelX As Double
        Dim cLabelY As Double
        Try
            Dim pPoint As IPoint
            Dim pPt As ETprofile.profPoint
            Dim pPolygon As IGeometryCollection
            Dim psFill As IFillSymbol
            Dim pMarker As IMarkerSymbol
            Dim pText As ITextSymbol
            Dim pLCBack As IFillSymbol
            Dim pPLine As IPointCollection
            Dim pBackLine As IPointCollection
            Dim pLine As ILineSymbol
            Dim pVertical As ILineSymbol
            Dim pList As List(Of ETprofile.profPoint)
            Dim pLineList As List(Of IPolyline)
            Dim pPointList As List(Of IPoint)
            Dim pPointMarks As List(Of LabelInfo)
            Dim sLabel As String
            Dim pRing As IRing
            pPoint = New ESRI.ArcGIS.Geometry.Point
            pList = pPI.pointList
            pPLine = New ESRI.ArcGIS.Geometry.Polyline
            pBackLine = New ESRI.ArcGIS.Geometry.Ring
            pLineList = New List(Of IPolyline)
            pPointList = New List(Of IPoint)
            pPointMarks = New List(Of LabelInfo)
            Dim labelFormat As String
            labelFormat = "###0" & pD.symbol.labelPrecision.ToString
            Dim i As Integer
            Dim x, y As Double
            Dim start As Boolean
            start = False
            i = 0
            ' Each vertex goes into both pPLine, the profile line, and pBackLine, the ring later
            ' closed along the frame bottom for the fill. NO_DATA heights sit at y = 0, with an
            ' extra baseline vertex where a gap opens and where it ends. Example with tCoef 1, dZ
            ' 1, offset 0, stations 0, 100, 200, 300 and heights 10, NO_DATA, NO_DATA, 20: (0,10),
            ' (0,0), (100,0), (200,0), (300,0), (300,20).
            For Each pPt In pList

                x = pPt.Station / tCoef
                If pPt.Height = ProfileGeometry.NO_DATA Then
                    y = 0
                    ' The i <> 0 test skips the drop vertex when the profile starts in a gap,
                    ' since no previous station exists then.
                    If i <> 0 And Not start Then
                        ' at first point with no Z value, - to close polygon
                        pPoint = New ESRI.ArcGIS.Geometry.Point
                        pPoint.PutCoords(prevX, y)
                        pPLine.AddPoint(pPoint)
                        pBackLine.AddPoint(pPoint)
                    End If
                    start = True
                Else
                    If start Then
                        'if polygon is broken, use values from 1st point and zero Z value
                        pPoint = New ESRI.ArcGIS.Geometry.Point
                        pPoint.PutCoords(x, 0)
                        pPLine.AddPoint(pPoint)
                        pBackLine.AddPoint(pPoint)
                    End If

                    start = False
                    ' Example with dYOffset 100, dZ 3 and tCoef 50: a height of 150 becomes (150 −
                    ' 100) × 3 / 50 = 3 page units.
                    y = (pPt.Height - dYOffset) * dZ / tCoef
                End If
                pPoint = New ESRI.ArcGIS.Geometry.Point
                pPoint.PutCoords(x, y)
                pPLine.AddPoint(pPoint)
                pBackLine.AddPoint(pPoint)

                'to be displayed, the bits of the point type should match the required visibility ("vertical", "point", "label")
                If pPt.Type <> 0 Then
                    ' Example: a vertex of type 3 tested against verticalVisible 7 gives 3 And 7 =
                    ' 3, so its vertical is drawn. Against 1 it gives 3 And 1 = 1 ≠ 3, so it is
                    ' not. Every bit of the type must be enabled, and a type of 0 shows none of
                    ' the three.
                    If (pPt.Type And pD.symbol.verticalVisible) = pPt.Type Then
                        'draw a vertical line beneath the point
                        Dim pPolyLine1 As IPolyline = New ESRI.ArcGIS.Geometry.Polyline
                        Dim pPoint2 As ESRI.ArcGIS.Geometry.IPoint
                        pPolyLine1.FromPoint = pPoint
                        pPoint2 = New ESRI.ArcGIS.Geometry.Point
                        ' The vertical runs from the vertex down to page y = 0, the frame bottom.
                        pPoint2.PutCoords(pPoint.X, 0)                 'lower end of the line
                        pPolyLine1.ToPoint = pPoint2
                        pLineList.Add(pPolyLine1)
                    End If

                    If (pPt.Type And pD.symbol.pointVisible) = pPt.Type Then
                        ' pPoint is created anew for every vertex, so the stored reference keeps
                        ' this vertex's coordinates.
                        pPointList.Add(pPoint)
                    End If

                    If (pPt.Type And pD.symbol.labelVisible) = pPt.Type Then
                        If pPt.Height = ProfileGeometry.NO_DATA Then
                            'a point without Z value gets no height label
                            sLabel = "No Data"
                        ElseIf (pPt.Type And 2) = 2 Then
                            sLabel = " ft, " & pPt.Height.ToString(labelFormat)
                        ElseIf (pPt.Type And 4) = 4 Then
                            sLabel = ", elev. -" & pPt.Height.ToString(labelFormat)
                        Else
                            sLabel = pPt.Height.ToString(labelFormat)
                        End If

                        Dim pLabelInfo As LabelInfo
                        pLabelInfo = New LabelInfo
                        pLabelInfo.labeltext = sLabel
                        pLabelInfo.labelPoint = pPoint
                        pPointMarks.Add(pLabelInfo)
                    End If
                End If
                ' prevX keeps the last vertex's x, so the drop vertex at the start of a gap sits
                ' directly under it.
                prevX = x
                i = i + 1
            Next
            ' The fill ring closes along the frame bottom: from the last vertex to (dChartWidth,
            ' 0), then back to the origin. The area under the profile line is therefore filled out
            ' to the frame's right edge.
            pPoint = New ESRI.ArcGIS.Geometry.Point
            pPoint.PutCoords(dChartWidth, 0)
            pBackLine.AddPoint(pPoint)
            pPoint = New ESRI.ArcGIS.Geometry.Point
            pPoint.PutCoords(0, 0)
            pBackLine.AddPoint(pPoint)
            pRing = pBackLine
            pRing.Close()

            pPolygon = New ESRI.ArcGIS.Geometry.Polygon
            'display graphics
            Call pPolygon.AddGeometry(pRing)
            pLine = createChartLine(pD.line)
            psFill = createChartFill(pD.fill)
            pVertical = createChartLine(pD.symbol.Vertical)
            pMarker = createMarkerSymbol(pD.symbol)
            pText = createSymbolFont(pD.symbol)
            pLCBack = createLabelBackground(pD.symbol)
            ' For unknown fill types this test leaves the fill out, while the profile line is
            ' still drawn.
            If Not psFill Is Nothing Then
                GraphicsHelper.ETS_DrawPolygonInGroup(pPolygon, False, ET_Constants.strDefaultGraphicElementName, psFill, pgElement)
            End If
            GraphicsHelper.ETS_DrawPolylineInGroup(pPLine, False, ET_Constants.strDefaultGraphicElementName, pLine, pgElement)

            ' symbol.visible controls the verticals, labels and markers collected above. The
            ' profile line and fill are drawn regardless, and so are the registered label points
            ' below.
            If pD.symbol.visible = True Then
                If pLineList.Count > 0 Then
                    For Each pPolyline As IPolyline In pLineList
                        GraphicsHelper.ETS_DrawPolylineInGroup(pPolyline, False, ET_Constants.strDefaultGraphicElementName, pVertical, pgElement)
                    Next
                End If

                'Draw marks - loop through the collected labels
                If pPointMarks.Count > 0 Then
                    Dim sPos As Integer
                    Dim sSize As Double
                    Dim pLabelBack As Boolean
                    Dim pEnv As IEnvelope
                    ' labelPosition 1 to 9 selects a cell in a 3 × 3 grid around the vertex.
                    ' Positions 1, 4 and 7 place the label left, 2, 5 and 8 centered, and 3, 6 and
                    ' 9 right; 1–3 put it above, 4–6 centered and 7–9 below. Offsets clear half
                    ' the marker size. Other values leave pX and pY as the previous label set
                    ' them, starting at 0.
                    sPos = pD.symbol.labelPosition
                    pLabelBack = pD.symbol.labelBackDisplay
                    ' The marker size is given in points, so for example 8 points become about
                    ' 0.111 on a page in inches. Half of it is the gap between marker and label.
                    sSize = uCon.ConvertUnits(pD.symbol.Size, esriUnits.esriPoints, pUnitOfMeasure)
                    For Each pLabelInfo As LabelInfo In pPointMarks
                        ' The label is padded with a space on each side before measuring, so the
                        ' background rectangle, sized from the same text, leaves a margin.
                        sLabel = " " & pLabelInfo.labeltext & " "
                        pEnv = ETS_GetTextSize(pLabelInfo.labelPoint, sLabel, pText)

                        ' Worked example: position 3, a vertex at (10, 5), a marker of 0.2 page
                        ' units and text 1 by 0.3 give pX = 10.1 and pY = 5.1. The text's
                        ' lower-left corner then sits just right of and above the marker.
                        If sPos = 1 Or sPos = 4 Or sPos = 7 Then
                            'labels positioned left (to the left from the reference point)
                            pX = pLabelInfo.labelPoint.X - sSize / 2 - pEnv.Width
                        ElseIf sPos = 2 Or sPos = 5 Or sPos = 8 Then
                            pX = pLabelInfo.labelPoint.X - pEnv.Width / 2
                        ElseIf sPos = 3 Or sPos = 6 Or sPos = 9 Then
                            pX = pLabelInfo.labelPoint.X + sSize / 2
                        End If
                        'the label is shifted vertically according to setting
                        If sPos = 1 Or sPos = 2 Or sPos = 3 Then
                            pY = pLabelInfo.labelPoint.Y + sSize / 2
                        ElseIf sPos = 4 Or sPos = 5 Or sPos = 6 Then
                            pY = pLabelInfo.labelPoint.Y - pEnv.Height / 2
                        ElseIf sPos = 7 Or sPos = 8 Or sPos = 9 Then
                            pY = pLabelInfo.labelPoint.Y - sSize / 2 - pEnv.Height
                        End If
                        Dim pLabelPoint As IPoint
                        pLabelPoint = New ESRI.ArcGIS.Geometry.Point
                        pLabelPoint.PutCoords(pX, pY)
                        Dim pEnv1 As ESRI.ArcGIS.Geometry.IEnvelope
                        pEnv1 = New ESRI.ArcGIS.Geometry.Envelope
                        pEnv1.XMin = pX
                        pEnv1.YMin = pY
                        pEnv1.Width = pEnv.Width
                        pEnv1.Height = pEnv.Height
                        ' The background rectangle is added before its text, so both go into the
                        ' group in that order.
                        If pLabelBack Then
                            Dim pPolygon1 As ISegmentCollection
                            pPolygon1 = New ESRI.ArcGIS.Geometry.Polygon
                            pPolygon1.SetRectangle(pEnv1)
                            GraphicsHelper.ETS_DrawPolygonInGroup(pPolygon1, False, ET_Constants.strDefaultGraphicElementName, pLCBack, pgElement)
                        End If
                        GraphicsHelper.ETS_DrawTextInGroup(pLabelPoint, sLabel, False, ET_Constants.strDefaultGraphicElementName, pText, pgElement)
                    Next
                End If

                ' Markers are added last, after all labels.
                If pPointList.Count > 0 Then
                    For Each pPnt As IPoint In pPointList
                        GraphicsHelper.ETS_DrawPointInGroup(pPnt, False, ET_Constants.strDefaultGraphicElementName, pMarker, pgElement)
                    Next
                End If
            End If

            'labels of the points registered for this profile
            If mainForm.cControl.ColLabelPoints.Contains(ckey) Then
                Dim pLabelPointList As List(Of ETprofile.profPoint)
                pLabelPointList = mainForm.cControl.ColLabelPoints(pPI.Name)
                If pLabelPointList.Count > 0 Then
                    Dim labelBack As Boolean
                    Dim symbolSize As Double
                    Dim labelPos As Integer
                    Dim cX, cY As Double
                    labelPos = pD.symbol.labelPosition
                    labelBack = pD.symbol.labelBackDisplay
                    symbolSize = uCon.ConvertUnits(pD.symbol.Size, esriUnits.esriPoints, pUnitOfMeasure)
                    For Each pLabelPointInfo As ETprofile.profPoint In pLabelPointList
                        cX = pLabelPointInfo.Station / tCoef

                        If pLabelPointInfo.Height = ProfileGeometry.NO_DATA Then
                            cY = 0
                        Else
                            cY = (pLabelPointInfo.Height - dYOffset) * dZ / tCoef
                        End If
                        pPoint = New ESRI.ArcGIS.Geometry.Point
                        pPoint.PutCoords(cX, cY)

                        sLabel = pLabelPointInfo.Height.ToString(labelFormat)
                        Dim pEnv As IEnvelope
                        pEnv = ETS_GetTextSize(pPoint, sLabel, pText)

                        If labelPos = 1 Or labelPos = 4 Or labelPos = 7 Then
                            'labels positioned left (to the left from the reference point)
                            cLabelX = pPoint.X - symbolSize / 2 - pEnv.Width
                        ElseIf labelPos = 2 Or labelPos = 5 Or labelPos = 8 Then
                            cLabelX = pPoint.X - pEnv.Width / 2
                        ElseIf labelPos = 3 Or labelPos = 6 Or labelPos = 9 Then
                            cLabelX = pPoint.X + symbolSize / 2
                        End If

                        'the label is shifted vertically according to setting
                        If labelPos = 1 Or labelPos = 2 Or labelPos = 3 Then
                            cLabelY = pPoint.Y + symbolSize / 2
                        ElseIf labelPos = 4 Or labelPos = 5 Or labelPos = 6 Then
                            cLabelY = pPoint.Y - pEnv.Height / 2
                        ElseIf labelPos = 7 Or labelPos = 8 Or labelPos = 9 Then
                            cLabelY = pPoint.Y - symbolSize / 2 - pEnv.Height
                        End If

                        Dim pLabelPoint As IPoint
                        pLabelPoint = New ESRI.ArcGIS.Geometry.Point
                        pLabelPoint.PutCoords(cLabelX, cLabelY)
                        Dim pEnv1 As ESRI.ArcGIS.Geometry.IEnvelope
                        pEnv1 = New ESRI.ArcGIS.Geometry.Envelope
                        pEnv1.XMin = cLabelX
                        pEnv1.YMin = cLabelY
                        pEnv1.Width = pEnv.Width
                        pEnv1.Height = pEnv.Height
                        If labelBack Then
                            Dim pPolygon1 As ISegmentCollection
                            pPolygon1 = New ESRI.ArcGIS.Geometry.Polygon
                            pPolygon1.SetRectangle(pEnv1)
                            GraphicsHelper.ETS_DrawPolygonInGroup(pPolygon1, False, ET_Constants.strDefaultGraphicElementName, pLCBack, pgElement)
                        End If 'end of "if label background is displayed, the display it"
                        GraphicsHelper.ETS_DrawTextInGroup(pLabelPoint, sLabel, False, ET_Constants.strDefaultGraphicElementName, pText, pgElement)
                        GraphicsHelper.ETS_DrawPointInGroup(pPoint, False, ET_Constants.strDefaultGraphicElementName, pMarker, pgElement)
                    Next
                End If
            End If
        Catch ex As Exception

            Dim Message As String = "An error occurred. The error is: " & ex.Message _
                    & GeoHelpers.ET_GetVerString()
            Dim ModuleName As String = Me.Name & ":" & "drawProfile"
            Dim bDebug As Boolean = False
            LogWriter.ET_WriteLogEntry(Message, ModuleName, bDebug)
        End Try
    End Sub


    ''' <summary>
    ''' Dispatches on pProf.Type. "Puntos" draws a marker at the first point of each intersection
    ''' path, "Línea" draws each path as a polyline, and any other type draws nothing. Path points
    ''' carry the station as X and the height as Y and are converted like profile vertices.
    ''' </summary>
    Private Sub ETS_DrawIntersectProfile(ByVal ckey As String, ByVal pProf As ETprofile.pInter, ByVal pD As ETprofile.profileSymbology)
        'Draw intersect profile: point intersections as marker symbols, line intersections as polylines, both with optional labels
        Dim cX, cY As Double
        Dim pX As Double
        Dim pY As Double
        Dim prevX As Double

        Dim pPoint As IPoint
        Dim pLine As ILineSymbol
        Dim pMarker As IMarkerSymbol
        Dim pText As ITextSymbol
        Dim pLCBack As IFillSymbol
        Dim sLabel As String
        Dim pGrPath As System.Drawing.Drawing2D.GraphicsPath
        Dim pPoints() As System.Drawing.PointF
        Dim pPoint1 As System.Drawing.PointF
        Dim pPPline As IPointCollection

        Try
            If pProf.Type = "Puntos" Then
                Dim labelBack As Boolean
                Dim symbolSize As Double
                Dim labelPos As Integer
                pMarker = createMarkerSymbol(pD.symbol)
                pLine = createChartLine(pD.line)
                pText = createSymbolFont(pD.symbol)
                pLCBack = createLabelBackground(pD.symbol)

                labelPos = pD.symbol.labelPosition
                labelBack = pD.symbol.labelBackDisplay
                symbolSize = uCon.ConvertUnits(pD.symbol.Size, esriUnits.esriPoints, pUnitOfMeasure)
                For Each pIntersection As ETprofile.sInter In pProf.pointList
                    pGrPath = pIntersection.grPath
                    pPoints = pGrPath.PathPoints
                    ' Only the first point of each path is used for a point intersection.
                    cX = pPoints(0).X / tCoef
                    If pPoints(0).Y = ProfileGeometry.NO_DATA Then
                        cY = 0
                    Else
                        cY = (pPoints(0).Y - dYOffset) * dZ / tCoef
                    End If
                    pPoint = New ESRI.ArcGIS.Geometry.Point
                    pPoint.PutCoords(cX, cY)

                    ' With layerSymbol set, each intersection's stored ARGB color replaces the
                    ' marker color before it is drawn. The same marker symbol serves every
                    ' intersection, so one color stays until the next overwrite.
                    If pD.layerSymbol Then
                        Dim pRGB As IRgbColor = New RgbColor
                        Dim color1 As System.Drawing.Color
                        color1 = System.Drawing.Color.FromArgb(pIntersection.Color)
                        pRGB.Red = color1.R
                        pRGB.Green = color1.G
                        pRGB.Blue = color1.B
                        pMarker.Color = pRGB
                    End If

                    ' Here labelVisible counts as on for any positive value, unlike the bit test
                    ' in ETS_DrawContour.
                    If pD.symbol.labelVisible > 0 Then
                        sLabel = " " & pIntersection.Description & " "

                        Dim pEnv As IEnvelope
                        pEnv = ETS_GetTextSize(pPoint, sLabel, pText)

                        If labelPos = 1 Or labelPos = 4 Or labelPos = 7 Then
                            'labels positioned left (to the left from the reference point)
                            pX = pPoint.X - symbolSize / 2 - pEnv.Width
                        ElseIf labelPos = 2 Or labelPos = 5 Or labelPos = 8 Then
                            pX = pPoint.X - pEnv.Width / 2
                        ElseIf labelPos = 3 Or labelPos = 6 Or labelPos = 9 Then
                            pX = pPoint.X + symbolSize / 2
                        End If

                        'the label is shifted vertically according to setting
                        If labelPos = 1 Or labelPos = 2 Or labelPos = 3 Then
                            pY = pPoint.Y + symbolSize / 2
                        ElseIf labelPos = 4 Or labelPos = 5 Or labelPos = 6 Then
                            pY = pPoint.Y - pEnv.Height / 2
                        ElseIf labelPos = 7 Or labelPos = 8 Or labelPos = 9 Then
                            pY = pPoint.Y - symbolSize / 2 - pEnv.Height
                        End If

                        Dim pLabelPoint As IPoint
                        pLabelPoint = New ESRI.ArcGIS.Geometry.Point
                        pLabelPoint.PutCoords(pX, pY)
                        Dim pEnv1 As ESRI.ArcGIS.Geometry.IEnvelope
                        pEnv1 = New ESRI.ArcGIS.Geometry.Envelope
                        pEnv1.XMin = pX
                        pEnv1.YMin = pY
                        pEnv1.Width = pEnv.Width
                        pEnv1.Height = pEnv.Height
                        If labelBack Then
                            Dim pPolygon1 As ISegmentCollection
                            pPolygon1 = New ESRI.ArcGIS.Geometry.Polygon
                            pPolygon1.SetRectangle(pEnv1)
                            Call GraphicsHelper.ETS_DrawPolygonInGroup(pPolygon1, False, ET_Constants.strDefaultGraphicElementName, pLCBack, pgElement)
                        End If
                        Call GraphicsHelper.ETS_DrawTextInGroup(pLabelPoint, sLabel, False, ET_Constants.strDefaultGraphicElementName, pText, pgElement)

                    End If
                    ' The marker is added after its label.
                    Call GraphicsHelper.ETS_DrawPointInGroup(pPoint, False, ET_Constants.strDefaultGraphicElementName, pMarker, pgElement)
                Next

            ElseIf pProf.Type = "Línea" Then
                Dim hPosition As Integer
                Dim vPosition As Integer
                Dim labelBack As Boolean
                Dim symbolSize As Double
                Dim labelPos As Integer
                Dim noHData As Boolean
                Dim j As Integer
                pLine = createChartLine(pD.line)

                pText = createSymbolFont(pD.symbol)

                pLCBack = createLabelBackground(pD.symbol)

                labelPos = pD.symbol.labelPosition
                ' For lines, labelPosition carries two digits. The tens digit picks the anchor: 0
                ' for the start, 1 for the middle and 2 for the end of the line. The units digit
                ' picks the 3 × 3 placement. Example: 15 gives hPosition 1 and vPosition 5, a
                ' label centered on the midpoint. Unlike point labels, no marker size offset is
                ' added.
                hPosition = labelPos \ 10
                vPosition = labelPos Mod 10
                labelBack = pD.symbol.labelBackDisplay
                symbolSize = uCon.ConvertUnits(pD.symbol.Size, esriUnits.esriPoints, pUnitOfMeasure)
                For Each pIntersection As ETprofile.sInter In pProf.pointList
                    pPPline = New ESRI.ArcGIS.Geometry.Polyline
                    pGrPath = pIntersection.grPath
                    pPoints = pGrPath.PathPoints

                    noHData = False

                    ' Gap handling mirrors ETS_DrawContour. The first NO_DATA point after data
                    ' adds a baseline vertex under the previous x, NO_DATA points lie at y = 0,
                    ' and the first point after a gap starts from the baseline at its own x.
                    For j = 0 To pPoints.Length - 1
                        pPoint1 = pPoints(j)
                        cX = pPoint1.X / tCoef
                        If pPoint1.Y = ProfileGeometry.NO_DATA Then
                            If j <> 0 And Not noHData Then
                                ' at first point with no Z value, - to close polygon
                                pPoint = New ESRI.ArcGIS.Geometry.Point
                                pPoint.PutCoords(prevX, 0)
                                pPPline.AddPoint(pPoint)
                            End If
                            cY = 0
                            noHData = True
                        Else
                            If noHData Then
                                pPoint = New ESRI.ArcGIS.Geometry.Point
                                pPoint.PutCoords(cX, 0)
                                pPPline.AddPoint(pPoint)
                            End If

                            cY = (pPoint1.Y - dYOffset) * dZ / tCoef
                            noHData = False
                        End If
                        pPoint = New ESRI.ArcGIS.Geometry.Point
                        pPoint.PutCoords(cX, cY)
                        pPPline.AddPoint(pPoint)
                        prevX = cX
                    Next
                    ' Same per-feature recoloring as for point intersections, applied to the
                    ' shared line symbol before each path is drawn.
                    If pD.layerSymbol Then
                        Dim pRGB As IRgbColor = New RgbColor
                        Dim color1 As System.Drawing.Color
                        color1 = System.Drawing.Color.FromArgb(pIntersection.Color)
                        pRGB.Red = color1.R
                        pRGB.Green = color1.G
                        pRGB.Blue = color1.B
                        pLine.Color = pRGB
                    End If

                    Call GraphicsHelper.ETS_DrawPolylineInGroup(pPPline, False, ET_Constants.strDefaultGraphicElementName, pLine, pgElement)
                    If pD.symbol.labelVisible > 0 Then
                        'the label is attached to the start, middle or end of the line
                        pPoint = New ESRI.ArcGIS.Geometry.Point
                        If hPosition = 0 Then
                            pPoint = pPPline.Point(0)
                        ElseIf hPosition = 1 Then
                            Dim pCurve As IPolyline = pPPline
                            ' With asRatio True, the distance 0.5 means half the polyline's
                            ' length, so the anchor is the middle measured along the line, not the
                            ' middle of its extent.
                            pCurve.QueryPoint(esriSegmentExtension.esriNoExtension, 0.5, True, pPoint)
                        ElseIf hPosition = 2 Then
                            pPoint = pPPline.Point(pPPline.PointCount - 1)
                        End If

                        sLabel = " " & pIntersection.Description & " "

                        Dim pEnv As IEnvelope
                        pEnv = ETS_GetTextSize(pPoint, sLabel, pText)
                        If vPosition = 1 Or vPosition = 4 Or vPosition = 7 Then
                            'labels positioned left (to the left from the reference point)
                            pX = pPoint.X - pEnv.Width
                        ElseIf vPosition = 2 Or vPosition = 5 Or vPosition = 8 Then
                            pX = pPoint.X - pEnv.Width / 2
                        ElseIf vPosition = 3 Or vPosition = 6 Or vPosition = 9 Then
                            pX = pPoint.X
                        End If

                        'the label is shifted vertically according to setting
                        If vPosition = 1 Or vPosition = 2 Or vPosition = 3 Then
                            pY = pPoint.Y
                        ElseIf vPosition = 4 Or vPosition = 5 Or vPosition = 6 Then
                            pY = pPoint.Y - pEnv.Height / 2
                        ElseIf vPosition = 7 Or vPosition = 8 Or vPosition = 9 Then
                            pY = pPoint.Y - pEnv.Height
                        End If

                        Dim pLabelPoint As IPoint
                        pLabelPoint = New ESRI.ArcGIS.Geometry.Point
                        pLabelPoint.PutCoords(pX, pY)
                        Dim pEnv1 As ESRI.ArcGIS.Geometry.IEnvelope
                        pEnv1 = New ESRI.ArcGIS.Geometry.Envelope
                        pEnv1.XMin = pX
                        pEnv1.YMin = pY
                        pEnv1.Width = pEnv.Width
                        pEnv1.Height = pEnv.Height
                        If labelBack Then
                            Dim pPolygon1 As ISegmentCollection
                            pPolygon1 = New ESRI.ArcGIS.Geometry.Polygon
                            pPolygon1.SetRectangle(pEnv1)
                            Call GraphicsHelper.ETS_DrawPolygonInGroup(pPolygon1, False, ET_Constants.strDefaultGraphicElementName, pLCBack, pgElement)
                        End If 'end of "if label background is displayed, the display it"

                        Call GraphicsHelper.ETS_DrawTextInGroup(pLabelPoint, sLabel, False, ET_Constants.strDefaultGraphicElementName, pText, pgElement)

                    End If

                Next

            End If

        Catch ex As Exception

            Dim Message As String = "An error occurred. The error is: " & ex.Message _
                    & GeoHelpers.ET_GetVerString()
            Dim ModuleName As String = Me.Name & ":" & "drawIntersectContour"
            Dim bDebug As Boolean = False
            LogWriter.ET_WriteLogEntry(Message, ModuleName, bDebug)
        End Try
    End Sub


    Private Sub ETS_DrawPointProfile(ByVal ckey As String, ByVal pProf As ETprofile.pPoint, ByVal pD As ETprofile.profileSymbology)
        '************************************************************************************************************************************
        '*  Purpose:    Draws the features of a point profile on the layout, as point symbols, vertical lines or bars,
        '*              each with an optional label. Features whose category matches a graph definition use its symbology.
        '************************************************************************************************************************************
        Dim pointSize As Integer
        Dim lineSize As Integer
        Dim fillSize As Integer
        Dim pX As Double
        Dim pY As Double

        ' Three feature forms are selected by pProf.Type: "Puntos" gives markers, the type equal
        ' to resource string 49695 gives vertical lines from pHeight to bHeight, and the one equal
        ' to 49704 gives bars. Any other type draws nothing.
        Try
            If pProf.Type = "Puntos" Then
                Dim pMarker As IMarkerSymbol
                Dim pText As ITextSymbol
                Dim pLCBack As IFillSymbol
                Dim pPoint As IPoint
                Dim labelBack As Boolean
                Dim symbolSize As Double
                Dim labelPos As Integer
                Dim cX, cY As Double
                Dim sLabel As String
                Dim sCategory As String
                pMarker = createMarkerSymbol(pD.symbol)
                pText = createSymbolFont(pD.symbol)
                pLCBack = createLabelBackground(pD.symbol)

                labelPos = pD.symbol.labelPosition
                labelBack = pD.symbol.labelBackDisplay
                symbolSize = uCon.ConvertUnits(pD.symbol.Size, esriUnits.esriPoints, pUnitOfMeasure)
                For Each pPnt As ETprofile.sPoint In pProf.pointList
                    ' Each feature starts from the layer's symbol and size; a matching definition replaces them.
                    pMarker = createMarkerSymbol(pD.symbol)
                    pointSize = pD.symbol.Size
                    cX = pPnt.Station / tCoef

                    If pPnt.pHeight = ProfileGeometry.NO_DATA Then
                        cY = 0
                    Else
                        cY = (pPnt.pHeight - dYOffset) * dZ / tCoef
                    End If
                    pPoint = New ESRI.ArcGIS.Geometry.Point
                    pPoint.PutCoords(cX, cY)

                    sLabel = " " & pPnt.Description & " "
                    ' The first definition in definitionList whose pField equals the category
                    ' wins. With labelFromName set the description stays the label; otherwise the
                    ' definition's label replaces it. Without a match the layer marker and size
                    ' stay.
                    If pPnt.pCategory <> "" Then
                        sCategory = pPnt.pCategory
                        ' The "Dscr3" category only changes the label to a resource string and
                        ' keeps the layer's symbol and size.
                        If sCategory = "Dscr3" Then
                            sLabel = ResourceStrings.GetString(81320)
                        Else
                            'symbology of the matching definition
                            For Each pDef As ETprofile.graphDefinition In pProf.definitionList
                                If pDef.pField = sCategory Then
                                    If pD.symbol.labelFromName Then
                                        sLabel = " " & pPnt.Description & " "
                                    Else
                                        sLabel = " " & pDef.pLabel & " "
                                    End If
                                    pMarker = createMarkerSymbol(pDef)
                                    pointSize = pDef.pSize
                                    Exit For
                                End If
                            Next
                        End If
                    End If

                    ' A size of 0, from the layer or from a matching definition, hides the feature
                    ' together with its label. Label offsets use the layer's symbolSize, computed
                    ' once before the loop.
                    If pointSize > 0 Then
                        If pD.symbol.labelVisible > 0 Then
                            Dim pEnv As IEnvelope
                            pEnv = ETS_GetTextSize(pPoint, sLabel, pText)

                            If labelPos = 1 Or labelPos = 4 Or labelPos = 7 Then
                                'labels positioned left (to the left from the reference point)
                                pX = pPoint.X - symbolSize / 2 - pEnv.Width
                            ElseIf labelPos = 2 Or labelPos = 5 Or labelPos = 8 Then
                                pX = pPoint.X - pEnv.Width / 2
                            ElseIf labelPos = 3 Or labelPos = 6 Or labelPos = 9 Then
                                pX = pPoint.X + symbolSize / 2
                            End If

                            'the label is shifted vertically according to setting
                            If labelPos = 1 Or labelPos = 2 Or labelPos = 3 Then
                                pY = pPoint.Y + symbolSize / 2
                            ElseIf labelPos = 4 Or labelPos = 5 Or labelPos = 6 Then
                                pY = pPoint.Y - pEnv.Height / 2
                            ElseIf labelPos = 7 Or labelPos = 8 Or labelPos = 9 Then
                                pY = pPoint.Y - symbolSize / 2 - pEnv.Height
                            End If

                            Dim pLabelPoint As IPoint
                            pLabelPoint = New ESRI.ArcGIS.Geometry.Point
                            pLabelPoint.PutCoords(pX, pY)
                            Dim pEnv1 As ESRI.ArcGIS.Geometry.IEnvelope
                            pEnv1 = New ESRI.ArcGIS.Geometry.Envelope
                            pEnv1.XMin = pX
                            pEnv1.YMin = pY
                            pEnv1.Width = pEnv.Width
                            pEnv1.Height = pEnv.Height
                            If labelBack Then
                                Dim pPolygon1 As ISegmentCollection
                                pPolygon1 = New ESRI.ArcGIS.Geometry.Polygon
                                pPolygon1.SetRectangle(pEnv1)
                                Call GraphicsHelper.ETS_DrawPolygonInGroup(pPolygon1, False, ET_Constants.strDefaultGraphicElementName, pLCBack, pgElement)
                            End If 'end of "if label background is displayed, the display it"
                            Call GraphicsHelper.ETS_DrawTextInGroup(pLabelPoint, sLabel, False, ET_Constants.strDefaultGraphicElementName, pText, pgElement)
                        End If
                        Call GraphicsHelper.ETS_DrawPointInGroup(pPoint, False, ET_Constants.strDefaultGraphicElementName, pMarker, pgElement)
                    End If
                Next

            ElseIf pProf.Type = ResourceStrings.GetString(49695) Then
                'each feature is drawn as a vertical line between its top and bottom heights
                Dim pLine As ILineSymbol
                Dim pText As ITextSymbol
                Dim pLCBack As IFillSymbol
                Dim pPoint As IPoint
                Dim labelBack As Boolean
                Dim symbolSize As Double
                Dim labelPos As Integer
                Dim i As Integer
                pLine = createChartLine(pD.line)
                pText = createSymbolFont(pD.symbol)
                pLCBack = createLabelBackground(pD.symbol)
                labelPos = pD.symbol.labelPosition
                labelBack = pD.symbol.labelBackDisplay
                symbolSize = uCon.ConvertUnits(pD.symbol.Size, esriUnits.esriPoints, pUnitOfMeasure)
                ' Features are taken from last to first. Each starts again from the layer's line
                ' symbol, width and symbol size before a definition may replace them.
                For i = pProf.pointList.Count - 1 To 0 Step -1
                    Dim pPnt As ETprofile.sPoint = pProf.pointList(i)
                    pLine = createChartLine(pD.line)
                    symbolSize = uCon.ConvertUnits(pD.symbol.Size, esriUnits.esriPoints, pUnitOfMeasure)
                    lineSize = pD.line.width
                    ' Features whose category equals resource string 59356 are skipped entirely.
                    If pPnt.pCategory <> ResourceStrings.GetString(59356) Then
                        Dim cX As Double = pPnt.Station / tCoef
                        Dim cTop As Double
                        Dim cBottom As Double
                        If pPnt.pHeight = ProfileGeometry.NO_DATA Then
                            cTop = 0
                        Else
                            cTop = (pPnt.pHeight - dYOffset) * dZ / tCoef
                        End If
                        If pPnt.bHeight = ProfileGeometry.NO_DATA Then
                            cBottom = 0
                        Else
                            cBottom = (pPnt.bHeight - dYOffset) * dZ / tCoef
                        End If

                        Dim sLabel As String
                        Dim pTop As IPoint = New ESRI.ArcGIS.Geometry.Point
                        pTop.PutCoords(cX, cTop)
                        Dim pBottom As IPoint = New ESRI.ArcGIS.Geometry.Point
                        pBottom.PutCoords(cX, cBottom)
                        Dim pVLine As IPolyline = New ESRI.ArcGIS.Geometry.Polyline
                        pVLine.FromPoint = pTop
                        pVLine.ToPoint = pBottom
                        pPoint = New ESRI.ArcGIS.Geometry.Point
                        ' The label anchor is the middle of the vertical line. The placement rows
                        ' use the top end, this middle or the bottom end.
                        pPoint.PutCoords(cX, (cTop + cBottom) / 2)
                        sLabel = " " & pPnt.Description & " "

                        If pPnt.pCategory <> "" Then
                            Dim sCategory As String = pPnt.pCategory
                            If sCategory = "Dscr3" Then
                                sLabel = ResourceStrings.GetString(81320)
                            Else
                                For Each pDef As ETprofile.graphDefinition In pProf.definitionList
                                    If pDef.pField = sCategory Then
                                        If pD.symbol.labelFromName Then
                                            sLabel = " " & pPnt.Description & " "
                                        Else
                                            sLabel = " " & pDef.pLabel & " "
                                        End If
                                        pLine = createDefinitionLine(pDef)
                                        ' symbolSize takes the size of the definition for this
                                        ' feature.
                                        symbolSize = uCon.ConvertUnits(pDef.pSize, esriUnits.esriPoints, pUnitOfMeasure)
                                        lineSize = pDef.pSize
                                        Exit For
                                    End If
                                Next
                            End If
                        End If

                        ' A width of 0, from the layer line or from a matching definition, hides
                        ' the line and its label.
                        If lineSize > 0 Then
                            GraphicsHelper.ETS_DrawPolylineInGroup(pVLine, False, ET_Constants.strDefaultGraphicElementName, pLine, pgElement)
                            If pD.symbol.labelVisible > 0 Then
                                Dim pEnv As IEnvelope
                                pEnv = ETS_GetTextSize(pPoint, sLabel, pText)
                                If labelPos = 1 Or labelPos = 4 Or labelPos = 7 Then
                                    pX = pPoint.X - symbolSize / 2 - pEnv.Width
                                ElseIf labelPos = 2 Or labelPos = 5 Or labelPos = 8 Then
                                    pX = pPoint.X - pEnv.Width / 2
                                ElseIf labelPos = 3 Or labelPos = 6 Or labelPos = 9 Then
                                    pX = pPoint.X + symbolSize / 2
                                End If

                                If labelPos = 1 Or labelPos = 2 Or labelPos = 3 Then
                                    pY = pTop.Y + symbolSize / 2
                                ElseIf labelPos = 4 Or labelPos = 5 Or labelPos = 6 Then
                                    pY = pPoint.Y - pEnv.Height / 2
                                ElseIf labelPos = 7 Or labelPos = 8 Or labelPos = 9 Then
                                    pY = pBottom.Y - symbolSize / 2 - pEnv.Height
                                End If

                                Dim pLabelPoint As IPoint
                                pLabelPoint = New ESRI.ArcGIS.Geometry.Point
                                pLabelPoint.PutCoords(pX, pY)
                                Dim pEnv1 As ESRI.ArcGIS.Geometry.IEnvelope
                                pEnv1 = New ESRI.ArcGIS.Geometry.Envelope
                                pEnv1.XMin = pX
                                pEnv1.YMin = pY
                                pEnv1.Width = pEnv.Width
                                pEnv1.Height = pEnv.Height
                                If labelBack Then
                                    Dim pPolygon1 As ISegmentCollection
                                    pPolygon1 = New ESRI.ArcGIS.Geometry.Polygon
                                    pPolygon1.SetRectangle(pEnv1)
                                    GraphicsHelper.ETS_DrawPolygonInGroup(pPolygon1, False, ET_Constants.strDefaultGraphicElementName, pLCBack, pgElement)
                                End If
                                GraphicsHelper.ETS_DrawTextInGroup(pLabelPoint, sLabel, False, ET_Constants.strDefaultGraphicElementName, pText, pgElement)
                            End If
                        End If
                    End If
                Next

            ElseIf pProf.Type = ResourceStrings.GetString(49704) Then
                'each feature is drawn as a bar between its top and bottom heights
                Dim psFill As IFillSymbol
                Dim pText As ITextSymbol
                Dim pLCBack As IFillSymbol
                Dim pPoint As IPoint
                Dim labelBack As Boolean
                Dim symbolSize As Double
                Dim labelPos As Integer
                Dim i As Integer
                psFill = createChartFill(pD.fill)
                pText = createSymbolFont(pD.symbol)
                pLCBack = createLabelBackground(pD.symbol)
                labelPos = pD.symbol.labelPosition
                labelBack = pD.symbol.labelBackDisplay
                symbolSize = uCon.ConvertUnits(pD.symbol.Size, esriUnits.esriPoints, pUnitOfMeasure)
                For i = pProf.pointList.Count - 1 To 0 Step -1
                    Dim pPnt As ETprofile.sPoint = pProf.pointList(i)
                    psFill = createChartFill(pD.fill)
                    ' fillSize starts from the layer symbol's size, and the bar width is that same
                    ' size converted from points.
                    fillSize = pD.symbol.Size
                    If pPnt.pCategory <> ResourceStrings.GetString(59356) Then
                        Dim cX As Double = pPnt.Station / tCoef
                        Dim cTop As Double
                        Dim cBottom As Double
                        If pPnt.pHeight = ProfileGeometry.NO_DATA Then
                            cTop = 0
                        Else
                            cTop = (pPnt.pHeight - dYOffset) * dZ / tCoef
                        End If
                        If pPnt.bHeight = ProfileGeometry.NO_DATA Then
                            cBottom = 0
                        Else
                            cBottom = (pPnt.bHeight - dYOffset) * dZ / tCoef
                        End If

                        Dim pBarEnv As IEnvelope
                        Dim sLabel As String
                        Dim barWidth As Double = uCon.ConvertUnits(pD.symbol.Size, esriUnits.esriPoints, pUnitOfMeasure)
                        pBarEnv = New ESRI.ArcGIS.Geometry.Envelope
                        sLabel = " " & pPnt.Description & " "

                        If pPnt.pCategory <> "" Then
                            Dim sCategory As String = pPnt.pCategory
                            If sCategory = "Dscr3" Then
                                sLabel = ResourceStrings.GetString(81320)
                            Else
                                For Each pDef As ETprofile.graphDefinition In pProf.definitionList
                                    If pDef.pField = sCategory Then
                                        If pD.symbol.labelFromName Then
                                            sLabel = " " & pPnt.Description & " "
                                        Else
                                            sLabel = " " & pDef.pLabel & " "
                                        End If
                                        psFill = createDefinitionFill(pDef)
                                        fillSize = pDef.pSize
                                        barWidth = uCon.ConvertUnits(pDef.pSize, esriUnits.esriPoints, pUnitOfMeasure)
                                        Exit For
                                    End If
                                Next
                            End If
                        End If

                        If fillSize > 0 Then
                            ' The bar starts at cBottom and rises by the absolute top–bottom
                            ' difference, centered on the station. Example: station 200 with tCoef
                            ' 50 and barWidth 0.3 gives XMin = 4 − 0.15 = 3.85.
                            pBarEnv.XMin = cX - barWidth / 2
                            pBarEnv.YMin = cBottom
                            pBarEnv.Width = barWidth
                            pBarEnv.Height = Math.Abs(cTop - cBottom)
                            Dim pBar As ISegmentCollection = New ESRI.ArcGIS.Geometry.Polygon
                            pBar.SetRectangle(pBarEnv)
                            GraphicsHelper.ETS_DrawPolygonInGroup(pBar, False, ET_Constants.strDefaultGraphicElementName, psFill, pgElement)
                            pPoint = New ESRI.ArcGIS.Geometry.Point
                            ' This point at the bar's right edge, mid-height, only feeds
                            ' ETS_GetTextSize, whose measured size does not depend on the anchor.
                            pPoint.PutCoords(cX + barWidth / 2, (cTop + cBottom) / 2)
                            If pD.symbol.labelVisible > 0 Then
                                Dim pEnv As IEnvelope = ETS_GetTextSize(pPoint, sLabel, pText)
                                ' Bar labels clear the bar's half width instead of the marker
                                ' size, and the rows use the bar's top, middle and bottom.
                                ' Example: position 1, cX 4, barWidth 0.3 and text 1.2 wide give
                                ' pX = 4 − 0.15 − 1.2 = 2.65 and pY = cTop.
                                If labelPos = 1 Or labelPos = 4 Or labelPos = 7 Then
                                    pX = cX - barWidth / 2 - pEnv.Width
                                ElseIf labelPos = 2 Or labelPos = 5 Or labelPos = 8 Then
                                    pX = cX - pEnv.Width / 2
                                ElseIf labelPos = 3 Or labelPos = 6 Or labelPos = 9 Then
                                    pX = cX + barWidth / 2
                                End If

                                If labelPos = 1 Or labelPos = 2 Or labelPos = 3 Then
                                    pY = cTop
                                ElseIf labelPos = 4 Or labelPos = 5 Or labelPos = 6 Then
                                    pY = (cTop + cBottom) / 2 - pEnv.Height / 2
                                ElseIf labelPos = 7 Or labelPos = 8 Or labelPos = 9 Then
                                    pY = cBottom - pEnv.Height
                                End If

                                Dim pLabelPoint As IPoint
                                pLabelPoint = New ESRI.ArcGIS.Geometry.Point
                                pLabelPoint.PutCoords(pX, pY)
                                Dim pEnv1 As ESRI.ArcGIS.Geometry.IEnvelope
                                pEnv1 = New ESRI.ArcGIS.Geometry.Envelope
                                pEnv1.XMin = pX
                                pEnv1.YMin = pY
                                pEnv1.Width = pEnv.Width
                                pEnv1.Height = pEnv.Height
                                If labelBack Then
                                    Dim pPolygon1 As ISegmentCollection = New ESRI.ArcGIS.Geometry.Polygon
                                    pPolygon1.SetRectangle(pEnv1)
                                    GraphicsHelper.ETS_DrawPolygonInGroup(pPolygon1, False, ET_Constants.strDefaultGraphicElementName, pLCBack, pgElement)
                                End If
                                GraphicsHelper.ETS_DrawTextInGroup(pLabelPoint, sLabel, False, ET_Constants.strDefaultGraphicElementName, pText, pgElement)
                            End If
                        End If
                    End If
                Next
            End If


        Catch ex As Exception

            Dim Message As String = "An error occurred. The error is: " & ex.Message _
                & GeoHelpers.ET_GetVerString()
            Dim ModuleName As String = Me.Name & ":" & "drawPPoint"
            Dim bDebug As Boolean = False
            LogWriter.ET_WriteLogEntry(Message, ModuleName, bDebug)

        End Try
    End Sub

    'Visibility vectors corresponding to the profile's cross-section points are visualized as line features

    Private Sub ETS_CollectionProfileLayout(ByVal xCollection As Microsoft.VisualBasic.Collection, ByVal xSymbol As ETprofile.profileSymbology)
        Try
            Dim pBackLine As ILineSymbol
            Dim pMainLine As ILineSymbol
            Dim pNoDLine As ILineSymbol
            Dim pRGB As IRgbColor
            Dim cX, cY As Double

            ' Three symbols are built from the same base line and differ only in color, taken from
            ' settings. Each comes from its own createChartLine call, so recoloring or resizing
            ' one leaves the others unchanged.
            pMainLine = createChartLine(xSymbol.line)

            pRGB = New RgbColor
            pRGB.Red = My.Settings.VisColorVisible.R
            pRGB.Green = My.Settings.VisColorVisible.G
            pRGB.Blue = My.Settings.VisColorVisible.B
            pMainLine.Color = pRGB
            pBackLine = createChartLine(xSymbol.line)
            pRGB = New RgbColor
            pRGB.Red = My.Settings.VisColorInvisible.R
            pRGB.Green = My.Settings.VisColorInvisible.G
            pRGB.Blue = My.Settings.VisColorInvisible.B
            pBackLine.Color = pRGB

            pNoDLine = createChartLine(xSymbol.line)
            pRGB = New RgbColor
            pRGB.Red = My.Settings.VisColorNoData.R
            pRGB.Green = My.Settings.VisColorNoData.G
            pRGB.Blue = My.Settings.VisColorNoData.B
            pNoDLine.Color = pRGB

            ' Each item is an sVisibility: pList holds the sight line and vList optional break
            ' lines. NO_DATA heights in pList lie on y = 0.
            For Each col As Object In xCollection
                Dim vProf As ETprofile.sVisibility

                If IsNothing(col) Then
                    vProf = Nothing
                Else
                    vProf = col
                End If
                'define contour of visible section expressed as a polyline

                Dim pList As List(Of System.Drawing.PointF)
                Dim pPoint As IPoint
                Dim pPolyline As IPointCollection
                pList = vProf.pList
                pPolyline = New ESRI.ArcGIS.Geometry.Polyline

                For Each pPoint1 As System.Drawing.PointF In pList
                    cX = pPoint1.X / tCoef
                    If pPoint1.Y = ProfileGeometry.NO_DATA Then
                        cY = 0
                    Else
                        cY = (pPoint1.Y - dYOffset) * dZ / tCoef
                    End If

                    pPoint = New ESRI.ArcGIS.Geometry.Point
                    pPoint.PutCoords(cX, cY)
                    pPolyline.AddPoint(pPoint)
                Next

                ' Widths are reset for every item because drawing break lines below sets them to
                ' 1, and the same symbols serve the next item.
                pMainLine.Width = My.Settings.VisLineWidth
                pBackLine.Width = My.Settings.VisLineWidth
                ' ES_LINESIGHT gets the visible color and ES_LINEOBSTRUCT the invisible color. Any
                ' other description draws no main line.
                If vProf.Description = ETprofile.ES_LINESIGHT Then
                    Call GraphicsHelper.ETS_DrawPolylineInGroup(pPolyline, False, ET_Constants.strDefaultGraphicElementName, pMainLine, pgElement)
                ElseIf vProf.Description = ETprofile.ES_LINEOBSTRUCT Then
                    Call GraphicsHelper.ETS_DrawPolylineInGroup(pPolyline, False, ET_Constants.strDefaultGraphicElementName, pBackLine, pgElement)
                ElseIf vProf.Description = ETprofile.ES_DEPRESSION Then
                End If

                ' Break lines are drawn at width 1 with the same color rule by description. Their
                ' heights go through the conversion without a NO_DATA test.
                If My.Settings.VisDrawBreaklines Then

                    If Not vProf.vList Is Nothing Then
                        Dim pList2 As List(Of System.Drawing.PointF)
                        Dim pPolyline2 As IPointCollection
                        pList2 = vProf.vList
                        pPolyline2 = New ESRI.ArcGIS.Geometry.Polyline

                        For Each pPoint1 As System.Drawing.PointF In pList2
                            cX = pPoint1.X / tCoef
                            cY = (pPoint1.Y - dYOffset) * dZ / tCoef

                            pPoint = New ESRI.ArcGIS.Geometry.Point
                            pPoint.PutCoords(cX, cY)
                            pPolyline2.AddPoint(pPoint)
                        Next
                        pMainLine.Width = 1
                        pBackLine.Width = 1
                        If vProf.Description = ETprofile.ES_LINESIGHT Then
                            Call GraphicsHelper.ETS_DrawPolylineInGroup(pPolyline2, False, ET_Constants.strDefaultGraphicElementName, pMainLine, pgElement)
                        ElseIf vProf.Description = ETprofile.ES_LINEOBSTRUCT Then
                            Call GraphicsHelper.ETS_DrawPolylineInGroup(pPolyline2, False, ET_Constants.strDefaultGraphicElementName, pBackLine, pgElement)
                        End If
                    End If
                End If
            Next

        Catch ex As Exception
            Dim Message As String = "An error occurred. The error is: " & ex.Message _
                & GeoHelpers.ET_GetVerString()
            Dim ModuleName As String = Me.Name & ":" & "ETS_CollectionProfilePreview"
            Dim bDebug As Boolean = False
            LogWriter.ET_WriteLogEntry(Message, ModuleName, bDebug)

        End Try
    End Sub

    ''' <summary>
    ''' Closing through the window's close box also counts, since its result differs from OK.
    ''' </summary>
    Private Sub myForm_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Try
            'unless the drawing was confirmed, remove it from the layout
            If Me.DialogResult <> System.Windows.Forms.DialogResult.OK Then
                deleteLayoutGraphics()
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub deleteLayoutGraphics()
        '************************************************************************************************************************************
        '*  Purpose:    Delete the graphic elements of this drawing from the layout window
        '************************************************************************************************************************************

        Try
            ' Removal is keyed on strGraphicElementName; any error is ignored.
            GraphicsHelper.ETS_DeleteGraphicElements(strGraphicElementName, False, False)

        Catch ex As Exception

        End Try
    End Sub
    ' Calculate current scale of dataframe
    Public Function getDataframeScale(ByRef dCoef As Double) As Double
        '************************************************************************************************************************************
        '*  Purpose:    Returns the map scale of the focus map frame on the page layout and, in dCoef,
        '*              the ratio of map units to page units.
        '************************************************************************************************************************************
        Dim pActiveView As IActiveView
        Dim pApp As ESRI.ArcGIS.Framework.IApplication = ETHelperFunctions.m_App
        Dim pGraphicsContainer As IGraphicsContainer
        Dim pMap As IMap
        Dim pMxDoc As ESRI.ArcGIS.ArcMapUI.IMxDocument = pApp.Document
        pMap = pMxDoc.FocusMap
        Dim pPageLayout As IPageLayout = pMxDoc.PageLayout
        pActiveView = CType(pPageLayout, IActiveView)
        pGraphicsContainer = CType(pPageLayout, IGraphicsContainer)
        Try
            Dim dUnitsPerMeter As Double
            Dim dPageUnitsPerData As Double
            Dim dMapScale As Double
            Dim pLinear As ILinearUnit
            Dim pMapFrame As IMapFrame
            Dim pSpatialReference As ISpatialReference
            Dim pPCoordSys As IProjectedCoordinateSystem

            ' The map frame holding the focus map is located on the layout, and its MapScale
            ' becomes the returned value.
            pMapFrame = pGraphicsContainer.FindFrame(pMap)
            ' Assigning ActiveView switches the document to the page layout view, a side effect of
            ' every call.
            pMxDoc.ActiveView = pPageLayout

            ' Get Page Dimensions
            Dim pPage As IPage
            pPage = pPageLayout.Page
            ' pUnitOfMeasure is set here and nowhere else in this form, so this function must run
            ' before any size conversion; the constructor calls it first.
            pUnitOfMeasure = pPage.Units
            ' Get Map Dimensions
            pSpatialReference = pMap.SpatialReference
            ' The cast needs a projected coordinate system. For any other spatial reference it
            ' raises, the error is logged, dCoef keeps its incoming value and the function returns
            ' 0.
            pPCoordSys = pSpatialReference
            pLinear = pPCoordSys.CoordinateUnit
            ' Example: a coordinate unit of feet has 0.3048 meters per unit, giving about 3.2808
            ' map units per meter.
            dUnitsPerMeter = 1 / pLinear.MetersPerUnit

            ' Converting one page unit to meters gives meters per page unit, for example 0.01 for
            ' a page in centimeters.
            dPageUnitsPerData = uCon.ConvertUnits(1, pUnitOfMeasure, esriUnits.esriMeters)

            dMapScale = pMapFrame.MapScale
            ' dCoef is the map units per meter times the meters per page unit. With a map in
            ' meters and a page in inches that is 1 × 0.0254. At an output scale of 10000,
            ' drawLayoutChart then gets tCoef = 254, and a station of 1000 m lands 1000 / 254
            ' ≈ 3.94 inches from the left edge of the frame.
            dCoef = (dUnitsPerMeter * dPageUnitsPerData)
            ' Example: a map in feet on a page in inches gives 3.2808 × 0.0254 ≈ 0.0833, one foot
            ' per twelve inches. At an output scale of 1200, tCoef is 100, so 500 ft of station
            ' span 5 inches.
            getDataframeScale = dMapScale
        Catch ex As Exception
            Dim Message As String = "An error occurred. The error is: " & ex.Message _
                & GeoHelpers.ET_GetVerString()
            Dim ModuleName As String = Me.Name & ":" & "getDataframeScale"
            Dim bDebug As Boolean = False
            LogWriter.ET_WriteLogEntry(Message, ModuleName, bDebug)

        Finally

            ' Only the local references are cleared; pUnitOfMeasure and dCoef keep the values set
            ' above.
            pMxDoc = Nothing
            pActiveView = Nothing
        End Try
    End Function
End Class
End Namespace
