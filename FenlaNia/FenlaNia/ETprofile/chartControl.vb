Imports App.Support

Imports System.Math
Imports System.Drawing.Drawing2D

Namespace FenlaNia.ETprofile
Public Class chartControl
    Inherits System.Windows.Forms.UserControl

    Private m_controlPane As BasePane
    Private m_chartPane As chartDetails
    Private m_xAxis As AxisX
    Private m_yAxis As AxisY
    ''' <summary>
    ''' Keyed by name. Holds Profile, pPoint and pInter items, which callers tell apart with TypeOf.
    ''' </summary>
    Private m_colProfiles As Collection 'Colección de perfiles
    ''' <summary>
    ''' Uses the same keys as ColProfiles, and each drawn name needs an entry here.
    ''' </summary>
    Private m_colSymbology As Collection 'Colección de simbologías para los perfiles
    ''' <summary>
    ''' Values are List(Of profPoint), keyed by profile name.
    ''' </summary>
    Private m_colLabelPoints As Collection 'Colección de puntos de labels para cada perfil
    ''' <summary>
    ''' Drawing order. Index 0 is painted last, so it appears on top.
    ''' </summary>
    Private m_colNames As List(Of layerDef) 'Lista con los nombres de los perfiles disponibles en la pantalla
    Private m_visCollection As Collection 'Colección con las zonas de visibilidad calculadas
    Private m_visSymbology As profileSymbology 'Simbología para la representación gráfica de las áreas de visibilidad
    Private m_chartTitle As Title 'Título del profile
    Private m_minHeight As Single 'Minimo valor de la ordenada de los perfiles visibles
    Private m_maxHeight As Single 'Máximo valor de la ordenada de los perfiles visibles
    Private m_tool As String 'Herramienta seleccionada
    Private m_chartLine As BaseLine 'Línea del chart
    Private m_chartFill As Fill 'Relleno del chart
    Private wheelZoomFactor As Single = 1.25F 'Factor de zoom de la rueda
    ''' <summary>
    ''' Set by configExtent to 1000 times and 1/1000 of the fitted scaleX. ApplyZoom refuses steps
    ''' beyond them.
    ''' </summary>
    Private maxScaleX As Double
    Private minScaleX As Double
    ''' <summary>
    ''' Ratio scaleY/scaleX, refreshed on paint and resize. It is used to keep the exaggeration in
    ''' manual z mode.
    ''' </summary>
    Public zScale As Double 'Escala en z para el display

    Private panStartPoint As Point 'Punto pantalla inicio de dragging panning
    Private panOriginPoint As Point 'Punto pantalla origen de datos en dragging panning
    Public activeProfile As String 'Nombre del perfil seleccionado
    Private selectedPoint As String 'Punto seleccionado en el perfil activo
    ''' <summary>
    ''' Set by BuildVisibility before any curvature is computed.
    ''' </summary>
    Private refractionIndex As Double 'Índice de refracción 
    Private chartToolTip As System.Windows.Forms.ToolTip

#Region "Public propertys"
    Public Property controlPane() As BasePane
        Get
            Return m_controlPane
        End Get
        Set(ByVal value As BasePane)
            m_controlPane = value
        End Set
    End Property

    Public Property chartPane() As chartDetails
        Get
            Return m_chartPane
        End Get
        Set(ByVal value As chartDetails)
            m_chartPane = value
        End Set
    End Property

    Public Property xAxis() As AxisX
        Get
            Return m_xAxis
        End Get
        Set(ByVal value As AxisX)
            m_xAxis = value
        End Set
    End Property

    Public Property yAxis() As AxisY
        Get
            Return m_yAxis
        End Get
        Set(ByVal value As AxisY)
            m_yAxis = value
        End Set
    End Property

    Public Property ColProfiles() As Collection
        Get
            Return m_colProfiles
        End Get
        Set(ByVal Value As Collection)
            m_colProfiles = Value
        End Set
    End Property

    Public Property ColSymbology() As Collection
        Get
            Return m_colSymbology
        End Get
        Set(ByVal Value As Collection)
            m_colSymbology = Value
        End Set
    End Property

    Public Property ColLabelPoints() As Collection
        Get
            Return m_colLabelPoints
        End Get
        Set(ByVal value As Collection)
            m_colLabelPoints = value
        End Set
    End Property
    Public Property colNames() As List(Of layerDef)
        Get
            Return m_colNames
        End Get
        Set(ByVal value As List(Of layerDef))
            m_colNames = value
        End Set
    End Property

    Public Property visCollection() As Collection
        Get
            Return m_visCollection
        End Get
        Set(ByVal value As Collection)
            m_visCollection = value
        End Set
    End Property

    Public Property visSymbology() As profileSymbology
        Get
            Return m_visSymbology
        End Get
        Set(ByVal value As profileSymbology)
            m_visSymbology = value
        End Set
    End Property

    Public Property ChartTitle() As Title
        Get
            Return m_chartTitle
        End Get
        Set(ByVal Value As Title)
            m_chartTitle = Value
        End Set
    End Property

    Public ReadOnly Property minHeight() As Single
        Get
            Return m_minHeight
        End Get

    End Property

    Public ReadOnly Property maxHeight() As Single
        Get
            Return m_maxHeight
        End Get
    End Property

    Public Property Tool() As String
        Get
            Return m_tool
        End Get
        Set(ByVal value As String)
            m_tool = value
        End Set
    End Property

    Public Property chartLine() As BaseLine
        Get
            Return m_chartLine
        End Get
        Set(ByVal value As BaseLine)
            m_chartLine = value
        End Set
    End Property

    Public Property chartFill() As Fill
        Get
            Return m_chartFill
        End Get
        Set(ByVal Value As Fill)
            m_chartFill = Value
        End Set
    End Property
#End Region

    'Sobrecarga de funciones heredadas de UserControl
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)
        ' Exceptions here are swallowed without logging, and later layers of the paint are not
        ' drawn.
        Try
            'Dibujar la pane de controles
            m_controlPane.Rect = New RectangleF(0, 0, Me.ClientSize.Width, Me.ClientSize.Height)
            m_controlPane.Draw(e.Graphics)
            m_chartTitle.Draw(e.Graphics)

            'Calcular márgenes a partir del rectángulo de dibujo
            Dim msMax As SizeF
            Dim msMin As SizeF
            Dim trMatrix As Matrix

            'Ordenada máxima
            Dim fvalue As String = "F" & yAxis.decimals.ToString
            ' Top visible height in data units. Example: offsetY 500, paneHeight 300, scaleY 0.5
            ' gives 1600.
            Dim valueMax As String = ((m_chartPane.offsetY + m_chartPane.paneHeight) / m_chartPane.scaleY).ToString(fvalue)
            msMax = e.Graphics.MeasureString(valueMax, m_yAxis.axisFont)

            'Ordenada mínima
            Dim valueMin As String = ((m_chartPane.offsetY / m_chartPane.scaleY)).ToString(fvalue)
            msMin = e.Graphics.MeasureString(valueMin, m_yAxis.axisFont)

            'Máxima longitud de la ordenada
            Dim widthYmax As Integer = Math.Max(msMax.Width, msMin.Width)
            ' Left margin = widest Y label + longest tick + 5, truncated to tens, plus one ten.
            ' Example: 37 + 6 + 5 = 48, which gives 50.
            Dim maxTickLength As Integer = Math.Max(m_yAxis.majorTickLength, m_yAxis.minorTickLength)

            'Ajustar el margen izquierdo
            m_controlPane.Margin.Left = (((widthYmax + maxTickLength + 5) \ 10) + 1) * 10

            'Abscisa máxima
            valueMax = m_chartPane.xMax.ToString("#,0")
            ' The bottom margin uses only the label height. Example: height 13 and tick 6 give (13
            ' + 6 + 10) \ 10 = 2, so 30.
            msMax = e.Graphics.MeasureString(valueMax, m_xAxis.axisFont)

            'maxTickLength
            maxTickLength = Math.Max(m_xAxis.majorTickLength, m_xAxis.minorTickLength)

            'Ajustar el margen inferior
            m_controlPane.Margin.Bottom = (((CInt(msMax.Height) + maxTickLength + 10) \ 10) + 1) * 10

            'Verificar cambios en el tamaño de la pane de dibujo
            m_chartPane.pxLeft = m_controlPane.Rect.Left + m_controlPane.Margin.Left
            m_chartPane.pxTop = m_controlPane.Rect.Top + m_controlPane.Margin.Top
            Dim w As Integer = m_controlPane.Rect.Width - m_controlPane.Margin.Left - m_controlPane.Margin.Right
            Dim h As Integer = m_controlPane.Rect.Height - m_controlPane.Margin.Top - m_controlPane.Margin.Bottom
            ' Compares the pane size just measured with the size stored by the last paint. On a
            ' change, the scales are multiplied by new/old, anchored at the bottom-left, so the
            ' same data range fills the pane. This must run before paneWidth and paneHeight are
            ' overwritten below.
            If w <> m_chartPane.paneWidth Or h <> chartPane.paneHeight Then
                'Cambió el tamaño de la pane de dibujo, cambiar la escala a medida
                Dim scalePX As Double
                Dim scalePY As Double
                scalePX = w / m_chartPane.paneWidth
                scalePY = h / m_chartPane.paneHeight
                ' If the resized scale falls outside the zoom limits, ApplyZoom shows its message
                ' and the scale stays as it was.
                Me.ApplyZoom(0, 0, scalePX, scalePY)
            End If

            zScale = chartPane.scaleY / chartPane.scaleX

            'Campos internos del control
            m_chartPane.paneWidth = m_controlPane.Rect.Width - m_controlPane.Margin.Left - m_controlPane.Margin.Right
            m_chartPane.paneHeight = m_controlPane.Rect.Height - m_controlPane.Margin.Top - m_controlPane.Margin.Bottom
            m_chartPane.pxRight = m_chartPane.pxLeft + m_chartPane.paneWidth
            m_chartPane.pxBottom = m_chartPane.pxTop + m_chartPane.paneHeight
            m_chartPane.midX = Round(m_chartPane.pxLeft + m_chartPane.paneWidth / 2)
            m_chartPane.midY = Round(m_chartPane.pxTop + m_chartPane.paneHeight / 2)

            Dim rectPresentation As New RectangleF(m_chartPane.pxLeft, m_chartPane.pxTop, m_chartPane.paneWidth, m_chartPane.paneHeight)

            ' The fill is drawn before the axes and series so they appear over it.
            m_chartFill.Draw(e.Graphics, rectPresentation)

            'Dibujar el chart
            trMatrix = New Drawing2D.Matrix(m_chartPane.scaleX, 0, 0, -m_chartPane.scaleY, m_chartPane.pxLeft + m_chartPane.offsetX, m_chartPane.pxTop + m_chartPane.paneHeight + m_chartPane.offsetY)
            ' trMatrix maps data to pixels: x = station·scaleX + pxLeft + offsetX and y = pxTop +
            ' paneHeight + offsetY − height·scaleY. The negative Y scale makes height grow upward.
            ' Example: scaleX 0.5, pxLeft 50, offsetX 0 puts station 200 at x 150.
            m_xAxis.Draw(e.Graphics, chartPane)
            m_yAxis.Draw(e.Graphics, chartPane)

            'Dibujar los perfiles
            e.Graphics.SetClip(New RectangleF(m_chartPane.pxLeft + 1, m_chartPane.pxTop, m_chartPane.paneWidth - 1, m_chartPane.paneHeight))

            ' The clip set above keeps series inside the pane, one pixel in from the left edge.
            ' The loop walks m_colNames backwards, so entry 0, where addProfile inserts, is
            ' painted last and sits on top.
            For i As Integer = m_colNames.Count - 1 To 0 Step -1
                Dim cName As String = m_colNames.Item(i).pName
                ' Every name in m_colNames must exist in ColProfiles and ColSymbology.
                ' Collection.Item throws on a missing key, and the catch then ends this paint.
                If TypeOf (ColProfiles.Item(cName)) Is Profile Then
                    Dim ProfileSelect As Profile = CType(ColProfiles.Item(cName), Profile)
                    Dim cSymbology As profileSymbology = CType(ColSymbology.Item(cName), profileSymbology)
                    cSymbology.DrawProfile(e.Graphics, ProfileSelect.pointList, trMatrix, chartPane.chartBase, ProfileSelect.Type)
                    If m_colLabelPoints.Contains(ProfileSelect.Name) Then
                        Dim ps As List(Of profPoint) = CType(ColLabelPoints.Item(ProfileSelect.Name), List(Of profPoint))
                        If ps.Count > 0 AndAlso cSymbology.visible Then
                            cSymbology.symbol.DrawLabelPoints(e.Graphics, ps, trMatrix, chartPane.chartBase, String.Empty)
                        End If
                    End If

                ElseIf TypeOf (ColProfiles.Item(cName)) Is pPoint Then
                    Dim pntSelect As pPoint = CType(ColProfiles.Item(cName), pPoint)
                    Dim pSymbology As profileSymbology = CType(ColSymbology.Item(cName), profileSymbology)

                    ' The Type strings must match exactly, accents included. Any other value draws
                    ' nothing.
                    If pntSelect.Type = "Puntos" Then
                        pSymbology.DrawPoints(e.Graphics, pntSelect.pointList, pntSelect.definitionList, trMatrix, chartPane.chartBase)

                    ElseIf pntSelect.Type = "Línea" Then
                        pSymbology.DrawLines(e.Graphics, pntSelect.pointList, pntSelect.definitionList, trMatrix, chartPane.chartBase)

                    ElseIf pntSelect.Type = "Barras" Then
                        pSymbology.DrawBars(e.Graphics, pntSelect.pointList, pntSelect.definitionList, trMatrix, chartPane.chartBase)

                    End If

                ElseIf TypeOf (ColProfiles.Item(cName)) Is pInter Then
                    Dim pInterSelect As pInter = CType(ColProfiles.Item(cName), pInter)
                    If pInterSelect.Type = "Puntos" Then
                        Dim pISymbology As profileSymbology = CType(ColSymbology.Item(cName), profileSymbology)
                        For Each puntoI As sInter In pInterSelect.pointList
                            pISymbology.DrawPointInter(e.Graphics, puntoI, trMatrix, chartPane.chartBase)
                        Next
                    ElseIf pInterSelect.Type = "Línea" Then
                        Dim sInterColor As Color
                        Dim lPath As GraphicsPath
                        Dim x2 As Single
                        Dim pISymbology As profileSymbology = CType(ColSymbology.Item(cName), profileSymbology)
                        sInterColor = pISymbology.line.color

                        'Dibujar cada tramo de línea
                        For Each sLine As sInter In pInterSelect.pointList
                            lPath = New Drawing2D.GraphicsPath
                            Dim points As New List(Of PointF)
                            Dim flagFill As Boolean = False
                            ' Rebuilds each segment so points at the no-height marker lie on
                            ' chartBase with vertical drops at each edge. Example:
                            ' (0,10),(5,m),(8,12) becomes
                            ' (0,10),(0,base),(5,base),(8,base),(8,12).
                            For k As Integer = 0 To sLine.grPath.PathPoints.Length - 1

                                Dim gP As PointF = sLine.grPath.PathPoints(k)
                                If gP.Y = NO_DATA Then
                                    ' A marker at the first point needs no drop from a previous
                                    ' point.
                                    If k = 0 Then
                                        gP.Y = chartPane.chartBase
                                        points.Add(gP)
                                    ElseIf flagFill Then
                                        gP.Y = chartPane.chartBase
                                        points.Add(gP)
                                    Else
                                        points.Add(New PointF(x2, chartPane.chartBase))
                                        gP.Y = chartPane.chartBase
                                        points.Add(gP)
                                    End If
                                    flagFill = True
                                Else
                                    If flagFill Then
                                        points.Add(New PointF(gP.X, chartPane.chartBase))
                                        points.Add(gP)
                                    Else
                                        points.Add(gP)
                                    End If
                                    flagFill = False
                                End If
                                x2 = gP.X
                            Next

                            lPath.AddLines(points.ToArray)
                            ' After this the path is in pixel coordinates.
                            lPath.Transform(trMatrix)
                            ' With layerSymbol set, each segment uses its own ARGB colour. The
                            ' shared colour saved above is restored after the loop, so later
                            ' paints start from it.
                            If pISymbology.layerSymbol Then
                                pISymbology.line.color = Color.FromArgb(sLine.Color)
                            End If

                            pISymbology.DrawPathInter(e.Graphics, lPath, trMatrix)
                            lPath.Dispose()
                        Next
                        pISymbology.line.color = sInterColor
                        pISymbology.DrawLabelInter(e.Graphics, pInterSelect.pointList, trMatrix, chartPane.chartBase)
                    End If
                End If
            Next

            'Dibujar los puntos de las visibilidades
            If Not m_visCollection Is Nothing Then
                ' Visibility zones are drawn after all series so they stay on top. Nothing is
                ' drawn while m_visCollection is Nothing.
                For Each visib As sVisibility In m_visCollection
                    m_visSymbology.DrawVisibility(e.Graphics, visib, trMatrix)
                Next
            End If

            ' The clip is reset before the border, which lies on the pane edge.
            e.Graphics.ResetClip()
            'Dibujar el borde de la pane
            m_chartLine.Draw(e.Graphics, rectPresentation)

        Catch ex As Exception

        End Try

    End Sub
    Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
        MyBase.OnResize(e)

        Try
            ' The scale change for the new size is applied in OnPaint, which Refresh triggers.
            zScale = chartPane.scaleY / chartPane.scaleX
            Refresh()
        Catch ex As Exception

        End Try
    End Sub

    Friend Sub ApplyZoom(ByVal xPos As Double, ByVal yPos As Double, ByVal xFactor As Double, ByVal yFactor As Double)
        'Cambiar la escala y el factor de desplazamiento de acuerdo con los
        'valores de zoom introducidos respecto al centro del pane
        'xPos, yPos representan las componentes X, Y de la posición del punto
        'respecto al origen de coordenadas del display
        'xFactor, yFactor son los factores de escala en X, Y 

        ' Ajustar desplazamiento en X 
        Dim xDespl As Single
        ' Keeps the data point under xPos at the same pixel. Pane-relative x is station·scaleX +
        ' offsetX, so new offset = offset·f + xPos·(1 − f). Example: xPos 100, f 2, offset 0 gives
        ' offset −100, and pixel 100 maps back to 100.
        xDespl = xPos * (1 - xFactor)

        ' Actualizar la escala en X
        Dim newScaleX As Double
        newScaleX = chartPane.scaleX * xFactor
        ' The limit checks happen before any field changes, so a refused zoom leaves scale and
        ' offsets untouched. The limits come from configExtent.
        If newScaleX > maxScaleX Then
            'Establecer limites para el zoom
            MsgBox("Se ha llegado al mayor acercamiento horizontal permitido (x 1000)")
            Exit Sub
        End If
        If newScaleX < minScaleX Then
            MsgBox("Se ha llegado al menor acercamiento horizontal permitido (x 1/1000)")
            Exit Sub
        End If

        m_chartPane.offsetX = (chartPane.offsetX * xFactor) + xDespl
        m_chartPane.scaleX = chartPane.scaleX * xFactor

        If m_chartPane.zScaleAuto Then
            'Ajustar desplazamiento en Y
            Dim yDespl As Single
            ' The sign is the reverse of the X case because offsetY is subtracted: height above
            ' the pane bottom is h·scaleY − offsetY. Using yPos·(f − 1) keeps the point yPos
            ' pixels above the bottom fixed.
            yDespl = yPos * (yFactor - 1)
            m_chartPane.offsetY = chartPane.offsetY * yFactor + yDespl
            m_chartPane.scaleY = chartPane.scaleY * yFactor

        Else
            'Ajustar desplazamiento en Y
            Dim rZscale As Double = zScale * m_chartPane.scaleX / m_chartPane.scaleY
            Dim yDespl As Single
            yDespl = yPos * (rZscale - 1)
            m_chartPane.offsetY = chartPane.offsetY * rZscale + yDespl
            m_chartPane.scaleY = chartPane.scaleY * rZscale

        End If

    End Sub

    ''' <summary>
    ''' Must run before configChart and before the first paint, which reads the objects created
    ''' here. It resets the title, border line, fill, pane and both axes from the settings.
    ''' </summary>
    Public Sub initChart()
        Try
            Dim gRect As RectangleF = New RectangleF(0, 0, Me.ClientSize.Width, Me.ClientSize.Height)

            'Configurando los objetos del chart y sub-objetos.
            'Titulo del chart
            m_chartTitle = New Title
            m_chartTitle.titleText = My.Settings.TitleText
            m_chartTitle.titleFont = My.Settings.TitleFont
            m_chartTitle.titleColor = My.Settings.TitleColor
            m_chartTitle.Fill = New Fill(My.Settings.TitleBackColor)
            m_chartTitle.Fill.pType = StyleParsingModule.getFillStyle(My.Settings.TitleBackFillType)
            m_chartTitle.Border = New BaseLine(My.Settings.TitleBackLineColor, 2, True)
            m_chartTitle.displayBack = My.Settings.TitleBackDisplay
            m_chartTitle.Visible = My.Settings.TitleVisible
            m_chartTitle.Left = My.Settings.TitleLeft
            m_chartTitle.Top = My.Settings.TitleTop

            'Línea del chart
            m_chartLine = New BaseLine(My.Settings.ChartLineColor)
            m_chartLine.style = StyleParsingModule.getDashStyle(My.Settings.ChartLineStyle)
            m_chartLine.width = My.Settings.ChartLineWidth
            m_chartLine.visible = True

            'Relleno del chart
            m_chartFill = New Fill(My.Settings.ChartFillColor)
            m_chartFill.pColor2 = My.Settings.ChartFillColor2
            m_chartFill.pType = StyleParsingModule.getFillStyle(My.Settings.ChartFillType)
            m_chartFill.pHatch = StyleParsingModule.getHatchStyle(My.Settings.ChartFillHatchStyle)
            m_chartFill.pGradientMode = StyleParsingModule.getGradientStyle(My.Settings.ChartFillGradientStyle)

            'Pane de dibujo
            m_controlPane = New BasePane(My.Settings.TitleText, gRect)
            ' Top and right margins are fixed. Left and bottom are recalculated from label sizes
            ' in configChart and on each paint.
            m_controlPane.Margin.Top = 50
            m_controlPane.Margin.Right = 20
            m_controlPane.Border.width = 2
            m_controlPane.Border.color = Color.Blue
            m_controlPane.Fill.pColor = My.Settings.ControlFillColor
            m_controlPane.Fill.pColor2 = My.Settings.ControlFillColor2
            m_controlPane.Fill.pType = StyleParsingModule.getFillStyle(My.Settings.ControlFillType)
            m_controlPane.Fill.pGradientMode = StyleParsingModule.getGradientStyle(My.Settings.ControlFillGradientStyle)
            m_controlPane.Fill.pHatch = StyleParsingModule.getHatchStyle(My.Settings.ControlFillHatchStyle)

            'Configurar los ejes X y Y
            ConfigAxisX()
            ConfigAxisY()

        Catch ex As Exception
            'Escribir log de errores
            Dim pError As String = ES_MWARNING & ex.Message & ET_GetVerString()
            Dim pFunction As String = Me.Name & ES_CHARTINIT
            ET_WriteLogEntry(pError, pFunction, False)
        End Try
    End Sub

    ''' <summary>
    ''' Precondition: initChart has run, and the collections and chartPane are set. calculateExtent
    ''' must come first, because label widths depend on the height range.
    ''' </summary>
    Public Sub configChart()

        Try
            'Configurar las extensiones del chart
            Me.calculateExtent()

            'Auto ajuste de márgenes a partir de la altura anotada en el eje Y
            Dim g As Graphics = Me.CreateGraphics

            'Formar el texto de mayor longitud a graficar
            Dim meanD As Double = (m_maxHeight - m_minHeight) / yAxis.numLabels
            ' Decimals follow the size of one label step. Example: range 0.5 over 8 labels gives
            ' step 0.0625, log10 floor −2, so "F2". Range 800 gives step 100, so "#,0".
            Dim nDecimals As Double = Math.Floor(Math.Log10(Math.Abs(meanD)))
            Dim valueString As String
            If nDecimals < 0 Then
                valueString = "F" & Abs(CInt(nDecimals)).ToString
            Else
                valueString = "#,0"
            End If

            'Ordenada máxima
            Dim valueMax As String = m_maxHeight.ToString(valueString)
            Dim msMax As SizeF
            msMax = g.MeasureString(valueMax, m_yAxis.axisFont)

            'Ordenada mínima
            Dim valueMin As String = m_minHeight.ToString(valueString)
            Dim msMin As SizeF 'Tamaño de la cadena
            msMin = g.MeasureString(valueMin, m_yAxis.axisFont)

            'Máxima longitud de la ordenada
            Dim widthYmax As Integer = Math.Max(msMax.Width, msMin.Width)
            Dim maxTickLength As Integer = Math.Max(m_yAxis.majorTickLength, m_yAxis.minorTickLength)

            'Ajustar el margen izquierdo
            m_controlPane.Margin.Left = (((widthYmax + maxTickLength + 5) \ 10) + 1) * 10

            'Abscisa máxima
            valueMax = m_chartPane.xMax.ToString("#,0")
            msMax = g.MeasureString(valueMax, m_xAxis.axisFont)
            g.Dispose()

            'maxTickLength
            maxTickLength = Math.Max(m_xAxis.majorTickLength, m_xAxis.minorTickLength)

            'Ajustar el margen inferior
            m_controlPane.Margin.Bottom = (((CInt(msMax.Height) + maxTickLength + 10) \ 10) + 1) * 10

            ' Pane geometry must be set before configExtent, which divides by paneWidth and
            ' paneHeight.
            m_chartPane.pxLeft = m_controlPane.Rect.Left + m_controlPane.Margin.Left
            m_chartPane.pxTop = m_controlPane.Rect.Top + m_controlPane.Margin.Top
            m_chartPane.paneWidth = m_controlPane.Rect.Width - m_controlPane.Margin.Left - m_controlPane.Margin.Right
            m_chartPane.paneHeight = m_controlPane.Rect.Height - m_controlPane.Margin.Top - m_controlPane.Margin.Bottom
            m_chartPane.pxRight = m_chartPane.pxLeft + m_chartPane.paneWidth
            m_chartPane.pxBottom = m_chartPane.pxTop + m_chartPane.paneHeight
            m_chartPane.zScaleAuto = My.Settings.ZScaleAuto
            m_chartPane.userZScale = My.Settings.UserZScale

            'Configurar la extensión de despliegue del chart
            configExtent()

            'Listar el primer perfil encontrado como perfil activo
            activeProfile = String.Empty

            ' Every item here is cast to Profile; any other type raises a cast error, and the rest
            ' of configChart is skipped and logged.
            For Each cProfile As Profile In m_colProfiles
                Dim cName As String = cProfile.Name
                ' The first profile in collection order becomes the active one.
                If activeProfile = String.Empty Then
                    activeProfile = cName
                End If

                'Verificar que este incluido en la colección de simbologías
                If Not ColSymbology.Contains(cName) Then
                    Dim profLine As New BaseLine(StyleParsingModule.GetRandomColor, 1, True)
                    Dim profFill As New Fill(StyleParsingModule.GetRandomColor)

                    'Configurar un valor por omisión para la simbología
                    Dim profSymbol As New Symbol(symbolType.Circle, StyleParsingModule.GetRandomColor)
                    profSymbol.Size = 4
                    profSymbol.Border = New BaseLine(Color.Black, 1, True)
                    profSymbol.Fill = New Fill(StyleParsingModule.GetRandomColor, StyleParsingModule.GetRandomColor, fillType.Solid)
                    profSymbol.pointVisible = 7
                    profSymbol.labelFont = New Font("Arial", 8)
                    profSymbol.labelColor = Color.Red
                    profSymbol.labelBackground = Color.Azure
                    profSymbol.labelBorder = Color.Blue
                    profSymbol.labelPrecision = 1
                    profSymbol.labelBackDisplay = True
                    profSymbol.labelVisible = 7
                    profSymbol.Vertical = New BaseLine(Color.Blue, 1, True)
                    profSymbol.verticalVisible = 7
                    profSymbol.visible = False

                    If cProfile.Type = "Puntos" Then
                        profSymbol.pointVisible = 8
                        profSymbol.labelVisible = 0
                        profSymbol.verticalVisible = 0
                    End If

                    Dim profSym As New profileSymbology(cName, profLine, profFill)
                    profSym.Type = "Polilínea"
                    profSym.symbol = profSymbol
                    profSym.visible = True
                    profSym.labelPoints = True
                    profSym.layerSymbol = True

                    ColSymbology.Add(profSym, cName)
                End If

                'Agregar el perfil a la lista de perfiles iniciales disponibles en la primera pantalla
                Dim newCol As New layerDef(cName, "Polilínea", createProfileImage(cName))
                Dim alreadyListed As Boolean = False

                'Verificar que no este incluido en la lista anterior
                For Each profile As layerDef In m_colNames
                    If profile.pName = newCol.pName Then
                        alreadyListed = True
                        Exit For
                    End If
                Next

                If Not alreadyListed Then m_colNames.Add(newCol)

            Next
            'Redibujar la pane
            Me.Refresh()

        Catch ex As Exception
            'Escribir log de errores
            Dim pError As String = ES_MWARNING & ex.Message & ET_GetVerString()
            Dim pFunction As String = Me.Name & ES_CHARTCONFIG
            ET_WriteLogEntry(pError, pFunction, False)
        End Try

    End Sub

    Private Sub ConfigAxisX()
        'Configurar los ejes
        Try
            m_xAxis = New AxisX
            m_xAxis.axisFont = My.Settings.AxisXFont
            m_xAxis.tColor = My.Settings.AxisXFontColor
            m_xAxis.majorScale = 200
            m_xAxis.minorScale = 5
            m_xAxis.decimals = 0
            m_xAxis.numLabels = 8

            m_xAxis.majorTick = New BaseLine(My.Settings.XmajorTickColor)
            m_xAxis.majorTick.style = Drawing2D.DashStyle.Solid
            m_xAxis.majorTickLength = My.Settings.XmajorTickLength
            m_xAxis.majorTick.visible = My.Settings.XmajorTickVisible

            m_xAxis.minorTick = New BaseLine(My.Settings.XminorTickColor)
            m_xAxis.minorTick.style = Drawing2D.DashStyle.Solid
            m_xAxis.minorTickLength = My.Settings.XminorTickLength
            m_xAxis.minorTick.visible = My.Settings.XminorTickVisible

            m_xAxis.majorGrid = New BaseLine(My.Settings.XmajorGridColor)
            m_xAxis.majorGrid.style = StyleParsingModule.getDashStyle(My.Settings.XmajorGridStyle)
            m_xAxis.majorGrid.width = My.Settings.XmajorGridWidth
            m_xAxis.majorGrid.visible = My.Settings.XmajorGridVisible

            m_xAxis.minorGrid = New BaseLine(My.Settings.XminorGridColor)
            m_xAxis.minorGrid.style = StyleParsingModule.getDashStyle(My.Settings.XminorGridStyle)
            m_xAxis.minorGrid.width = My.Settings.XminorGridWidth
            m_xAxis.minorGrid.visible = My.Settings.XminorGridVisible

        Catch ex As Exception
            'Escribir log de errores
            Dim pError As String = ES_MWARNING & ex.Message & ET_GetVerString()
            Dim pFunction As String = Me.Name & ES_CHARTX
            ET_WriteLogEntry(pError, pFunction, False)
        End Try

    End Sub

    Private Sub ConfigAxisY()
        'Configurar los ejes
        Try
            m_yAxis = New AxisY
            m_yAxis.axisFont = My.Settings.AxisYFont
            m_yAxis.tColor = My.Settings.AxisYFontColor
            m_yAxis.majorScale = 200
            m_yAxis.minorScale = 5
            m_yAxis.decimals = 0
            m_yAxis.numLabels = 8

            m_yAxis.majorTick = New BaseLine(My.Settings.YmajorTickColor)
            m_yAxis.majorTick.style = Drawing2D.DashStyle.Solid
            m_yAxis.majorTick.visible = My.Settings.YmajorTickVisible
            m_yAxis.majorTickLength = My.Settings.YmajorTickLength

            m_yAxis.minorTick = New BaseLine(My.Settings.YminorTickColor)
            m_yAxis.minorTick.style = Drawing2D.DashStyle.Solid
            m_yAxis.minorTickLength = My.Settings.YminorTickLength
            m_yAxis.minorTick.visible = My.Settings.YminorTickVisible

            m_yAxis.majorGrid = New BaseLine(My.Settings.YmajorGridColor)
            m_yAxis.majorGrid.style = StyleParsingModule.getDashStyle(My.Settings.YmajorGridStyle)
            m_yAxis.majorGrid.width = My.Settings.YmajorGridWidth
            m_yAxis.majorGrid.visible = My.Settings.YmajorGridVisible

            m_yAxis.minorGrid = New BaseLine(My.Settings.YminorGridColor)
            m_yAxis.minorGrid.style = StyleParsingModule.getDashStyle(My.Settings.YminorGridStyle)
            m_yAxis.minorGrid.width = My.Settings.YminorGridWidth
            m_yAxis.minorGrid.visible = My.Settings.YminorGridVisible
        Catch ex As Exception
            'Escribir log de errores
            Dim pError As String = ES_MWARNING & ex.Message & ET_GetVerString()
            Dim pFunction As String = Me.Name & ES_CHARTY
            ET_WriteLogEntry(pError, pFunction, False)
        End Try

    End Sub

    ''' <summary>
    ''' X extent comes only from Profile items, while the height range also takes pPoint values;
    ''' pInter items are ignored. With no Profile, the previous values are kept.
    ''' </summary>
    Public Sub calculateExtent()
        Try
            'Actualizar los valores mínimo y máximo del bounding del chart
            Dim i As Integer = 0
            For Each obj As Object In m_colProfiles
                If TypeOf obj Is Profile Then
                    Dim cProfile As Profile = CType(obj, Profile)
                    ' The first Profile seeds the extent, so values from an earlier call do not
                    ' leak in.
                    If i = 0 Then
                        m_chartPane.xMin = cProfile.MinStationing
                        m_chartPane.xMax = cProfile.MaxStationing
                        m_minHeight = cProfile.MinHeight
                        m_maxHeight = cProfile.MaxHeight
                    Else
                        If cProfile.MinStationing < m_chartPane.xMin Then m_chartPane.xMin = cProfile.MinStationing
                        If cProfile.MaxStationing > m_chartPane.xMax Then m_chartPane.xMax = cProfile.MaxStationing
                        If cProfile.MinHeight < m_minHeight Then m_minHeight = cProfile.MinHeight
                        If cProfile.MaxHeight > m_maxHeight Then m_maxHeight = cProfile.MaxHeight
                    End If
                    i += 1
                End If
            Next

            'Controlar el caso de valores constantes
            If m_minHeight = 1000000000 Then m_minHeight = 0
            ' Together with the line above, this keeps the range non-empty: a min of 1000000000
            ' becomes 0 and a max not above the min (no heights, or all equal) becomes min + 1.
            If m_maxHeight <= m_minHeight Then m_maxHeight = m_minHeight + 1

            For Each obj As Object In m_colProfiles
                If TypeOf obj Is pPoint Then
                    Dim cP As pPoint = CType(obj, pPoint)
                    ' pPoint bounds equal to the no-height marker are skipped.
                    If cP.MinHeight <> NO_DATA Then
                        If cP.MinHeight < m_minHeight Then m_minHeight = cP.MinHeight
                    End If
                    If cP.MaxHeight <> NO_DATA Then
                        If cP.MaxHeight > m_maxHeight Then m_maxHeight = cP.MaxHeight
                    End If
                End If
            Next

        Catch ex As Exception
            'Escribir log de errores
            Dim pError As String = ES_MWARNING & ex.Message & ET_GetVerString()
            Dim pFunction As String = Me.Name & ES_CHARTEXT
            ET_WriteLogEntry(pError, pFunction, False)
        End Try
    End Sub

    ''' <summary>
    ''' Pads the height range by 10% and rounds it out to the power of ten of that pad. Example:
    ''' 100..600 gives pad 50, step 10, and yMin 50, yMax 660. yMax is always one step above the
    ''' floor, even when toZ is an exact multiple.
    ''' </summary>
    Public Sub configExtent()
        Try
            Dim freeMargin As Single = (m_maxHeight - m_minHeight) * 0.1F
            Dim fromZ As Single = m_minHeight - freeMargin
            Dim toZ As Single = m_maxHeight + freeMargin

            Dim dimPower As Double = Math.Floor(Math.Log10(freeMargin))
            Dim zStep As Double = Math.Pow(10, dimPower)
            Dim n As Double = Math.Floor(fromZ / zStep)
            Dim min As Double = n * zStep
            Dim m As Double = Math.Floor(toZ / zStep)
            Dim max As Double = (m + 1) * zStep

            m_chartPane.yMin = min
            m_chartPane.yMax = max

            'Configurar base del chart
            If My.Settings.ChartBaseAuto Then
                m_chartPane.chartBase = m_chartPane.yMin
            Else
                m_chartPane.chartBase = My.Settings.ChartBase
            End If

            'Inicializar escalas y desplazamientos
            m_chartPane.scaleX = m_chartPane.paneWidth / m_chartPane.xMax

            ' scaleX above fits stations 0..xMax, not xMin..xMax, to the pane width, and offsetX 0
            ' puts station 0 on the left edge. The vertical range is widened to include chartBase,
            ' so a manual base outside yMin..yMax still shows.
            Dim definitelyMaxY As Double = Math.Max(m_chartPane.yMax, m_chartPane.chartBase)
            Dim definitelyMinY As Double = Math.Min(m_chartPane.yMin, m_chartPane.chartBase)

            ' In auto mode the whole vertical range fills the pane height. Otherwise userZScale
            ' sets the vertical exaggeration relative to scaleX.
            If m_chartPane.zScaleAuto Then
                'Configurando automáticamente la escala en z
                m_chartPane.scaleY = m_chartPane.paneHeight / (definitelyMaxY - definitelyMinY)
            Else
                'Configurando manualmente la escala en z
                m_chartPane.scaleY = m_chartPane.userZScale * m_chartPane.scaleX
            End If

            'Valor máximo de la escala en X (x 1000)
            maxScaleX = m_chartPane.scaleX * 1000
            'Valor mínimo de la escala en X (/ 1000)
            minScaleX = m_chartPane.scaleX / 1000

            ' offsetY = definitelyMinY·scaleY places definitelyMinY on the pane's bottom edge. The
            ' zoom limits above are relative to this fitted scale, so each call resets them and
            ' drops any zoom.
            m_chartPane.offsetX = 0
            m_chartPane.offsetY = definitelyMinY * m_chartPane.scaleY

            'Redibujar la pane
            Me.Refresh()

        Catch ex As Exception
            'Escribir log de errores
            Dim pError As String = ES_MWARNING & ex.Message & ET_GetVerString()
            Dim pFunction As String = Me.Name & ES_CHARTBOUND
            ET_WriteLogEntry(pError, pFunction, False)
        End Try
    End Sub

    ''' <summary>
    ''' Only widens the height range, never narrows it. Unlike configExtent it leaves scaleX,
    ''' offsetX and the zoom limits alone, so horizontal zoom survives.
    ''' </summary>
    Public Sub configAnimationExtent(ByVal minHeight As Single, ByVal maxHeight As Single)
        Try
            If minHeight < m_minHeight Then m_minHeight = minHeight
            If maxHeight > m_maxHeight Then m_maxHeight = maxHeight

            Dim freeMargin As Single = (m_maxHeight - m_minHeight) * 0.1F
            Dim fromZ As Single = m_minHeight - freeMargin
            Dim toZ As Single = m_maxHeight + freeMargin

            Dim dimPower As Double = Math.Floor(Math.Log10(freeMargin))
            Dim zStep As Double = Math.Pow(10, dimPower)
            Dim n As Double = Math.Floor(fromZ / zStep)
            Dim min As Double = n * zStep
            Dim m As Double = Math.Floor(toZ / zStep)
            Dim max As Double = (m + 1) * zStep

            m_chartPane.yMin = min
            m_chartPane.yMax = max

            'Configurar base del chart
            If My.Settings.ChartBaseAuto Then
                m_chartPane.chartBase = m_chartPane.yMin
            Else
                m_chartPane.chartBase = My.Settings.ChartBase
            End If

            Dim definitelyMaxY As Double = Math.Max(m_chartPane.yMax, m_chartPane.chartBase)
            Dim definitelyMinY As Double = Math.Min(m_chartPane.yMin, m_chartPane.chartBase)

            If m_chartPane.zScaleAuto Then
                'Configurando automáticamente la escala en z
                m_chartPane.scaleY = m_chartPane.paneHeight / (definitelyMaxY - definitelyMinY)
            Else
                'Configurando manualmente la escala en z
                m_chartPane.scaleY = m_chartPane.userZScale * m_chartPane.scaleX
            End If
            m_chartPane.offsetY = definitelyMinY * m_chartPane.scaleY

            'Redibujar la pane
            Me.Refresh()

        Catch ex As Exception
            'Escribir log de errores
            Dim pError As String = ES_MWARNING & ex.Message & ET_GetVerString()
            Dim pFunction As String = Me.Name & ES_CHARTBOUND
            ET_WriteLogEntry(pError, pFunction, False)
        End Try
    End Sub

    'Añade el perfil newProfile al control
    'El tipo de objeto depende de su naturaleza.
    'Es posible añadir tanto perfiles de tipo Profile (clase que permite determinar la extensión X,Z máxima y mínima)
    'como clases que contienen únicamente puntos (pPoint o pInter)
    'La función requiere como entrada un objeto
    Public Sub addProfile(ByRef newProfile As Object)
        ' Each type is added only if its name is new, and an existing symbology under that name is
        ' reused. New entries go to the front of m_colNames and are drawn on top.
        Try
            If TypeOf newProfile Is Profile Then
                Dim newP As Profile = CType(newProfile, Profile)
                If Not ColProfiles.Contains(newP.Name) Then
                    ColProfiles.Add(newP, newP.Name)
                    'Redefinir los valores mínimo y máximo de la pane
                    If newP.MinHeight < m_minHeight Then m_minHeight = newP.MinHeight
                    If newP.MaxHeight > m_maxHeight Then m_maxHeight = newP.MaxHeight

                    'Configurar la simbología
                    If Not ColSymbology.Contains(newP.Name) Then
                        Dim profLine As New BaseLine(StyleParsingModule.GetRandomColor, 1, True)
                        Dim profFill As New Fill(StyleParsingModule.GetRandomColor)

                        'Configurar un valor por omisión para la simbología
                        Dim pSymbol As New Symbol(symbolType.Circle, StyleParsingModule.GetRandomColor)
                        pSymbol.Size = 4
                        pSymbol.Border = New BaseLine(Color.Black, 1, True)
                        pSymbol.Fill = New Fill(StyleParsingModule.GetRandomColor, StyleParsingModule.GetRandomColor, fillType.Solid)
                        pSymbol.pointVisible = 7
                        pSymbol.labelFont = New Font("Arial", 8)
                        pSymbol.labelColor = Color.Red
                        pSymbol.labelBackground = Color.Azure
                        pSymbol.labelBorder = Color.Blue
                        pSymbol.labelPrecision = 1
                        pSymbol.labelBackDisplay = True
                        pSymbol.labelVisible = 7
                        pSymbol.Vertical = New BaseLine(Color.Blue, 1, True)
                        pSymbol.verticalVisible = 7
                        pSymbol.visible = False
                        pSymbol.labelPosition = esriLabelType.MouseOver

                        Dim profSym As New profileSymbology(newP.Name, profLine, profFill)
                        profSym.Type = "Polilínea"
                        profSym.symbol = pSymbol
                        profSym.visible = True
                        profSym.labelPoints = True
                        profSym.layerSymbol = True

                        ColSymbology.Add(profSym, newP.Name)

                    End If

                    'Añadir el perfil a la lista de perfiles disponibles en pantalla
                    Dim newCol As New layerDef(newP.Name, "Polilínea", createProfileImage(newP.Name))

                    If Not m_colNames.Contains(newCol) Then m_colNames.Insert(0, newCol)
                End If
                'Calcular la nueva extensión
                calculateExtent()
                'Reconfigurar las extensiones de la pane
                configExtent()

            ElseIf TypeOf newProfile Is pPoint Then
                Dim newP As pPoint = CType(newProfile, pPoint)
                If Not ColProfiles.Contains(newP.Name) Then
                    ColProfiles.Add(newP, newP.Name)

                    'Configurar la simbología
                    If Not ColSymbology.Contains(newP.Name) Then
                        Dim pSymbology As profileSymbology = Nothing

                        If newP.Type = "Puntos" Then
                            Dim kSymbol As New Symbol(symbolType.Circle, StyleParsingModule.GetRandomColor)
                            Dim kLine As New BaseLine(StyleParsingModule.GetRandomColor, 1, True)
                            Dim kFill As New Fill(StyleParsingModule.GetRandomColor)

                            kSymbol.Size = 4
                            kSymbol.Border = New BaseLine(Color.Black, 1, True)
                            kSymbol.Fill = New Fill(StyleParsingModule.GetRandomColor, StyleParsingModule.GetRandomColor, fillType.Solid)
                            kSymbol.pointVisible = 1
                            kSymbol.labelFont = New Font("Arial", 8)
                            kSymbol.labelColor = Color.Red
                            kSymbol.labelBackground = Color.Azure
                            kSymbol.labelBorder = Color.Blue
                            kSymbol.labelPrecision = 1
                            kSymbol.labelBackDisplay = True
                            kSymbol.labelVisible = 1
                            kSymbol.Vertical = New BaseLine(Color.Blue, 1, True)
                            kSymbol.verticalVisible = 0
                            kSymbol.labelPosition = esriLabelType.MouseOver

                            pSymbology = New profileSymbology(newP.Name, kLine, kFill)
                            pSymbology.Type = "Puntos"
                            pSymbology.symbol = kSymbol
                            pSymbology.visible = True
                            pSymbology.labelPoints = False

                        ElseIf newP.Type = "Línea" Then

                            Dim kLine As New BaseLine(StyleParsingModule.GetRandomColor, 1, True)
                            Dim kFill As New Fill(StyleParsingModule.GetRandomColor)

                            'Configurar un símbolo por omisión para los puntos del perfil
                            Dim kSymbol As New Symbol(symbolType.Circle, StyleParsingModule.GetRandomColor)
                            kSymbol.Size = 4
                            kSymbol.Border = New BaseLine(Color.Black, 1, True)
                            kSymbol.Fill = New Fill(StyleParsingModule.GetRandomColor, StyleParsingModule.GetRandomColor, fillType.Solid)

                            kSymbol.pointVisible = 7 'Siempre es visible
                            kSymbol.labelFont = New Font("Arial", 8)
                            kSymbol.labelColor = Color.Red
                            kSymbol.labelBackground = Color.Azure
                            kSymbol.labelBorder = Color.Blue
                            kSymbol.labelPrecision = 1
                            kSymbol.labelBackDisplay = True
                            kSymbol.labelVisible = 7
                            kSymbol.Vertical = New BaseLine(Color.Blue, 1, True)
                            kSymbol.verticalVisible = 7
                            kSymbol.labelPosition = esriLabelType.MouseOver

                            pSymbology = New profileSymbology(newP.Name, kLine, kFill)
                            pSymbology.Type = "Línea"
                            pSymbology.symbol = kSymbol
                            pSymbology.visible = True
                            pSymbology.labelPoints = False

                        ElseIf newP.Type = "Barras" Then
                            Dim kLine As New BaseLine(StyleParsingModule.GetRandomColor, 1, True)
                            Dim kFill As New Fill(StyleParsingModule.GetRandomColor)

                            'Configurar un símbolo por omisión para los puntos del perfil
                            Dim kSymbol As New Symbol(symbolType.Circle, StyleParsingModule.GetRandomColor)
                            kSymbol.Size = 4
                            kSymbol.Border = New BaseLine(Color.Black, 1, True)
                            kSymbol.Fill = New Fill(StyleParsingModule.GetRandomColor, StyleParsingModule.GetRandomColor, fillType.Solid)

                            kSymbol.pointVisible = 7 'Siempre es visible
                            kSymbol.labelFont = New Font("Arial", 8)
                            kSymbol.labelColor = Color.Red
                            kSymbol.labelBackground = Color.Azure
                            kSymbol.labelBorder = Color.Blue
                            kSymbol.labelPrecision = 1
                            kSymbol.labelBackDisplay = True
                            kSymbol.labelVisible = 7
                            kSymbol.Vertical = New BaseLine(Color.Blue, 1, True)
                            kSymbol.verticalVisible = 7
                            kSymbol.labelPosition = esriLabelType.MouseOver

                            pSymbology = New profileSymbology(newP.Name, kLine, kFill)
                            pSymbology.Type = "Barras"
                            pSymbology.symbol = kSymbol
                            pSymbology.visible = True
                            pSymbology.labelPoints = False

                        End If
                        ColSymbology.Add(pSymbology, newP.Name)
                    End If

                    'Crear la imagen del perfil proveniente de puntos
                    Dim newCol As New layerDef(newP.Name, "Puntos", Me.createProfileImage(newP.Name))

                    If Not m_colNames.Contains(newCol) Then m_colNames.Insert(0, newCol)

                End If
                'Calcular la nueva extensión
                calculateExtent()
                'Reconfigurar las extensiones de la pane
                configExtent()

            ElseIf TypeOf newProfile Is pInter Then
                Dim newP As pInter = CType(newProfile, pInter)
                If Not ColProfiles.Contains(newP.Name) Then
                    'Retomar el perfil correspondiente a la triangulación solicitada
                    Dim sProfile As Profile = CType(ColProfiles(newP.Surface), Profile)
                    'Calcular los atributos de elevación y estacionamiento de cada punto de intersección 
                    'para el perfil de la triangulación corriente
                    ProfileGeometry.pInterGetValues(newP, sProfile)

                    ColProfiles.Add(newP, newP.Name)

                    'Configurar la simbología
                    If Not ColSymbology.Contains(newP.Name) Then

                        Dim pLine As New BaseLine(StyleParsingModule.GetRandomColor, 3, True)
                        Dim pFill As New Fill(StyleParsingModule.GetRandomColor)

                        'Configurar un símbolo por omisión para los puntos del perfil
                        Dim pSymbol As New Symbol(symbolType.Circle, StyleParsingModule.GetRandomColor)
                        pSymbol.Size = 4
                        pSymbol.Border = New BaseLine(Color.Black, 1, True)
                        pSymbol.Fill = New Fill(StyleParsingModule.GetRandomColor, StyleParsingModule.GetRandomColor, fillType.Solid)

                        pSymbol.pointVisible = 7 'Siempre es visible
                        pSymbol.labelFont = New Font("Arial", 8)
                        pSymbol.labelColor = Color.Red
                        pSymbol.labelBackground = Color.Azure
                        pSymbol.labelBorder = Color.Blue
                        pSymbol.labelPrecision = 1
                        pSymbol.labelBackDisplay = True
                        pSymbol.labelVisible = 7
                        pSymbol.Vertical = New BaseLine(Color.Blue, 1, True)
                        pSymbol.verticalVisible = 7
                        pSymbol.labelPosition = esriLabelType.MouseOver

                        Dim pSym As New profileSymbology(newP.Name, pLine, pFill)
                        ' OnPaint matches this Type against "Puntos" and "Línea".
                        pSym.Type = newP.Type
                        pSym.symbol = pSymbol
                        pSym.visible = True
                        pSym.labelPoints = False
                        pSym.layerSymbol = True

                        ColSymbology.Add(pSym, newP.Name)
                    End If

                    'Crear la imagen del perfil proveniente de puntos
                    Dim newCol As New layerDef(newP.Name, "ipSection.png", createProfileImage(newP.Name))

                    If Not m_colNames.Contains(newCol) Then m_colNames.Insert(0, newCol)

                End If
            End If
        Catch ex As Exception
            'Escribir log de errores
            Dim pError As String = ES_MWARNING & ex.Message & ET_GetVerString()
            Dim pFunction As String = Me.Name & ES_CHARTADDPROFILE
            ET_WriteLogEntry(pError, pFunction, False)
        End Try
    End Sub
    ''' <summary>
    ''' Removes the item from ColProfiles and m_colNames only. Symbology and label points stay, so
    ''' re-adding the name reuses them. The extent is recomputed and repainted even when the name
    ''' was absent.
    ''' </summary>
    Public Sub removeProfile(ByVal prName As String)
        Try
            If m_colProfiles.Contains(prName) Then
                m_colProfiles.Remove(prName)
                Dim listedEntry As layerDef = Nothing

                For Each entry As layerDef In m_colNames
                    If entry.pName = prName Then
                        listedEntry = entry
                        Exit For
                    End If
                Next

                m_colNames.Remove(listedEntry)

                ' With no active profile, ShowStationLabel only shows its message.
                If activeProfile = prName Then activeProfile = String.Empty
            End If

            'Calcular la nueva extensión
            Me.calculateExtent()
            'Reconfigurar las extensiones de la pane
            Me.configExtent()
            'Redibujar la pane
            Me.Refresh()
        Catch ex As Exception
            'Escribir log de errores
            Dim pError As String = ES_MWARNING & ex.Message & ET_GetVerString()
            Dim pFunction As String = Me.Name & ES_CHARTREMOVEPROFILE
            ET_WriteLogEntry(pError, pFunction, False)
        End Try
    End Sub
    ''' <summary>
    ''' Pointer position is made pane-relative with y upward, as ApplyZoom expects. Zoom out uses
    ''' the reciprocal factor, so one notch in and one out return to the same scale.
    ''' </summary>
    Private Sub ChartMouseWheel(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseWheel

        Try
            'Obtener las coordenadas de la pantalla con respecto al borde inferior izquierdo de la pane
            Dim xDisp, yDisp As Single 'Posición del puntero respecto a la esquina inferior izquierda de la pane
            xDisp = e.X - chartPane.pxLeft
            yDisp = chartPane.pxBottom - e.Y

            'Comprobar el sentido del zoom
            Dim zFactor As Double
            If e.Delta > 0 Then
                'Zoom In
                zFactor = wheelZoomFactor
            Else
                'Zoom Out
                zFactor = 1 / wheelZoomFactor
            End If

            Me.ApplyZoom(xDisp, yDisp, zFactor, zFactor)

            'Redibujar la pane
            Me.Refresh()

        Catch ex As Exception
            'Escribir log de errores
            Dim pError As String = ES_MWARNING & ex.Message & ET_GetVerString()
            Dim pFunction As String = Me.Name & ES_CHARTWHEEL
            ET_WriteLogEntry(pError, pFunction, False)
        End Try
    End Sub

    ''' <summary>
    ''' A left click on a label point removes it; elsewhere it shows the station label. The click
    ''' also takes the focus, which the wheel zoom needs.
    ''' </summary>
    Private Sub ChartMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseClick
        If e.Button <> MouseButtons.Left Then Exit Sub
        Me.Focus()
        Dim label As New labelDetails
        If LabelHitTest(e.Location, label) Then RemoveLabelPoint(label.labelProfile, label.labelIndex) Else ShowStationLabel(e.Location)
    End Sub

    ''' <summary>
    ''' Repeats the scale part of configExtent but keeps yMin, yMax, chartBase and the zoom limits.
    ''' </summary>
    Public Sub zoomAll()
        'Eliminar cualquier zoom que pueda haber sido aplicado
        Try
            m_chartPane.scaleX = m_chartPane.paneWidth / m_chartPane.xMax

            Dim definitelyMaxY As Double = Math.Max(m_chartPane.yMax, m_chartPane.chartBase)
            Dim definitelyMinY As Double = Math.Min(m_chartPane.yMin, m_chartPane.chartBase)

            If m_chartPane.zScaleAuto Then
                'Configurando automáticamente la escala en z
                m_chartPane.scaleY = m_chartPane.paneHeight / (definitelyMaxY - definitelyMinY)
            Else
                'Configurando manualmente la escala en z
                m_chartPane.scaleY = m_chartPane.userZScale * m_chartPane.scaleX
            End If

            m_chartPane.offsetX = 0
            m_chartPane.offsetY = definitelyMinY * m_chartPane.scaleY

            'Redibujar la pane
            Me.Refresh()
        Catch ex As Exception
            'Escribir log de errores
            Dim pError As String = ES_MWARNING & ex.Message & ET_GetVerString()
            Dim pFunction As String = Me.Name & ES_CHARTZEXTENT
            ET_WriteLogEntry(pError, pFunction, False)
        End Try
    End Sub
    ''' <summary>
    ''' Inverse of the X mapping. Example: X 150, pxLeft 50, offsetX 0, scaleX 0.5 gives station
    ''' 200. Outside xMin..xMax nothing happens.
    ''' </summary>
    Private Sub ShowStationLabel(ByRef screenPoint As System.Drawing.Point)
        Try
            'Retornar las coordenadas de station y height del punto pantalla referenciado desde la
            'esquina inferior izquierda de la pane
            Dim stationX As Double = (screenPoint.X - chartPane.pxLeft - chartPane.offsetX) / chartPane.scaleX

            If stationX < chartPane.xMin Or stationX > chartPane.xMax Then Exit Sub
            If ColProfiles.Contains(activeProfile) Then
                Dim heightZ As Double
                'Ubicar el height respectivo a la abscisa X empleando el perfil seleccionado
                Dim objectS As Object = ColProfiles.Item(activeProfile)
                If TypeOf objectS Is Profile Then
                    'Buscar el height asociado a esa abscisa teniendo en cuenta la tabla de vértices
                    Dim selectProfile As Profile = CType(objectS, Profile)
                ElseIf TypeOf objectS Is pPoint Then
                    'Buscar el height asociado a esa abscisa teniendo en cuenta la tabla de vértices
                    Dim selectpPoint As pPoint = CType(objectS, pPoint)
                    Dim pSymbol As profileSymbology = CType(ColSymbology.Item(activeProfile), profileSymbology)
                    If pSymbol.visible Then
                        If pSymbol.Type = "Puntos" Then


                        ElseIf pSymbol.Type = "Línea" Then


                        ElseIf pSymbol.Type = "Barras" Then

                        End If
                    End If
                End If

                ' From here the active entry is treated as a Profile. For other types the cast
                ' throws and the error is logged.
                Dim selectedProfileR As Profile = CType(ColProfiles.Item(activeProfile), Profile)
                Dim defSymbology As profileSymbology = CType(ColSymbology.Item(activeProfile), profileSymbology)

                If defSymbology.visible Then
                    Dim heightText As String = String.Empty
                    Dim gradeText As String = String.Empty
                    Dim p1 As profPoint
                    Dim dPercent As Double
                    For Each pR As profPoint In selectedProfileR.pointList
                        ' p1 ends as the last point before the station. Example: (100,20) and
                        ' (200,30) at 150 give slope 0.1, height 25 and a 10 grade. An exact
                        ' station match sets the height but leaves both labels empty.
                        If stationX > pR.Station Then
                            p1 = pR
                            Continue For
                        ElseIf stationX = pR.Station Then
                            heightZ = pR.Height
                            Exit For
                        Else
                            Dim sP2 As profPoint = pR
                            If sP2.Height <> NO_DATA And p1.Height <> NO_DATA Then
                                Dim deltaZ As Double = (sP2.Height - p1.Height) / (sP2.Station - p1.Station)
                                heightZ = deltaZ * (stationX - p1.Station) + p1.Height
                                dPercent = deltaZ * 100
                                heightText = heightZ.ToString("#,0")
                                gradeText = dPercent.ToString("#,0")
                                Exit For
                            Else
                                ' A no-height neighbour puts the label on chartBase with the
                                ' depression text.
                                heightZ = chartPane.chartBase
                                dPercent = 0
                                heightText = ES_DEPRESSION
                                gradeText = ES_DEPRESSION
                                Exit For
                            End If
                        End If
                    Next

                    ' Drawn on a CreateGraphics surface outside OnPaint, so the next Refresh
                    ' erases it.
                    Dim sGraphics As Graphics = Me.CreateGraphics
                    Dim sRectangleF As New RectangleF
                    Dim sPointList As New List(Of profPoint)
                    Dim descriptionLabel As String = ES_STATION & stationX.ToString("#,0") & vbCrLf
                    descriptionLabel = descriptionLabel & ES_HEIGHT & heightText & vbCrLf
                    descriptionLabel = descriptionLabel & ES_GRADE & gradeText
                    Dim userPoint As New profPoint
                    Dim trMatrix As New Drawing2D.Matrix(m_chartPane.scaleX, 0, 0, -m_chartPane.scaleY, m_chartPane.pxLeft + m_chartPane.offsetX, m_chartPane.pxTop + m_chartPane.paneHeight + m_chartPane.offsetY)
                    userPoint.Station = stationX
                    userPoint.Height = heightZ
                    userPoint.Type = 0 'Punto de usuario
                    sPointList.Add(userPoint)

                    sGraphics.SetClip(New RectangleF(m_chartPane.pxLeft + 1, m_chartPane.pxTop, m_chartPane.paneWidth - 1, m_chartPane.paneHeight))

                    defSymbology.symbol.DrawLabelPoints(sGraphics, sPointList, trMatrix, chartPane.chartBase, descriptionLabel)
                    sGraphics.ResetClip()
                    sGraphics.Dispose()

                    'Retornar a la aplicación una geometría que represente la abscisa 
                    'para la sección del perfil activo prendida
                    GraphicsHelper.ShowStationOnMap(CoreHolder.TiposGeometria.pPolyline, stationX, ES_SECTION)

                Else
                    MsgBox(ES_SLAYERVISIBLE, MsgBoxStyle.OkOnly)
                End If
            Else
                MsgBox(ES_SPROFILE, MsgBoxStyle.OkOnly)
            End If

        Catch ex As Exception
            'Escribir log de errores
            Dim pError As String = ES_MWARNING & ex.Message & ET_GetVerString()
            Dim pFunction As String = Me.Name & ES_CHARTGPOINT
            ET_WriteLogEntry(pError, pFunction, False)
        End Try
    End Sub

    ''' <summary>
    ''' Appends one interpolated point at the station for each visible Profile with labelPoints.
    ''' Repeated calls add duplicates, and a station past the last point adds nothing.
    ''' </summary>
    Friend Sub ComputeLabelPoints(ByRef station As Double)
        Try
            'Muestra los valores de pares abscisa elevación de las secciones activas en el chart para la 
            'abscisa ingresada
            For Each lProfile As Object In m_colProfiles
                If TypeOf lProfile Is Profile Then
                    Dim cProfile As Profile = CType(lProfile, Profile)
                    ' Every Profile in the collection needs symbology under its name.
                    Dim pSymbol As profileSymbology = CType(ColSymbology(cProfile.Name), profileSymbology)
                    If pSymbol.visible And pSymbol.labelPoints Then
                        Dim found As Boolean = False
                        Dim p1 As profPoint
                        Dim p2 As profPoint
                        Dim deltaZ As Double
                        Dim heightZ As Double
                        Dim dPercent As Double
                        For Each pt As profPoint In cProfile.pointList
                            If station > pt.Station Then
                                p1 = pt
                                Continue For
                            ElseIf station = pt.Station Then
                                p2 = pt
                                ' When a neighbour has no height the search continues, and a later
                                ' point is paired with the same p1.
                                If p2.Height <> NO_DATA And p1.Height <> NO_DATA Then
                                    deltaZ = (p2.Height - p1.Height) / (p2.Station - p1.Station)
                                    heightZ = pt.Height
                                    dPercent = deltaZ * 100
                                    found = True
                                    Exit For
                                End If
                            Else
                                p2 = pt
                                If p2.Height <> NO_DATA And p1.Height <> NO_DATA Then
                                    deltaZ = (p2.Height - p1.Height) / (p2.Station - p1.Station)
                                    heightZ = deltaZ * (station - p1.Station) + p1.Height
                                    dPercent = deltaZ * 100
                                    found = True
                                    Exit For
                                End If
                            End If
                        Next

                        If found Then
                            Dim pointStation As New profPoint
                            pointStation.Station = station
                            pointStation.Height = heightZ
                            pointStation.Type = 0
                            If m_colLabelPoints.Contains(cProfile.Name) Then
                                Dim labelPoints As List(Of profPoint) = CType(m_colLabelPoints.Item(cProfile.Name), List(Of profPoint))
                                labelPoints.Add(pointStation)
                            Else
                                Dim labelPoints As New List(Of profPoint)
                                labelPoints.Add(pointStation)
                                m_colLabelPoints.Add(labelPoints, cProfile.Name)
                            End If
                        End If
                    End If
                End If
            Next

            'Redibujar la pane
            Me.Refresh()
        Catch ex As Exception
            'Escribir log de errores
            Dim pError As String = ES_MWARNING & ex.Message & ET_GetVerString()
            Dim pFunction As String = Me.Name & ES_CHARTSTATION
            ET_WriteLogEntry(pError, pFunction, False)
        End Try
    End Sub

    ''' <summary>
    ''' index must be inside the list; otherwise the error is logged and nothing is repainted.
    ''' </summary>
    Private Sub RemoveLabelPoint(ByVal profileName As String, ByVal index As Integer)
        Try
            ' Eliminar el punto del perfil que se pasa por parámetro
            If m_colLabelPoints.Contains(profileName) Then
                Dim cCollection As List(Of profPoint) = CType(m_colLabelPoints.Item(profileName), List(Of profPoint))
                cCollection.RemoveAt(index)
                'Redibujar la pane
                Me.Refresh()
            End If
        Catch ex As Exception
            'Escribir log de errores
            Dim pError As String = ES_MWARNING & ex.Message & ET_GetVerString()
            Dim pFunction As String = Me.Name & ES_CHARTRPOINT
            ET_WriteLogEntry(pError, pFunction, False)
        End Try
    End Sub

    ''' <summary>
    ''' Empties each list but keeps the keys, so ComputeLabelPoints appends to the existing lists.
    ''' </summary>
    Friend Sub ClearLabelPoints()
        Try
            ' Eliminar todos los puntos del perfil
            For Each itemCollection As List(Of profPoint) In m_colLabelPoints
                itemCollection.Clear()
            Next
            'Redibujar la pane
            Me.Refresh()
        Catch ex As Exception
            'Escribir log de errores
            Dim pError As String = ES_MWARNING & ex.Message & ET_GetVerString()
            Dim pFunction As String = Me.Name & ES_CHARTCPOINT
            ET_WriteLogEntry(pError, pFunction, False)
        End Try
    End Sub
    ''' <summary>
    ''' Every profile is tested, so when labels overlap the last match sets label.labelProfile. The
    ''' result is true if any profile matched.
    ''' </summary>
    Private Function LabelHitTest(ByRef screenPoint As Point, ByRef label As labelDetails) As Boolean

        'Verificar si el punto pantalla ingresado coincide con las coordenadas de la 
        'proyección pantalla de alguno de los labels de los perfiles

        Dim hit As Boolean = False
        Try
            Dim graphics As Graphics = Me.CreateGraphics
            Dim trMatrix As Matrix
            trMatrix = New Drawing2D.Matrix(m_chartPane.scaleX, 0, 0, -m_chartPane.scaleY, m_chartPane.pxLeft + m_chartPane.offsetX, m_chartPane.pxTop + m_chartPane.paneHeight + m_chartPane.offsetY)

            For Each cProfile As Object In m_colProfiles
                If TypeOf cProfile Is Profile Then
                    Dim selectP As Profile = CType(cProfile, Profile)
                    Dim cSymbology As profileSymbology = CType(ColSymbology.Item(selectP.Name), profileSymbology)
                    If m_colLabelPoints.Contains(selectP.Name) Then
                        Dim auxList As List(Of profPoint) = CType(ColLabelPoints.Item(selectP.Name), List(Of profPoint))
                        If auxList.Count > 0 Then
                            If cSymbology.visible Then
                                If cSymbology.symbol.hitTest(screenPoint, graphics, auxList, trMatrix, label) Then
                                    hit = True
                                    label.labelProfile = selectP.Name
                                End If
                            End If
                        End If
                    End If
                End If
            Next
            graphics.Dispose()

            Return hit

        Catch ex As Exception
            'Escribir log de errores
            Dim pError As String = ES_MWARNING & ex.Message & ET_GetVerString()
            Dim pFunction As String = Me.Name & ES_CHARTLHITTEST
            ET_WriteLogEntry(pError, pFunction, False)
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Builds visibility zones along the profile with the first point as observer. The observer
    ''' sits at the first point's height plus the observer offset. Each later point's ground is
    ''' lowered by the curvature correction, and its target is raised by the target offset. Stations
    ''' are used directly as the distance from the observer, so the first point is taken to be at
    ''' station 0 and later stations must be non-zero.
    ''' </summary>
    Friend Sub BuildVisibility(ByRef visProfile As Profile)
        'Calcula las zonas de visibilidad a lo largo del perfil desde su primer punto (observador),
        'considerando las alturas adicionales del observador y del objetivo, la curvatura terrestre
        'y el índice de refracción

        Try
            'Variables comunes
            Dim zones As Collection
            Dim ptoList As List(Of PointF) 'Colección de puntos del objeto que se llena temporalmente con cada elemento 
            Dim Zvst, Zvd As Double 'Ordenadas del observador y del punto objetivo
            Dim Zs As Double 'Ordenada del terreno corregida por curvatura
            Dim mn, ms As Double 'Pendientes hacia el objetivo y hacia el terreno
            Dim maxSlope As Double 'Máxima pendiente del terreno encontrada
            Dim maxSlopeStation, maxSlopeHeight As Double 'Coordenadas del punto de máxima pendiente
            Dim prevStation, prevZvd As Double 'Coordenadas del punto anterior
            Dim visPoint As PointF 'Punto donde cambia la visibilidad
            Dim rayList As List(Of PointF)
            Dim loopVisible As sVisibility

            Dim curvTerr As Boolean 'Revisar la curvatura terrestre
            Dim curvTerr0 As Double 'Corrección por curvatura terrestre en el punto
            Dim targetOffset As Double 'Altura adicional del objetivo
            Dim observerOffset As Double 'Altura adicional del observador
            Dim zoneState As String 'Cadena auxiliar para definir el objeto visible
            zones = New Collection
            ptoList = New List(Of PointF)
            curvTerr = My.Settings.VisEarthCurv
            curvTerr0 = 0
            observerOffset = My.Settings.VisObserverOffset
            targetOffset = My.Settings.VisTargetOffset

            'Definir primer elemento de la serie de puntos
            ' An empty pointList makes Item(0) throw. The error is logged and no zones are built.
            Zvst = visProfile.pointList.Item(0).Height + observerOffset

            'Recorrido del perfil para encontrar los segmentos de la línea de observación obstruidos y libres
            Dim j As Integer = 0
            maxSlope = -999999
            zoneState = String.Empty
            Dim prevZoneState As String = ES_LINESIGHT

            'Valor del índice de refracción según el perfil
            refractionIndex = ProfileGeometry.get_RIndex(visProfile.Name)

            For Each pControl As profPoint In visProfile.pointList
                If curvTerr Then
                    curvTerr0 = getTerrainCurvature(pControl.Station)
                Else
                    curvTerr0 = 0
                End If
                If j = 0 Then
                    ' The -1000000000 height marks a point without height. If the observer has
                    ' none, the method ends without changing m_visCollection.
                    If pControl.Height = NO_DATA Then
                        'Si el primer punto de la serie no tiene altura, terminar el cálculo
                        Exit Sub
                    End If
                    'Definir los datos correspondientes al primer punto del perfil
                    Zvd = Zvst
                    zoneState = ES_LINESIGHT
                    ' -999999 means the first point can never become the max-slope point. Since
                    ' maxSlope starts at the same value, the first real point always sets it.
                    ms = -999999
                ElseIf pControl.Height = NO_DATA Then
                    'Trabajando con un punto con valor espúreo
                    Zvd = chartPane.chartBase
                    zoneState = ES_DEPRESSION
                Else
                    'Trabajando con un punto con altura definida
                    Zs = pControl.Height - curvTerr0
                    ms = (Zs - Zvst) / pControl.Station
                    'Considerar que el punto objetivo tiene una altura adicional a partir de las propiedades
                    Zvd = Zs + targetOffset
                    mn = (Zvd - Zvst) / pControl.Station
                    ' A point is in line of sight when the slope to its target exceeds the
                    ' steepest ground slope among earlier points. maxSlope is updated only after
                    ' this test, so a point never blocks itself. Example: observer 100+2=102. A
                    ' point at station 100 with height 110 gives 0.08, which is visible, and
                    ' maxSlope becomes 0.08. At station 200 with height 112 the slope is 0.05,
                    ' which is obstructed.
                    If mn > maxSlope Then
                        zoneState = ES_LINESIGHT
                    Else
                        zoneState = ES_LINEOBSTRUCT
                    End If
                End If

                If Zvd > m_maxHeight Then m_maxHeight = Zvd

                ' Points stay in the current zone while the state repeats. A change of state
                ' closes the zone with the previous state (prevZoneState) and opens a new zone.
                If zoneState = prevZoneState Then
                    ptoList.Add(New PointF(pControl.Station, Zvd))
                Else
                    If zoneState <> ES_DEPRESSION And prevZoneState <> ES_DEPRESSION Then
                        'Encontrar el punto donde se corta la línea de observación con la línea del objetivo
                        visPoint = Intersect_or_Not(0, Zvst, maxSlopeStation, maxSlopeHeight, prevStation, prevZvd, pControl.Station, Zvd)
                        ' A crossing with X or Y equal to 0 counts as none, and Intersect_or_Not
                        ' returns (0,0) for parallel lines.
                        If visPoint.X <> 0 And visPoint.Y <> 0 Then ptoList.Add(visPoint)
                    ElseIf prevZoneState <> ES_DEPRESSION Then
                        ' Entering a no-height stretch closes the zone at the previous station on
                        ' chartBase, so the new zone starts from the base.
                        visPoint = New PointF(prevStation, chartPane.chartBase)
                    ElseIf zoneState <> ES_DEPRESSION Then
                        ptoList.Add(New PointF(pControl.Station, chartPane.chartBase))
                        visPoint = Nothing
                    End If

                    'Cerrar el tramo anterior
                    loopVisible.pList = ptoList
                    rayList = New List(Of PointF)
                    If zoneState <> ES_DEPRESSION And prevZoneState <> ES_DEPRESSION Then
                        ' vList holds the sight ray drawn with the zone. For a visible zone it
                        ' runs from the observer to the max-slope point. For an obstructed zone it
                        ' runs from the max-slope point to the crossing. Zones touching a
                        ' no-height stretch get an empty list.
                        If prevZoneState = ES_LINESIGHT Then
                            rayList.Add(New PointF(0, Zvst))
                            rayList.Add(New PointF(maxSlopeStation, maxSlopeHeight))
                        ElseIf prevZoneState = ES_LINEOBSTRUCT Then
                            rayList.Add(New PointF(maxSlopeStation, maxSlopeHeight))
                            rayList.Add(visPoint)
                        End If
                    End If
                    loopVisible.vList = rayList
                    loopVisible.Description = prevZoneState
                    zones.Add(loopVisible)

                    'Iniciar el tramo siguiente
                    ptoList = New List(Of PointF)
                    ' PointF.Empty is (0,0), so a missing or Nothing crossing is not copied into
                    ' the new zone.
                    If visPoint <> PointF.Empty Then ptoList.Add(visPoint)
                    ptoList.Add(New PointF(pControl.Station, Zvd))
                End If

                ' prevZoneState must be updated after the zone is closed, because the closed zone takes
                ' its description from it.
                prevZoneState = zoneState
                prevStation = pControl.Station
                prevZvd = Zvd
                If ms > maxSlope Then
                    maxSlope = ms
                    maxSlopeStation = pControl.Station
                    maxSlopeHeight = Zs
                End If
                j += 1
            Next

            'Crear el objeto sVisibility del último tramo
            Dim sVisible As New sVisibility
            sVisible.pList = ptoList
            ' The last zone gets a sight ray only when it is obstructed and a non-zero crossing
            ' was found during the loop.
            If zoneState = ES_LINEOBSTRUCT Then
                If visPoint.X <> 0 And visPoint.Y <> 0 Then
                    Dim finalList As New List(Of PointF)
                    finalList.Add(New PointF(maxSlopeStation, maxSlopeHeight))
                    finalList.Add(visPoint)
                    sVisible.vList = finalList
                End If
            End If
            sVisible.Description = zoneState
            zones.Add(sVisible)

            m_visCollection = zones

            ' The visibility symbology is created once with random colours and kept for later
            ' calls, so colours stay stable between recalculations.
            If m_visSymbology Is Nothing Then
                Dim symbLine As New BaseLine(StyleParsingModule.GetRandomColor, 1, True)
                Dim symbFill As New Fill(StyleParsingModule.GetRandomColor)

                'Configurar un valor por omisión para la simbología
                Dim vSymbol As New Symbol(symbolType.Circle, StyleParsingModule.GetRandomColor)
                vSymbol.Size = 4
                vSymbol.Border = New BaseLine(Color.Black, 1, True)
                vSymbol.Fill = New Fill(StyleParsingModule.GetRandomColor, StyleParsingModule.GetRandomColor, fillType.Solid)
                vSymbol.pointVisible = 7
                vSymbol.labelFont = New Font("Arial", 8)
                vSymbol.labelColor = Color.Red
                vSymbol.labelBackground = Color.Azure
                vSymbol.labelBorder = Color.Blue
                vSymbol.labelPrecision = 1
                vSymbol.labelBackDisplay = True
                vSymbol.labelVisible = 7
                vSymbol.Vertical = New BaseLine(Color.Blue, 1, True)
                vSymbol.verticalVisible = 7

                Dim vSym As New profileSymbology("AreasVisibilidad", symbLine, symbFill)
                vSym.Type = "AreasVisibilidad"
                vSym.symbol = vSymbol
                vSym.visible = True
                vSym.labelPoints = False
                m_visSymbology = vSym
            End If

            'Redibujar la pane
            Me.Refresh()

        Catch ex As Exception
            'Escribir log de errores
            Dim pError As String = ES_MWARNING & ex.Message & ET_GetVerString()
            Dim pFunction As String = Me.Name & ES_TERRAFUNCTION
            ET_WriteLogEntry(pError, pFunction, False)
        End Try

    End Sub

    ''' <summary>
    ''' Returns the height drop for a given distance, or 0 when refractionIndex is 0 or an exception
    ''' is logged. The result is (1 − kRef)·d² / (12740000·refractionIndex), optionally multiplied
    ''' by VisRadioValue. Example: d 10000, index 1, kRef 0.13, no radio factor gives
    ''' 0.87·1e8/12740000 ≈ 6.83.
    ''' </summary>
    Private Function getTerrainCurvature(ByVal distance As Double) As Double

        Try
            Dim applyRefraction As Boolean
            Dim refractionValue As Double
            Dim applyRadius As Boolean
            Dim radiusValue As Double
            Dim curvatureDivisor As Double
            Dim kRef As Double
            applyRefraction = My.Settings.VisRefraction : refractionValue = My.Settings.VisRefractionValue
            applyRadius = My.Settings.VisRadio : radiusValue = My.Settings.VisRadioValue
            'Si no hay índice no se aplica corrección
            If refractionIndex <> 0 Then
                curvatureDivisor = 12740000 * refractionIndex
                If applyRefraction Then
                    kRef = refractionValue
                Else
                    ' With refraction turned off, the whole curvature drop is applied.
                    kRef = 0
                End If
                If applyRadius Then
                    curvatureDivisor = curvatureDivisor * radiusValue
                End If
                Return (1 - kRef) * distance * distance / curvatureDivisor
            Else
                Return 0
            End If

        Catch ex As Exception
            'Escribir log de errores
            Dim pError As String = ES_MWARNING & ex.Message & ET_GetVerString()
            Dim pFunction As String = Me.Name & ES_TERRAFUNCTION
            ET_WriteLogEntry(pError, pFunction, False)
            Return 0
        End Try

    End Function

    ''' <summary>
    ''' The legend icon of a series: a 16×16 picture of its symbology (a marker for points, a bar
    ''' for bars, otherwise its fill under its line). A name without symbology gives a blank icon.
    ''' </summary>
    Public Function createProfileImage(ByVal name As String) As Bitmap
        Dim img As New Bitmap(16, 16)
        If ColSymbology Is Nothing OrElse Not ColSymbology.Contains(name) Then Return img
        Dim sym As profileSymbology = CType(ColSymbology.Item(name), profileSymbology)
        Using g As Graphics = Graphics.FromImage(img)
            g.SmoothingMode = SmoothingMode.AntiAlias
            Dim pts() As PointF = {New PointF(1, 11), New PointF(5, 5), New PointF(10, 9), New PointF(15, 3)}
            If sym.Type = "Puntos" AndAlso sym.symbol IsNot Nothing Then
                sym.symbol.DrawMarker(g, New PointF(8, 8), sym.symbol.Type, 8, sym.symbol.Fill.pColor, sym.symbol.Border.color)
            ElseIf sym.Type = "Barras" Then
                sym.fill.Draw(g, New RectangleF(5, 2, 6, 13))
                sym.line.Draw(g, New RectangleF(5, 2, 6, 13))
            Else
                Dim area As New GraphicsPath
                area.AddLines(pts)
                area.AddLines(New PointF() {New PointF(15, 15), New PointF(1, 15)})
                If sym.Type = "Polilínea" Then sym.fill.Draw(g, area)
                Dim line As New GraphicsPath
                line.AddLines(pts)
                sym.line.Draw(g, line)
            End If
        End Using
        Return img
    End Function

    ''' <summary>
    ''' Solves the two line equations by Cramer's rule; the lines are infinite, not segments.
    ''' Example: lines through (0,0)-(10,10) and (0,10)-(10,0) give fg −200 and the point (5,5).
    ''' Parallel lines return Nothing, which is (0,0), and callers treat that as no crossing. The
    ''' result is single precision.
    ''' </summary>
    Private Function Intersect_or_Not(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByVal x3 As Double, ByVal y3 As Double, ByVal x4 As Double, ByVal y4 As Double) As PointF
        'Calcula el punto de corte entre la recta que pasa por (x1, y1) y (x2, y2)
        'y la recta que pasa por (x3, y3) y (x4, y4).
        'Si las rectas son paralelas retorna un punto vacío.

        Try
            Dim ab As Double = y2 - y1
            Dim cd As Double
            Dim bc As Double = x1 - x2 ' X1 – X2
            Dim gh As Double
            Dim ef As Double = ab * x1 + bc * y1
            cd = y4 - y3 ' Y4 – Y3
            gh = x3 - x4 ' X3 – X4
            Dim hi As Double = cd * x3 + gh * y3
            Dim fg As Double = ab * gh - cd * bc
            If fg <> 0 Then
                'Solución del sistema ab*x + bc*y = ef 
                '                     cd*x + gh*y = hi
                Dim eDet As Double = (gh * ef - bc * hi) / fg
                Dim gDet As Double = (ab * hi - cd * ef) / fg
                Return New PointF(eDet, gDet)
            Else
                Return Nothing
            End If

        Catch ex As Exception
            'Escribir log de errores
            Dim pError As String = ES_MWARNING & ex.Message & ET_GetVerString()
            Dim pFunction As String = Me.Name & ES_TERRAFUNCTION
            ET_WriteLogEntry(pError, pFunction, False)
            Return Nothing
        End Try

    End Function

End Class
End Namespace
