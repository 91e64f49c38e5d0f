Imports System.Runtime.InteropServices
Imports FenlaNia.ETHelperFunctions
Imports App.Support
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.SystemUI
Imports System.Windows.Forms


Namespace FenlaNia
''' <summary>
''' The ProgId must match the toolbar's AddItem("FenlaNia.ETSSettings") entry.
''' </summary>
<ComClass(ETSSettings.ClassId, ETSSettings.InterfaceId, ETSSettings.EventsId)> _
<ProgId("FenlaNia.ETSSettings")> _
Public NotInheritable Class ETSSettings
    Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseCommand

#Region "COM GUIDs"
    Public Const ClassId As String = "e88961e9-42d5-4931-b11a-958b375a5902"
    Public Const InterfaceId As String = "2b1c14df-0163-49b9-9d5d-9dd1d4529a46"
    Public Const EventsId As String = "cb429a14-e775-44a8-85bf-9e45ac8a91f5"
#End Region

#Region "COM Registration Function(s)"
    ''' <summary>
    ''' ComVisible(False) keeps the registration helpers off the COM interface. Registration still
    ''' calls them through the ComRegisterFunction attribute.
    ''' </summary>
    <ComVisible(False)> _
    <ComRegisterFunction()> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryRegistration(registerType)

        'Add any COM registration code after the ArcGISCategoryRegistration() call

    End Sub
    <ComVisible(False)> _
    <ComUnregisterFunction()> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryUnregistration(registerType)
        'Add any COM unregistration code after the ArcGISCategoryUnregistration() call
    End Sub

    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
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
        ' Unlike the other two commands, these labels do not depend on bFloating.
        m_category = "FenlaNia" 'localizable text
        m_caption = "ETS Settings" 'localizable text
        m_message = "ETS Settings" 'localizable text
        m_toolTip = "ETS Settings" 'localizable text
        m_name = "ETSSettings" 'unique id, non-localizable (e.g. "MyCategory_arcmap_command")
    End Sub
    'Overide the OnCreate() event if necessary
    Public Overrides Sub OnCreate(ByVal hook As Object)
        ' If hook is Nothing, m_enabled keeps whatever value it already had.
        If Not hook Is Nothing Then
            m_App = hook
            ' Disable if it is not ArcMap
            If TypeOf hook Is IMxApplication Then
                m_enabled = True
            Else
                m_enabled = False
            End If
        End If

    End Sub

    'Overide the OnClick() event if necessary
    Public Overrides Sub OnClick()
        ' A new form is created on every click, and ShowDialog blocks the map window until it
        ' closes.
        Dim EtsSett As New frmETSettings
        If Not EtsSett Is Nothing And Not EtsSett.IsDisposed Then
            EtsSett.ShowDialog()
            EtsSett.Dispose()
        End If
    End Sub

End Class
End Namespace
