' Adds an ArcMap command that opens the purchase web page in the user's default browser. It
' registers under ArcMap's command category through MxCommands. OnCreate stores the hook in
' ETHelperFunctions.m_App and enables the command only for an IMxApplication hook.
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
    <ComClass(ETSPurchase.ClassId, ETSPurchase.InterfaceId, ETSPurchase.EventsId), ProgId("FenlaNia.ETSPurchase")> _
    Public NotInheritable Class ETSPurchase


        Inherits BaseCommand

#Region "COM GUIDs"
        Public Const ClassId As String = "06d5d7cb-222d-420a-a1c0-a911661445b1"
        Public Const InterfaceId As String = "1fe1accd-2be9-4b72-8cdb-ed3892bda3db"
        Public Const EventsId As String = "70972679-c3ab-40f3-a084-69b005050a1f"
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
            ' For this class the key is CLSID\{06d5d7cb-222d-420a-a1c0-a911661445b1}; the doubled
            ' braces produce literal braces.
            Dim sKey As String = String.Format("CLSID\{{{0}}}", registerType.GUID)
            MxCommands.Register(sKey)
        End Sub

        Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
            Dim sKey As String = String.Format("CLSID\{{{0}}}", registerType.GUID)
            MxCommands.Unregister(sKey)
        End Sub
#End Region

        Public Sub New()
            MyBase.New()

            ' Caption, message and tooltip share one resource string.
            MyBase.m_category = Catalan.Descarrega
            MyBase.m_caption = Catalan.Cataga
            MyBase.m_message = Catalan.Cataga
            MyBase.m_toolTip = Catalan.Cataga
            MyBase.m_name = Catalan.FenlaNia_Cataga
        End Sub

        Public Overrides Sub OnCreate(ByVal hook As Object)

            If Not hook Is Nothing Then
                ' The hook is cast and stored before its type is tested below.
                ETHelperFunctions.m_App = CType(hook, ESRI.ArcGIS.ArcMapUI.IMxApplication)

                ' Disable if it is not an IMxApplication.
                If TypeOf hook Is ESRI.ArcGIS.ArcMapUI.IMxApplication Then
                    m_enabled = True
                Else
                    m_enabled = False
                End If
            End If
        End Sub

        Public Overrides Sub OnClick()

            Dim p As New Process()

            ' The browser executable named by GetDefaultBrowser is started directly, with the page
            ' address as its command-line argument; an empty path makes Process.Start throw
            ' InvalidOperationException, which propagates out of OnClick.
            p.StartInfo.FileName = GeoHelpers.GetDefaultBrowser()
            p.StartInfo.Arguments = "http://www.shop.example/purchase.html"

            ' Start returns False when no new process resource was started, for example when an
            ' existing process is reused; the value is not used.
            Dim l As Boolean = p.Start()

        End Sub
    End Class
End Namespace
