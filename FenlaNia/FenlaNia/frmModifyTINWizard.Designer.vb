Namespace FenlaNia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmModifyTINWizard
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmModifyTINWizard))
        Me.SurfaceWizard = New ETwizard.Wizard
        Me.LayerPage = New ETwizard.WizardPage
        Me.TargetLayerComboBox = New System.Windows.Forms.ComboBox
        Me.TargetLayerLabel = New System.Windows.Forms.Label
        Me.cmdResultShape = New System.Windows.Forms.Button
        Me.txtResult = New System.Windows.Forms.TextBox
        Me.ResultLabel = New System.Windows.Forms.Label
        Me.LayerComboBox = New System.Windows.Forms.ComboBox
        Me.LayerLabel = New System.Windows.Forms.Label
        Me.TriangulationPage = New ETwizard.WizardPage
        Me.HillGroup = New System.Windows.Forms.GroupBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.AltitudeTextBox = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.AzimuthTextBox = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.cmbTriangulate = New System.Windows.Forms.ComboBox
        Me.TriangulateLabel = New System.Windows.Forms.Label
        Me.ZFieldLabel = New System.Windows.Forms.Label
        Me.ZFieldComboBox = New System.Windows.Forms.ComboBox
        Me.SurfaceWizard.SuspendLayout()
        Me.LayerPage.SuspendLayout()
        Me.TriangulationPage.SuspendLayout()
        Me.HillGroup.SuspendLayout()
        Me.SuspendLayout()
        '
        'SurfaceWizard
        '
        Me.SurfaceWizard.Controls.Add(Me.LayerPage)
        Me.SurfaceWizard.Controls.Add(Me.TriangulationPage)
        Me.SurfaceWizard.HelpTitle = "Triangulation Wizard"
        Me.SurfaceWizard.Location = New System.Drawing.Point(12, 12)
        Me.SurfaceWizard.MaximumSize = New System.Drawing.Size(460, 290)
        Me.SurfaceWizard.MinimumSize = New System.Drawing.Size(460, 290)
        Me.SurfaceWizard.Name = "Wizard1"
        Me.SurfaceWizard.Pages.Add(Me.LayerPage)
        Me.SurfaceWizard.Pages.Add(Me.TriangulationPage)
        Me.SurfaceWizard.Size = New System.Drawing.Size(460, 290)
        Me.SurfaceWizard.StartItemIndex = 0
        Me.SurfaceWizard.TabIndex = 0
        '
        'LayerPage
        '
        Me.LayerPage.BackEnabled = False
        Me.LayerPage.Controls.Add(Me.TargetLayerComboBox)
        Me.LayerPage.Controls.Add(Me.TargetLayerLabel)
        Me.LayerPage.Controls.Add(Me.cmdResultShape)
        Me.LayerPage.Controls.Add(Me.txtResult)
        Me.LayerPage.Controls.Add(Me.ResultLabel)
        Me.LayerPage.Controls.Add(Me.LayerComboBox)
        Me.LayerPage.Controls.Add(Me.LayerLabel)
        Me.LayerPage.FinishEnabled = False
        Me.LayerPage.HelpText = "Select the surface feature layer that you wish to align on top of a given layer. " & _
            "(Source/output)"
        Me.LayerPage.Location = New System.Drawing.Point(0, 50)
        Me.LayerPage.Name = "WizardPage1"
        Me.LayerPage.NextEnabled = False
        Me.LayerPage.Size = New System.Drawing.Size(285, 200)
        Me.LayerPage.TabIndex = 21
        Me.LayerPage.TabStop = False
        '
        'TargetLayerComboBox
        '
        Me.TargetLayerComboBox.BackColor = System.Drawing.SystemColors.Window
        Me.TargetLayerComboBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.TargetLayerComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.TargetLayerComboBox.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TargetLayerComboBox.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TargetLayerComboBox.Location = New System.Drawing.Point(18, 98)
        Me.TargetLayerComboBox.Name = "cmbLay1"
        Me.TargetLayerComboBox.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TargetLayerComboBox.Size = New System.Drawing.Size(251, 22)
        Me.TargetLayerComboBox.TabIndex = 46
        Me.TargetLayerComboBox.Visible = False
        '
        'TargetLayerLabel
        '
        Me.TargetLayerLabel.BackColor = System.Drawing.SystemColors.Control
        Me.TargetLayerLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.TargetLayerLabel.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TargetLayerLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.TargetLayerLabel.Location = New System.Drawing.Point(15, 80)
        Me.TargetLayerLabel.Name = "labS1"
        Me.TargetLayerLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TargetLayerLabel.Size = New System.Drawing.Size(177, 17)
        Me.TargetLayerLabel.TabIndex = 45
        Me.TargetLayerLabel.Text = "Destination feature layer:"
        Me.TargetLayerLabel.Visible = False
        '
        'cmdResultShape
        '
        Me.cmdResultShape.BackColor = System.Drawing.SystemColors.Control
        Me.cmdResultShape.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdResultShape.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdResultShape.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdResultShape.Image = CType(resources.GetObject("cmdResultShape.Image"), System.Drawing.Image)
        Me.cmdResultShape.Location = New System.Drawing.Point(244, 162)
        Me.cmdResultShape.Name = "cmdResultShape"
        Me.cmdResultShape.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdResultShape.Size = New System.Drawing.Size(25, 21)
        Me.cmdResultShape.TabIndex = 44
        Me.cmdResultShape.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdResultShape.UseVisualStyleBackColor = False
        Me.cmdResultShape.Visible = False
        '
        'txtResult
        '
        Me.txtResult.AcceptsReturn = True
        Me.txtResult.BackColor = System.Drawing.SystemColors.Window
        Me.txtResult.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtResult.Enabled = False
        Me.txtResult.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtResult.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtResult.Location = New System.Drawing.Point(18, 162)
        Me.txtResult.MaxLength = 0
        Me.txtResult.Name = "txtResult"
        Me.txtResult.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtResult.Size = New System.Drawing.Size(220, 20)
        Me.txtResult.TabIndex = 43
        Me.txtResult.Visible = False
        '
        'ResultLabel
        '
        Me.ResultLabel.BackColor = System.Drawing.SystemColors.Control
        Me.ResultLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.ResultLabel.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ResultLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ResultLabel.Location = New System.Drawing.Point(15, 142)
        Me.ResultLabel.Name = "labS2"
        Me.ResultLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ResultLabel.Size = New System.Drawing.Size(254, 17)
        Me.ResultLabel.TabIndex = 42
        Me.ResultLabel.Text = "Output surface feature layer:"
        Me.ResultLabel.Visible = False
        '
        'LayerComboBox
        '
        Me.LayerComboBox.BackColor = System.Drawing.SystemColors.Window
        Me.LayerComboBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.LayerComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.LayerComboBox.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LayerComboBox.ForeColor = System.Drawing.SystemColors.WindowText
        Me.LayerComboBox.Location = New System.Drawing.Point(18, 36)
        Me.LayerComboBox.Name = "cmbLay"
        Me.LayerComboBox.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LayerComboBox.Size = New System.Drawing.Size(251, 22)
        Me.LayerComboBox.TabIndex = 17
        '
        'LayerLabel
        '
        Me.LayerLabel.BackColor = System.Drawing.SystemColors.Control
        Me.LayerLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.LayerLabel.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LayerLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LayerLabel.Location = New System.Drawing.Point(15, 16)
        Me.LayerLabel.Name = "labS0"
        Me.LayerLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LayerLabel.Size = New System.Drawing.Size(177, 17)
        Me.LayerLabel.TabIndex = 15
        Me.LayerLabel.Text = "Align to feature layer:"
        '
        'TriangulationPage
        '
        Me.TriangulationPage.BackEnabled = True
        Me.TriangulationPage.Controls.Add(Me.HillGroup)
        Me.TriangulationPage.Controls.Add(Me.cmbTriangulate)
        Me.TriangulationPage.Controls.Add(Me.TriangulateLabel)
        Me.TriangulationPage.Controls.Add(Me.ZFieldLabel)
        Me.TriangulationPage.Controls.Add(Me.ZFieldComboBox)
        Me.TriangulationPage.FinishEnabled = False
        Me.TriangulationPage.HelpText = "Enter the tin creation options that you wish to use when making the tin."
        Me.TriangulationPage.Location = New System.Drawing.Point(0, 50)
        Me.TriangulationPage.Name = "WizardPage2"
        Me.TriangulationPage.NextEnabled = False
        Me.TriangulationPage.Size = New System.Drawing.Size(285, 200)
        Me.TriangulationPage.TabIndex = 22
        Me.TriangulationPage.TabStop = False
        '
        'HillGroup
        '
        Me.HillGroup.Controls.Add(Me.Label4)
        Me.HillGroup.Controls.Add(Me.Label2)
        Me.HillGroup.Controls.Add(Me.AltitudeTextBox)
        Me.HillGroup.Controls.Add(Me.Label1)
        Me.HillGroup.Controls.Add(Me.AzimuthTextBox)
        Me.HillGroup.Controls.Add(Me.Label3)
        Me.HillGroup.Location = New System.Drawing.Point(6, 94)
        Me.HillGroup.Name = "fraHill"
        Me.HillGroup.Size = New System.Drawing.Size(273, 91)
        Me.HillGroup.TabIndex = 38
        Me.HillGroup.TabStop = False
        Me.HillGroup.Text = "Average Hillside Definition"
        Me.HillGroup.Visible = False
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.SystemColors.Control
        Me.Label4.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label4.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label4.Location = New System.Drawing.Point(208, 61)
        Me.Label4.Name = "Label4"
        Me.Label4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label4.Size = New System.Drawing.Size(53, 20)
        Me.Label4.TabIndex = 38
        Me.Label4.Text = "Degrees"
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.SystemColors.Control
        Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label2.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(208, 22)
        Me.Label2.Name = "Label2"
        Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label2.Size = New System.Drawing.Size(53, 20)
        Me.Label2.TabIndex = 37
        Me.Label2.Text = "Degrees"
        '
        'AltitudeTextBox
        '
        Me.AltitudeTextBox.AcceptsReturn = True
        Me.AltitudeTextBox.Location = New System.Drawing.Point(119, 61)
        Me.AltitudeTextBox.Name = "txtAltitude"
        Me.AltitudeTextBox.Size = New System.Drawing.Size(83, 20)
        Me.AltitudeTextBox.TabIndex = 36
        Me.AltitudeTextBox.Text = "45"
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.SystemColors.Control
        Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(12, 61)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label1.Size = New System.Drawing.Size(101, 20)
        Me.Label1.TabIndex = 35
        Me.Label1.Text = "Altitude Angle:"
        '
        'AzimuthTextBox
        '
        Me.AzimuthTextBox.Location = New System.Drawing.Point(119, 22)
        Me.AzimuthTextBox.Name = "txtAzimuth"
        Me.AzimuthTextBox.Size = New System.Drawing.Size(83, 20)
        Me.AzimuthTextBox.TabIndex = 33
        Me.AzimuthTextBox.Text = "315"
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.SystemColors.Control
        Me.Label3.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label3.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label3.Location = New System.Drawing.Point(12, 22)
        Me.Label3.Name = "Label3"
        Me.Label3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label3.Size = New System.Drawing.Size(101, 20)
        Me.Label3.TabIndex = 32
        Me.Label3.Text = "Azimuth Angle:"
        '
        'cmbTriangulate
        '
        Me.cmbTriangulate.BackColor = System.Drawing.SystemColors.Window
        Me.cmbTriangulate.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmbTriangulate.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTriangulate.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbTriangulate.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cmbTriangulate.Location = New System.Drawing.Point(18, 50)
        Me.cmbTriangulate.Name = "cmbTriangulate"
        Me.cmbTriangulate.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmbTriangulate.Size = New System.Drawing.Size(251, 22)
        Me.cmbTriangulate.TabIndex = 37
        Me.cmbTriangulate.Visible = False
        '
        'TriangulateLabel
        '
        Me.TriangulateLabel.BackColor = System.Drawing.SystemColors.Control
        Me.TriangulateLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.TriangulateLabel.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TriangulateLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.TriangulateLabel.Location = New System.Drawing.Point(15, 25)
        Me.TriangulateLabel.Name = "labS3"
        Me.TriangulateLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TriangulateLabel.Size = New System.Drawing.Size(143, 16)
        Me.TriangulateLabel.TabIndex = 36
        Me.TriangulateLabel.Text = "Triangulate:"
        Me.TriangulateLabel.Visible = False
        '
        'ZFieldLabel
        '
        Me.ZFieldLabel.BackColor = System.Drawing.SystemColors.Control
        Me.ZFieldLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.ZFieldLabel.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ZFieldLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ZFieldLabel.Location = New System.Drawing.Point(15, 85)
        Me.ZFieldLabel.Name = "labZ"
        Me.ZFieldLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ZFieldLabel.Size = New System.Drawing.Size(143, 16)
        Me.ZFieldLabel.TabIndex = 35
        Me.ZFieldLabel.Text = "Z Value Field:"
        Me.ZFieldLabel.Visible = False
        '
        'ZFieldComboBox
        '
        Me.ZFieldComboBox.BackColor = System.Drawing.SystemColors.Window
        Me.ZFieldComboBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.ZFieldComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ZFieldComboBox.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ZFieldComboBox.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ZFieldComboBox.Location = New System.Drawing.Point(18, 110)
        Me.ZFieldComboBox.Name = "cmbZ"
        Me.ZFieldComboBox.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ZFieldComboBox.Size = New System.Drawing.Size(251, 22)
        Me.ZFieldComboBox.TabIndex = 34
        Me.ZFieldComboBox.Visible = False
        '
        'frmModifyTINWizard
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(484, 308)
        Me.Controls.Add(Me.SurfaceWizard)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.Name = "frmModifyTINWizard"
        Me.Text = "Align a TIN layer or Shapefile to another feature layer"
        Me.SurfaceWizard.ResumeLayout(False)
        Me.LayerPage.ResumeLayout(False)
        Me.LayerPage.PerformLayout()
        Me.TriangulationPage.ResumeLayout(False)
        Me.HillGroup.ResumeLayout(False)
        Me.HillGroup.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents SurfaceWizard As ETwizard.Wizard
    Friend WithEvents LayerPage As ETwizard.WizardPage
    Public WithEvents LayerComboBox As System.Windows.Forms.ComboBox
    Public WithEvents LayerLabel As System.Windows.Forms.Label
    Friend WithEvents TriangulationPage As ETwizard.WizardPage
    Public WithEvents ZFieldLabel As System.Windows.Forms.Label
    Public WithEvents ZFieldComboBox As System.Windows.Forms.ComboBox
    Public WithEvents TriangulateLabel As System.Windows.Forms.Label
    Public WithEvents cmbTriangulate As System.Windows.Forms.ComboBox
    Public WithEvents cmdResultShape As System.Windows.Forms.Button
    Public WithEvents txtResult As System.Windows.Forms.TextBox
    Public WithEvents ResultLabel As System.Windows.Forms.Label
    Friend WithEvents HillGroup As System.Windows.Forms.GroupBox
    Public WithEvents Label4 As System.Windows.Forms.Label
    Public WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents AltitudeTextBox As System.Windows.Forms.TextBox
    Public WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents AzimuthTextBox As System.Windows.Forms.TextBox
    Public WithEvents Label3 As System.Windows.Forms.Label
    Public WithEvents TargetLayerComboBox As System.Windows.Forms.ComboBox
    Public WithEvents TargetLayerLabel As System.Windows.Forms.Label
End Class
End Namespace
