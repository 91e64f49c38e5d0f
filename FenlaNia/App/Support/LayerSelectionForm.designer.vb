Namespace App.Support
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LayerSelectionForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(Disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Public WithEvents LayerComboBox As System.Windows.Forms.ComboBox

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.LayerComboBox = New System.Windows.Forms.ComboBox()
        Me.SuspendLayout()
        '
        'LayerComboBox
        '
        Me.LayerComboBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LayerComboBox.Name = "LayerComboBox"
        Me.LayerComboBox.Size = New System.Drawing.Size(180, 21)
        Me.LayerComboBox.TabIndex = 0
        '
        'LayerSelectionForm
        '
        Me.ClientSize = New System.Drawing.Size(180, 21)
        Me.Controls.Add(Me.LayerComboBox)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "LayerSelectionForm"
        Me.ShowInTaskbar = False
        Me.Text = "Surface layer"
        Me.ResumeLayout(False)
    End Sub
End Class
End Namespace
