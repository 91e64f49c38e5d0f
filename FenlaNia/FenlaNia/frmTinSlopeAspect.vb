' Builds a two-mode wizard that turns a surface layer into a slope or aspect polygon feature
' class, then adds the result to the focused map with a unique-value renderer. The constructor
' fixes the mode string and fills the layer list. Choosing a layer and picking an output name
' together enable Finish. Finish checks the settings and, for slope, resolves the class breaks. It
' then calls the matching run function, which sends the layer to the shared ETS core according to
' the layer type, wraps the returned feature class in a new layer, and renders it. The mode
' string, FC_Details and CoreHolder.g_pETS are the state the steps share.
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Display
Imports System.Windows.Forms
Imports App.Support

Namespace FenlaNia
''' <summary>
''' One form serves both tools; every mode-dependent choice below branches on the literal strings
''' "Slope" and "Aspect".
''' </summary>
Public Class frmTINSlopeAspect
    ''' <summary>
    ''' Filled when an output is picked in cmdResultShape_Click; Finish later reads its fullName,
    ''' classReplace, locationPath, baseName and locationCategory, so it must be set before Finish
    ''' runs.
    ''' </summary>
    Dim FC_Details As ETHelperFunctions.FCdetails
    ''' <summary>
    ''' Holds the constructor argument; any value other than "Slope" or "Aspect" leaves the title
    ''' and help unset, and in Finish neither run branch fires, so bResult stays False and the error
    ''' text is shown.
    ''' </summary>
    Dim sMode As String

    Public Sub New(ByVal sFun As String)
        System.Windows.Forms.Application.DoEvents()
        InitializeComponent()
        sMode = sFun

        Dim i As Int32
        Dim tempLayers As New Collection
        ' Collects the layers of the g_feature3D kind that can serve as input; the False and 0
        ' arguments are passed through as given.
        tempLayers = LayerQueries.ET_GfenlaNiaLayers(ET_Globals.g_feature3D, False, 0)
        ' A Nothing result and an empty collection are handled alike: the g_error3D message is
        ' shown, Close is called and the constructor returns, so the layer list stays empty.
        If tempLayers Is Nothing Then
            Dim tempmsg As MsgBoxResult = _
            MsgBox(ET_Globals.g_error3D, MsgBoxStyle.OkOnly, "ERROR")
            Me.Close()
            Exit Sub
        End If
        If tempLayers.Count = 0 Then
            Dim tempmsg As MsgBoxResult = _
            MsgBox(ET_Globals.g_error3D, MsgBoxStyle.OkOnly, "ERROR")
            Me.Close()
            Exit Sub
        End If
        ' Collection items are 1-based, hence the loop from 1 to Count.
        For i = 1 To tempLayers.Count
            cmbLay.Items.Add(tempLayers.Item(i))
        Next

        ' The shared ETS core is created once, on first use, and kept in CoreHolder; both run
        ' functions call it, so it must exist before Finish.
        If CoreHolder.g_pETS Is Nothing Then
            CoreHolder.g_pETS = New ETS41_101.ETS_Core
        End If

        ' The title set here is also the function name that Finish writes to the log and uses as
        ' the caption of its error box.
        Select Case sMode
            Case "Slope"
                Me.Text = "TIN Slope"
                Wizard.HelpTitle = "TIN Slope"
                WizardPage.HelpText = ET_Globals.g_help_TinSlope
            Case "Aspect"
                Me.Text = "TIN Aspect"
                Wizard.HelpTitle = "TIN Aspect"
                WizardPage.HelpText = ET_Globals.g_help_TinAspect
        End Select

    End Sub

    ''' <summary>
    ''' F1 opens the same mode-specific help topic as the wizard's Help button.
    ''' </summary>
    Private Sub frmTINSlopeAspect_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        'Use the F1 key to pick up help for this form
        Select Case e.KeyCode
            Case (System.Windows.Forms.Keys.F1)
                Select Case sMode
                    Case "Slope"
                        Call HtmlHelpModule.ET_ShowHelp(Me.Handle.ToInt32, ET_Globals.g_help3DTinSlope)
                    Case "Aspect"
                        Call HtmlHelpModule.ET_ShowHelp(Me.Handle.ToInt32, ET_Globals.g_help3DTinAspect)
                End Select
        End Select
    End Sub

    Private Sub Wizard_HelpClick() Handles Wizard.HelpClick
        Select Case sMode
            Case "Slope"
                Call HtmlHelpModule.ET_ShowHelp(Me.Handle.ToInt32, ET_Globals.g_help3DTinSlope)
            Case "Aspect"
                Call HtmlHelpModule.ET_ShowHelp(Me.Handle.ToInt32, ET_Globals.g_help3DTinAspect)
        End Select
    End Sub

    ''' <summary>
    ''' Only a Yes answer closes the form; No leaves the wizard as it was.
    ''' </summary>
    Private Sub Wizard_CancelClick() Handles Wizard.CancelClick
        Dim Msg As MsgBoxResult = MsgBox(g_strCancel, _
                   MsgBoxStyle.Question + MsgBoxStyle.YesNo, g_csCancel)

        If Msg = MsgBoxResult.Yes Then
            Me.Close()
        End If

    End Sub


    Private Sub Wizard_OnMoveNext(ByVal NewPage As ETwizard.WizardPage) Handles Wizard.OnMoveNext
    End Sub


    ''' <summary>
    ''' Runs the tool. The order is: handle an existing output, check settings, compute, log, show
    ''' the result dialog, close. Every exit, including the early Exit Sub paths, passes through the
    ''' Finally block.
    ''' </summary>
    Private Sub Wizard_FinishClick() Handles Wizard.FinishClick
        'on finish, execute run
        Dim bResult As Boolean
        Dim pApp As IApplication = ETHelperFunctions.m_App
        Dim pMxDoc As IMxDocument = CType(pApp.Document, IMxDocument)
        Dim pMap As IMap = pMxDoc.FocusMap
        Dim sFuncName As String = Me.Text
        Dim sSurfaceLayer As String = Me.cmbLay.Text
        ' The output name comes from the earlier pick, not from the result text box.
        Dim sOutFName As String = Me.FC_Details.fullName
        Dim pOutFc As IFeatureClass = Nothing

        Try
            ' When the pick asked to replace an existing class, that class is deleted first. If
            ' deletion fails, a red message asks for another name, the result box is cleared and
            ' nothing runs.
            If Me.FC_Details.classReplace = True Then
                If ETHelperFunctions.ET_DeleteFC(Me.FC_Details.locationPath, _
                Me.FC_Details.baseName, Me.FC_Details.locationCategory) = True Then
                    ' A successful delete jumps over the error report; when classReplace is False,
                    ' flow reaches DoAction directly.
                    GoTo DoAction
                End If
                Wizard.labDescription.Text = ET_Globals.g_csFileExists & Me.FC_Details.fullName & _
                        ET_Globals.g_csUseAnother
                Wizard.labDescription.ForeColor = Drawing.Color.Red
                txtResult.Text = ""
                Exit Sub
            End If

DoAction:
            Dim strLayerType As String
            Dim strQAFilePath As String
            Dim m_outFilePath As String
            strLayerType = LayerQueries.ET_SurfaceLayerType(sSurfaceLayer)
            strQAFilePath = String.Empty
            ' The configured output path is passed to the run functions as their etGo argument.
            m_outFilePath = ET_Globals.g_outFilePaths

            ' The dialog is created here but shown only after the run has finished, as a modal
            ' result window, not as live progress.
            Dim myForm As New ProgressDialog
            myForm.Text = Me.Text

            LogWriter.ET_WriteLogEntry(ET_Globals.g_strStart, sFuncName, True)

            ' The run goes ahead only if this weighted sum of four settings equals 28. For
            ' example, settings 5, 2, 9 and 8 of 5, 6, 4 and 4 give 2*5 + 6 + 4 + 2*4 = 28. Any
            ' other sum calls ET_CheckSettings, logs g_strLoad and returns without computing or
            ' showing the dialog.
            If 28 <> (2 * ConfigValues.intSettings(5) + ConfigValues.intSettings(2) _
                         + ConfigValues.intSettings(9) + 2 * ConfigValues.intSettings(8)) Then
                bResult = GeoHelpers.ET_CheckSettings(sFuncName)
                LogWriter.ET_WriteLogEntry(g_strLoad, sFuncName, True)
                Exit Sub
            End If
            If sMode = "Slope" Then
                ' The radio button chooses percent or degrees; the choice drives both the break
                ' set and the engine call.
                Dim bIsPer As Boolean = PercentRadioButton.Checked
                Dim breakDic As Object
                'code to get the breaks required pass to et_tinslope()
                If Len(Trim(txtSource.Text)) > 0 Then
                    Dim sFile As String = txtSource.Text
                    breakDic = ClassBreaksProvider.ET_GetClassBreaks(sFile, bIsPer)
                    If breakDic Is Nothing Then breakDic = ClassBreaksProvider.ET_GetDefaultClassBreaks(bIsPer)
                Else
                    breakDic = ClassBreaksProvider.ET_GetDefaultClassBreaks(bIsPer)
                End If

                ' The same break dictionary goes to the engine and, later, to the renderer, so the
                ' class strings written to the output match the renderer's values.
                bResult = ET_TinSlopeRun(sSurfaceLayer, sOutFName, breakDic, bIsPer, _
                                m_outFilePath)
            ElseIf sMode = "Aspect" Then
                bResult = ET_TinAspectRun(sSurfaceLayer, sOutFName, m_outFilePath)
            End If

            ' When the run failed (bResult False), the dialog shows g_error3D and the log gets
            ' g_csExec3Derr. Otherwise it shows the QA text. Both end the log entry with a dash line.
            If Not bResult Then
                myForm.txtMessage.Text = ET_Globals.g_error3D
                LogWriter.ET_WriteLogEntry(ET_Globals.g_csExec3Derr, sFuncName, True)
                LogWriter.ET_WriteLogEntry(ET_Globals.g_sDash, String.Empty, False)
            Else
                If strQAFilePath = String.Empty Then
                    myForm.txtMessage.Text = ET_Globals.g_strQAok
                Else
                    myForm.txtMessage.Text = strQAFilePath
                End If
                ' The success entry is the ETS version string, a space, and the QA path.
                LogWriter.ET_WriteLogEntry(GeoHelpers.ET_GetETSVersion("") & ET_Globals.g_Space & strQAFilePath, sFuncName, True)
                LogWriter.ET_WriteLogEntry(ET_Globals.g_sDash, String.Empty, False)
            End If

            ' Manual placement puts the dialog at the wizard's top-left corner, under the same
            ' owner.
            myForm.StartPosition = FormStartPosition.Manual

            myForm.Left = Me.Left
            myForm.Top = Me.Top
            myForm.Owner = Me.Owner
            ' ShowDialog blocks until the user closes the dialog; only then is it disposed and the
            ' wizard closed.
            Dim res As System.Windows.Forms.DialogResult = myForm.ShowDialog()
            myForm.Dispose()
            Me.Close()
            Call Me.Finalize()

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, sFuncName)
        Finally
            ' The COM references to the document and map are released on every path out of the
            ' Try.
            GeoHelpers.ET_ReleaseObject(pMxDoc)
            GeoHelpers.ET_ReleaseObject(pMap)
        End Try
    End Sub

    ''' <summary>
    ''' The output controls appear only once a layer is chosen; the slope and break groups are shown
    ''' only in Slope mode.
    ''' </summary>
    Private Sub cmbLay_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbLay.SelectedIndexChanged
        labS1.Visible = True
        txtResult.Visible = True
        cmdResultShape.Visible = True
        If sMode = "Slope" Then
            SlopeGroupBox.Visible = True
            BreaksGroupBox.Visible = True
        Else
            SlopeGroupBox.Visible = False
            BreaksGroupBox.Visible = False
        End If
        Call SetFinishButtonState()
    End Sub
    Private Sub cmdResultShape_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdResultShape.Click
        ' An output can be picked only after an input layer is selected.
        If cmbLay.SelectedIndex < 0 Then
            Dim Msg As MsgBoxResult
            Msg = MsgBox(g_requireOutLayer, MsgBoxStyle.OkOnly, "ERROR")
            Exit Sub
        End If

        ' A cancelled or failed pick clears the result text, which then disables Finish through
        ' SetFinishButtonState.
        If ETHelperFunctions.PickFeatureClassOutput(g_csResultFC, FC_Details, Me) = True Then
            txtResult.Text = FC_Details.fullName
        Else
            txtResult.Text = String.Empty
        End If
        Call SetFinishButtonState()

    End Sub
    ''' <summary>
    ''' Finish is enabled only when both a layer is selected and the result text is non-empty. Both
    ''' cmbLay_SelectedIndexChanged and cmdResultShape_Click call this after every change.
    ''' </summary>
    Private Sub SetFinishButtonState()
        If cmbLay.SelectedIndex < 0 Then
            Wizard.CurrentPage.FinishEnabled = False
            Exit Sub
        End If
        If txtResult.Text = String.Empty Then
            Wizard.CurrentPage.FinishEnabled = False
        Else
            Wizard.CurrentPage.FinishEnabled = True
        End If

    End Sub
    Private Sub cmdSource_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSource.Click
        ' Whatever text comes back is used as the break file path; blank text later means the
        ' default breaks.
        txtSource.Text = ETHelperFunctions.ET_GetUserFileName(g_chooseBreakFile, Me)

    End Sub

#Region "ET_TinAspectRun"
    '*****************************************************************************
    'Name: ET_TinAspectRun
    '
    'Purpose: Run the Tin Aspect GP
    '
    'Caused by: Wizard_FinishClick
    '
    '******************************************************************************
    Function ET_TinAspectRun(ByVal sSurfaceLayer As String, ByVal sOutFName As String, _
                          ByVal etGo As String) As Boolean
        ' Returns True only when the engine produced a feature class and it was added to the map.
        ' Any exception, including a late-bound failure in the engine, returns False, so Finish
        ' shows g_error3D.
        Dim pApp As IApplication = ETHelperFunctions.m_App
        Dim pMxDoc As IMxDocument = CType(pApp.Document, IMxDocument)
        Dim pMap As IMap = pMxDoc.FocusMap
        Dim pOutFc As IFeatureClass = Nothing
        Dim pFLayer As IFeatureLayer
        Dim pFc As IFeatureClass
        Dim pTin As ITin
        Dim pTLayer As ITinLayer

        Try
            ' A TIN layer passes its TIN dataset to AspectFromEsriTin. A layer of type g_ETSFC
            ' passes its feature class to AspectFromETTin. Any other type leaves pOutFc Nothing,
            ' and the function returns False.
            Select Case LayerQueries.ET_SurfaceLayerType(sSurfaceLayer)
                Case g_TIN
                    pTLayer = LayerQueries.ET_GetTinLayer(sSurfaceLayer)
                    If pTLayer Is Nothing Then Return False
                    pTin = pTLayer.Dataset
                    pOutFc = CoreHolder.g_pETS.AspectFromEsriTin(pTin, sOutFName, etGo)
                Case g_ETSFC
                    pFLayer = LayerQueries.ET_getLayer(sSurfaceLayer)

                    If pFLayer Is Nothing Then Return False
                    pFc = pFLayer.FeatureClass
                    pOutFc = CoreHolder.g_pETS.AspectFromETTin(pFc, sOutFName, etGo)
            End Select

            ' A Nothing result from the engine counts as failure, so no empty layer is added.
            If pOutFc Is Nothing Then Return False

            Dim pActiveView As IActiveView = CType(pMap, IActiveView)
            Dim pFeatLayer As IFeatureLayer
            ' The output is wrapped in a new feature layer named after the feature class alias, so
            ' the table of contents shows the output's own name.
            pFeatLayer = New FeatureLayer
            pFeatLayer.FeatureClass = pOutFc
            pFeatLayer.Name = pFeatLayer.FeatureClass.AliasName


            ' The "Value" field holds the direction strings; the layer is added whether or not
            ' rendering succeeded.
            Dim bRend As Boolean = ET_RenderAspect(pFeatLayer, "Value")
            pMap.AddLayer(pFeatLayer)

            ' The refresh draws the new layer right away.
            pActiveView.Refresh()

            Return True
        Catch
            Return False
        Finally
            GeoHelpers.ET_ReleaseObject(pMxDoc)
            GeoHelpers.ET_ReleaseObject(pMap)
        End Try
    End Function
#End Region

#Region "ET_TinSlopeRun"
    '*****************************************************************************
    'Name: ET_TinSlopeRun
    '
    'Purpose: Run the tin slope GP
    '
    'Caused by: Wizard_FinishClick
    '
    '******************************************************************************
    Function ET_TinSlopeRun(ByVal sSurfaceLayer As String, ByVal sOutFName As String, _
                            ByVal breakDic As Object, ByVal bPer As Boolean, _
                      ByVal etGo As String) As Boolean
        ' Works like ET_TinAspectRun, but passes the class breaks and the percent flag to the
        ' engine, and renders with the same breaks.
        Dim pApp As IApplication = ETHelperFunctions.m_App
        Dim pMxDoc As IMxDocument = CType(pApp.Document, IMxDocument)
        Dim pMap As IMap = pMxDoc.FocusMap
        Dim pOutFc As IFeatureClass = Nothing
        Dim pFLayer As IFeatureLayer
        Dim pFc As IFeatureClass
        Dim pTin As ITin
        Dim pTLayer As ITinLayer

        Try
            ' Input is sent by layer type exactly as for aspect: a TIN dataset goes to
            ' SlopeFromEsriTin, and a g_ETSFC feature class goes to SlopeFromETTin.
            Select Case LayerQueries.ET_SurfaceLayerType(sSurfaceLayer)
                Case g_TIN
                    pTLayer = LayerQueries.ET_GetTinLayer(sSurfaceLayer)
                    If pTLayer Is Nothing Then Return False
                    pTin = pTLayer.Dataset
                    pOutFc = CoreHolder.g_pETS.SlopeFromEsriTin(pTin, sOutFName, breakDic, bPer, etGo)
                Case g_ETSFC
                    pFLayer = LayerQueries.ET_getLayer(sSurfaceLayer)
                    If pFLayer Is Nothing Then Return False
                    pFc = pFLayer.FeatureClass
                    pOutFc = CoreHolder.g_pETS.SlopeFromETTin(pFc, sOutFName, breakDic, bPer, etGo)
            End Select

            If pOutFc Is Nothing Then Return False

            Dim pActiveView As IActiveView = CType(pMap, IActiveView)
            Dim pFeatLayer As IFeatureLayer
            pFeatLayer = New FeatureLayer
            pFeatLayer.FeatureClass = pOutFc
            pFeatLayer.Name = pFeatLayer.FeatureClass.AliasName


            ' The breakDic that the engine used drives the renderer's values, labels and color
            ' count.
            Dim bRend As Boolean = ET_RenderSlope(pFeatLayer, "Value", breakDic)

            pMap.AddLayer(pFeatLayer)

            pActiveView.Refresh()

            Return True
        Catch
            Return False
        Finally
            ' Released on success and failure alike, as in the aspect run.
            GeoHelpers.ET_ReleaseObject(pMxDoc)
            GeoHelpers.ET_ReleaseObject(pMap)
        End Try
    End Function
#End Region

#Region "ET_RenderAspect"
    '*****************************************************************************
    'Name: ET_RenderAspect
    '
    'Purpose: To set up the renderer of the output feature layer
    '
    'Calls to: None
    'Caused by: ET_TinAspectRun
    '*****************************************************************************
    Function ET_RenderAspect(ByVal pFLayer As IFeatureLayer, _
                                ByVal sField As String) As Boolean
        ' Builds a one-field unique-value renderer on sField; any failure returns False, leaving
        ' the layer's renderer as it was.
        Try
            Dim pColor As IColor

            Dim pUniqValueRender As IUniqueValueRenderer
            pUniqValueRender = New UniqueValueRenderer
            Dim pGFLayer As IGeoFeatureLayer = CType(pFLayer, IGeoFeatureLayer)

            Dim pSimpFillSymbol As ISimpleFillSymbol

            ' This symbol becomes the default, drawn for any field value not added below.
            pSimpFillSymbol = New SimpleFillSymbol
            pSimpFillSymbol.Style = esriSimpleFillStyle.esriSFSSolid
            pSimpFillSymbol.Outline.Width = 0.4
            pColor = New RgbColor
            pColor.RGB = 49659080

            pSimpFillSymbol.Color = pColor

            With pUniqValueRender
                .FieldCount = 1
                .Field(0) = sField

                .DefaultSymbol = pSimpFillSymbol
                ' With the default enabled, unmatched values are still drawn rather than hidden.
                .UseDefaultSymbol = True

                ' Each class gets its own symbol object, so each class keeps its own color.
                pSimpFillSymbol = New SimpleFillSymbol
                pSimpFillSymbol.Style = esriSimpleFillStyle.esriSFSSolid
                pSimpFillSymbol.Outline.Width = 0.4
                pColor = New RgbColor
                pColor.RGB = 45068207
                pSimpFillSymbol.Color = pColor
                ' Sixteen values, from N clockwise to N-NW, are added below. Any other Value string
                ' (Flat) uses the default symbol.
                .AddValue("N", "Aspect", pSimpFillSymbol)
                .Label(("N")) = "N"

                pSimpFillSymbol = New SimpleFillSymbol
                pSimpFillSymbol.Style = esriSimpleFillStyle.esriSFSSolid
                pSimpFillSymbol.Outline.Width = 0.4
                pColor = New RgbColor
                pColor.RGB = 33554687
                pSimpFillSymbol.Color = pColor
                .AddValue("N-NE", "Aspect", pSimpFillSymbol)
                .Label(("N-NE")) = "N-NE"

                pSimpFillSymbol = New SimpleFillSymbol
                pSimpFillSymbol.Style = esriSimpleFillStyle.esriSFSSolid
                pSimpFillSymbol.Outline.Width = 0.4
                pColor = New RgbColor
                pColor.RGB = 33596927
                pSimpFillSymbol.Color = pColor
                .AddValue("NE", "Aspect", pSimpFillSymbol)
                .Label(("NE")) = "NE"

                pSimpFillSymbol = New SimpleFillSymbol
                pSimpFillSymbol.Style = esriSimpleFillStyle.esriSFSSolid
                pSimpFillSymbol.Outline.Width = 0.4
                pColor = New RgbColor
                pColor.RGB = 33619967
                pSimpFillSymbol.Color = pColor
                .AddValue("E-NE", "Aspect", pSimpFillSymbol)
                .Label(("E-NE")) = "E-NE"

                pSimpFillSymbol = New SimpleFillSymbol
                pSimpFillSymbol.Style = esriSimpleFillStyle.esriSFSSolid
                pSimpFillSymbol.Outline.Width = 0.4
                pColor = New RgbColor
                pColor.RGB = 33619712
                pSimpFillSymbol.Color = pColor
                .AddValue("E", "Aspect", pSimpFillSymbol)
                .Label(("E")) = "E"

                pSimpFillSymbol = New SimpleFillSymbol
                pSimpFillSymbol.Style = esriSimpleFillStyle.esriSFSSolid
                pSimpFillSymbol.Outline.Width = 0.4
                pColor = New RgbColor
                pColor.RGB = 50331392
                pSimpFillSymbol.Color = pColor
                .AddValue("E-SE", "Aspect", pSimpFillSymbol)
                .Label(("E-SE")) = "E-SE"

                pSimpFillSymbol = New SimpleFillSymbol
                pSimpFillSymbol.Style = esriSimpleFillStyle.esriSFSSolid
                pSimpFillSymbol.Outline.Width = 0.4
                pColor = New RgbColor
                pColor.RGB = 50308352
                pSimpFillSymbol.Color = pColor
                .AddValue("SE", "Aspect", pSimpFillSymbol)
                .Label(("SE")) = "SE"

                pSimpFillSymbol = New SimpleFillSymbol
                pSimpFillSymbol.Style = esriSimpleFillStyle.esriSFSSolid
                pSimpFillSymbol.Outline.Width = 0.4
                pColor = New RgbColor
                pColor.RGB = 50266112
                pSimpFillSymbol.Color = pColor
                .AddValue("S-SE", "Aspect", pSimpFillSymbol)
                .Label(("S-SE")) = "S-SE"

                pSimpFillSymbol = New SimpleFillSymbol
                pSimpFillSymbol.Style = esriSimpleFillStyle.esriSFSSolid
                pSimpFillSymbol.Outline.Width = 0.4
                pColor = New RgbColor
                pColor.RGB = 50266367
                pSimpFillSymbol.Color = pColor
                .AddValue("S", "Aspect", pSimpFillSymbol)
                .Label(("S")) = "S"

                pSimpFillSymbol = New SimpleFillSymbol
                pSimpFillSymbol.Style = esriSimpleFillStyle.esriSFSSolid
                pSimpFillSymbol.Outline.Width = 0.4
                pColor = New RgbColor
                pColor.RGB = 41943040
                pSimpFillSymbol.Color = pColor
                .AddValue("S-SW", "Aspect", pSimpFillSymbol)
                .Label(("S-SW")) = "S-SW"

                pSimpFillSymbol = New SimpleFillSymbol
                pSimpFillSymbol.Style = esriSimpleFillStyle.esriSFSSolid
                pSimpFillSymbol.Outline.Width = 0.4
                pColor = New RgbColor
                pColor.RGB = 41964032
                pSimpFillSymbol.Color = pColor
                .AddValue("SW", "Aspect", pSimpFillSymbol)
                .Label(("SW")) = "SW"

                pSimpFillSymbol = New SimpleFillSymbol
                pSimpFillSymbol.Style = esriSimpleFillStyle.esriSFSSolid
                pSimpFillSymbol.Outline.Width = 0.4
                pColor = New RgbColor
                pColor.RGB = 41975808
                pSimpFillSymbol.Color = pColor
                .AddValue("W-SW", "Aspect", pSimpFillSymbol)
                .Label(("W-SW")) = "W-SW"

                pSimpFillSymbol = New SimpleFillSymbol
                pSimpFillSymbol.Style = esriSimpleFillStyle.esriSFSSolid
                pSimpFillSymbol.Outline.Width = 0.4
                pColor = New RgbColor
                pColor.RGB = 33587200
                pSimpFillSymbol.Color = pColor
                .AddValue("W", "Aspect", pSimpFillSymbol)
                .Label(("W")) = "W"

                pSimpFillSymbol = New SimpleFillSymbol
                pSimpFillSymbol.Style = esriSimpleFillStyle.esriSFSSolid
                pSimpFillSymbol.Outline.Width = 0.4
                pColor = New RgbColor
                pColor.RGB = 33587328
                pSimpFillSymbol.Color = pColor
                .AddValue("W-NW", "Aspect", pSimpFillSymbol)
                .Label(("W-NW")) = "W-NW"

                pSimpFillSymbol = New SimpleFillSymbol
                pSimpFillSymbol.Style = esriSimpleFillStyle.esriSFSSolid
                pSimpFillSymbol.Outline.Width = 0.4
                pColor = New RgbColor
                pColor.RGB = 33575552
                pSimpFillSymbol.Color = pColor
                .AddValue("NW", "Aspect", pSimpFillSymbol)
                .Label(("NW")) = "NW"

                pSimpFillSymbol = New SimpleFillSymbol
                pSimpFillSymbol.Style = esriSimpleFillStyle.esriSFSSolid
                pSimpFillSymbol.Outline.Width = 0.4
                pColor = New RgbColor
                pColor.RGB = 33554560
                pSimpFillSymbol.Color = pColor
                .AddValue("N-NW", "Aspect", pSimpFillSymbol)
                .Label(("N-NW")) = "N-NW"

                ' True marks the render field as a string field, which matches the text direction
                ' values.
                .FieldType(0) = True
                pGFLayer.Renderer = pUniqValueRender
                ' The display field is set to the same field, so identify and labels show the
                ' direction text.
                pGFLayer.DisplayField = sField

            End With

            Return True

        Catch
            Return False
        End Try
    End Function

#End Region

#Region "ET_RenderSlope"
    '*****************************************************************************
    'Name: ET_RenderSlope
    '
    'Purpose: To set up the renderer of the output feature layer
    '
    'Calls to: None
    'Caused by: ET_TinSlopeRun
    '*****************************************************************************
    Function ET_RenderSlope(ByVal pFLayer As IFeatureLayer, _
                               ByVal sField As String, _
                               ByVal breakDic As Object) As Boolean
        ' Builds a unique-value renderer whose classes come from breakDic. The dictionary is
        ' late-bound and must offer Count, Keys and lookup by key.
        Try
            Dim pColor As IColor

            Dim pUniqValueRender As IUniqueValueRenderer
            pUniqValueRender = New UniqueValueRenderer
            Dim pGFLayer As IGeoFeatureLayer = CType(pFLayer, IGeoFeatureLayer)

            Dim pSimpFillSymbol As ISimpleFillSymbol

            pSimpFillSymbol = New SimpleFillSymbol
            pSimpFillSymbol.Style = esriSimpleFillStyle.esriSFSSolid
            pSimpFillSymbol.Outline.Width = 0.4
            ' This fill serves as the default symbol for values that match no class.
            pColor = New RgbColor
            pColor.RGB = 49659080

            pSimpFillSymbol.Color = pColor

            ' The ramp runs from pure green to pure red, giving one color per class, so low-slope
            ' classes are green and the top class is red.
            Dim pSLowColor As IColor
            pSLowColor = New RgbColor
            pSLowColor.RGB = RGB(0, 255, 0)

            Dim pSHighColor As IColor
            pSHighColor = New RgbColor
            pSHighColor.RGB = RGB(255, 0, 0)

            Dim pAlgRamp As IAlgorithmicColorRamp
            pAlgRamp = New AlgorithmicColorRamp
            ' Count sets the ramp size. With a count of 0 no class is added, and only the default
            ' symbol applies.
            pAlgRamp.Size = breakDic.Count
            pAlgRamp.FromColor = pSLowColor
            pAlgRamp.ToColor = pSHighColor
            Dim bOK As Boolean = True
            ' The success flag from CreateRamp is not checked; a ramp failure raises through the
            ' Catch and returns False.
            pAlgRamp.CreateRamp(bOK)

            With pUniqValueRender
                .FieldCount = 1

                .Field(0) = sField

                .DefaultSymbol = pSimpFillSymbol
                .UseDefaultSymbol = True

                ' i walks the ramp colors in the same order as the keys are enumerated.
                Dim i As Int64 = 0
                Dim sClassValue As String
                Dim prev As Double = 0.0
                ' Each key is the upper bound of a class, and its value is the class string stored
                ' in the output field. Labels assume the keys come out in ascending order.
                For Each key As Object In breakDic.Keys
                    sClassValue = breakDic(key)
                    pSimpFillSymbol = New SimpleFillSymbol
                    pSimpFillSymbol.Style = esriSimpleFillStyle.esriSFSSolid
                    pSimpFillSymbol.Outline.Width = 0.4
                    pColor = pAlgRamp.Color(CInt(i))
                    pSimpFillSymbol.Color = pColor

                    ' "Slope" is the heading under which the values are grouped in the legend.
                    .AddValue(sClassValue, "Slope", pSimpFillSymbol)
                    ' The key 1000000 marks the open-ended top class. For example, keys 5, 15 and
                    ' 1000000 give the labels "0 - 5", "5 - 15" and "> 15". The first class always
                    ' starts at 0.
                    If key <> 1000000 Then
                        .Label(sClassValue) = prev & " - " & CType(key, String)
                    Else
                        .Label(sClassValue) = "> " & prev
                    End If
                    ' The current key becomes the lower bound of the next label.
                    prev = key
                    i = i + 1
                Next

                ' The field is marked as string, because the class values added above are strings.
                .FieldType(0) = True
                pGFLayer.Renderer = pUniqValueRender
                pGFLayer.DisplayField = sField

            End With


            Return True

        Catch
            Return False
        End Try
    End Function
#End Region

End Class
End Namespace
