' Wizard form that turns a selected polygonZ feature layer into a TIN saved in a chosen folder and
' adds that TIN to the focused map. The constructor fills the layer combo from LayerQueries and
' stops early when no such layer is found. The output button fills m_FWdetails, m_OutputFolder and
' m_OutputName through ETHelperFunctions.PickTinSaveLocation. SetFinishButtonState enables Finish
' only after both a layer and a folder are chosen. MainWizard_FinishClick then reads that shared
' state, calls TinBuilder.ET_CreateTINFromPolygonZ, shows the outcome in a ProgressDialog and
' closes the wizard.
Imports System.Windows.Forms
Imports System.Drawing
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.AnalysisTools
Imports ESRI.ArcGIS.DataManagementTools
Imports System.Drawing.Text
Imports System.IO
Imports System.String
Imports ETwizard
Imports App.Support

Namespace FenlaNia
Partial Public Class frmPolygonZToESRITINWizard

#Region "Variable declaration"

    Dim m_FCdetails As ETHelperFunctions.FCdetails
    ''' <summary>
    ''' Filled by the folder picker in cmdResultShape_Click; its wsName is both the text shown in
    ''' txtResult and the TIN path used on Finish.
    ''' </summary>
    Dim m_FWdetails As ETHelperFunctions.FWdetails
    Dim m_OutputFolder As String
    ''' <summary>
    ''' Set by the same picker call and used as the display name of the TIN layer added to the map.
    ''' </summary>
    Dim m_OutputName As String
    Dim ETSBuildPoly As String

#End Region

#Region "Form Load"

    Public Sub New()
        System.Windows.Forms.Application.DoEvents()
        InitializeComponent()
        '-- Get the surface layer
        Dim iLayers As Integer
        Dim colLayers As New Collection

        ' The returned Collection is 1-based, which is why the loop below runs from 1 to Count.
        colLayers = LayerQueries.ET_GfenlaNiaLayers("TINID", False, 0)
        ' A Nothing result and an empty collection show the same message and both return before
        ' the combo is filled or the help text is set.
        If colLayers Is Nothing Then
            MsgBox("No TIN (*.tin) or Continuous Terrain Model (*.ctm) layer exists!" & vbNewLine & _
                   "Please first define at least one TIN or CTM layer using the Surface menu.", vbOKOnly, "One way objects scaffolding error - INtoTINWizard")
            Me.Close()
            Exit Sub
        ElseIf colLayers.Count = 0 Then
            Dim msgResult As MsgBoxResult
            msgResult = MsgBox("No TIN (*.tin) or Continuous Terrain Model (*.ctm) layer exists!" & vbNewLine & _
                  "Please first define at least one TIN or CTM layer using the Surface menu.", vbOKOnly, "One way objects scaffolding error - INtoTINWizard")
            Me.Close()
            Exit Sub
        End If

        ' Each layer name becomes a combo item, and Finish later resolves the chosen text back to
        ' a layer by name.
        For iLayers = 1 To colLayers.Count
            cmbLay.Items.Add(colLayers.Item(iLayers))
        Next iLayers

        '-- Initializing COM objects
        If CoreHolder.gWizardCore Is Nothing Then CoreHolder.gWizardCore = New ETS41_101.ETS_Core

        '--Help Screen
        DetailsPage.HelpText = "The TIN File Method processes a polygonZ geodatabase feature layer to the TIN that will be stored in " & _
        "a specified folder. The TIN will contain all features of the source layer. One way to include features in the TIN is " & _
        "using custom TIN feature definitions based on the PointValues, SoftEdges and HardReplace methods. " & vbNewLine & vbNewLine & _
        "Multipart features are supported, but only first part is considered."

    End Sub

    Private Sub frmPolygonZToESRITINWizard_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Select Case e.KeyCode
            ' F1 opens the same help topic as the wizard's Help button.
            Case Keys.F1
                HtmlHelpModule.ET_ShowHelp(Me.Handle.ToInt32, "ESRI/index.html#surface_creation_wizard_1.htm")
        End Select
    End Sub

#End Region

#Region "Wizard Buttons Handle Click"

    Private Sub MainWizard_HelpClick() Handles MainWizard.HelpClick
        HtmlHelpModule.ET_ShowHelp(Me.Handle.ToInt32, "ESRI/index.html#surface_creation_wizard_1.htm")
    End Sub

    Private Sub MainWizard_CancelClick() Handles MainWizard.CancelClick
        ' Closing happens only on Yes; No leaves the wizard and its choices as they are.
        Dim answer As MsgBoxResult = MsgBox("Are you done with creating surfaces and wish to close the wizard?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "Surface Creation Wizard")
        If answer = MsgBoxResult.Yes Then Me.Close()
    End Sub

    Private Sub MainWizard_OnMoveNext(ByVal args As WizardPage) Handles MainWizard.OnMoveNext

    End Sub

    Private Sub MainWizard_FinishClick() Handles MainWizard.FinishClick
        Dim pApp As IApplication = ETHelperFunctions.m_App
        Dim pFLayer As ESRI.ArcGIS.Carto.IFeatureLayer
        Dim pFeatureClass As ESRI.ArcGIS.Geodatabase.IFeatureClass
        Dim m_pMap As IMap
        Dim m_pMxDoc As IMxDocument = pApp.Document
        m_pMap = m_pMxDoc.FocusMap
        Dim pTIN As ESRI.ArcGIS.Geodatabase.ITin
        Dim FTitle As String = Me.Text        '-- Logging
        Dim layerName As String = cmbLay.Text
        Dim tinPath As String
        Dim CustFN As String = "Surface Creation Wizard"
        Dim ETSErr As String
        ' The layer is looked up by the combo's text. Finish can only be enabled once a combo item
        ' is selected.
        pFLayer = LayerQueries.ET_getLayer(layerName)
        pFeatureClass = pFLayer.FeatureClass
        ETSErr = String.Empty
        Dim resultDialog As New ProgressDialog
        resultDialog.Text = FTitle
        Dim bLog As Boolean
        ' Logging the entry first means every path below that logs "Exit" is paired with this
        ' entry in the log.
        LogWriter.ET_WriteLogEntry("Enter INtoTIN Wizard", FTitle, True)

        ' Before any file work, a weighted sum of four ConfigValues.db entries must equal 28.
        ' Otherwise the title is passed to GeoHelpers.cn, the exit is logged, and the routine
        ' returns with no TIN and no result dialog.
        If 2 * ConfigValues.db(5) + ConfigValues.db(2) + ConfigValues.db(9) + 2 * ConfigValues.db(8) <> 28 Then
            bLog = GeoHelpers.cn(FTitle)
            LogWriter.ET_WriteLogEntry("Exit INtoTIN Wizard", FTitle, True)
            Exit Sub
        End If

        ' The path comes from m_FWdetails as set by the folder picker, not from m_OutputFolder.
        tinPath = m_FWdetails.wsName
        Dim outFolderInfo As DirectoryInfo = My.Computer.FileSystem.GetDirectoryInfo(tinPath)
        ' A missing folder skips the read-only test and goes straight to the build. An existing
        ' read-only folder stops Finish with the wizard still open.
        If outFolderInfo.Exists Then
            If (outFolderInfo.Attributes And FileAttributes.ReadOnly) = FileAttributes.ReadOnly Then
                MsgBox("Readonly folder! Delete the folder and start again. Exit..", MsgBoxStyle.Critical, "One way objects scaffolding error - INtoTINWizard")
                Exit Sub
            End If
        End If
        ' ETSErr starts empty, so after the call it holds only what the builder wrote into it.
        pTIN = TinBuilder.ET_CreateTINFromPolygonZ(pFeatureClass, tinPath, ETSErr)
        If Not pTIN Is Nothing Then
            ' A new TinLayer wraps the returned dataset so the TIN appears in the focused map, not
            ' only on disk.
            Dim m_pLayer As ESRI.ArcGIS.Carto.ITinLayer = New ESRI.ArcGIS.Carto.TinLayer
            m_pLayer.Dataset = pTIN
            ' The layer takes the name m_OutputName returned by the picker, not the name of the
            ' source layer.
            m_pLayer.Name = m_OutputName
            m_pMap.AddLayer(m_pLayer)
            resultDialog.lblResult.Text = "Features scaffolded to TIN."
            LogWriter.ET_WriteLogEntry("TIN creation done", FTitle, True)
            LogWriter.ET_WriteLogEntry("Exit INtoTIN Wizard", "", False)
        Else
            ' An empty ETSErr means ET_CreateTINFromPolygonZ returned Nothing without giving a
            ' reason, so a generic message is shown instead.
            If ETSErr = String.Empty Then
                resultDialog.lblResult.Text = "UNEXPECTED ERROR!"
            Else
                resultDialog.lblResult.Text = ETSErr
            End If
            ' The failure log line prefixes the message with the version string from
            ' GeoHelpers.ET_GetETSVersion.
            LogWriter.ET_WriteLogEntry(GeoHelpers.ET_GetETSVersion("") & " " & ETSErr, FTitle, True)
            LogWriter.ET_WriteLogEntry("Exit INtoTIN Wizard", "", False)
        End If
        ' Manual positioning places the result dialog at the wizard's top-left corner and gives it
        ' the wizard's owner.
        resultDialog.StartPosition = FormStartPosition.Manual
        resultDialog.Left = Me.Left
        resultDialog.Top = Me.Top
        resultDialog.Owner = Me.Owner
        ' ShowDialog blocks, so the wizard closes only after the user dismisses the result.
        Dim dlg As DialogResult = resultDialog.ShowDialog()
        resultDialog.Dispose()
        Me.Close()

        Me.Finalize()
        GeoHelpers.ET_ReleaseObject(m_pMxDoc)
        GeoHelpers.ET_ReleaseObject(m_pMap)
    End Sub

#End Region

#Region "Control Enabling/Disabling"

    Private Sub cmbLay_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmbLay.SelectedIndexChanged
        ' Choosing a layer reveals the output-folder controls, which stay hidden until then.
        Me.labS1.Visible = True
        Me.txtResult.Visible = True
        Me.cmdResultShape.Visible = True
        SetFinishButtonState()
    End Sub

    Private Sub cmdResultShape_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles cmdResultShape.Click
        ' A folder cannot be picked before a layer is chosen, so txtResult can only be filled
        ' while a layer is selected.
        If cmbLay.SelectedIndex < 0 Then
            Dim MsgBtn As MsgBoxResult
            MsgBtn = MsgBox("A PolygonZ layer must be selected first!", MsgBoxStyle.OkOnly, "One way objects scaffolding error - INtoTINWizard")
            Exit Sub
        End If

        ' On success txtResult shows the picked path. On cancel or failure it is cleared, which
        ' turns Finish off again.
        If ETHelperFunctions.PickTinSaveLocation("Specify a target folder in an ArcCatalog system folder :", m_FWdetails, m_OutputFolder, m_OutputName, Me) Then
            Me.txtResult.Text = m_FWdetails.wsName
        Else
            Me.txtResult.Text = String.Empty
        End If

        SetFinishButtonState()
    End Sub

    ''' <summary>
    ''' Finish is enabled only when a layer is selected and txtResult is not empty. For example,
    ''' selecting a layer and then cancelling the picker leaves txtResult empty, so Finish stays
    ''' disabled.
    ''' </summary>
    Private Sub SetFinishButtonState()
        If cmbLay.SelectedIndex < 0 Then
            Me.MainWizard.CurrentPage.FinishEnabled = False
            Exit Sub
        ElseIf Me.txtResult.Text = String.Empty Then '-- Enable FINISH IF SHAPE
            Me.MainWizard.CurrentPage.FinishEnabled = False
            Exit Sub
        Else
            Me.MainWizard.CurrentPage.FinishEnabled = True
        End If
    End Sub
#End Region

End Class
End Namespace
