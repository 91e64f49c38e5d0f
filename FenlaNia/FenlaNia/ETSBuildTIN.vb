Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.ADF.BaseClasses

Namespace FenlaNia
    ''' <summary>
    ''' Opens the Build TIN wizard; enabled only when hosted in ArcMap.
    ''' </summary>
    <ComClass(ETSBuildTIN.ClassId, ETSBuildTIN.InterfaceId, ETSBuildTIN.EventsId), ProgId("FenlaNia.ETSBuildTIN")> _
    Public NotInheritable Class ETSBuildTIN

        Inherits BaseCommand

#Region "COM GUIDs"
        ''' <summary>
        ''' Class GUID under which COM registers this command. The ComClass attribute makes it the
        ''' type's GUID, so RegisterFunction writes this value, and changing it leaves any earlier
        ''' registration behind.
        ''' </summary>
        Public Const ClassId As String = "9345a519-9e07-4b8f-a3eb-11744cde6e9c"
        Public Const InterfaceId As String = "b2dd9f70-b8ea-4b10-934d-4f27aeae4c65"
        Public Const EventsId As String = "ad35dccc-7ff1-4223-b29d-d0689e0fa5b0"
#End Region

#Region "COM Registration Function(s)"
        ''' <summary>
        ''' Runs when the assembly is registered for COM. The doubled braces in the format string
        ''' produce literal braces, giving a key such as CLSID\{9345a519-...}, which
        ''' MxCommands.Register files under the ArcMap commands category.
        ''' </summary>
        <ComVisibleAttribute(False), ComRegisterFunction()> _
        Public Shared Sub RegisterFunction(ByVal registerType As Type)
            MxCommands.Register(String.Format("CLSID\{{{0}}}", registerType.GUID))
        End Sub

        ''' <summary>
        ''' Undoes RegisterFunction, so both must build the key text the same way.
        ''' </summary>
        <ComUnregisterFunction(), ComVisible(False)> _
        Public Shared Sub UnregisterFunction(ByVal registerType As Type)
            MxCommands.Unregister(String.Format("CLSID\{{{0}}}", registerType.GUID))
        End Sub
#End Region

        Public Sub New()
            MyBase.New()
            ' Groups the command in ArcMap's Customize dialog; both commands here use
            ' Catalan.Descarrega.
            MyBase.m_category = Catalan.Descarrega
            MyBase.m_caption = "Build TIN"
            MyBase.m_message = "Builds a TIN or a PolygonZ TIN from the points, lines or polygons of a layer"
            MyBase.m_toolTip = "Build TIN"
            MyBase.m_name = "ETS_BuildTIN"
        End Sub

        ''' <summary>
        ''' ArcMap passes its application object as hook. It is stored in the shared
        ''' ETHelperFunctions.m_App, which ETSModifyTIN.OnCreate also writes, so the command created
        ''' last sets it. A null hook leaves both the field and m_enabled untouched.
        ''' </summary>
        Public Overrides Sub OnCreate(ByVal hook As Object)
            If Not hook Is Nothing Then
                ETHelperFunctions.m_App = CType(hook, ESRI.ArcGIS.ArcMapUI.IMxApplication)
                m_enabled = TypeOf hook Is ESRI.ArcGIS.ArcMapUI.IMxApplication
            End If
        End Sub

        ''' <summary>
        ''' Builds a fresh wizard on every click and shows it modally, so no state carries over
        ''' between runs.
        ''' </summary>
        Public Overrides Sub OnClick()
            Dim frm As New frmBuildTINWizard
            ' A wizard that found no layer has closed itself in its constructor.
            If Not frm.IsDisposed Then frm.ShowDialog()
        End Sub
    End Class
End Namespace
