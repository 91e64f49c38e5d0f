' Declares the ArcMap toolbar that holds the FenlaNia commands alongside two ArcGIS Editor
' commands. It is registered under ArcMap's command-bar category rather than the command category.
' The constructor lists its items by ProgId string, and ArcMap resolves each string when it builds
' the toolbar. Each string therefore has to match the ProgId of a registered command class.
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ADF.CATIDs

Namespace FenlaNia
<ComClass(FenlaNiaToolbar3.ClassId, FenlaNiaToolbar3.InterfaceId, FenlaNiaToolbar3.EventsId)> _
<ProgId("FenlaNia.FenlaNiaToolbar3")> _
Public NotInheritable Class FenlaNiaToolbar3
    Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseToolbar

#Region "COM GUIDs"
    Public Const ClassId As String = "fed437a1-27fd-4249-9591-220da72a719c"
    Public Const InterfaceId As String = "ca5faad5-cad2-45d5-b320-70d8efed6e30"
    Public Const EventsId As String = "dbf13d04-f51c-44c6-aeeb-84930244264a"
#End Region

#Region "COM Registration Function(s)"
    <ComRegisterFunction(), ComVisible(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryRegistration(registerType)

        'Add any COM registration code after the ArcGISCategoryRegistration() call

    End Sub

    <ComUnregisterFunction(), ComVisible(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryUnregistration(registerType)

        'Add any COM unregistration code after the ArcGISCategoryUnregistration() call

    End Sub

    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        ' The key takes the same CLSID form as the commands use, but MxCommandBars registers the
        ' class as a toolbar instead of a command.
        Dim sKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommandBars.Register(sKey)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim sKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommandBars.Unregister(sKey)
    End Sub

#End Region

    Public Sub New()
        MyBase.New()
        ' The order of the AddItem calls sets the button order, and each BeginGroup places a
        ' separator before the next item.
        AddItem("FenlaNia.ETSRegister")
        AddItem("FenlaNia.ETSSettings")
        BeginGroup()
        ' These two ProgIds name ArcGIS Editor commands, not classes in this namespace.
        AddItem("esriEditorExt.SpatialAdjustmentCommand") 'STE Modify
        AddItem("esriEditorExt.EditV2ExtensionSimplifyCommand") 'STE Simplify
        AddItem("FenlaNia.ETSAutoUpdateCommand") 'STE AutoUpdate
        AddItem("FenlaNia.ETSImportCommandV2") 'STE Import
        AddItem("FenlaNia.ETSBathyLayer") 'STE Bathy
        AddItem("FenlaNia.ETSGeneralize") 'STE Generalize
        AddItem("FenlaNia.ETSExportCommand") ' STE Export
        AddItem("FenlaNia.ETSReportCommand") 'STE Report
        AddItem("FenlaNia.ETSUndo") 'STE Undo
        AddItem("FenlaNia.ETSHelp")
        AddItem("FenlaNia.ETSAbout")
        BeginGroup()
        ' The last group holds only the request command, whose caption depends on bFloating.
        AddItem("FenlaNia.ETSRequest") 'Contact ETS
    End Sub

    Public Overrides ReadOnly Property Caption() As String
        Get
            Return "FenlaNia"
        End Get
    End Property

    ''' <summary>
    ''' This returns the same string as the class's ProgId attribute.
    ''' </summary>
    Public Overrides ReadOnly Property Name() As String
        Get
            Return "FenlaNia.FenlaNiaToolbar3"
        End Get
    End Property
End Class
End Namespace
