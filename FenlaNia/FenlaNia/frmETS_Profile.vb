Imports ESRI.ArcGIS.Geometry
Imports App.Support
Imports FenlaNia.ETprofile

Namespace FenlaNia
''' <summary>
''' The profile window: the chart (cControl) of a surface profile sampled by
''' ProfileGeometry.ET_DrawProfile and, in the 3D display type, the sight-line zones seen from the
''' profile's first point at the observer height chosen here. It opens the statistics dialog and
''' the map and layout dialogs (frmETS_ProfileOnView, frmETS_ProfileOnLayout).
''' </summary>
Public Class frmETS_Profile

    ''' <summary>ET_Constants.strDisplayType3D (the 3D type) shows the sight-line zones.</summary>
    Public DisplayType As String = ET_Constants.strDisplayType3D
    ''' <summary>The line of the profile shown last, along which chart stations lie on the map.</summary>
    Public ProfileLine As IPolyline
    Private m_profile As Profile

    Public Sub New()
        InitializeComponent()
        cControl.ColProfiles = New Collection
        cControl.ColSymbology = New Collection
        cControl.ColLabelPoints = New Collection
        cControl.colNames = New List(Of layerDef)
        cControl.chartPane = New chartDetails
        For Each h As Double In New Double() {0, 1, 1.5, 2, 5, 10}
            COMBOBOXObserverHeight.Items.Add(h.ToString)
        Next
        COMBOBOXObserverHeight.Text = My.Settings.VisObserverOffset.ToString
    End Sub

    ''' <summary>
    ''' Shows the profile in place of the one of the same name, with its sight-line zones in the 3D
    ''' display type.
    ''' </summary>
    Public Sub ShowProfile(ByVal prof As Profile, ByVal pLine As IPolyline)
        ProfileLine = pLine
        m_profile = prof
        If cControl.ChartTitle Is Nothing Then cControl.initChart()
        cControl.ClearLabelPoints()
        cControl.removeProfile(prof.Name)
        cControl.addProfile(prof)
        cControl.configChart()
        ShowVisibility()
    End Sub

    Private Sub ShowVisibility()
        If DisplayType = ET_Constants.strDisplayType3D Then
            cControl.BuildVisibility(m_profile)
        Else
            cControl.visCollection = Nothing
            cControl.Refresh()
        End If
    End Sub

    ''' <summary>Samples the active surface along the moved sight line and redraws.</summary>
    Public Sub newVisibilityProfile(ByVal pLine As IPolyline)
        ProfileGeometry.ET_DrawProfile(pLine, DisplayType)
    End Sub

    ''' <summary>The observer height (VisObserverOffset) above the profile's first point.</summary>
    Private Sub COMBOBOXObserverHeight_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles COMBOBOXObserverHeight.TextChanged
        Dim h As Double
        If Not Double.TryParse(COMBOBOXObserverHeight.Text, h) Then Exit Sub
        My.Settings.VisObserverOffset = h
        If m_profile IsNot Nothing Then ShowVisibility()
    End Sub

    Private Sub ZoomAllButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ZoomAllButton.Click
        cControl.zoomAll()
    End Sub

    ''' <summary>The statistics dialog, listing the chart's profiles.</summary>
    Private Sub StatsButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles StatsButton.Click
        Dim frm As New frmETS_Stats(Me)
        For Each obj As Object In cControl.ColProfiles
            If TypeOf obj Is Profile Then frm.SurfaceCombo.Items.Add(CType(obj, Profile).Name)
        Next
        If frm.SurfaceCombo.Items.Count > 0 Then frm.SurfaceCombo.SelectedIndex = 0
        frm.ShowDialog(Me)
    End Sub

    ''' <summary>The map dialog: a chosen profile drawn along the window's line on the map.</summary>
    Private Sub MapButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MapButton.Click
        Dim frm As New frmETS_ProfileOnView(Me)
        frm.pPolyline = ProfileLine
        For Each obj As Object In cControl.ColProfiles
            If TypeOf obj Is Profile Then frm.cmbSurface.Items.Add(CType(obj, Profile).Name)
        Next
        If frm.cmbSurface.Items.Count > 0 Then frm.cmbSurface.SelectedIndex = 0
        frm.ShowDialog(Me)
    End Sub

    ''' <summary>The layout dialog: the chart drawn on the page layout.</summary>
    Private Sub LayoutButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles LayoutButton.Click
        Dim frm As New frmETS_ProfileOnLayout(Me)
        frm.ShowDialog(Me)
    End Sub
End Class
End Namespace
