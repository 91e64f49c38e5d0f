Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.ADF.BaseClasses

Namespace FenlaNia
    ''' <summary>
    ''' Opens the Modify TIN wizard; enabled only when hosted in ArcMap.
    ''' </summary>
    <ComClass(ETSModifyTIN.ClassId, ETSModifyTIN.InterfaceId, ETSModifyTIN.EventsId), ProgId("FenlaNia.ETSModifyTIN")> _
    Public NotInheritable Class ETSModifyTIN

        Inherits BaseCommand

#Region "COM GUIDs"
        ''' <summary>
        ''' Class GUID that the ComClass attribute turns into the type's GUID; RegisterFunction
        ''' writes it, so changing it leaves any earlier registration behind.
        ''' </summary>
        Public Const ClassId As String = "7183aea6-dbbb-45ed-8de2-107f563a8859"
        Public Const InterfaceId As String = "1394f16c-b884-4e6f-b898-590c89d899ec"
        Public Const EventsId As String = "cd87aed3-4f8f-43b5-902c-717809484556"
#End Region

#Region "COM Registration Function(s)"
        ''' <summary>
        ''' Runs at COM registration. The doubled braces in the format string emit literal braces
        ''' around the GUID, which produces the key that MxCommands.Register adds to the ArcMap
        ''' commands category.
        ''' </summary>
        <ComVisibleAttribute(False), ComRegisterFunction()> _
        Public Shared Sub RegisterFunction(ByVal registerType As Type)
            MxCommands.Register(String.Format("CLSID\{{{0}}}", registerType.GUID))
        End Sub

        ''' <summary>
        ''' Must build the same key text as RegisterFunction so that the entry it removes matches.
        ''' </summary>
        <ComUnregisterFunction(), ComVisible(False)> _
        Public Shared Sub UnregisterFunction(ByVal registerType As Type)
            MxCommands.Unregister(String.Format("CLSID\{{{0}}}", registerType.GUID))
        End Sub
#End Region

        Public Sub New()
            MyBase.New()
            ' Puts this command in the same Customize dialog category as ETSBuildTIN.
            MyBase.m_category = Catalan.Descarrega
            MyBase.m_caption = "Modify TIN"
            MyBase.m_message = "Aligns a TIN or an ET TIN to another feature layer"
            MyBase.m_toolTip = "Modify TIN"
            ' Programmatic name; it must stay distinct from ETS_BuildTIN.
            MyBase.m_name = "ETS_ModifyTIN"
        End Sub

        ''' <summary>
        ''' Sets the shared ETHelperFunctions.m_App just as ETSBuildTIN does, so whichever command
        ''' is created last sets that value.
        ''' </summary>
        Public Overrides Sub OnCreate(ByVal hook As Object)
            If Not hook Is Nothing Then
                ETHelperFunctions.m_App = CType(hook, ESRI.ArcGIS.ArcMapUI.IMxApplication)
                m_enabled = TypeOf hook Is ESRI.ArcGIS.ArcMapUI.IMxApplication
            End If
        End Sub

        ''' <summary>
        ''' Builds a new wizard on every click and shows it modally, which blocks ArcMap until it
        ''' closes.
        ''' </summary>
        Public Overrides Sub OnClick()
            Dim frm As New frmModifyTINWizard
            ' A wizard that found no layer has closed itself in its constructor.
            If Not frm.IsDisposed Then frm.ShowDialog()
        End Sub
    End Class
End Namespace
