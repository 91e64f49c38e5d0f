Imports App.Support

Namespace FenlaNia
''' <summary>
''' Asks for the name of the layer that the profile drawn on the map is saved as (txtResult) and
''' which of its four kinds of lines go into it: the profile line, the crosses (the base line along
''' the profile's line), the crosses at the line's vertices and those at the data points. txtSurface
''' shows the profile's name. The layer is written to the working folder (PathHelper.ETG_GetDir).
''' </summary>
Public Class frmETS_SaveGraphicsAsLayer

    ''' <summary>Proposes a layer name that no shapefile in the working folder has yet.</summary>
    Private Sub frmETS_SaveGraphicsAsLayer_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        If txtResult.Text <> "" Then Exit Sub
        Dim n As Integer = 1
        Do While IO.File.Exists(IO.Path.Combine(PathHelper.ETG_GetDir(), "profile" & n & ".shp"))
            n = n + 1
        Loop
        txtResult.Text = "profile" & n
    End Sub

    Private Sub txtResult_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtResult.TextChanged
        cmdOK.Enabled = txtResult.Text.Trim <> ""
    End Sub
End Class
End Namespace
