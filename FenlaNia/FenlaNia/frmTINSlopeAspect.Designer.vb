Namespace FenlaNia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTINSlopeAspect
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmTINSlopeAspect))
        Me.Wizard = New ETwizard.Wizard()
        Me.WizardPage = New ETwizard.WizardPage()
        Me.BreaksGroupBox = New System.Windows.Forms.GroupBox()
        Me.cmdSource = New System.Windows.Forms.Button()
        Me.txtSource = New System.Windows.Forms.TextBox()
        Me.SlopeGroupBox = New System.Windows.Forms.GroupBox()
        Me.PercentRadioButton = New System.Windows.Forms.RadioButton()
        Me.DegreesRadioButton = New System.Windows.Forms.RadioButton()
        Me.cmdResultShape = New System.Windows.Forms.Button()
        Me.txtResult = New System.Windows.Forms.TextBox()
        Me.cmbLay = New System.Windows.Forms.ComboBox()
        Me.labS1 = New System.Windows.Forms.Label()
        Me.labS0 = New System.Windows.Forms.Label()
        Me.Wizard.SuspendLayout()
        Me.WizardPage.SuspendLayout()
        Me.BreaksGroupBox.SuspendLayout()
        Me.SlopeGroupBox.SuspendLayout()
        Me.SuspendLayout()
        '
        'Wizard
        '
        Me.Wizard.Controls.Add(Me.WizardPage)
        Me.Wizard.HelpTitle = "TIN Slope or Aspect"
        Me.Wizard.Location = New System.Drawing.Point(12, 12)
        Me.Wizard.MaximumSize = New System.Drawing.Size(460, 290)
        Me.Wizard.MinimumSize = New System.Drawing.Size(460, 290)
        Me.Wizard.Name = "Wizard1"
        Me.Wizard.Pages.Add(Me.WizardPage)
        Me.Wizard.Size = New System.Drawing.Size(460, 290)
        Me.Wizard.StartItemIndex = 0
        Me.Wizard.TabIndex = 0
        '
        'WizardPage
        '
        Me.WizardPage.BackEnabled = True
        Me.WizardPage.Controls.Add(Me.BreaksGroupBox)
        Me.WizardPage.Controls.Add(Me.SlopeGroupBox)
        Me.WizardPage.Controls.Add(Me.cmdResultShape)
        Me.WizardPage.Controls.Add(Me.txtResult)
        Me.WizardPage.Controls.Add(Me.cmbLay)
        Me.WizardPage.Controls.Add(Me.labS1)
        Me.WizardPage.Controls.Add(Me.labS0)
        Me.WizardPage.FinishEnabled = False
        Me.WizardPage.HelpText = resources.GetString("WizardPage1.HelpText")
        Me.WizardPage.Location = New System.Drawing.Point(0, 50)
        Me.WizardPage.Name = "WizardPage1"
        Me.WizardPage.NextEnabled = False
        Me.WizardPage.Size = New System.Drawing.Size(285, 200)
        Me.WizardPage.TabIndex = 21
        Me.WizardPage.TabStop = False
        '
        'BreaksGroupBox
        '
        Me.BreaksGroupBox.Controls.Add(Me.cmdSource)
        Me.BreaksGroupBox.Controls.Add(Me.txtSource)
        Me.BreaksGroupBox.Location = New System.Drawing.Point(6, 148)
        Me.BreaksGroupBox.Name = "fraSource"
        Me.BreaksGroupBox.Size = New System.Drawing.Size(273, 46)
        Me.BreaksGroupBox.TabIndex = 32
        Me.BreaksGroupBox.TabStop = False
        Me.BreaksGroupBox.Text = "Source File"
        Me.BreaksGroupBox.Visible = False
        '
        'cmdSource
        '
        Me.cmdSource.BackColor = System.Drawing.SystemColors.Control
        Me.cmdSource.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdSource.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdSource.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdSource.Image = CType(resources.GetObject("cmdSource.Image"), System.Drawing.Image)
        Me.cmdSource.Location = New System.Drawing.Point(238, 18)
        Me.cmdSource.Name = "cmdSource"
        Me.cmdSource.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdSource.Size = New System.Drawing.Size(25, 21)
        Me.cmdSource.TabIndex = 33
        Me.cmdSource.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdSource.UseVisualStyleBackColor = False
        '
        'txtSource
        '
        Me.txtSource.AcceptsReturn = True
        Me.txtSource.BackColor = System.Drawing.SystemColors.Window
        Me.txtSource.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtSource.Enabled = False
        Me.txtSource.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSource.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtSource.Location = New System.Drawing.Point(12, 18)
        Me.txtSource.MaxLength = 0
        Me.txtSource.Name = "txtSource"
        Me.txtSource.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtSource.Size = New System.Drawing.Size(220, 20)
        Me.txtSource.TabIndex = 32
        '
        'SlopeGroupBox
        '
        Me.SlopeGroupBox.Controls.Add(Me.PercentRadioButton)
        Me.SlopeGroupBox.Controls.Add(Me.DegreesRadioButton)
        Me.SlopeGroupBox.Location = New System.Drawing.Point(6, 103)
        Me.SlopeGroupBox.Name = "fraSlope"
        Me.SlopeGroupBox.Size = New System.Drawing.Size(273, 39)
        Me.SlopeGroupBox.TabIndex = 23
        Me.SlopeGroupBox.TabStop = False
        Me.SlopeGroupBox.Text = "Slope Units"
        Me.SlopeGroupBox.Visible = False
        '
        'PercentRadioButton
        '
        Me.PercentRadioButton.AutoSize = True
        Me.PercentRadioButton.Location = New System.Drawing.Point(177, 16)
        Me.PercentRadioButton.Name = "opPercent"
        Me.PercentRadioButton.Size = New System.Drawing.Size(86, 17)
        Me.PercentRadioButton.TabIndex = 1
        Me.PercentRadioButton.Text = "Percent rise"
        Me.PercentRadioButton.UseVisualStyleBackColor = True
        '
        'DegreesRadioButton
        '
        Me.DegreesRadioButton.AutoSize = True
        Me.DegreesRadioButton.Checked = True
        Me.DegreesRadioButton.Location = New System.Drawing.Point(65, 16)
        Me.DegreesRadioButton.Name = "opDegrees"
        Me.DegreesRadioButton.Size = New System.Drawing.Size(65, 17)
        Me.DegreesRadioButton.TabIndex = 0
        Me.DegreesRadioButton.TabStop = True
        Me.DegreesRadioButton.Text = "Degrees"
        Me.DegreesRadioButton.UseVisualStyleBackColor = True
        '
        'cmdResultShape
        '
        Me.cmdResultShape.BackColor = System.Drawing.SystemColors.Control
        Me.cmdResultShape.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdResultShape.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdResultShape.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdResultShape.Image = CType(resources.GetObject("cmdResultShape.Image"), System.Drawing.Image)
        Me.cmdResultShape.Location = New System.Drawing.Point(244, 77)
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
        Me.txtResult.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtResult.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtResult.Location = New System.Drawing.Point(18, 77)
        Me.txtResult.MaxLength = 0
        Me.txtResult.Name = "txtResult"
        Me.txtResult.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtResult.Size = New System.Drawing.Size(220, 20)
        Me.txtResult.TabIndex = 18
        Me.txtResult.Visible = False
        '
        'cmbLay
        '
        Me.cmbLay.BackColor = System.Drawing.SystemColors.Window
        Me.cmbLay.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmbLay.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbLay.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbLay.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cmbLay.Location = New System.Drawing.Point(118, 22)
        Me.cmbLay.Name = "cmbLay"
        Me.cmbLay.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmbLay.Size = New System.Drawing.Size(161, 22)
        Me.cmbLay.TabIndex = 17
        '
        'labS1
        '
        Me.labS1.BackColor = System.Drawing.SystemColors.Control
        Me.labS1.Cursor = System.Windows.Forms.Cursors.Default
        Me.labS1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labS1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.labS1.Location = New System.Drawing.Point(15, 57)
        Me.labS1.Name = "labS1"
        Me.labS1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.labS1.Size = New System.Drawing.Size(254, 17)
        Me.labS1.TabIndex = 16
        Me.labS1.Text = "Name and location of the resulting polygon FeatureClass"
        Me.labS1.Visible = False
        '
        'labS0
        '
        Me.labS0.BackColor = System.Drawing.SystemColors.Control
        Me.labS0.Cursor = System.Windows.Forms.Cursors.Default
        Me.labS0.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labS0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.labS0.Location = New System.Drawing.Point(15, 25)
        Me.labS0.Name = "labS0"
        Me.labS0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.labS0.Size = New System.Drawing.Size(220, 17)
        Me.labS0.TabIndex = 15
        Me.labS0.Text = "Select a TIN Surface Layer:"
        '
        'frmTinSlopeAspect
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(484, 308)
        Me.Controls.Add(Me.Wizard)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.Name = "frmTinSlopeAspect"
        Me.Text = "TIN Slope or Aspect"
        Me.Wizard.ResumeLayout(False)
        Me.WizardPage.ResumeLayout(False)
        Me.WizardPage.PerformLayout()
        Me.BreaksGroupBox.ResumeLayout(False)
        Me.BreaksGroupBox.PerformLayout()
        Me.SlopeGroupBox.ResumeLayout(False)
        Me.SlopeGroupBox.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Wizard As ETwizard.Wizard
    Friend WithEvents WizardPage As ETwizard.WizardPage
    Public WithEvents cmdResultShape As System.Windows.Forms.Button
    Public WithEvents txtResult As System.Windows.Forms.TextBox
    Public WithEvents cmbLay As System.Windows.Forms.ComboBox
    Public WithEvents labS1 As System.Windows.Forms.Label
    Public WithEvents labS0 As System.Windows.Forms.Label
    Friend WithEvents SlopeGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents PercentRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents DegreesRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents BreaksGroupBox As System.Windows.Forms.GroupBox
    Public WithEvents cmdSource As System.Windows.Forms.Button
    Public WithEvents txtSource As System.Windows.Forms.TextBox

End Class

End Namespace
