' Runs a two-page wizard that builds either a TIN or a grid feature class from a feature layer in
' the focused map. The constructor lists projected layers in the layer combo. Choosing a layer
' fills the Z-field and interpolation lists, and the output radios and save-location pickers store
' the output details in fields that Finish reads later. SetNextButtonState and
' SetFinishButtonState gate navigation and run again whenever a relevant control changes. On
' Finish the license check runs first, then ET_CreateTIN or ET_CreateGrid; the new layer is added
' to the map, and a progress dialog reports the outcome before the wizard closes.
#Region "Namespaces"
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.AnalysisTools
Imports ESRI.ArcGIS.DataManagementTools
Imports App.Support
#End Region

Namespace FenlaNia
Public Class frmBuildTINWizard

#Region "frmBuildContour Class"
    ''' <summary>
    ''' Filled by PickFeatureClassOutput when grid output is chosen. Finish reads fullName,
    ''' classReplace, locationPath, baseName and locationCategory from it.
    ''' </summary>
    Private GridFcDetails As ETHelperFunctions.FCdetails
    ''' <summary>
    ''' Filled by PickTinSaveLocation for TIN output. Only wsName is read: it is the workspace
    ''' passed to ET_CreateTIN and the text shown in txtResult.
    ''' </summary>
    Private TextFWdetails As ETHelperFunctions.FWdetails
    Private resultString As String
    Private tinFolder As String
    Private tinName As String

    ''' <summary>
    ''' Lists only projected layers, so every combo entry is a layer name that FillZUnits, FillInter
    ''' and Finish can later resolve with ET_getLayer.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        System.Windows.Forms.Application.DoEvents()
        InitializeComponent()

        Dim FLnames As New Collection
        Dim hasUnprojected As Boolean

        ' hasUnprojected is set by this call when an unprojected layer was left out. The user is
        ' only told, and the dialog still opens.
        FLnames = ET_GetProjectedFL(ET_GetMapString(ETMapStrings.lyrPointLinePolygon), hasUnprojected)

        If hasUnprojected Then
            Dim msgResult As MsgBoxResult = MsgBox(ET_GetMapString(ETMapStrings.info_UnprojectedLeftOut))
        End If

        'If no polygon layer, notify user and exit
        If FLnames Is Nothing Then
            Dim msgResult As MsgBoxResult = MsgBox(ET_GetMapString(ETMapStrings.info_NoPolygonLayers), MsgBoxStyle.OkOnly, m_AppName)
            Me.Close()
            Exit Sub
        ElseIf FLnames.Count = 0 Then
            Dim msgResult As MsgBoxResult = MsgBox(ET_GetMapString(ETMapStrings.info_NoPolygonLayers), MsgBoxStyle.OkOnly, m_AppName)
            Me.Close()
            Exit Sub
        End If

        'Iterate and populate each layer into the dialog layer combo boxes
        Dim i As Integer

        ' A VB Collection is 1-based, so the loop runs from 1 to Count rather than from 0.
        For i = 1 To FLnames.Count
            Me.LayerComboBox.Items.Add(FLnames.Item(i))
        Next

        ' The shared gETWorld core object is created only when it does not exist yet, so later
        ' wizards reuse the same instance.
        If gETWorld Is Nothing Then
            gETWorld = New ETS41_101.ETS_CoreClass
        End If


        'Set help texts of the wizard pages
        Me.FirstPage.HelpText = ET_GetMapString(ETMapStrings.HelpString_BuildTinReadme)
        ' Both wizard pages show the same help text.
        Me.SecondPage.HelpText = Me.FirstPage.HelpText

    End Sub

#End Region

#Region "frmBuildContour Form Control Events"
    ''' <summary>
    ''' F1 here and the wizard's Help button open the same help document, passing the form's window
    ''' handle as a 32-bit integer.
    ''' </summary>
    Private Sub frmBuildTINWizard_KeyDown(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        'allows the HELP about this tool to work

        Select Case eventArgs.KeyCode
            Case System.Windows.Forms.Keys.F1
                ET_ShowHelp(Me.Handle.ToInt32, ET_GetMapString(ETMapStrings.help_HelpDocument))
        End Select
    End Sub

    Private Sub Wizard1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles TinWizard.Load
    End Sub

    Private Sub Wizard1_Click_HelpClick() Handles TinWizard.HelpClick
        ET_ShowHelp(Me.Handle.ToInt32, ET_GetMapString(ETMapStrings.help_HelpDocument))
    End Sub

    ''' <summary>
    ''' The wizard closes only on Yes. No leaves it open with every entered value intact.
    ''' </summary>
    Private Sub Wizard1_Click_CancelClick() Handles TinWizard.CancelClick

        'Cancel the wizard
        Dim msgResult As MsgBoxResult = MsgBox(ET_GetMapString(ETMapStrings.info_ConfirmCancel), MsgBoxStyle.YesNo + MsgBoxStyle.Question, ET_GetMapString(ETMapStrings.m_AppName))

        Select Case msgResult
            Case MsgBoxResult.Yes
                Me.Close()
            Case MsgBoxResult.No
                Exit Sub
        End Select


    End Sub

    ''' <summary>
    ''' Leaving the second page recomputes the Finish state, so the button reflects the current Z
    ''' field, interpolation and number inputs.
    ''' </summary>
    Private Sub Wizard1_Click_MoveNext(ByVal currentPage As ETwizard.WizardPage) Handles TinWizard.OnMoveNext

        If currentPage Is Me.SecondPage Then  'page 2 = edge length
            Call SetFinishButtonState()
        End If

    End Sub

    ''' <summary>
    ''' The layer and Z field are taken from the combo texts. After the license check, EsriRadio
    ''' decides the branch: a TIN in the workspace picked earlier, or a grid feature class at
    ''' GridFcDetails.fullName. Each branch sets the progress dialog label to success or to an
    ''' error, and writes a pair of log entries: the result line, then a "none" warning line.
    ''' </summary>
    Private Sub Wizard1_Click_FinishClick() Handles TinWizard.FinishClick

        Dim pMxDoc As IMxDocument
        Dim pMxApp As ESRI.ArcGIS.Framework.IApplication
        Dim pMap As IMap
        Dim pFeatLayer As IFeatureLayer
        Dim pFeatClass As IFeatureClass
        Dim clsNew As IFeatureClass
        Dim layerName As String = LayerComboBox.Text  'Layer name for tin
        Dim zField As String = ZFieldComboBox.Text  'Z-field name
        Dim resultTIN As ITin
        Dim pTinLayer As ITinLayer

        Dim opsLayFlag As Boolean
        Dim dirInfo As IO.DirectoryInfo
        Dim edgeLength As Double, pixelRes As Double

        pMxApp = ETHelperFunctions.m_App
        pMxDoc = pMxApp.Document
        pMap = pMxDoc.FocusMap

        Dim frmTitle As String = Me.Text  'get form caption

        'Get the layer chosen
        pFeatLayer = ET_getLayer(layerName)
        pFeatClass = pFeatLayer.FeatureClass
        Dim errorMsg As String = ""  'initialize error message
        ' The dialog is created before the branches so that either one can set labelComplete. It
        ' is shown once, at the end.
        Dim resultDialog As New ProgressDialog

        resultDialog.Text = frmTitle

        'Write to log file and check for a valid license
        opsLayFlag = ET_WriteLogEntry(ET_GetMapString(ETMapStrings.logS_Start), frmTitle, True)
        ' When the weighted sum of these license module values does not equal the fixed total, the
        ' license check message runs, an exit entry is logged, and nothing is created.
        If (2 * ConfigValues.LicenseModules(5) + ConfigValues.LicenseModules(2) + ConfigValues.LicenseModules(9) + 2 * ConfigValues.LicenseModules(8) <> 28) Then
            opsLayFlag = CheckValidLicense(frmTitle)
            opsLayFlag = ET_WriteLogEntry(ET_GetMapString(ETMapStrings.logS_Exit), frmTitle, True)
            Exit Sub
        End If

        If Me.EsriRadio.Checked = True Then

            Dim sInterpolation As String = cmbInter.Text
            Dim workSpacestring As String = TextFWdetails.wsName
            ' A read-only workspace folder stops the run before ET_CreateTIN. A folder that does
            ' not exist passes this check and is handed to ET_CreateTIN as it is.
            dirInfo = My.Computer.FileSystem.GetDirectoryInfo(workSpacestring)
            With dirInfo

                If (.Exists) Then
                    ' The bitwise And isolates the ReadOnly flag from the folder's combined
                    ' attribute flags.
                    If ((dirInfo.Attributes And System.IO.FileAttributes.ReadOnly) > 0) Then

                        MsgBox(ET_GetMapString(ETMapStrings.info_ToGridWorkspaceLocRO), MsgBoxStyle.Critical, Me.Text)
                        Exit Sub
                    End If
                End If

            End With

            ' Failure shows up as Nothing. errorMsg is read afterwards for the reason, and it may
            ' still be empty.
            resultTIN = ET_CreateTIN(pFeatClass, workSpacestring, zField, sInterpolation, errorMsg)
            If resultTIN IsNot Nothing Then

                pTinLayer = New TinLayer
                pTinLayer.Dataset = resultTIN
                ' tinName comes from the save-location picker, not from the source layer.
                pTinLayer.Name = tinName
                pMap.AddLayer(pTinLayer)
                resultDialog.labelComplete.Text = ET_GetMapString(ETMapStrings.logS_Complete)
                opsLayFlag = ET_WriteLogEntry(ET_GetMapString(ETMapStrings.logS_Complete), frmTitle, True)
                opsLayFlag = ET_WriteLogEntry(ET_GetMapString(ETMapStrings.warningS_None), "", False)

            Else

                ' An empty errorMsg falls back to the generic partial-error text, so the result
                ' label is never blank.
                If errorMsg = String.Empty Then
                    resultDialog.labelComplete.Text = ET_GetMapString(ETMapStrings.info_ErrorPartial)
                Else
                    resultDialog.labelComplete.Text = errorMsg
                End If

                ' The failure entry prefixes the version string. An empty errorMsg therefore still
                ' logs the version followed by " : ".
                opsLayFlag = ET_WriteLogEntry(ET_GetETSVersion("") & " : " & errorMsg, frmTitle, True)
                opsLayFlag = ET_WriteLogEntry(ET_GetMapString(ETMapStrings.warningS_None), "", False)

            End If
        Else
            Dim fcPath As String = GridFcDetails.fullName

            ' When the picker marked an existing class for replacement, that class is deleted
            ' before anything is built. If the delete fails, the wizard stays open with the
            ' message in red and the result path cleared, so Next and Finish must be redone after
            ' a new pick.
            If GridFcDetails.classReplace Then
                If Not ETHelperFunctions.ET_DeleteFC(GridFcDetails.locationPath, GridFcDetails.baseName, GridFcDetails.locationCategory) Then
                    'failed to delete feature class = may be locked
                    Me.TinWizard.labDescription.Text = ET_GetMapString(ETMapStrings.warning_SaveFCFail) & GridFcDetails.fullName & ET_GetMapString(ETMapStrings.info_SharingViolation)
                    Me.TinWizard.labDescription.ForeColor = System.Drawing.Color.Red
                    Me.txtResult.Text = ""
                    Exit Sub
                End If
            End If

            ' AltitudeBox is labelled "Edge length:" (default 50) and fills edgeLength; AzimuthBox
            ' is labelled "Pixel Resolution:" (default 5) and fills pixelRes. Both are in map units,
            ' and the text is converted to Double implicitly.
            edgeLength = AltitudeBox.Text
            pixelRes = AzimuthBox.Text

            ' SetFinishButtonState has already required both boxes to pass IsNumeric, so the
            ' conversions above succeed whenever Finish was enabled. With the defaults, edgeLength
            ' is 50 and pixelRes is 5.
            clsNew = ET_CreateGrid(pFeatClass, fcPath, zField, edgeLength, pixelRes, errorMsg)

            If Not (clsNew Is Nothing) Then

                ' The grid result is added through the helper. The TIN branch instead wraps its
                ' dataset in a new TinLayer and names it itself.
                ET_AddLayerToMap(clsNew, pMap)

                resultDialog.labelComplete.Text = ET_GetMapString(ETMapStrings.logS_Complete)
                opsLayFlag = ET_WriteLogEntry(ET_GetMapString(ETMapStrings.logS_Complete), frmTitle, True)
                opsLayFlag = ET_WriteLogEntry(ET_GetMapString(ETMapStrings.warningS_None), "", False)

            Else
                'No features created

                If errorMsg = String.Empty Then
                    resultDialog.labelComplete.Text = ET_GetMapString(ETMapStrings.info_ErrorPartial)
                Else
                    resultDialog.labelComplete.Text = errorMsg
                End If

                opsLayFlag = ET_WriteLogEntry(ET_GetETSVersion("") & " : " & errorMsg, frmTitle, True)
                opsLayFlag = ET_WriteLogEntry(ET_GetMapString(ETMapStrings.warningS_None), "", False)

            End If
        End If

        ' With a Manual start position, the result dialog opens exactly at the wizard's top-left
        ' corner.
        resultDialog.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        resultDialog.Left = Me.Left
        resultDialog.Top = Me.Top
        resultDialog.Owner = Owner

        Dim result As DialogResult = resultDialog.ShowDialog()
        ' The dialog is disposed as soon as ShowDialog returns, which happens after the user
        ' closes it.
        resultDialog.Dispose()
        'Exit the wizard
        Me.Close()

        Me.Finalize()

        'Collect unused references
        ET_ReleaseObject(pMxDoc)
        ' Only the document and map references are released here, after the form has closed.
        ET_ReleaseObject(pMap)
        Exit Sub

    End Sub

#End Region

#Region "Create TIN Form Variables"

    ''' <summary>
    ''' Picking a layer reveals the output controls, refills the Z-field and interpolation lists
    ''' from that layer, and rechecks Next.
    ''' </summary>
    Private Sub cmbLay_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles LayerComboBox.SelectedIndexChanged

        'Populate Z-Units
        OptionGroup.Visible = True
        ResultLabel.Visible = True
        txtResult.Visible = True
        cmdResultShape.Visible = True
        Call FillZUnits(LayerComboBox.Text)
        Call FillInter(LayerComboBox.Text)
        Call SetNextButtonState()

    End Sub

#End Region

#Region "Result Shapefile Click Events"

    ''' <summary>
    ''' Switching to grid output clears the chosen path, because a TIN workspace and a feature class
    ''' path differ. Next stays disabled until a new location is picked.
    ''' </summary>
    Private Sub RadioButton2_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles PolygonZRadio.Click

        'Set result shapefile textbox to empty
        txtResult.Text = String.Empty

        'Repopulate interpolation list in case the output type changes
        Call FillInter(LayerComboBox.Text)
        Call SetNextButtonState()

    End Sub

    ''' <summary>
    ''' Switching to TIN output also clears the path. The interpolation list is rebuilt because its
    ''' linear entry depends on EsriRadio.
    ''' </summary>
    Private Sub RadioButton21_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles EsriRadio.Click

        'Set result shapefile textbox to empty
        txtResult.Text = String.Empty

        'Repopulate interpolation list in case the output type changes
        Call FillInter(LayerComboBox.Text)
        Call SetNextButtonState()

    End Sub


    ''' <summary>
    ''' Opens the picker that matches the output type. Cancelling a picker empties txtResult, which
    ''' keeps Next disabled.
    ''' </summary>
    Private Sub cmdResultShape_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdResultShape.Click
        Dim msgResult As MsgBoxResult

        ' The layer must be chosen first, because the rest of the form depends on it.
        If LayerComboBox.SelectedIndex < 0 Then
            msgResult = MsgBox(ET_GetMapString(ETMapStrings.info_CreateLayerFirst), MsgBoxStyle.OkOnly, ET_GetMapString(ETMapStrings.m_AppName))
            Exit Sub
        End If

        If EsriRadio.Checked Then 'TIN
            ' PickTinSaveLocation fills TextFWdetails, tinFolder and tinName. Finish reads
            ' wsName from the first and the layer name from the last.
            If ETHelperFunctions.PickTinSaveLocation(ET_GetMapString(ETMapStrings.title_ExportSelectTinWorkspace), TextFWdetails, tinFolder, tinName, Me) Then
                txtResult.Text = TextFWdetails.wsName

            Else
                txtResult.Text = String.Empty
            End If
        Else
            If ETHelperFunctions.PickFeatureClassOutput(ET_GetMapString(ETMapStrings.title_ExportSelectFeatureClass), GridFcDetails, Me) Then
                txtResult.Text = GridFcDetails.fullName
            Else
                txtResult.Text = String.Empty
            End If
        End If

        Call SetNextButtonState()

    End Sub

    ''' <summary>
    ''' Next needs both a layer and an output path. Only when both are present does this also switch
    ''' the second-page controls: interpolation for TIN, HillGroup (edge length and pixel
    ''' resolution) for grid.
    ''' </summary>
    Private Sub SetNextButtonState()

        If LayerComboBox.SelectedIndex < 0 Then
            Me.TinWizard.CurrentPage.NextEnabled = False
            Exit Sub
        End If
        If txtResult.Text = String.Empty Then
            TinWizard.CurrentPage.NextEnabled = False
            Exit Sub
        End If
        If EsriRadio.Checked = True Then
            HillGroup.Visible = False
            InterpolationLabel.Visible = True
            cmbInter.Visible = True
        Else
            HillGroup.Visible = True
            InterpolationLabel.Visible = False
            cmbInter.Visible = False
        End If
        Me.TinWizard.CurrentPage.NextEnabled = True

    End Sub

#End Region

#Region "Finish Contour and Select Attribute Events"

    'Z-Units Finish Button Check
    Private Sub cmbZ_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ZFieldComboBox.SelectedIndexChanged, AltitudeBox.TextChanged, AzimuthBox.TextChanged
        'Set finish button state depending on z-field selection
        Call SetFinishButtonState()
    End Sub
    Private Sub cmbInter_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmbInter.SelectedIndexChanged
        'Set finish button state depending on Interpolation selection
        Call SetFinishButtonState()
    End Sub
    ''' <summary>
    ''' Finish always needs a Z field. An interpolation choice is required only for TIN output,
    ''' numeric edge length and pixel resolution only for grid output.
    ''' </summary>
    Private Sub SetFinishButtonState()

        ' This runs on Z-field selection, on interpolation selection, on every keystroke in the
        ' two number boxes, and on moving next from page two.
        If ZFieldComboBox.SelectedIndex < 0 Then
            TinWizard.CurrentPage.FinishEnabled = False
            Exit Sub
        End If

        If EsriRadio.Checked = True Then
            If cmbInter.SelectedIndex < 0 Then
                TinWizard.CurrentPage.FinishEnabled = False
                Exit Sub
            End If
        ElseIf Not IsNumeric(AltitudeBox.Text) Or Not IsNumeric(AzimuthBox.Text) Then
            TinWizard.CurrentPage.FinishEnabled = False
            Exit Sub
        End If


        Me.TinWizard.CurrentPage.FinishEnabled = True

    End Sub

    'Fill Z-Units ComboBox
    Private Sub FillZUnits(ByVal lName As String)

        ' The layer is looked up again by name each time, so the list always matches the layer
        ' currently selected.
        Dim pFeatLayer As IFeatureLayer = ET_getLayer(lName)
        Dim pFeatCls As IFeatureClass = pFeatLayer.FeatureClass
        Dim pFields As IFields
        Dim pField As IField = Nothing
        Dim pGeoDef As IGeometryDef
        Dim pShpFld As IField
        Dim i As Integer
        Dim shapeFieldIndex As Integer
        Dim shapeFieldName As String

        pFields = pFeatCls.Fields
        shapeFieldName = pFeatCls.ShapeFieldName
        shapeFieldIndex = pFields.FindField(shapeFieldName)
        ' The shape field's GeometryDef tells whether the geometries carry Z values.
        pShpFld = pFields.Field(shapeFieldIndex)
        pGeoDef = pShpFld.GeometryDef


        ' If an exception occurs, the list keeps the entries added before it. Finally still
        ' releases the layer, class, fields and last field objects.
        Try
            ZFieldComboBox.Items.Clear()
            Dim index As Integer

            'Fills combo box with numeric fields
            If pGeoDef.HasZ Then
                ' The None entry is offered only for layers whose shape field has Z.
                index = ZFieldComboBox.Items.Add(ET_GetMapString(ETMapStrings.info_None))
            End If


            For i = 0 To pFields.FieldCount - 1

                pField = pFields.Field(i)

                ' esriFieldType orders SmallInteger, Integer, Single and Double before String.
                ' This comparison therefore keeps only numeric fields, plus any other types that
                ' come before String.
                If pField.Type < esriFieldType.esriFieldTypeString Then
                    index = ZFieldComboBox.Items.Add(pField.Name)
                End If

            Next

        Catch ex As Exception
            Exit Sub
        Finally
            ET_ReleaseObject(pFeatLayer)
            ET_ReleaseObject(pFeatCls)
            ET_ReleaseObject(pFields)
            ET_ReleaseObject(pField)
        End Try

    End Sub
    ''' <summary>
    ''' The list always starts with None. Linear is added only when the layer's shape type matches
    ''' either polygon string and TIN output is selected, so a point layer or grid output leaves
    ''' None as the only choice.
    ''' </summary>
    Private Sub FillInter(ByVal lName As String)

        Dim pFeatLayer As IFeatureLayer = ET_getLayer(lName)
        Dim pFeatClass As IFeatureClass = pFeatLayer.FeatureClass
        Dim shapeType As String
        shapeType = ET_GetShapeType(pFeatClass)
        cmbInter.Items.Clear()
        cmbInter.Items.Add(ET_GetMapString(ETMapStrings.info_None))
        ' Two polygon spellings are accepted, because ET_GetShapeType may return either one.
        If shapeType = ET_GetMapString(ETMapStrings.info_shp_Polygon) Or shapeType = ET_GetMapString(ETMapStrings.info_shp_Poly) Then
            If EsriRadio.Checked Then
                Dim index As Integer = cmbInter.Items.Add(ET_GetMapString(ETMapStrings.info_linear))
            End If
        End If

    End Sub


#End Region

End Class
End Namespace
