Namespace FenlaNia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmZCharsWizard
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmZCharsWizard))
        Me.MainWizard = New ETwizard.Wizard
        Me.PageOne = New ETwizard.WizardPage
        Me.lblAng = New System.Windows.Forms.Label
        Me.lblLin = New System.Windows.Forms.Label
        Me.LinearTextBox = New System.Windows.Forms.TextBox
        Me.AngleTextBox = New System.Windows.Forms.TextBox
        Me.NoDataTextBox = New System.Windows.Forms.TextBox
        Me.NewRadioButton = New System.Windows.Forms.RadioButton
        Me.SameRadioButton = New System.Windows.Forms.RadioButton
        Me.labS2 = New System.Windows.Forms.Label
        Me.labS1 = New System.Windows.Forms.Label
        Me.cmdResultShape = New System.Windows.Forms.Button
        Me.txtResult = New System.Windows.Forms.TextBox
        Me.cmbLay = New System.Windows.Forms.ComboBox
        Me.labS3 = New System.Windows.Forms.Label
        Me.labS0 = New System.Windows.Forms.Label
        Me.ColumnOne = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.ColumnTwo = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.ColumnThree = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.PageTwo = New ETwizard.WizardPage
        Me.SlopeGroup = New System.Windows.Forms.GroupBox
        Me.DegreesRadio = New System.Windows.Forms.RadioButton
        Me.PercentRadio = New System.Windows.Forms.RadioButton
        Me.MainWizard.SuspendLayout()
        Me.PageOne.SuspendLayout()
        Me.PageTwo.SuspendLayout()
        Me.SlopeGroup.SuspendLayout()
        Me.SuspendLayout()
        '
        'MainWizard
        '
        Me.MainWizard.Controls.Add(Me.PageOne)
        Me.MainWizard.Controls.Add(Me.PageTwo)
        Me.MainWizard.HelpTitle = "Z Characteristics"
        Me.MainWizard.Location = New System.Drawing.Point(12, 12)
        Me.MainWizard.MaximumSize = New System.Drawing.Size(460, 290)
        Me.MainWizard.MinimumSize = New System.Drawing.Size(460, 290)
        Me.MainWizard.Name = "MainWizard"
        Me.MainWizard.Pages.Add(Me.PageOne)
        Me.MainWizard.Pages.Add(Me.PageTwo)
        Me.MainWizard.Size = New System.Drawing.Size(460, 290)
        Me.MainWizard.StartItemIndex = 0
        Me.MainWizard.TabIndex = 0
        '
        'PageOne
        '
        Me.PageOne.BackEnabled = True
        Me.PageOne.Controls.Add(Me.lblAng)
        Me.PageOne.Controls.Add(Me.lblLin)
        Me.PageOne.Controls.Add(Me.LinearTextBox)
        Me.PageOne.Controls.Add(Me.AngleTextBox)
        Me.PageOne.Controls.Add(Me.NoDataTextBox)
        Me.PageOne.Controls.Add(Me.NewRadioButton)
        Me.PageOne.Controls.Add(Me.SameRadioButton)
        Me.PageOne.Controls.Add(Me.labS2)
        Me.PageOne.Controls.Add(Me.labS1)
        Me.PageOne.Controls.Add(Me.cmdResultShape)
        Me.PageOne.Controls.Add(Me.txtResult)
        Me.PageOne.Controls.Add(Me.cmbLay)
        Me.PageOne.Controls.Add(Me.labS3)
        Me.PageOne.Controls.Add(Me.labS0)
        Me.PageOne.FinishEnabled = False
        Me.PageOne.HelpText = "The Z-characteristics determine attributes of the output shape based on aspects o" & _
            "f the surface represented by Z-values. "
        Me.PageOne.Location = New System.Drawing.Point(0, 50)
        Me.PageOne.Name = "PageOne"
        Me.PageOne.NextEnabled = False
        Me.PageOne.Size = New System.Drawing.Size(285, 200)
        Me.PageOne.TabIndex = 21
        Me.PageOne.TabStop = False
        '
        'lblAng
        '
        Me.lblAng.BackColor = System.Drawing.SystemColors.Control
        Me.lblAng.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblAng.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAng.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblAng.Location = New System.Drawing.Point(145, 80)
        Me.lblAng.Name = "lblAng"
        Me.lblAng.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblAng.Size = New System.Drawing.Size(99, 17)
        Me.lblAng.TabIndex = 39
        Me.lblAng.Text = "Angular Integration"
        Me.lblAng.Visible = False
        '
        'lblLin
        '
        Me.lblLin.BackColor = System.Drawing.SystemColors.Control
        Me.lblLin.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblLin.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLin.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblLin.Location = New System.Drawing.Point(15, 80)
        Me.lblLin.Name = "lblLin"
        Me.lblLin.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblLin.Size = New System.Drawing.Size(91, 17)
        Me.lblLin.TabIndex = 38
        Me.lblLin.Text = "Linear Integration"
        Me.lblLin.Visible = False
        '
        'LinearTextBox
        '
        Me.LinearTextBox.BackColor = System.Drawing.SystemColors.Window
        Me.LinearTextBox.Location = New System.Drawing.Point(110, 77)
        Me.LinearTextBox.Name = "LinearTextBox"
        Me.LinearTextBox.Size = New System.Drawing.Size(30, 20)
        Me.LinearTextBox.TabIndex = 37
        Me.LinearTextBox.Text = "0"
        Me.LinearTextBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.LinearTextBox.Visible = False
        '
        'AngleTextBox
        '
        Me.AngleTextBox.BackColor = System.Drawing.SystemColors.Window
        Me.AngleTextBox.Location = New System.Drawing.Point(245, 77)
        Me.AngleTextBox.Name = "AngleTextBox"
        Me.AngleTextBox.Size = New System.Drawing.Size(30, 20)
        Me.AngleTextBox.TabIndex = 36
        Me.AngleTextBox.Text = "0"
        Me.AngleTextBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.AngleTextBox.Visible = False
        '
        'NoDataTextBox
        '
        Me.NoDataTextBox.BackColor = System.Drawing.SystemColors.Window
        Me.NoDataTextBox.Location = New System.Drawing.Point(170, 102)
        Me.NoDataTextBox.Name = "NoDataTextBox"
        Me.NoDataTextBox.Size = New System.Drawing.Size(105, 20)
        Me.NoDataTextBox.TabIndex = 35
        Me.NoDataTextBox.Text = "empty"
        Me.NoDataTextBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.NoDataTextBox.Visible = False
        '
        'NewRadioButton
        '
        Me.NewRadioButton.AutoSize = True
        Me.NewRadioButton.Location = New System.Drawing.Point(102, 151)
        Me.NewRadioButton.Name = "NewRadioButton"
        Me.NewRadioButton.Size = New System.Drawing.Size(167, 17)
        Me.NewRadioButton.TabIndex = 31
        Me.NewRadioButton.Text = "create a new empty polyline"
        Me.NewRadioButton.UseVisualStyleBackColor = True
        Me.NewRadioButton.Visible = False
        '
        'SameRadioButton
        '
        Me.SameRadioButton.AutoSize = True
        Me.SameRadioButton.Checked = True
        Me.SameRadioButton.Location = New System.Drawing.Point(18, 151)
        Me.SameRadioButton.Name = "SameRadioButton"
        Me.SameRadioButton.Size = New System.Drawing.Size(77, 17)
        Me.SameRadioButton.TabIndex = 30
        Me.SameRadioButton.TabStop = True
        Me.SameRadioButton.Text = "create same"
        Me.SameRadioButton.UseVisualStyleBackColor = True
        Me.SameRadioButton.Visible = False
        '
        'labS2
        '
        Me.labS2.BackColor = System.Drawing.SystemColors.Control
        Me.labS2.Cursor = System.Windows.Forms.Cursors.Default
        Me.labS2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labS2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.labS2.Location = New System.Drawing.Point(15, 105)
        Me.labS2.Name = "labS2"
        Me.labS2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.labS2.Size = New System.Drawing.Size(149, 17)
        Me.labS2.TabIndex = 29
        Me.labS2.Text = "No data value"
        Me.labS2.Visible = False
        '
        'labS1
        '
        Me.labS1.BackColor = System.Drawing.SystemColors.Control
        Me.labS1.Cursor = System.Windows.Forms.Cursors.Default
        Me.labS1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labS1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.labS1.Location = New System.Drawing.Point(15, 60)
        Me.labS1.Name = "labS1"
        Me.labS1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.labS1.Size = New System.Drawing.Size(213, 17)
        Me.labS1.TabIndex = 28
        Me.labS1.Text = "Integration Interval (between 0 and 4)"
        Me.labS1.Visible = False
        '
        'cmdResultShape
        '
        Me.cmdResultShape.BackColor = System.Drawing.SystemColors.Control
        Me.cmdResultShape.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdResultShape.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdResultShape.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdResultShape.Image = CType(resources.GetObject("cmdResultShape.Image"), System.Drawing.Image)
        Me.cmdResultShape.Location = New System.Drawing.Point(250, 173)
        Me.cmdResultShape.Name = "cmdResultShape"
        Me.cmdResultShape.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdResultShape.Size = New System.Drawing.Size(25, 21)
        Me.cmdResultShape.TabIndex = 27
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
        Me.txtResult.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtResult.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtResult.Location = New System.Drawing.Point(15, 174)
        Me.txtResult.MaxLength = 0
        Me.txtResult.Name = "txtResult"
        Me.txtResult.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtResult.Size = New System.Drawing.Size(229, 20)
        Me.txtResult.TabIndex = 26
        Me.txtResult.Visible = False
        '
        'cmbLay
        '
        Me.cmbLay.BackColor = System.Drawing.SystemColors.Window
        Me.cmbLay.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmbLay.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbLay.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cmbLay.Location = New System.Drawing.Point(15, 30)
        Me.cmbLay.Name = "cmbLay"
        Me.cmbLay.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmbLay.Size = New System.Drawing.Size(260, 22)
        Me.cmbLay.TabIndex = 25
        '
        'labS3
        '
        Me.labS3.BackColor = System.Drawing.SystemColors.Control
        Me.labS3.Cursor = System.Windows.Forms.Cursors.Default
        Me.labS3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labS3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.labS3.Location = New System.Drawing.Point(15, 130)
        Me.labS3.Name = "labS3"
        Me.labS3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.labS3.Size = New System.Drawing.Size(254, 17)
        Me.labS3.TabIndex = 24
        Me.labS3.Text = "Create Polyline Layer for same Integration Interval"
        Me.labS3.Visible = False
        '
        'labS0
        '
        Me.labS0.BackColor = System.Drawing.SystemColors.Control
        Me.labS0.Cursor = System.Windows.Forms.Cursors.Default
        Me.labS0.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labS0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.labS0.Location = New System.Drawing.Point(15, 15)
        Me.labS0.Name = "labS0"
        Me.labS0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.labS0.Size = New System.Drawing.Size(213, 17)
        Me.labS0.TabIndex = 23
        Me.labS0.Text = "Layer to intersect"
        '
        'ColumnOne
        '
        Me.ColumnOne.HeaderText = "Legend"
        Me.ColumnOne.Name = "ColumnOne"
        Me.ColumnOne.ReadOnly = True
        Me.ColumnOne.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.ColumnOne.Width = 80
        '
        'ColumnTwo
        '
        Me.ColumnTwo.HeaderText = "Value Field"
        Me.ColumnTwo.Name = "ColumnTwo"
        Me.ColumnTwo.ReadOnly = True
        Me.ColumnTwo.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.ColumnTwo.Width = 150
        '
        'ColumnThree
        '
        Me.ColumnThree.HeaderText = "Layer Color"
        Me.ColumnThree.Name = "ColumnThree"
        Me.ColumnThree.ReadOnly = True
        Me.ColumnThree.Visible = False
        Me.ColumnThree.Width = 80
        '
        'PageTwo
        '
        Me.PageTwo.BackEnabled = True
        Me.PageTwo.Controls.Add(Me.SlopeGroup)
        Me.PageTwo.FinishEnabled = False
        Me.PageTwo.HelpText = "location and name for new grid"
        Me.PageTwo.Location = New System.Drawing.Point(0, 50)
        Me.PageTwo.Name = "PageTwo"
        Me.PageTwo.NextEnabled = False
        Me.PageTwo.Size = New System.Drawing.Size(285, 200)
        Me.PageTwo.TabIndex = 22
        Me.PageTwo.TabStop = False
        '
        'SlopeGroup
        '
        Me.SlopeGroup.Controls.Add(Me.DegreesRadio)
        Me.SlopeGroup.Controls.Add(Me.PercentRadio)
        Me.SlopeGroup.Location = New System.Drawing.Point(10, 19)
        Me.SlopeGroup.Name = "SlopeGroup"
        Me.SlopeGroup.Size = New System.Drawing.Size(269, 56)
        Me.SlopeGroup.TabIndex = 38
        Me.SlopeGroup.TabStop = False
        Me.SlopeGroup.Text = "ouput slope units"
        '
        'DegreesRadio
        '
        Me.DegreesRadio.AutoSize = True
        Me.DegreesRadio.Location = New System.Drawing.Point(160, 26)
        Me.DegreesRadio.Name = "DegreesRadio"
        Me.DegreesRadio.Size = New System.Drawing.Size(65, 17)
        Me.DegreesRadio.TabIndex = 1
        Me.DegreesRadio.Text = "degrees"
        Me.DegreesRadio.UseVisualStyleBackColor = True
        '
        'PercentRadio
        '
        Me.PercentRadio.AutoSize = True
        Me.PercentRadio.Checked = True
        Me.PercentRadio.Location = New System.Drawing.Point(20, 26)
        Me.PercentRadio.Name = "PercentRadio"
        Me.PercentRadio.Size = New System.Drawing.Size(62, 17)
        Me.PercentRadio.TabIndex = 0
        Me.PercentRadio.TabStop = True
        Me.PercentRadio.Text = "percent"
        Me.PercentRadio.UseVisualStyleBackColor = True
        '
        'frmZCharsWizard
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(484, 308)
        Me.Controls.Add(Me.MainWizard)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.Name = "frmZCharsWizard"
        Me.Text = "Z Characteristics"
        Me.MainWizard.ResumeLayout(False)
        Me.PageOne.ResumeLayout(False)
        Me.PageOne.PerformLayout()
        Me.PageTwo.ResumeLayout(False)
        Me.SlopeGroup.ResumeLayout(False)
        Me.SlopeGroup.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents MainWizard As ETwizard.Wizard
    Friend WithEvents PageOne As ETwizard.WizardPage
    Friend WithEvents ColumnOne As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColumnTwo As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColumnThree As System.Windows.Forms.DataGridViewTextBoxColumn
    Public WithEvents cmdResultShape As System.Windows.Forms.Button
    Public WithEvents txtResult As System.Windows.Forms.TextBox
    Public WithEvents cmbLay As System.Windows.Forms.ComboBox
    Public WithEvents labS0 As System.Windows.Forms.Label
    Public WithEvents labS1 As System.Windows.Forms.Label
    Public WithEvents labS2 As System.Windows.Forms.Label
    Friend WithEvents NewRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents SameRadioButton As System.Windows.Forms.RadioButton
    Public WithEvents lblAng As System.Windows.Forms.Label
    Public WithEvents lblLin As System.Windows.Forms.Label
    Friend WithEvents LinearTextBox As System.Windows.Forms.TextBox
    Friend WithEvents AngleTextBox As System.Windows.Forms.TextBox
    Friend WithEvents NoDataTextBox As System.Windows.Forms.TextBox
    Public WithEvents labS3 As System.Windows.Forms.Label
    Friend WithEvents PageTwo As ETwizard.WizardPage
    Friend WithEvents SlopeGroup As System.Windows.Forms.GroupBox
    Friend WithEvents DegreesRadio As System.Windows.Forms.RadioButton
    Friend WithEvents PercentRadio As System.Windows.Forms.RadioButton
End Class
End Namespace
