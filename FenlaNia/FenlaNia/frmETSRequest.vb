Imports App.Support

Namespace FenlaNia
''' <summary>
''' Composes a service request (address, subject, the request with the version details appended)
''' and hands it to the user's mail program as a mailto: address (GeoHelpers.OpenEmail).
''' </summary>
Partial Friend Class frmETSRequest

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub btnSend_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSend.Click
        If Trim(txtTo.Text) = "" Or Trim(txtRequest.Text) = "" Then
            MsgBox("Please give the address and describe your request.", MsgBoxStyle.Exclamation, Me.Text)
            Return
        End If
        ' The subject and body go into the address, so they are escaped for it.
        If Not GeoHelpers.OpenEmail(Trim(txtTo.Text), Uri.EscapeDataString(txtSubject.Text), _
                                    Uri.EscapeDataString(txtRequest.Text & GeoHelpers.ET_GetVerString())) Then
            MsgBox("No mail program could be started. Please send your request to " & Trim(txtTo.Text) & ".", MsgBoxStyle.Exclamation, Me.Text)
            Return
        End If
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub
End Class
End Namespace
