' Adds an ArcMap command that opens LogDialog as a modal dialog. It registers under ArcMap's
' command category through MxCommands. OnCreate stores the hook in ETHelperFunctions.m_App and
' enables the command only when the hook is an IMxApplication. Each click builds a new dialog and
' disposes it once it closes.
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
    <ComClass(ETSLog.ClassId, ETSLog.InterfaceId, ETSLog.EventsId), ProgId("FenlaNia.ETSLog")> _
    Public NotInheritable Class ETSLog

        Inherits BaseCommand

#Region "COM GUIDs"
        Public Const ClassId As String = "c0968067-2b91-4e45-a604-ef8c03eee848"
        Public Const InterfaceId As String = "adea9939-7dc6-4339-a9b8-9f5d6102f94f"
        Public Const EventsId As String = "335f22dd-dc14-4c71-9763-6f32537b07e1"
#End Region

#Region "COM Registration Function(s)"
        <ComRegisterFunction(), ComVisible(False)> _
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
            ' For this class the key is CLSID\{c0968067-2b91-4e45-a604-ef8c03eee848}; the doubled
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
            MyBase.m_category = Catalan.Descarrega 'localizable text 
            MyBase.m_caption = Catalan.LOG
            MyBase.m_message = Catalan.LOG
            MyBase.m_toolTip = Catalan.LOG
            MyBase.m_name = Catalan.ETS_log
        End Sub

        Public Overrides Sub OnCreate(ByVal hook As Object)
            If Not hook Is Nothing Then
                ' The hook is cast and stored before its type is tested; a Nothing hook leaves
                ' both m_App and m_enabled untouched.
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
            ' A new dialog is created on every click.
            Dim f As New LogDialog

            If Not f Is Nothing And Not f.Disposing Then
                ' ShowDialog blocks until the dialog closes; a modal form is not disposed on
                ' close, so Dispose releases it here, and the result is not used.
                Dim res As System.Windows.Forms.DialogResult = f.ShowDialog()
                f.Dispose()
            End If


        End Sub
    End Class
End Namespace
