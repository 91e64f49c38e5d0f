Imports App.Support

Namespace FenlaNia
''' <summary>
''' The extension's settings that no other dialog edits: the profile sample distance, whether TIN
''' surfaces are sampled at it, whether help is shown (My.Settings, saved on OK), and the working
''' folder for temporary data (PathHelper.ETG_GetDir reads it). ETSSettings opens it, and
''' ETSCommandAlternative.
''' </summary>
Partial Friend Class frmETSettings

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub frmETSettings_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        txtSampleDistance.Text = CStr(My.Settings.SampleDistance)
        chkTinUseSample.Checked = My.Settings.TinUseSample
        chkHelpDisplay.Checked = My.Settings.helpDisplay
        txtTempFolder.Text = PathHelper.ETG_GetDir()
    End Sub

    Private Sub txtSampleDistance_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtSampleDistance.KeyPress
        e.Handled = GeoHelpers.ET_CheckReal(txtSampleDistance, e.KeyChar)
    End Sub

    Private Sub btnBrowse_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBrowse.Click
        Dim sFolder As String = ETHelperFunctions.ET_GetUserTempFolder()
        If sFolder <> "" Then txtTempFolder.Text = sFolder
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        If Not IsNumeric(txtSampleDistance.Text) OrElse CDbl(txtSampleDistance.Text) <= 0 Then
            MsgBox("The sample distance must be a number greater than 0.", MsgBoxStyle.Exclamation, Me.Text)
            Return
        End If
        Dim sFolder As String = Trim(txtTempFolder.Text)
        Try
            If sFolder = "" Then Throw New IO.DirectoryNotFoundException()
            My.Computer.FileSystem.CreateDirectory(sFolder)
        Catch
            MsgBox("The working folder cannot be created: " & sFolder, MsgBoxStyle.Exclamation, Me.Text)
            Return
        End Try

        My.Settings.SampleDistance = CDbl(txtSampleDistance.Text)
        My.Settings.TinUseSample = chkTinUseSample.Checked
        My.Settings.helpDisplay = chkHelpDisplay.Checked
        My.Settings.Save()
        PathHelper.bSetUserValue("TempFolder", sFolder)
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub
End Class
End Namespace
