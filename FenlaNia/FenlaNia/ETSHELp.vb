' Adds an ArcMap command that opens the download help through HtmlHelpModule.ET_ShowHelp. It
' registers under ArcMap's command category like the other command classes in this namespace.
' OnCreate stores the hook in ETHelperFunctions.m_App and enables the command only for an
' IMxApplication hook.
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
    <ComClass(ETSHelp.ClassId, ETSHelp.InterfaceId, ETSHelp.EventsId), ProgId("FenlaNia.ETSHelp")> _
    Public NotInheritable Class ETSHelp

        Inherits BaseCommand

#Region "COM GUIDs"
        Public Const ClassId As String = "924dacf8-27bd-4f1e-a1c0-07aea025da53"
        Public Const InterfaceId As String = "d4ab1f7a-a68a-43ae-a690-53eb78db89bf"
        Public Const EventsId As String = "23f210e2-d438-4bfd-aa9c-f5e2c30ab64b"
#End Region

#Region "COM Registration Function(s)"
        <ComRegisterFunction(), ComVisibleAttribute(False)> _
        Public Shared Sub RegisterFunction(ByVal registerType As Type)
            ' Required for ArcGIS Component Category Registrar support
            ArcGISCategoryRegistration(registerType)
        End Sub

        <ComVisibleAttribute(False), ComUnregisterFunction()> _
        Public Shared Sub UnregisterFunction(ByVal registerType As Type)
            ' Required for ArcGIS Component Category Registrar support
            ArcGISCategoryUnregistration(registerType)
        End Sub

        Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
            ' For this class the key is CLSID\{924dacf8-27bd-4f1e-a1c0-07aea025da53}; the doubled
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

            ' Caption, message and tooltip all use the same resource string.
            MyBase.m_category = Catalan.Descarrega
            MyBase.m_caption = Catalan.Ajuda
            MyBase.m_message = Catalan.Ajuda
            MyBase.m_toolTip = Catalan.Ajuda
            MyBase.m_name = Catalan.ETS_Ajuda
        End Sub

        Public Overrides Sub OnCreate(ByVal hook As Object)
            If Not hook Is Nothing Then
                ' The hook is cast and stored in m_App before its type is tested below.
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

            ' The window argument stays 0, so no window handle is passed to ET_ShowHelp, only the
            ' help path from the Catalan resources.
            Dim lHwnd As Integer = 0
            Dim sPath As String = Catalan.ETS_descarrega_help

            HtmlHelpModule.ET_ShowHelp(lHwnd, sPath)

        End Sub


    End Class
End Namespace
