Namespace FenlaNia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmETS_Profile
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
        Me.ToolPanel = New System.Windows.Forms.FlowLayoutPanel
        Me.ObserverHeightLabel = New System.Windows.Forms.Label
        Me.COMBOBOXObserverHeight = New System.Windows.Forms.ComboBox
        Me.ZoomAllButton = New System.Windows.Forms.Button
        Me.StatsButton = New System.Windows.Forms.Button
        Me.MapButton = New System.Windows.Forms.Button
        Me.LayoutButton = New System.Windows.Forms.Button
        Me.cControl = New FenlaNia.ETprofile.chartControl
        Me.ToolPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'ToolPanel: the window's commands. The buttons of the map and layout dialogs
        '(frmETS_ProfileOnView, frmETS_ProfileOnLayout) belong here, after StatsButton.
        '
        Me.ToolPanel.Controls.Add(Me.ObserverHeightLabel)
        Me.ToolPanel.Controls.Add(Me.COMBOBOXObserverHeight)
        Me.ToolPanel.Controls.Add(Me.ZoomAllButton)
        Me.ToolPanel.Controls.Add(Me.StatsButton)
        Me.ToolPanel.Controls.Add(Me.MapButton)
        Me.ToolPanel.Controls.Add(Me.LayoutButton)
        Me.ToolPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.ToolPanel.Height = 32
        Me.ToolPanel.Name = "ToolPanel"
        '
        'ObserverHeightLabel
        '
        Me.ObserverHeightLabel.AutoSize = True
        Me.ObserverHeightLabel.Margin = New System.Windows.Forms.Padding(3, 8, 0, 0)
        Me.ObserverHeightLabel.Name = "ObserverHeightLabel"
        Me.ObserverHeightLabel.Text = "Observer height:"
        '
        'COMBOBOXObserverHeight
        '
        Me.COMBOBOXObserverHeight.Name = "COMBOBOXObserverHeight"
        Me.COMBOBOXObserverHeight.Width = 60
        '
        'ZoomAllButton
        '
        Me.ZoomAllButton.AutoSize = True
        Me.ZoomAllButton.Name = "ZoomAllButton"
        Me.ZoomAllButton.Text = "Zoom All"
        '
        'StatsButton
        '
        Me.StatsButton.AutoSize = True
        Me.StatsButton.Name = "StatsButton"
        Me.StatsButton.Text = "Statistics..."
        '
        'MapButton
        '
        Me.MapButton.AutoSize = True
        Me.MapButton.Name = "MapButton"
        Me.MapButton.Text = "Profile on Map..."
        '
        'LayoutButton
        '
        Me.LayoutButton.AutoSize = True
        Me.LayoutButton.Name = "LayoutButton"
        Me.LayoutButton.Text = "Profile on Layout..."
        '
        'cControl
        '
        Me.cControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cControl.Name = "cControl"
        '
        'frmETS_Profile
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(700, 420)
        Me.Controls.Add(Me.cControl)
        Me.Controls.Add(Me.ToolPanel)
        Me.MinimumSize = New System.Drawing.Size(400, 250)
        Me.Name = "frmETS_Profile"
        Me.Text = "Sight Line Profile"
        Me.ToolPanel.ResumeLayout(False)
        Me.ToolPanel.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ToolPanel As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents ObserverHeightLabel As System.Windows.Forms.Label
    Friend WithEvents COMBOBOXObserverHeight As System.Windows.Forms.ComboBox
    Friend WithEvents ZoomAllButton As System.Windows.Forms.Button
    Friend WithEvents StatsButton As System.Windows.Forms.Button
    Friend WithEvents MapButton As System.Windows.Forms.Button
    Friend WithEvents LayoutButton As System.Windows.Forms.Button
    Friend WithEvents cControl As FenlaNia.ETprofile.chartControl
End Class
End Namespace
