' Runs a wizard that computes Z characteristics for polylines in a Z-enabled feature layer,
' writing either back into the same class or into a new one. The constructor loads the eligible
' layers into the combo box and closes the form if none are found. Each input event calls
' CheckEnables, which enables the Next button only when the inputs are valid. Finish is enabled
' only after moving to the next page. FinishClick reads the inputs, deletes a class marked for
' replacement, runs the shared core, shows the result in a progress dialog and closes the wizard.
Option Strict Off
Option Explicit On

Imports App.Support
Namespace FenlaNia
Public Class frmZCharsWizard
    ''' <summary>
    ''' Output feature class details, filled by PickFeatureClassOutput when the user picks a result.
    ''' FinishClick reads its name, and reads its location and replace flag to delete an existing
    ''' class first.
    ''' </summary>
    Dim m_PolyLinez As ETHelperFunctions.FCdetails
    Sub New()

        Dim i As Integer

        Application.DoEvents()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        Dim lays As New Collection
        ' A Nothing result and an empty collection get the same treatment below: a message, then
        ' the form closes before the combo box is filled.
        lays = LayerQueries.ET_GetZFeatureLayers(ResourceStrings.GetThemeString(3006), False)
        If lays Is Nothing Then
            MsgBox(ResourceStrings.GetThemeString(91294), MsgBoxStyle.OkOnly, ResourceStrings.GetThemeString(208))
            Me.Close()
            Exit Sub
        End If

        i = 0
        If lays.Count = i Then
            MsgBox(ResourceStrings.GetThemeString(91294), MsgBoxStyle.OkOnly, ResourceStrings.GetThemeString(208))
            Me.Close()
            Exit Sub
        End If

        'load names into combo boxes
        For i = 1 To lays.Count
            ' VB Collection items are 1-based, so the loop runs from 1 to Count rather than from
            ' 0.
            Me.cmbLay.Items.Add(lays.Item(i))
        Next i
        ' The core is created once and kept on CoreHolder, so later wizards reuse the same
        ' instance.
        If CoreHolder.gWizardCore Is Nothing Then CoreHolder.gWizardCore = New ETS41_101.ETS_Core
        PageOne.HelpText = ResourceStrings.GetThemeString(142606)
    End Sub
    Private Sub Form_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Select Case eventArgs.KeyCode
            Case System.Windows.Forms.Keys.F1
                HtmlHelpModule.ET_ShowHelp(Me.Handle.ToInt32(), ResourceStrings.GetThemeString(140728))

        End Select
    End Sub


    Private Sub MainWizard_HelpClick() Handles MainWizard.HelpClick
        HtmlHelpModule.ET_ShowHelp(Me.Handle.ToInt32(), ResourceStrings.GetThemeString(140728))
    End Sub

    Private Sub MainWizard_CancelClick() Handles MainWizard.CancelClick
        'close the form
        Dim response As MsgBoxResult
        ' Cancel closes the form only after a Yes. No leaves the wizard unchanged.
        response = MsgBox(ResourceStrings.GetThemeString(59246), MsgBoxStyle.YesNo + MsgBoxStyle.Question, ResourceStrings.GetThemeString(59331))
        If response = MsgBoxResult.Yes Then Me.Close()
    End Sub

    Private Sub MainWizard_OnMoveNext(ByVal newPage As ETwizard.WizardPage) Handles MainWizard.OnMoveNext
        ' CheckEnables never turns Finish on, so reaching the next page is the only way the Finish
        ' button becomes usable.
        Me.MainWizard.CurrentPage.FinishEnabled = True
    End Sub

    Private Sub MainWizard_FinishClick() Handles MainWizard.FinishClick
        Dim oMap As ESRI.ArcGIS.Carto.IMap, oMxdoc As ESRI.ArcGIS.ArcMapUI.IMxDocument
        Dim isNewClass As Boolean, isPercent As Boolean, noDataValue As Double, ptString As String
        Dim App As ESRI.ArcGIS.Framework.IApplication, polyFC As ESRI.ArcGIS.Geodatabase.IFeatureClass
        Dim fLayer As ESRI.ArcGIS.Carto.IFeatureLayer
        Dim intFC As ESRI.ArcGIS.Geodatabase.IFeatureClass, linInt As Long, angInt As Long
        Dim TitleString As String = Me.Text
        App = ETHelperFunctions.m_App
        oMxdoc = App.Document
        oMap = oMxdoc.FocusMap
        Dim sName As String = cmbLay.Text
        ' CheckEnables has already required both boxes to be numeric and non-negative before Next
        ' could be used to get here.
        linInt = CLng(LinearTextBox.Text)
        angInt = CLng(AngleTextBox.Text)
        ' A non-numeric no-data entry falls back to a default. For example, "abc" gives
        ' -1000000000.0, while "-9999" is used as -9999.
        If IsNumeric(NoDataTextBox.Text) Then
            noDataValue = CDbl(NoDataTextBox.Text)
        Else
            noDataValue = -1000000000.0
        End If
        isNewClass = NewRadioButton.Checked
        '
        Dim strResult As String
        Dim strShapeName As String
        strShapeName = m_PolyLinez.fullName
        ' An existing class is deleted before a run into a new class; if deletion fails, the error
        ' shows in red and the form stays open.
        If isNewClass And m_PolyLinez.classReplace Then
            If ETHelperFunctions.ET_DeleteFC(m_PolyLinez.locationPath, m_PolyLinez.baseName, m_PolyLinez.locationCategory) = False Then
                Me.MainWizard.labDescription.Text = ResourceStrings.GetThemeString(37045) & m_PolyLinez.fullName & ResourceStrings.GetThemeString(128147)
                Me.MainWizard.labDescription.ForeColor = Color.Red
                Me.txtResult.Text = ""
                Exit Sub
            End If
        End If
        ' isPercent True asks for slope in percent, False for degrees.
        If PercentRadio.Checked Then
            isPercent = True
        Else
            isPercent = False
        End If
        ' strResult starts empty. After the core call it is read as the failure text, and the
        ' generic message is used only if it is still empty.
        strResult = String.Empty
        ptString = "sfc"
        ' Create a new log object 
        Dim log As New ProgressDialog
        log.Text = TitleString
        Dim sux As Boolean = LogWriter.ET_WriteLogEntry(ResourceStrings.GetThemeString(36101), TitleString, True)
        ' If this weighted sum of configuration values is not 28, script help is shown, a log
        ' entry is written and the method returns with the wizard still open.
        If 2 * ConfigValues.CheckDigits(5) + ConfigValues.CheckDigits(2) + ConfigValues.CheckDigits(9) + 2 * ConfigValues.CheckDigits(8) <> 28 Then
            Dim sux38 As Boolean = GeoHelpers.ET_ShowScriptHelp(TitleString)
            sux = LogWriter.ET_WriteLogEntry(ResourceStrings.GetThemeString(93413), TitleString, True)
            Exit Sub
        End If
        ' The layer is looked up again by the combo box text, the same name that was loaded into
        ' the list.
        fLayer = LayerQueries.ET_getLayer(sName)
        intFC = fLayer.FeatureClass


        ' A non-Nothing class means success. The last argument selects percent (True) or degree
        ' (False) slope units.
        polyFC = CoreHolder.gWizardCore.PolylineZCharacteristics(intFC, isNewClass, strShapeName, linInt, angInt, noDataValue, strResult, isPercent)

        If Not polyFC Is Nothing Then
            ' Only a newly created class is added to the map. A run into the same class reuses the
            ' layer already shown.
            If isNewClass = True Then LayerQueries.ET_AddLayerToMap(polyFC, oMap)
            log.lblResultName.Text = ResourceStrings.GetThemeString(92111)
            sux = LogWriter.ET_WriteLogEntry(ResourceStrings.GetThemeString(92180), TitleString, True)
            sux = LogWriter.ET_WriteLogEntry(ResourceStrings.GetThemeString(92216), "", False)
        Else
            ' The core returned no class. Its message is shown when it gave one, otherwise a
            ' generic failure text.
            If strResult = String.Empty Then
                log.lblResultName.Text = ResourceStrings.GetThemeString(93568)
            Else
                log.lblResultName.Text = strResult
            End If
            sux = LogWriter.ET_WriteLogEntry(GeoHelpers.ET_GetETSVersion("") & ResourceStrings.GetThemeString(36162) & strResult, TitleString, True)
            sux = LogWriter.ET_WriteLogEntry(ResourceStrings.GetThemeString(92216), "", False)
        End If
        ' The result dialog opens modally over the wizard's position. The wizard closes only after
        ' the user dismisses it.
        log.StartPosition = FormStartPosition.Manual
        log.Left = Me.Left
        log.Top = Me.Top
        log.Owner = Me.Owner
        log.ShowDialog()
        Me.Close()
        Me.Finalize()
        ' The document and map COM references are released after the form closes.
        GeoHelpers.ET_ReleaseObject(oMxdoc)
        GeoHelpers.ET_ReleaseObject(oMap)
    End Sub


    Private Sub cmbLay_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmbLay.SelectedIndexChanged
        ' The parameter controls stay hidden until a layer is chosen. The output name controls
        ' appear only when a new class is selected.
        labS1.Visible = True
        lblLin.Visible = True
        LinearTextBox.Visible = True
        lblAng.Visible = True
        AngleTextBox.Visible = True
        labS2.Visible = True
        NoDataTextBox.Visible = True
        labS3.Visible = True
        SameRadioButton.Visible = True
        NewRadioButton.Visible = True
        If NewRadioButton.Checked = True Then
            txtResult.Visible = True
            cmdResultShape.Visible = True
        End If
        CheckEnables()
    End Sub
    Private Sub cmdResultShape_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdResultShape.Click
        ' A layer must be chosen before an output can be picked. Otherwise a message is shown and
        ' the picker does not open.
        If cmbLay.SelectedIndex < 0 Then
            MsgBox(ResourceStrings.GetThemeString(93790), MsgBoxStyle.OkOnly, ResourceStrings.GetThemeString(208))
            Exit Sub
        End If

        ' On success the picker fills m_PolyLinez. On cancel the text box is cleared, so
        ' CheckEnables disables Next while New is selected.
        If ETHelperFunctions.PickFeatureClassOutput(ResourceStrings.GetThemeString(85180), m_PolyLinez, Me) = True Then
            txtResult.Text = m_PolyLinez.fullName
        Else
            txtResult.Text = String.Empty
        End If
        CheckEnables()
    End Sub

    ''' <summary>
    ''' Both integer boxes share this handler. Setting Handled to the helper's result lets it
    ''' discard keystrokes it rejects.
    ''' </summary>
    Private Sub LinearTextBox_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles LinearTextBox.KeyPress, AngleTextBox.KeyPress
        Dim typedChar As Char = eventArgs.KeyChar
        Dim box As TextBox = CType(eventSender, System.Windows.Forms.TextBox)
        eventArgs.Handled = GeoHelpers.ET_CheckInteger(box, typedChar)
    End Sub

    ''' <summary>
    ''' Every edit in any of the three boxes revalidates the whole page.
    ''' </summary>
    Private Sub LinearTextBox_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles LinearTextBox.TextChanged, AngleTextBox.TextChanged, NoDataTextBox.TextChanged
        CheckEnables()
    End Sub

    Private Sub NoDataTextBox_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles NoDataTextBox.KeyPress
        Dim typedChar As Char = eventArgs.KeyChar
        Dim box As TextBox = CType(eventSender, System.Windows.Forms.TextBox)
        ' The no-data box accepts decimal input, unlike the two integer boxes.
        eventArgs.Handled = GeoHelpers.ET_CheckDouble(box, typedChar, False)
    End Sub


    Private Sub SameRadioButton_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles NewRadioButton.Click, SameRadioButton.Click
        ' Switching to New shows the output picker and switching to Same hides it. The new state
        ' is then revalidated, since only New requires an output name.
        If NewRadioButton.Checked = True Then
            txtResult.Visible = True
            cmdResultShape.Visible = True
        Else
            txtResult.Visible = False
            cmdResultShape.Visible = False
        End If
        CheckEnables()
    End Sub

    ''' <summary>
    ''' The checks run in order and the first failure disables both buttons and returns. For
    ''' example, Linear "5" with Angle "-1" passes the linear checks and then fails the angle check.
    ''' The no-data box is not checked, because FinishClick supplies a default for it.
    ''' </summary>
    Private Sub CheckEnables()
        If Me.cmbLay.SelectedIndex < 0 Then
            Me.MainWizard.CurrentPage.FinishEnabled = False
            Me.MainWizard.CurrentPage.NextEnabled = False
            Exit Sub
        End If
        If IsNumeric(Me.LinearTextBox.Text) = False Then
            Me.MainWizard.CurrentPage.FinishEnabled = False
            Me.MainWizard.CurrentPage.NextEnabled = False
            Exit Sub
        End If
        If CInt(Me.LinearTextBox.Text) < 0 Then
            Me.MainWizard.CurrentPage.FinishEnabled = False
            Me.MainWizard.CurrentPage.NextEnabled = False
            Exit Sub
        End If
        If IsNumeric(Me.AngleTextBox.Text) = False Then
            Me.MainWizard.CurrentPage.FinishEnabled = False
            Me.MainWizard.CurrentPage.NextEnabled = False
            Exit Sub
        End If
        If CInt(Me.AngleTextBox.Text) < 0 Then
            Me.MainWizard.CurrentPage.FinishEnabled = False
            Me.MainWizard.CurrentPage.NextEnabled = False
            Exit Sub
        End If
        ' A new class also needs an output chosen through the picker. When writing into the same
        ' class, the result text box is ignored.
        If Me.NewRadioButton.Checked Then

            If Me.txtResult.Text = String.Empty Then
                Me.MainWizard.CurrentPage.FinishEnabled = False
                Me.MainWizard.CurrentPage.NextEnabled = False
                Exit Sub
            End If
        End If
        ' Only Next is enabled here. Finish stays as it was until OnMoveNext enables it.
        Me.MainWizard.CurrentPage.NextEnabled = True
    End Sub

End Class
End Namespace
