' Adds an ArcMap button with a calculator icon that opens the raster calculator form
' frmETG_RasterCalc as a modal dialog. Unlike the other command classes, its registration key
' starts with HKEY_CLASSES_ROOT\ before CLSID. OnCreate stores the hook in ETHelperFunctions.m_App
' and enables the command only for an IMxApplication hook.
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.esriSystem
Imports System.Windows.Forms
Imports ESRI.ArcGIS.Geometry
Imports App.Support

Namespace FenlaNia
    <ComClass(ETSRasterCalc.ClassId, ETSRasterCalc.InterfaceId, ETSRasterCalc.EventsId), ProgId("FenlaNia.ETSRasterCalc")> _
    Public NotInheritable Class ETSRasterCalc

        Inherits BaseCommand

#Region "COM GUIDs"
        Public Const ClassId As String = "22fd84f5-afa1-45e5-8865-f324542b0515"
        Public Const InterfaceId As String = "11a465f3-ae99-4ef9-883b-7cf46dba254a"
        Public Const EventsId As String = "5cef6fc7-a9cd-4344-856c-d177f441236f"
#End Region

#Region "COM Registration Function(s)"
        <ComVisibleAttribute(False), ComRegisterFunction()> _
        Public Shared Sub RegisterFunction(ByVal registerType As Type)
            ' Required for ArcGIS Component Category Registrar support
            ArcGISCategoryRegistration(registerType)
        End Sub

        <ComUnregisterFunction(), ComVisible(False)> _
        Public Shared Sub UnregisterFunction(ByVal registerType As Type)
            ' Required for ArcGIS Component Category Registrar support
            ArcGISCategoryUnregistration(registerType)
        End Sub

        Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
            ' For this class the key is HKEY_CLASSES_ROOT\CLSID\{22fd84f5-afa1-45e5-8865-f324542b0515};
            ' the doubled braces are literal.
            Dim sKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
            MxCommands.Register(sKey)
        End Sub

        Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
            Dim sKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
            MxCommands.Unregister(sKey)
        End Sub

#End Region

        Public Sub New()
            MyBase.New()

            ' Message and tooltip share the description string, while the caption uses a shorter
            ' one.
            MyBase.m_category = Catalan.Descarrega 'localizable text 
            MyBase.m_caption = Catalan.Calculadora_raster
            MyBase.m_message = Catalan.Calculadora_raster_desc
            MyBase.m_toolTip = Catalan.Calculadora_raster_desc
            MyBase.m_name = Catalan.ETS_Calculadora

            ' Toolbar image taken from the embedded resources.
            MyBase.m_bitmap = EmbeddedResources.calc4

        End Sub


        Public Overrides Sub OnCreate(ByVal hook As Object)

            If Not hook Is Nothing Then

                ' The hook is cast and stored before its type is tested; a Nothing hook leaves
                ' m_App and m_enabled unchanged.
                ETHelperFunctions.m_App = CType(hook, ESRI.ArcGIS.ArcMapUI.IMxApplication)

                If TypeOf hook Is ESRI.ArcGIS.ArcMapUI.IMxApplication Then
                    m_enabled = True
                Else
                    m_enabled = False
                End If
            End If

        End Sub

        Public Overrides Sub OnClick()

            ' A new form is created on every click, so no state carries over between runs.
            Dim frm_Rastercalc As New frmETG_RasterCalc
            frm_Rastercalc.ShowDialog()
            ' A form shown with ShowDialog is not disposed when it closes, so it is disposed here
            ' once ShowDialog returns.
            frm_Rastercalc.Dispose()

        End Sub
    End Class
End Namespace
