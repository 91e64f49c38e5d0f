Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.ADF.BaseClasses

Namespace FenlaNia
    ''' <summary>
    ''' Opens the PolygonZ to TIN wizard; enabled only when hosted in ArcMap.
    ''' </summary>
    <ComClass(ETSPolygonZToTIN.ClassId, ETSPolygonZToTIN.InterfaceId, ETSPolygonZToTIN.EventsId), ProgId("FenlaNia.ETSPolygonZToTIN")> _
    Public NotInheritable Class ETSPolygonZToTIN

        Inherits BaseCommand

#Region "COM GUIDs"
        ''' <summary>
        ''' The ComClass attribute builds the COM class from these three GUIDs, so registerType.GUID
        ''' in the registration functions below equals ClassId; changing one makes COM see a
        ''' different class.
        ''' </summary>
        Public Const ClassId As String = "db0e8bed-5624-416e-b698-af1056b8dfc9"
        Public Const InterfaceId As String = "11e014a7-7aee-47f9-9412-fa58dbba8f75"
        Public Const EventsId As String = "5482d913-8593-48ce-8dfb-2f94f9b50612"
#End Region

#Region "COM Registration Function(s)"
        <ComVisibleAttribute(False), ComRegisterFunction()> _
        Public Shared Sub RegisterFunction(ByVal registerType As Type)
            ' The doubled braces are literal, so ClassId gives the key
            ' "CLSID\{db0e8bed-5624-416e-b698-af1056b8dfc9}", which MxCommands.Register files
            ' under the ArcMap commands category so the Customize dialog can list the command.
            MxCommands.Register(String.Format("CLSID\{{{0}}}", registerType.GUID))
        End Sub

        <ComUnregisterFunction(), ComVisible(False)> _
        Public Shared Sub UnregisterFunction(ByVal registerType As Type)
            MxCommands.Unregister(String.Format("CLSID\{{{0}}}", registerType.GUID))
        End Sub
#End Region

        Public Sub New()
            MyBase.New()
            ' Catalan.Descarrega is the category used by all four wizard commands, so they are
            ' listed together in the Customize dialog.
            MyBase.m_category = Catalan.Descarrega
            MyBase.m_caption = "PolygonZ to TIN"
            MyBase.m_message = "Builds a TIN from the vertices of a PolygonZ (ET TIN) layer"
            MyBase.m_toolTip = "PolygonZ to TIN"
            MyBase.m_name = "ETS_PolygonZToTIN"
        End Sub

        Public Overrides Sub OnCreate(ByVal hook As Object)
            If Not hook Is Nothing Then
                ' ETHelperFunctions.m_App is one shared field that the wizard commands all write,
                ' so it holds the hook of whichever command was created last; the cast runs before
                ' the ArcMap test.
                ETHelperFunctions.m_App = CType(hook, ESRI.ArcGIS.ArcMapUI.IMxApplication)
                m_enabled = TypeOf hook Is ESRI.ArcGIS.ArcMapUI.IMxApplication
            End If
        End Sub

        Public Overrides Sub OnClick()
            Dim frm As New frmPolygonZToESRITINWizard
            ' A wizard that found no layer has closed itself in its constructor.
            If Not frm.IsDisposed Then frm.ShowDialog()
        End Sub
    End Class
End Namespace
