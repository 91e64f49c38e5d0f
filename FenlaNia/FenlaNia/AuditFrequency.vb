Namespace FenlaNia
''' <summary>
''' The audit report's opening box (floating licences only): it states the report and closes;
''' ETSRequest then checks the licence.
''' </summary>
Friend Class AuditFrequency
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds the whole dialog in code: one label and one OK button, placed by fixed pixel
    ''' coordinates that fit the 324 by 96 client area set below.
    ''' </summary>
    Public Sub New()
        Dim lbl As New System.Windows.Forms.Label With {.Text = "The licence will now be checked for the audit report.", _
                                                        .Location = New System.Drawing.Point(12, 12), .Size = New System.Drawing.Size(300, 40)}
        ' With DialogResult set, a click closes a modal ShowDialog and returns OK with no click
        ' handler.
        Dim btnOK As New System.Windows.Forms.Button With {.Text = "OK", .DialogResult = System.Windows.Forms.DialogResult.OK, _
                                                           .Location = New System.Drawing.Point(236, 60), .Size = New System.Drawing.Size(76, 24)}
        Me.Controls.AddRange(New System.Windows.Forms.Control() {lbl, btnOK})
        Me.AcceptButton = btnOK
        Me.ClientSize = New System.Drawing.Size(324, 96)
        ' A fixed border with both size boxes off stops resizing, which the fixed layout relies
        ' on.
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Audit Report"
    End Sub
End Class
End Namespace
