Namespace FenlaNia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmETSettings
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents lblSampleDistance As System.Windows.Forms.Label
    Friend WithEvents txtSampleDistance As System.Windows.Forms.TextBox
    Friend WithEvents chkTinUseSample As System.Windows.Forms.CheckBox
    Friend WithEvents chkHelpDisplay As System.Windows.Forms.CheckBox
    Friend WithEvents lblTempFolder As System.Windows.Forms.Label
    Friend WithEvents txtTempFolder As System.Windows.Forms.TextBox
    Friend WithEvents btnBrowse As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblSampleDistance = New System.Windows.Forms.Label()
        Me.txtSampleDistance = New System.Windows.Forms.TextBox()
        Me.chkTinUseSample = New System.Windows.Forms.CheckBox()
        Me.chkHelpDisplay = New System.Windows.Forms.CheckBox()
        Me.lblTempFolder = New System.Windows.Forms.Label()
        Me.txtTempFolder = New System.Windows.Forms.TextBox()
        Me.btnBrowse = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblSampleDistance
        '
        Me.lblSampleDistance.Location = New System.Drawing.Point(12, 15)
        Me.lblSampleDistance.Name = "lblSampleDistance"
        Me.lblSampleDistance.Size = New System.Drawing.Size(200, 20)
        Me.lblSampleDistance.Text = "Profile sample distance (map units):"
        '
        'txtSampleDistance
        '
        Me.txtSampleDistance.Location = New System.Drawing.Point(220, 12)
        Me.txtSampleDistance.Name = "txtSampleDistance"
        Me.txtSampleDistance.Size = New System.Drawing.Size(100, 20)
        Me.txtSampleDistance.TabIndex = 0
        '
        'chkTinUseSample
        '
        Me.chkTinUseSample.Location = New System.Drawing.Point(12, 42)
        Me.chkTinUseSample.Name = "chkTinUseSample"
        Me.chkTinUseSample.Size = New System.Drawing.Size(400, 20)
        Me.chkTinUseSample.TabIndex = 1
        Me.chkTinUseSample.Text = "Sample TIN surfaces at the sample distance"
        '
        'chkHelpDisplay
        '
        Me.chkHelpDisplay.Location = New System.Drawing.Point(12, 68)
        Me.chkHelpDisplay.Name = "chkHelpDisplay"
        Me.chkHelpDisplay.Size = New System.Drawing.Size(400, 20)
        Me.chkHelpDisplay.TabIndex = 2
        Me.chkHelpDisplay.Text = "Show help"
        '
        'lblTempFolder
        '
        Me.lblTempFolder.Location = New System.Drawing.Point(12, 100)
        Me.lblTempFolder.Name = "lblTempFolder"
        Me.lblTempFolder.Size = New System.Drawing.Size(400, 20)
        Me.lblTempFolder.Text = "Working folder for temporary data:"
        '
        'txtTempFolder
        '
        Me.txtTempFolder.Location = New System.Drawing.Point(12, 122)
        Me.txtTempFolder.Name = "txtTempFolder"
        Me.txtTempFolder.Size = New System.Drawing.Size(318, 20)
        Me.txtTempFolder.TabIndex = 3
        '
        'btnBrowse
        '
        Me.btnBrowse.Location = New System.Drawing.Point(336, 120)
        Me.btnBrowse.Name = "btnBrowse"
        Me.btnBrowse.Size = New System.Drawing.Size(76, 24)
        Me.btnBrowse.TabIndex = 4
        Me.btnBrowse.Text = "Browse..."
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(256, 160)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(76, 24)
        Me.btnOK.TabIndex = 5
        Me.btnOK.Text = "OK"
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(336, 160)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(76, 24)
        Me.btnCancel.TabIndex = 6
        Me.btnCancel.Text = "Cancel"
        '
        'frmETSettings
        '
        Me.AcceptButton = Me.btnOK
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(424, 196)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblSampleDistance, Me.txtSampleDistance, Me.chkTinUseSample, _
                             Me.chkHelpDisplay, Me.lblTempFolder, Me.txtTempFolder, Me.btnBrowse, Me.btnOK, Me.btnCancel})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmETSettings"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "ETS Settings"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub
End Class
End Namespace
