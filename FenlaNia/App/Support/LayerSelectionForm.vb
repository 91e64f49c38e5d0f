Imports ESRI.ArcGIS.ADF
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports System.Windows.Forms

Namespace App.Support
Partial Friend Class LayerSelectionForm
    Dim m_pApp As IApplication
    Dim m_pMxDoc As IMxDocument

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        InitializeComponent()
        ' The handlers are attached after InitializeComponent, because LayerComboBox does not
        ' exist before that call.
        AddHandler Me.FormClosed, AddressOf LayerSelectionForm_FormClosed
        AddHandler LayerComboBox.TextChanged, AddressOf LayerComboBox_TextChanged
        AddHandler LayerComboBox.KeyPress, AddressOf LayerComboBox_KeyPress
    End Sub

    ''' <summary>
    ''' Write-only. The caller supplies the ArcMap application and document, and this form only
    ''' keeps the references.
    ''' </summary>
    Public WriteOnly Property Application() As IApplication
        Set(ByVal value As IApplication)
            m_pApp = value
        End Set
    End Property
    Public WriteOnly Property MxDocument() As IMxDocument
        Set(ByVal value As IMxDocument)
            m_pMxDoc = value
        End Set
    End Property

    ''' <summary>
    ''' The layer combo: the window that ETSCommand (the toolbar's tool control) hands the host.
    ''' </summary>
    Public ReadOnly Property LayerCombo() As ComboBox
        Get
            Return LayerComboBox
        End Get
    End Property

    ''' <summary>
    ''' Lists the focus map's surface layers (raster and TIN layers in a projected system, and the
    ''' PolygonZ layers of an ET TIN), as LayerQueries.ET_GfenlaNiaLayers finds them. The list is
    ''' refreshed when the combo gets the focus and when it drops down.
    ''' </summary>
    Friend Sub ListSurfaceLayers()
        LayerComboBox.Items.Clear()
        Dim pLayers As Collection = LayerQueries.ET_GfenlaNiaLayers("All")
        If pLayers Is Nothing Then Return
        For Each sName As String In pLayers
            LayerComboBox.Items.Add(sName)
        Next
    End Sub

    Private Sub LayerComboBox_DropDown(ByVal sender As Object, ByVal e As EventArgs) Handles LayerComboBox.DropDown, LayerComboBox.Enter
        ListSurfaceLayers()
    End Sub

    ''' <summary>The layer chosen becomes the active surface layer; any other text clears it.</summary>
    Private Sub LayerComboBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
        If LayerComboBox.Items.Contains(LayerComboBox.Text) Then
            CoreHolder.g_strActiveLayer = LayerComboBox.Text
        Else
            CoreHolder.g_strActiveLayer = String.Empty
        End If
    End Sub

    ''' <summary>Only listed layers can be chosen: typing is ignored.</summary>
    Private Sub LayerComboBox_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
        e.Handled = True
    End Sub

    Private Sub LayerSelectionForm_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs)
        CoreHolder.g_strActiveLayer = String.Empty
        m_pApp = Nothing
        m_pMxDoc = Nothing
    End Sub

End Class
End Namespace
