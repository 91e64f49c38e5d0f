Namespace FenlaNia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmBuildTINWizard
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmBuildTINWizard))
        Me.TinWizard = New ETwizard.Wizard
        Me.FirstPage = New ETwizard.WizardPage
        Me.OptionGroup = New System.Windows.Forms.GroupBox
        Me.PolygonZRadio = New System.Windows.Forms.RadioButton
        Me.EsriRadio = New System.Windows.Forms.RadioButton
        Me.cmdResultShape = New System.Windows.Forms.Button
        Me.txtResult = New System.Windows.Forms.TextBox
        Me.LayerComboBox = New System.Windows.Forms.ComboBox
        Me.ResultLabel = New System.Windows.Forms.Label
        Me.LayerLabel = New System.Windows.Forms.Label
        Me.SecondPage = New ETwizard.WizardPage
        Me.cmbInter = New System.Windows.Forms.ComboBox
        Me.InterpolationLabel = New System.Windows.Forms.Label
        Me.ZFieldLabel = New System.Windows.Forms.Label
        Me.ZFieldComboBox = New System.Windows.Forms.ComboBox
        Me.HillGroup = New System.Windows.Forms.GroupBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.AltitudeBox = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.AzimuthBox = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.TinWizard.SuspendLayout()
        Me.FirstPage.SuspendLayout()
        Me.OptionGroup.SuspendLayout()
        Me.SecondPage.SuspendLayout()
        Me.HillGroup.SuspendLayout()
        Me.SuspendLayout()
        '
        'TinWizard
        '
        Me.TinWizard.Controls.Add(Me.FirstPage)
        Me.TinWizard.Controls.Add(Me.SecondPage)
        Me.TinWizard.HelpTitle = "TIN Wizard"
        Me.TinWizard.Location = New System.Drawing.Point(12, 12)
        Me.TinWizard.MaximumSize = New System.Drawing.Size(460, 290)
        Me.TinWizard.MinimumSize = New System.Drawing.Size(460, 290)
        Me.TinWizard.Name = "Wizard1"
        Me.TinWizard.Pages.Add(Me.FirstPage)
        Me.TinWizard.Pages.Add(Me.SecondPage)
        Me.TinWizard.Size = New System.Drawing.Size(460, 290)
        Me.TinWizard.StartItemIndex = 0
        Me.TinWizard.TabIndex = 0
        '
        'FirstPage
        '
        Me.FirstPage.BackEnabled = False
        Me.FirstPage.Controls.Add(Me.OptionGroup)
        Me.FirstPage.Controls.Add(Me.cmdResultShape)
        Me.FirstPage.Controls.Add(Me.txtResult)
        Me.FirstPage.Controls.Add(Me.LayerComboBox)
        Me.FirstPage.Controls.Add(Me.ResultLabel)
        Me.FirstPage.Controls.Add(Me.LayerLabel)
        Me.FirstPage.FinishEnabled = False
        Me.FirstPage.HelpText = "After checking the output type to be created, you select a layer from the comboBo" & _
            "x which will be used as the 2D source for the TIN Surface that will be created."
        Me.FirstPage.Location = New System.Drawing.Point(0, 50)
        Me.FirstPage.Name = "WizardPage1"
        Me.FirstPage.NextEnabled = False
        Me.FirstPage.Size = New System.Drawing.Size(285, 200)
        Me.FirstPage.TabIndex = 21
        Me.FirstPage.TabStop = False
        '
        'OptionGroup
        '
        Me.OptionGroup.Controls.Add(Me.PolygonZRadio)
        Me.OptionGroup.Controls.Add(Me.EsriRadio)
        Me.OptionGroup.Location = New System.Drawing.Point(18, 76)
        Me.OptionGroup.Name = "GroupBox2"
        Me.OptionGroup.Size = New System.Drawing.Size(254, 49)
        Me.OptionGroup.TabIndex = 25
        Me.OptionGroup.TabStop = False
        Me.OptionGroup.Text = "Type"
        Me.OptionGroup.Visible = False
        '
        'PolygonZRadio
        '
        Me.PolygonZRadio.AutoSize = True
        Me.PolygonZRadio.Location = New System.Drawing.Point(145, 19)
        Me.PolygonZRadio.Name = "RadioButton2"
        Me.PolygonZRadio.Size = New System.Drawing.Size(91, 17)
        Me.PolygonZRadio.TabIndex = 1
        Me.PolygonZRadio.Text = "PolygonZ Type"
        Me.PolygonZRadio.UseVisualStyleBackColor = True
        '
        'EsriRadio
        '
        Me.EsriRadio.AutoSize = True
        Me.EsriRadio.Checked = True
        Me.EsriRadio.Location = New System.Drawing.Point(6, 19)
        Me.EsriRadio.Name = "RadioButton1"
        Me.EsriRadio.Size = New System.Drawing.Size(71, 17)
        Me.EsriRadio.TabIndex = 0
        Me.EsriRadio.TabStop = True
        Me.EsriRadio.Text = "TIN Type"
        Me.EsriRadio.UseVisualStyleBackColor = True
        '
        'cmdResultShape
        '
        Me.cmdResultShape.BackColor = System.Drawing.SystemColors.Control
        Me.cmdResultShape.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdResultShape.Font = New System.Drawing.Font("MS Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdResultShape.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdResultShape.Image = CType(resources.GetObject("cmdResultShape.Image"), System.Drawing.Image)
        Me.cmdResultShape.Location = New System.Drawing.Point(244, 163)
        Me.cmdResultShape.Name = "cmdResultShape"
        Me.cmdResultShape.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdResultShape.Size = New System.Drawing.Size(25, 21)
        Me.cmdResultShape.TabIndex = 19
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
        Me.txtResult.Font = New System.Drawing.Font("MS Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtResult.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtResult.Location = New System.Drawing.Point(18, 164)
        Me.txtResult.MaxLength = 0
        Me.txtResult.Name = "txtResult"
        Me.txtResult.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtResult.Size = New System.Drawing.Size(220, 20)
        Me.txtResult.TabIndex = 18
        Me.txtResult.Visible = False
        '
        'LayerComboBox
        '
        Me.LayerComboBox.BackColor = System.Drawing.SystemColors.Window
        Me.LayerComboBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.LayerComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.LayerComboBox.Font = New System.Drawing.Font("MS Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LayerComboBox.ForeColor = System.Drawing.SystemColors.WindowText
        Me.LayerComboBox.Location = New System.Drawing.Point(18, 36)
        Me.LayerComboBox.Name = "cmbLay"
        Me.LayerComboBox.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LayerComboBox.Size = New System.Drawing.Size(251, 22)
        Me.LayerComboBox.TabIndex = 17
        '
        'ResultLabel
        '
        Me.ResultLabel.BackColor = System.Drawing.SystemColors.Control
        Me.ResultLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.ResultLabel.Font = New System.Drawing.Font("MS Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ResultLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ResultLabel.Location = New System.Drawing.Point(15, 143)
        Me.ResultLabel.Name = "labS1"
        Me.ResultLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ResultLabel.Size = New System.Drawing.Size(254, 17)
        Me.ResultLabel.TabIndex = 16
        Me.ResultLabel.Text = "Result:"
        Me.ResultLabel.Visible = False
        '
        'LayerLabel
        '
        Me.LayerLabel.BackColor = System.Drawing.SystemColors.Control
        Me.LayerLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.LayerLabel.Font = New System.Drawing.Font("MS Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LayerLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LayerLabel.Location = New System.Drawing.Point(15, 16)
        Me.LayerLabel.Name = "labS0"
        Me.LayerLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LayerLabel.Size = New System.Drawing.Size(177, 17)
        Me.LayerLabel.TabIndex = 15
        Me.LayerLabel.Text = "Select Layer to construct TIN:"
        '
        'SecondPage
        '
        Me.SecondPage.BackEnabled = True
        Me.SecondPage.Controls.Add(Me.HillGroup)
        Me.SecondPage.Controls.Add(Me.cmbInter)
        Me.SecondPage.Controls.Add(Me.InterpolationLabel)
        Me.SecondPage.Controls.Add(Me.ZFieldLabel)
        Me.SecondPage.Controls.Add(Me.ZFieldComboBox)
        Me.SecondPage.FinishEnabled = False
        Me.SecondPage.HelpText = "If selecting a PolygonZ Type output, select the Z source (numeric field of the fe" & _
            "ature class) for the contour polygon z-values."
        Me.SecondPage.Location = New System.Drawing.Point(0, 50)
        Me.SecondPage.Name = "WizardPage2"
        Me.SecondPage.NextEnabled = False
        Me.SecondPage.Size = New System.Drawing.Size(285, 200)
        Me.SecondPage.TabIndex = 22
        Me.SecondPage.TabStop = False
        '
        'cmbInter
        '
        Me.cmbInter.BackColor = System.Drawing.SystemColors.Window
        Me.cmbInter.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmbInter.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbInter.Font = New System.Drawing.Font("MS Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbInter.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cmbInter.Location = New System.Drawing.Point(18, 143)
        Me.cmbInter.Name = "cmbInter"
        Me.cmbInter.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmbInter.Size = New System.Drawing.Size(220, 22)
        Me.cmbInter.TabIndex = 37
        '
        'InterpolationLabel
        '
        Me.InterpolationLabel.BackColor = System.Drawing.SystemColors.Control
        Me.InterpolationLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.InterpolationLabel.Font = New System.Drawing.Font("MS Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.InterpolationLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.InterpolationLabel.Location = New System.Drawing.Point(15, 115)
        Me.InterpolationLabel.Name = "labS3"
        Me.InterpolationLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.InterpolationLabel.Size = New System.Drawing.Size(143, 16)
        Me.InterpolationLabel.TabIndex = 36
        Me.InterpolationLabel.Text = "with interpolation of"
        '
        'ZFieldLabel
        '
        Me.ZFieldLabel.BackColor = System.Drawing.SystemColors.Control
        Me.ZFieldLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.ZFieldLabel.Font = New System.Drawing.Font("MS Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ZFieldLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ZFieldLabel.Location = New System.Drawing.Point(15, 31)
        Me.ZFieldLabel.Name = "labZ"
        Me.ZFieldLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ZFieldLabel.Size = New System.Drawing.Size(143, 16)
        Me.ZFieldLabel.TabIndex = 35
        Me.ZFieldLabel.Text = "Select Z-Source field:"
        '
        'ZFieldComboBox
        '
        Me.ZFieldComboBox.BackColor = System.Drawing.SystemColors.Window
        Me.ZFieldComboBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.ZFieldComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ZFieldComboBox.Font = New System.Drawing.Font("MS Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ZFieldComboBox.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ZFieldComboBox.Location = New System.Drawing.Point(18, 59)
        Me.ZFieldComboBox.Name = "cmbZ"
        Me.ZFieldComboBox.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ZFieldComboBox.Size = New System.Drawing.Size(220, 22)
        Me.ZFieldComboBox.TabIndex = 34
        '
        'HillGroup
        '
        Me.HillGroup.Controls.Add(Me.Label4)
        Me.HillGroup.Controls.Add(Me.Label2)
        Me.HillGroup.Controls.Add(Me.AltitudeBox)
        Me.HillGroup.Controls.Add(Me.Label1)
        Me.HillGroup.Controls.Add(Me.AzimuthBox)
        Me.HillGroup.Controls.Add(Me.Label3)
        Me.HillGroup.Location = New System.Drawing.Point(6, 103)
        Me.HillGroup.Name = "GroupBox1"
        Me.HillGroup.Size = New System.Drawing.Size(273, 91)
        Me.HillGroup.TabIndex = 38
        Me.HillGroup.TabStop = False
        Me.HillGroup.Text = "Parameter"
        Me.HillGroup.Visible = False
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.SystemColors.Control
        Me.Label4.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label4.Font = New System.Drawing.Font("MS Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label4.Location = New System.Drawing.Point(208, 61)
        Me.Label4.Name = "Label4"
        Me.Label4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label4.Size = New System.Drawing.Size(53, 20)
        Me.Label4.TabIndex = 38
        Me.Label4.Text = "(map units)"
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.SystemColors.Control
        Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label2.Font = New System.Drawing.Font("MS Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(208, 22)
        Me.Label2.Name = "Label2"
        Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label2.Size = New System.Drawing.Size(53, 20)
        Me.Label2.TabIndex = 37
        Me.Label2.Text = "(map units)"
        '
        'AltitudeBox
        '
        Me.AltitudeBox.AcceptsReturn = True
        Me.AltitudeBox.Location = New System.Drawing.Point(119, 61)
        Me.AltitudeBox.Name = "TextBox2"
        Me.AltitudeBox.Size = New System.Drawing.Size(83, 20)
        Me.AltitudeBox.TabIndex = 36
        Me.AltitudeBox.Text = "50"
        Me.AltitudeBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.SystemColors.Control
        Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label1.Font = New System.Drawing.Font("MS Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(12, 61)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label1.Size = New System.Drawing.Size(101, 20)
        Me.Label1.TabIndex = 35
        Me.Label1.Text = "Edge length:"
        '
        'AzimuthBox
        '
        Me.AzimuthBox.Location = New System.Drawing.Point(119, 22)
        Me.AzimuthBox.Name = "TextBox1"
        Me.AzimuthBox.Size = New System.Drawing.Size(83, 20)
        Me.AzimuthBox.TabIndex = 33
        Me.AzimuthBox.Text = "5"
        Me.AzimuthBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.SystemColors.Control
        Me.Label3.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label3.Font = New System.Drawing.Font("MS Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label3.Location = New System.Drawing.Point(12, 22)
        Me.Label3.Name = "Label3"
        Me.Label3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label3.Size = New System.Drawing.Size(101, 20)
        Me.Label3.TabIndex = 32
        Me.Label3.Text = "Pixel Resolution:"
        '
        'frmBuildTINWizard
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(484, 308)
        Me.Controls.Add(Me.TinWizard)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.Name = "frmBuildTINWizard"
        Me.Text = "CREATE TIN Wizard"
        Me.TinWizard.ResumeLayout(False)
        Me.FirstPage.ResumeLayout(False)
        Me.FirstPage.PerformLayout()
        Me.OptionGroup.ResumeLayout(False)
        Me.OptionGroup.PerformLayout()
        Me.SecondPage.ResumeLayout(False)
        Me.HillGroup.ResumeLayout(False)
        Me.HillGroup.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TinWizard As ETwizard.Wizard
    Friend WithEvents FirstPage As ETwizard.WizardPage
    Public WithEvents cmdResultShape As System.Windows.Forms.Button
    Public WithEvents txtResult As System.Windows.Forms.TextBox
    Public WithEvents LayerComboBox As System.Windows.Forms.ComboBox
    Public WithEvents ResultLabel As System.Windows.Forms.Label
    Public WithEvents LayerLabel As System.Windows.Forms.Label
    Friend WithEvents SecondPage As ETwizard.WizardPage
    Public WithEvents ZFieldLabel As System.Windows.Forms.Label
    Public WithEvents ZFieldComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents OptionGroup As System.Windows.Forms.GroupBox
    Friend WithEvents PolygonZRadio As System.Windows.Forms.RadioButton
    Friend WithEvents EsriRadio As System.Windows.Forms.RadioButton
    Public WithEvents InterpolationLabel As System.Windows.Forms.Label
    Public WithEvents cmbInter As System.Windows.Forms.ComboBox
    Friend WithEvents HillGroup As System.Windows.Forms.GroupBox
    Public WithEvents Label4 As System.Windows.Forms.Label
    Public WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents AltitudeBox As System.Windows.Forms.TextBox
    Public WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents AzimuthBox As System.Windows.Forms.TextBox
    Public WithEvents Label3 As System.Windows.Forms.Label
End Class
End Namespace
