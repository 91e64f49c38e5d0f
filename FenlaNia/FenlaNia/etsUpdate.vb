Imports App.Support

Namespace FenlaNia
''' <summary>
''' Picks the folder of the surface data and stores it as SurfaceDataPath under the program's
''' registry key (PathHelper), beside its other stored values.
''' </summary>
Partial Friend Class etsUpdate

    ''' <summary>
    ''' The same value name is used both to read the stored path on load and to store it on OK.
    ''' </summary>
    Friend Const SurfaceDataPathValue As String = "SurfaceDataPath"

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub etsUpdate_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A missing value yields the empty default, so the box starts blank.
        txtPath.Text = ConfigValues.bGetRegValue(-2147483647, PathHelper.RegistryPath, SurfaceDataPathValue, "")
    End Sub

    Private Sub btnBrowse_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBrowse.Click
        Using dlg As New FolderBrowserDialog
            dlg.Description = "Select the folder of the surface data"
            ' The browser opens at the current text; Cancel leaves that text unchanged.
            dlg.SelectedPath = txtPath.Text
            If dlg.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then txtPath.Text = dlg.SelectedPath
        End Using
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Dim sPath As String = Trim(txtPath.Text)
        ' An empty or whitespace-only entry trims to an empty string, fails this check, and keeps
        ' the dialog open.
        If Not IO.Directory.Exists(sPath) Then
            MsgBox("The folder does not exist: " & sPath, MsgBoxStyle.Exclamation, Me.Text)
            Return
        End If
        If Not PathHelper.bSetUserValue(SurfaceDataPathValue, sPath) Then
            MsgBox("The surface data path cannot be stored.", MsgBoxStyle.Exclamation, Me.Text)
            Return
        End If
        ' OK is set only after the path is stored, so a ShowDialog caller sees OK only on success.
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub
End Class
End Namespace
