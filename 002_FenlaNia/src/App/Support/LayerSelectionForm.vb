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

End Class
End Namespace
