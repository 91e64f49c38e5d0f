Imports App.Support

Namespace FenlaNia
''' <summary>Shows the tool log that LogWriter writes, and clears it.</summary>
Partial Friend Class LogDialog

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub LogDialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A missing log file leaves the box empty instead of raising an error.
        If IO.File.Exists(LogWriter.LogFilePath) Then txtLog.Text = IO.File.ReadAllText(LogWriter.LogFilePath)
    End Sub

    Private Sub LogDialog_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' The newest entries are at the end.
        txtLog.Select(txtLog.TextLength, 0)
        ' This runs on Shown, after the form is visible, and scrolls to the caret placed at the
        ' end.
        txtLog.ScrollToCaret()
    End Sub

    Private Sub btnClear_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnClear.Click
        Try
            ' The file is truncated, not deleted, and the box is cleared only after that succeeds.
            If IO.File.Exists(LogWriter.LogFilePath) Then IO.File.WriteAllText(LogWriter.LogFilePath, "")
            txtLog.Clear()
        Catch ex As Exception
            MsgBox("The log cannot be cleared: " & ex.Message, MsgBoxStyle.Exclamation, Me.Text)
        End Try
    End Sub
End Class
End Namespace
