Namespace FenlaNia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmETS_SaveGraphicsAsLayer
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

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblSurface = New System.Windows.Forms.Label
        Me.txtSurface = New System.Windows.Forms.TextBox
        Me.lblResult = New System.Windows.Forms.Label
        Me.txtResult = New System.Windows.Forms.TextBox
        Me.grpKeep = New System.Windows.Forms.GroupBox
        Me.chkLine = New System.Windows.Forms.CheckBox
        Me.chkCrosses = New System.Windows.Forms.CheckBox
        Me.chkVertices = New System.Windows.Forms.CheckBox
        Me.chkDataPoints = New System.Windows.Forms.CheckBox
        Me.cmdOK = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.grpKeep.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblSurface
        '
        Me.lblSurface.AutoSize = True
        Me.lblSurface.Location = New System.Drawing.Point(12, 15)
        Me.lblSurface.Name = "lblSurface"
        Me.lblSurface.Text = "Profile:"
        '
        'txtSurface
        '
        Me.txtSurface.Location = New System.Drawing.Point(90, 12)
        Me.txtSurface.Name = "txtSurface"
        Me.txtSurface.ReadOnly = True
        Me.txtSurface.Size = New System.Drawing.Size(190, 20)
        '
        'lblResult
        '
        Me.lblResult.AutoSize = True
        Me.lblResult.Location = New System.Drawing.Point(12, 41)
        Me.lblResult.Name = "lblResult"
        Me.lblResult.Text = "Layer name:"
        '
        'txtResult
        '
        Me.txtResult.Location = New System.Drawing.Point(90, 38)
        Me.txtResult.Name = "txtResult"
        Me.txtResult.Size = New System.Drawing.Size(190, 20)
        '
        'grpKeep
        '
        Me.grpKeep.Controls.Add(Me.chkLine)
        Me.grpKeep.Controls.Add(Me.chkCrosses)
        Me.grpKeep.Controls.Add(Me.chkVertices)
        Me.grpKeep.Controls.Add(Me.chkDataPoints)
        Me.grpKeep.Location = New System.Drawing.Point(12, 66)
        Me.grpKeep.Name = "grpKeep"
        Me.grpKeep.Size = New System.Drawing.Size(268, 116)
        Me.grpKeep.Text = "Graphics to save"
        '
        'chkLine
        '
        Me.chkLine.AutoSize = True
        Me.chkLine.Location = New System.Drawing.Point(12, 20)
        Me.chkLine.Name = "chkLine"
        Me.chkLine.Text = "Profile line"
        '
        'chkCrosses
        '
        Me.chkCrosses.AutoSize = True
        Me.chkCrosses.Location = New System.Drawing.Point(12, 43)
        Me.chkCrosses.Name = "chkCrosses"
        Me.chkCrosses.Text = "Base line"
        '
        'chkVertices
        '
        Me.chkVertices.AutoSize = True
        Me.chkVertices.Location = New System.Drawing.Point(12, 66)
        Me.chkVertices.Name = "chkVertices"
        Me.chkVertices.Text = "Crosses at vertices"
        '
        'chkDataPoints
        '
        Me.chkDataPoints.AutoSize = True
        Me.chkDataPoints.Location = New System.Drawing.Point(12, 89)
        Me.chkDataPoints.Name = "chkDataPoints"
        Me.chkDataPoints.Text = "Crosses at data points"
        '
        'cmdOK
        '
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Location = New System.Drawing.Point(124, 192)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(75, 23)
        Me.cmdOK.Text = "OK"
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(205, 192)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.Text = "Cancel"
        '
        'frmETS_SaveGraphicsAsLayer
        '
        Me.AcceptButton = Me.cmdOK
        Me.CancelButton = Me.cmdCancel
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(292, 227)
        Me.Controls.Add(Me.lblSurface)
        Me.Controls.Add(Me.txtSurface)
        Me.Controls.Add(Me.lblResult)
        Me.Controls.Add(Me.txtResult)
        Me.Controls.Add(Me.grpKeep)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmETS_SaveGraphicsAsLayer"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Save Graphics As Layer"
        Me.grpKeep.ResumeLayout(False)
        Me.grpKeep.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblSurface As System.Windows.Forms.Label
    Friend WithEvents txtSurface As System.Windows.Forms.TextBox
    Friend WithEvents lblResult As System.Windows.Forms.Label
    Friend WithEvents txtResult As System.Windows.Forms.TextBox
    Friend WithEvents grpKeep As System.Windows.Forms.GroupBox
    Friend WithEvents chkLine As System.Windows.Forms.CheckBox
    Friend WithEvents chkCrosses As System.Windows.Forms.CheckBox
    Friend WithEvents chkVertices As System.Windows.Forms.CheckBox
    Friend WithEvents chkDataPoints As System.Windows.Forms.CheckBox
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
End Class
End Namespace
