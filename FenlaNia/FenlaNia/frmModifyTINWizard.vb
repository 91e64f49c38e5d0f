' Builds a new surface from a chosen surface layer, limited to a projected target feature layer,
' and adds the result to the focus map. The constructor fills the source and target lists. The
' page-one handlers gate Next on a source, a target and a picked output. The page-two handlers
' gate Finish on the method, Z field and hillside inputs. FinishClick branches on the type string
' from ET_SurfaceLayerType: "TIN" writes a TIN into the picked workspace, and "TIN " writes a
' feature class. The output details filled by cmdResultShape_Click are kept in fields and read
' back by FinishClick, so the output must be picked before Finish.
Imports App.Support

Namespace FenlaNia
''' <summary>
''' Two-page wizard. Page one picks the surface to align, the target feature layer and the output
''' location. Page two picks the triangulation method or hillside angles and the Z field. Which
''' controls apply depends on whether the source is a "TIN" or an ET TIN ("TIN ").
''' </summary>
Public Class frmModifyTINWizard

    ''' <summary>
    ''' Filled through PickFeatureClassOutput in cmdResultShape_Click. The "TIN " branch of
    ''' FinishClick reads its output path and its replace and delete details.
    ''' </summary>
    Dim m_FCdetails As ETHelperFunctions.FCdetails
    ''' <summary>
    ''' Filled through PickTinSaveLocation. Its wsName is both the text shown in txtResult and the
    ''' output folder of the "TIN" branch.
    ''' </summary>
    Dim m_FWdetails As ETHelperFunctions.FWdetails
    Dim m_OutputFolder As String
    ''' <summary>
    ''' Passed to PickTinSaveLocation, then used as the name of the TinLayer added to the map.
    ''' </summary>
    Dim m_OutputName As String
    Dim m_Reserved As String

    Public Sub New()
        Application.DoEvents()
        InitializeComponent()

        Dim g As Integer
        Dim surfaceLayers As Collection = New Collection
        ' Nothing and an empty collection both lead to the same message and Close.
        surfaceLayers = LayerQueries.ET_GfenlaNiaLayers(ResourceStrings.GetString(101368), False, 0)
        If surfaceLayers Is Nothing Then
            MsgBox(ResourceStrings.GetString(91294), MsgBoxStyle.OkOnly, Application.ProductName)
            Close()
            Exit Sub
        End If
        If surfaceLayers.Count = 0 Then
            Dim emptyResult As MsgBoxResult = MsgBox(ResourceStrings.GetString(91294), MsgBoxStyle.OkOnly, Application.ProductName)
            Close()
            Exit Sub
        End If

        Dim hasUnprojected As Boolean
        Dim projectedLayers As Collection = New Collection
        ' hasUnprojected is set by the call. Unprojected layers only trigger a warning, and
        ' loading carries on with the projected ones.
        projectedLayers = LayerQueries.ET_GetProjectedFL(ResourceStrings.GetString(35504), hasUnprojected)
        If hasUnprojected Then
            Dim unprojectedResult As MsgBoxResult = MsgBox(ResourceStrings.GetString(129369), MsgBoxStyle.OkOnly)
        End If
        If projectedLayers Is Nothing Then
            Dim noLayersResult As MsgBoxResult = MsgBox(ResourceStrings.GetString(138515), MsgBoxStyle.OkOnly, Application.ProductName)
            Close()
            Exit Sub
        End If

        ' Collection is one-based, so both loops run from 1 to Count.
        For g = 1 To surfaceLayers.Count
            LayerComboBox.Items.Add(surfaceLayers(g))
        Next g
        For g = 1 To projectedLayers.Count
            ' A layer already offered as a source is never offered as a target, so the same layer
            ' cannot be picked as both.
            If Not LayerComboBox.Items.Contains(projectedLayers(g)) Then
                TargetLayerComboBox.Items.Add(projectedLayers(g))
            End If
        Next g

        ' If every projected layer was filtered out as a source, there is nothing to align
        ' against, so the form closes.
        If TargetLayerComboBox.Items.Count = 0 Then
            MsgBox(ResourceStrings.GetString(138582), MsgBoxStyle.OkOnly, Application.ProductName)
            Close()
            Exit Sub
        End If
        ' Both pages share one help text.
        LayerPage.HelpText = ResourceStrings.GetString(138655)
        TriangulationPage.HelpText = LayerPage.HelpText
    End Sub

    Private Sub frmModifyTINWizard_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case System.Windows.Forms.Keys.F1
                ' F1 opens the same help topic as the wizard's Help button.
                HtmlHelpModule.ET_ShowHelp(Me.Handle.ToInt32(), My.Resources.cdl_65610)

        End Select
    End Sub
    Private Sub SurfaceWizard_HelpClick() Handles SurfaceWizard.HelpClick
        HtmlHelpModule.ET_ShowHelp(Me.Handle.ToInt32(), My.Resources.cdl_65610)
    End Sub
    Private Sub SurfaceWizard_CancelClick() Handles SurfaceWizard.CancelClick
        Dim Result As Microsoft.VisualBasic.MsgBoxResult
        ' Only a Yes answer closes the form; No leaves the wizard as it was.
        Result = MsgBox(My.Resources.str71484, MsgBoxStyle.Question + MsgBoxStyle.YesNo, My.Resources.str71485)
        If Result = MsgBoxResult.Yes Then Me.Close()
    End Sub
    Private Sub SurfaceWizard_OnMoveNext(ByVal sender As ETwizard.WizardPage) Handles SurfaceWizard.OnMoveNext
        ' When the event's page is TriangulationPage, Finish is re-evaluated from the selections
        ' already on that page.
        If sender Is TriangulationPage Then
            SetFinishButtonState()

        End If
    End Sub
    Private Sub SurfaceWizard_FinishClick() Handles SurfaceWizard.FinishClick
        ' Reads the page selections, logs the start, checks the surface type, and runs one of two
        ' builds. It then shows the result in a modal progress dialog, closes the wizard and
        ' releases the map objects.
        Dim modifyTINFrm As ProgressDialog
        Dim m_Map As ESRI.ArcGIS.Carto.IMap
        Dim baseFeatureClass As ESRI.ArcGIS.Geodatabase.IFeatureClass
        Dim baseExtent As ESRI.ArcGIS.Geometry.IEnvelope
        Dim FCads As ESRI.ArcGIS.Geodatabase.IGeoDataset
        Dim FCsr As ESRI.ArcGIS.Geometry.ISpatialReference
        Dim m_Application As ESRI.ArcGIS.Framework.IApplication
        Dim alignLayer As ESRI.ArcGIS.Carto.IFeatureLayer

        m_Application = CType(ETHelperFunctions.m_App, ESRI.ArcGIS.Framework.IApplication)
        Dim pMxDoc As ESRI.ArcGIS.ArcMapUI.IMxDocument = CType(m_Application.Document, ESRI.ArcGIS.ArcMapUI.IMxDocument)
        m_Map = pMxDoc.FocusMap

        Dim frmTitle As String = Me.Text
        Dim sourceSurfaceLyr As String = Me.LayerComboBox.Text
        Dim sourceDatasetName As String = String.Empty
        Dim strFilename As String = String.Empty
        Dim baseLayerName As String = Me.TargetLayerComboBox.Text
        ' The target layer's spatial reference and extent are the reference for the
        ' coordinate-system and overlap checks in both branches.
        alignLayer = LayerQueries.ET_getLayer(baseLayerName)
        baseFeatureClass = alignLayer.FeatureClass
        FCads = baseFeatureClass
        FCsr = FCads.SpatialReference
        baseExtent = FCads.Extent
        Dim zField As String = Me.ZFieldComboBox.Text
        Dim triType As String = Me.cmbTriangulate.Text
        Dim retStr As String = String.Empty
        ' Created up front so either branch can put its success or failure text into its txtResult
        ' before it is shown.
        modifyTINFrm = New ProgressDialog
        modifyTINFrm.Text = frmTitle

        Dim startLogged As Boolean = LogWriter.ET_WriteLogEntry(My.Resources.cdl_21620, frmTitle, True)

        ' A weighted sum of four LicenseCodes entries (indexes 5 and 8 doubled, 2 and 9 single)
        ' must equal 28. Otherwise ET_BlackMagic0 runs, a second log entry is written, and the sub
        ' returns without building anything, showing the dialog or closing the wizard.
        Dim checkFromLM As Integer = 2 * ConfigValues.LicenseCodes(5) + ConfigValues.LicenseCodes(2) + ConfigValues.LicenseCodes(9) + 2 * ConfigValues.LicenseCodes(8)
        If checkFromLM <> 28 Then
            Dim boolCheck As Boolean = GeoHelpers.ET_BlackMagic0(frmTitle)
            Dim test12 As Boolean = LogWriter.ET_WriteLogEntry(My.Resources.cdl_62201, frmTitle, True)
            Exit Sub
        End If

        ' The two types differ only by a trailing space, and the comparisons are exact, so "TIN"
        ' and "TIN " select different branches; any other value reaches the final Else.
        Dim sourceSurfaceLyrType As String = LayerQueries.ET_SurfaceLayerType(sourceSurfaceLyr)
        If sourceSurfaceLyrType = "TIN" Then
            Dim tinLyr As ESRI.ArcGIS.Carto.ITinLayer
            Dim sourceTin As ESRI.ArcGIS.Geodatabase.ITin
            Dim inDataset As ESRI.ArcGIS.Geodatabase.IGeoDataset
            Dim newTin As ESRI.ArcGIS.Geodatabase.ITin
            Dim outTinSurface As ESRI.ArcGIS.Carto.ITinLayer
            Dim newExtent As ESRI.ArcGIS.Geometry.IEnvelope
            Dim newSR As ESRI.ArcGIS.Geometry.ISpatialReference

            tinLyr = LayerQueries.ET_GetTinLayer(sourceSurfaceLyr)
            If tinLyr Is Nothing Then
                ' Failure is reported on the wizard's description label in red, and the wizard
                ' stays open.
                Me.SurfaceWizard.labDescription.Text = My.Resources.str90726 & sourceSurfaceLyr & My.Resources.str90727
                Me.SurfaceWizard.labDescription.ForeColor = System.Drawing.Color.Red
                txtResult.Text = ""
                Exit Sub
            End If
            sourceTin = tinLyr.Dataset
            Dim pDS As ESRI.ArcGIS.Geodatabase.IDataset = sourceTin
            ' The dataset's browse name is passed to ET_ModifyTin as the source name.
            sourceDatasetName = pDS.BrowseName
            inDataset = sourceTin
            newSR = inDataset.SpatialReference
            ' The TIN must share its coordinate system with the target layer, as judged by
            ' ET_CompareGCS; otherwise the build stops.
            If Not GeoHelpers.ET_CompareGCS(FCsr, newSR) Then
                MsgBox(My.Resources.str90728, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, Application.ProductName)
                Exit Sub
            End If

            newExtent = inDataset.Extent
            ' Rejected only when the boxes are separate on some axis. Touching edges pass: a TIN
            ' with XMax 10 against a target with XMin 10 gives 10 < 10 = False, so it is accepted.
            If newExtent.XMax < baseExtent.XMin Or newExtent.XMin > baseExtent.XMax Or newExtent.YMax < baseExtent.YMin Or newExtent.YMin > baseExtent.YMax Then
                MsgBox(My.Resources.str53059, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, Application.ProductName)
                Exit Sub

            End If

            strFilename = m_FWdetails.wsName
            Dim outFolderInfo As System.IO.DirectoryInfo
            outFolderInfo = My.Computer.FileSystem.GetDirectoryInfo(strFilename)
            If outFolderInfo.Exists Then
                ' The read-only check applies only to a folder that already exists; a folder that
                ' does not exist yet goes straight on to the build.
                If (outFolderInfo.Attributes And System.IO.FileAttributes.ReadOnly) > 0 Then
                    ' Show msg and exit
                    MsgBox(My.Resources.ET_Folder, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, Application.ProductName)
                    Exit Sub
                End If
            End If

            ' This method hides the Z field combo (see cmbTriangulate_SelectedIndexChanged), so
            ' its stale text is replaced by the str71642 resource.
            If triType = My.Resources.cdl_70493 Then zField = My.Resources.str71642
            ' A Nothing result means failure, with retStr carrying any error text set by the call.
            newTin = TinBuilder.ET_ModifyTin(sourceDatasetName, baseFeatureClass, strFilename, inDataset, zField, triType, retStr)
            If newTin IsNot Nothing Then
                outTinSurface = New ESRI.ArcGIS.Carto.TinLayer
                outTinSurface.Dataset = newTin
                outTinSurface.Name = m_OutputName

                m_Map.AddLayer(outTinSurface)
                modifyTINFrm.txtResult.Text = My.Resources.str71636
                Dim doneLogged As Boolean = LogWriter.ET_WriteLogEntry(My.Resources.str71637, frmTitle, True)
                Dim endLogged As Boolean = LogWriter.ET_WriteLogEntry(My.Resources.cdl_21630, "", False)
            Else
                ' When the build gives no reason, the generic str43036 text is shown instead.
                If retStr = String.Empty Then
                    modifyTINFrm.txtResult.Text = My.Resources.str43036
                Else
                    modifyTINFrm.txtResult.Text = retStr
                End If
                ' The failure entry is prefixed with the ET_GetETSVersion string, and the closing
                ' cdl_21630 entry follows it, as on success.
                LogWriter.ET_WriteLogEntry(GeoHelpers.ET_GetETSVersion("") & My.Resources.cdl_21623 & retStr, frmTitle, True)
                LogWriter.ET_WriteLogEntry(My.Resources.cdl_21630, "", False)
            End If
        ElseIf sourceSurfaceLyrType = "TIN " Then
            Dim baseFL As ESRI.ArcGIS.Carto.IFeatureLayer
            Dim baseFC As ESRI.ArcGIS.Geodatabase.IFeatureClass
            Dim newExtent As ESRI.ArcGIS.Geometry.IEnvelope
            Dim FDSgeoDS As ESRI.ArcGIS.Geodatabase.IGeoDataset
            Dim FDSsR As ESRI.ArcGIS.Geometry.ISpatialReference

            ' An ET TIN source is read as a feature layer, so its feature class supplies the
            ' spatial reference and extent for the same two checks.
            baseFL = LayerQueries.ET_getLayer(sourceSurfaceLyr)
            baseFC = baseFL.FeatureClass
            FDSgeoDS = baseFC
            FDSsR = FDSgeoDS.SpatialReference
            If Not GeoHelpers.ET_CompareGCS(FCsr, FDSsR) Then
                Dim mBoxResult As MsgBoxResult
                mBoxResult = MsgBox(My.Resources.str62721, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, Application.ProductName)
                Exit Sub
            End If
            newExtent = FDSgeoDS.Extent
            If newExtent.XMax < baseExtent.XMin Or newExtent.XMin > baseExtent.XMax Or newExtent.YMax < baseExtent.YMin Or newExtent.YMin > baseExtent.YMax Then
                Dim mBoxresult As MsgBoxResult
                mBoxresult = MsgBox(My.Resources.str53059, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, Application.ProductName)
                Exit Sub
            End If

            strFilename = m_FCdetails.fullName
            ' When the picker chose to replace an existing class, that class is deleted first. If
            ' the delete fails, the build stops with a red message on the wizard.
            If m_FCdetails.classReplace Then
                If ETHelperFunctions.ET_DeleteFC(m_FCdetails.locationPath, m_FCdetails.baseName, m_FCdetails.locationCategory) Then
                Else
                    Me.SurfaceWizard.labDescription.Text = My.Resources.str53875 & m_FCdetails.fullName & My.Resources.str90727
                    Me.SurfaceWizard.labDescription.ForeColor = System.Drawing.Color.Red
                    txtResult.Text = ""
                    Exit Sub
                End If
            End If

            ' SetFinishButtonState enables Finish only when IsNumeric accepts both texts, and
            ' these conversions rely on that.
            Dim azimuth As Double = CDbl(Me.AzimuthTextBox.Text)
            Dim altitude As Double = CDbl(Me.AltitudeTextBox.Text)

            ' Builds the output feature class from the source class, the target class, the output
            ' path, the Z field and the hillside angles; a Nothing result means failure, with the
            ' reason in retStr.
            Dim outputFC As ESRI.ArcGIS.Geodatabase.IFeatureClass = TinBuilder.ET_ModifyTINSelection(baseFC, baseFeatureClass, strFilename, zField, azimuth, altitude, retStr)
            If outputFC IsNot Nothing Then
                LayerQueries.ET_AddLayerToMap(outputFC, m_Map)
                modifyTINFrm.txtResult.Text = My.Resources.str71636
                Dim doneLogged As Boolean = LogWriter.ET_WriteLogEntry(My.Resources.str71637, frmTitle, True)
                Dim endLogged As Boolean = LogWriter.ET_WriteLogEntry(My.Resources.cdl_21630, "", False)
            Else
                If retStr = String.Empty Then
                    modifyTINFrm.txtResult.Text = My.Resources.str43036
                Else
                    modifyTINFrm.txtResult.Text = retStr
                End If
                Dim errorLogged As Boolean = LogWriter.ET_WriteLogEntry(GeoHelpers.ET_GetETSVersion("") & My.Resources.cdl_21623 & retStr, frmTitle, True)
                Dim endLogged As Boolean = LogWriter.ET_WriteLogEntry(My.Resources.cdl_21630, "", False)
            End If
        Else
            ' For an unrecognised type, only a message is shown; flow still reaches the progress
            ' dialog below with no result text, then the wizard closes.
            MsgBox(My.Resources.str62723, MsgBoxStyle.OkOnly)
        End If

        ' The dialog opens at the wizard's position with the same owner. Once it is dismissed, it
        ' is disposed, the wizard closes and the COM references to the document and map are
        ' released.
        modifyTINFrm.StartPosition = FormStartPosition.Manual
        modifyTINFrm.Left = Me.Left
        modifyTINFrm.Top = Me.Top
        modifyTINFrm.Owner = Me.Owner
        Dim modifyTINFrmShow As System.Windows.Forms.DialogResult = modifyTINFrm.ShowDialog()
        modifyTINFrm.Dispose()
        Close()
        Me.Finalize()
        GeoHelpers.ET_ReleaseObject(pMxDoc)
        GeoHelpers.ET_ReleaseObject(m_Map)
    End Sub

    ''' <summary>
    ''' Choosing a source reveals the target and output controls and rearranges page two. For an ET
    ''' TIN ("TIN ") the Z field moves up into the slot of the hidden triangulation combo, and the
    ''' hillside group appears below it. An output picked for the other type is cleared, and the
    ''' method list is rebuilt for a TIN.
    ''' </summary>
    Private Sub LayerComboBox_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles LayerComboBox.SelectedIndexChanged
        Me.TargetLayerLabel.Visible = True
        Me.TargetLayerComboBox.Visible = True
        Me.ResultLabel.Visible = True
        Me.txtResult.Visible = True
        Me.cmdResultShape.Visible = True
        Dim sourceSurfaceLyrType As String = LayerQueries.ET_SurfaceLayerType(Me.LayerComboBox.Text)

        If sourceSurfaceLyrType = "TIN" Then
            Me.TriangulateLabel.Visible = True
            Me.cmbTriangulate.Visible = True
            ' Positions 85 and 110 put the Z field under the triangulation combo, while 25 and 50
            ' in the other branch put it in the combo's place.
            Me.ZFieldLabel.Top = 85
            Me.ZFieldLabel.Text = My.Resources.str71702
            Me.ZFieldComboBox.Top = 110
            Me.ZFieldLabel.Visible = True
            Me.ZFieldComboBox.Visible = True
            Me.HillGroup.Visible = False
            ' The output text is compared with the last path picked for this type, so a path
            ' picked for the other type is cleared and Next turns off.
            If Me.txtResult.Text <> m_FWdetails.wsName Then Me.txtResult.Text = String.Empty
            ' The method list depends on the target's shape type, so it is rebuilt only once a
            ' target is chosen.
            If Me.TargetLayerComboBox.SelectedIndex >= 0 Then LoadTriangulationMethods(Me.TargetLayerComboBox.Text)
        ElseIf sourceSurfaceLyrType = "TIN " Then
            Me.TriangulateLabel.Visible = False
            Me.cmbTriangulate.Visible = False
            Me.ZFieldLabel.Top = 25
            Me.ZFieldLabel.Text = My.Resources.str53736
            Me.ZFieldComboBox.Top = 50
            Me.ZFieldLabel.Visible = True
            Me.ZFieldComboBox.Visible = True
            Me.HillGroup.Visible = True
            If Me.txtResult.Text <> m_FCdetails.fullName Then Me.txtResult.Text = String.Empty
        End If
        SetMoveNextButtonWizardPage1()

    End Sub

    Private Sub TargetLayerComboBox_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TargetLayerComboBox.SelectedIndexChanged
        ' Both lists are cleared and refilled, which drops any previous method or Z field
        ' selection, so page two must be chosen again.
        LoadTriangulationMethods(TargetLayerComboBox.Text)
        LoadZFields(TargetLayerComboBox.Text)
        SetMoveNextButtonWizardPage1()
    End Sub

    ''' <summary>
    ''' The save picker depends on the source type: a TIN workspace for "TIN", a feature class for
    ''' an ET TIN ("TIN "). Cancelling clears the path, which disables Next.
    ''' </summary>
    Private Sub cmdResultShape_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdResultShape.Click
        Dim sourceSurfaceLyrType As String = LayerQueries.ET_SurfaceLayerType(Me.LayerComboBox.Text)
        If sourceSurfaceLyrType = "TIN" Then
            ' On success, the workspace name becomes the output text that
            ' SetMoveNextButtonWizardPage1 checks.
            If ETHelperFunctions.PickTinSaveLocation(My.Resources.str71651, m_FWdetails, m_OutputFolder, m_OutputName, Me) Then
                Me.txtResult.Text = m_FWdetails.wsName
            Else
                Me.txtResult.Text = String.Empty
            End If
        ElseIf sourceSurfaceLyrType = "TIN " Then
            ' On success, the feature class's full name becomes the output text.
            If ETHelperFunctions.PickFeatureClassOutput(My.Resources.cdl_62157, m_FCdetails, Me) Then
                Me.txtResult.Text = m_FCdetails.fullName
            Else
                Me.txtResult.Text = String.Empty
            End If
        End If
        SetMoveNextButtonWizardPage1()
    End Sub
    ''' <summary>
    ''' Next is on only when a source and a target are selected and the output text is not empty,
    ''' tested in that order.
    ''' </summary>
    Private Sub SetMoveNextButtonWizardPage1()
        If Me.LayerComboBox.SelectedIndex < 0 Then
            SurfaceWizard.CurrentPage.NextEnabled = False
            Exit Sub
        End If
        If Me.TargetLayerComboBox.SelectedIndex < 0 Then
            SurfaceWizard.CurrentPage.NextEnabled = False
            Exit Sub
        End If

        If Me.txtResult.Text = String.Empty Then
            SurfaceWizard.CurrentPage.NextEnabled = False
        Else
            SurfaceWizard.CurrentPage.NextEnabled = True
        End If
    End Sub
    Private Sub cmbTriangulate_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmbTriangulate.SelectedIndexChanged

        ' Methods cdl_70492 and cdl_62602 need a Z field, and cdl_70493 hides it; any other text
        ' leaves the Z field visibility unchanged.
        If Me.cmbTriangulate.Text = My.Resources.cdl_70492 Or Me.cmbTriangulate.Text = My.Resources.cdl_62602 Then
            Me.ZFieldLabel.Visible = True
            Me.ZFieldComboBox.Visible = True
        ElseIf Me.cmbTriangulate.Text = My.Resources.cdl_70493 Then
            Me.ZFieldLabel.Visible = False
            Me.ZFieldComboBox.Visible = False
        End If
        SetFinishButtonState()
    End Sub
    ''' <summary>
    ''' One handler covers the Z field combo and both angle boxes, so any change to them
    ''' re-evaluates Finish.
    ''' </summary>
    Private Sub ZFieldComboBox_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ZFieldComboBox.SelectedIndexChanged, AzimuthTextBox.TextChanged, AltitudeTextBox.TextChanged
        Me.SetFinishButtonState()

    End Sub
    ''' <summary>
    ''' For "TIN", Finish needs a method, plus a Z field unless the method is cdl_70493. Any
    ''' unrecognised method text keeps Finish off. For an ET TIN ("TIN "), Finish needs a Z field and
    ''' numeric azimuth and altitude text.
    ''' </summary>
    Private Sub SetFinishButtonState()
        ' A target is required whatever the source type.
        If Me.TargetLayerComboBox.SelectedIndex < 0 Then
            SurfaceWizard.CurrentPage.FinishEnabled = False
            Exit Sub
        End If
        Dim sourceSurfaceLyrType As String = LayerQueries.ET_SurfaceLayerType(Me.LayerComboBox.Text)

        If sourceSurfaceLyrType = "TIN" Then
            If Me.cmbTriangulate.SelectedIndex < 0 Then
                SurfaceWizard.CurrentPage.FinishEnabled = False
                Exit Sub
            End If
            If Me.cmbTriangulate.Text = My.Resources.cdl_70492 Or Me.cmbTriangulate.Text = My.Resources.cdl_62602 Then
                If Me.ZFieldComboBox.SelectedIndex < 0 Then
                    SurfaceWizard.CurrentPage.FinishEnabled = False
                    Exit Sub
                End If
            ElseIf Me.cmbTriangulate.Text = My.Resources.cdl_70493 Then
            Else
                SurfaceWizard.CurrentPage.FinishEnabled = False
                Exit Sub
            End If

        ElseIf sourceSurfaceLyrType = "TIN " Then
            If Me.ZFieldComboBox.SelectedIndex < 0 Then
                SurfaceWizard.CurrentPage.FinishEnabled = False
                Exit Sub
            End If
            If Not IsNumeric(Me.AzimuthTextBox.Text) Or Not IsNumeric(Me.AltitudeTextBox.Text) Then
                SurfaceWizard.CurrentPage.FinishEnabled = False
                Exit Sub
            End If

        End If
        ' Reached when every check for the type has passed; for a source type other than the two
        ' handled, the target check alone decides.
        SurfaceWizard.CurrentPage.FinishEnabled = True
    End Sub

    ''' <summary>
    ''' Refills the Z field list from the target layer. A shape-Z entry (cdl_70201) comes first, and
    ''' only when the geometry has Z.
    ''' </summary>
    Private Sub LoadZFields(ByVal baseLayer As String)
        Dim pFeatureLayer As ESRI.ArcGIS.Carto.IFeatureLayer
        Dim pFields As ESRI.ArcGIS.Geodatabase.IFields
        Dim pField As ESRI.ArcGIS.Geodatabase.IField = Nothing
        Dim pGeometryDef As ESRI.ArcGIS.Geodatabase.IGeometryDef
        Dim i As Integer
        Dim fieldIndex As Integer
        pFeatureLayer = LayerQueries.ET_getLayer(baseLayer)
        Dim pFeatureClass As ESRI.ArcGIS.Geodatabase.IFeatureClass
        pFeatureClass = pFeatureLayer.FeatureClass
        pFields = pFeatureClass.Fields
        ' The shape field is looked up by name so that its GeometryDef can say whether the
        ' geometry stores Z.
        fieldIndex = pFields.FindField(pFeatureClass.ShapeFieldName)
        pField = pFields.Field(fieldIndex)
        pGeometryDef = pField.GeometryDef
        Try
            Me.ZFieldComboBox.Items.Clear()
            If pGeometryDef.HasZ Then
                Me.ZFieldComboBox.Items.Add(My.Resources.cdl_70201)
            End If

            For i = 0 To pFields.FieldCount - 1
                pField = pFields.Field(i)
                ' In esriFieldType the small integer, integer, single and double types come before
                ' esriFieldTypeString, so only those numeric fields are listed.
                If pField.Type < ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeString Then
                    Me.ZFieldComboBox.Items.Add(pField.Name)
                End If
            Next i
        Catch ex As Exception
        Finally
            GeoHelpers.ET_ReleaseObject(pFeatureLayer)
            GeoHelpers.ET_ReleaseObject(pFeatureClass)
            GeoHelpers.ET_ReleaseObject(pFields)
            GeoHelpers.ET_ReleaseObject(pField)
        End Try
    End Sub
    ''' <summary>
    ''' Refills the method list for the target layer; cdl_70492 is always offered.
    ''' </summary>
    Private Sub LoadTriangulationMethods(ByVal baseLayer As String)
        Dim pFeatureLayer As ESRI.ArcGIS.Carto.IFeatureLayer
        Dim pFeatureClass As ESRI.ArcGIS.Geodatabase.IFeatureClass
        Dim shapeType As String
        pFeatureLayer = LayerQueries.ET_getLayer(baseLayer)

        pFeatureClass = pFeatureLayer.FeatureClass
        shapeType = GeoHelpers.ET_GetShapeType(pFeatureClass)
        ' Clearing resets the selection, so Finish stays off until a method is chosen again.
        Me.cmbTriangulate.Items.Clear()

        Me.cmbTriangulate.Items.Add(My.Resources.cdl_70492)
        Dim sourceSurfaceLyrType As String = LayerQueries.ET_SurfaceLayerType(Me.LayerComboBox.Text)

        ' The two extra methods are offered only for a point or multipoint target and a plain
        ' "TIN" source.
        If shapeType = "Point" Or shapeType = "Multipoint" Then

            If sourceSurfaceLyrType = "TIN" Then
                Me.cmbTriangulate.Items.Add(My.Resources.cdl_62602)
                Me.cmbTriangulate.Items.Add(My.Resources.cdl_70493)
            End If
        End If

    End Sub
    Private Sub LayerComboBox_LostFocus(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)

    End Sub

End Class
End Namespace
