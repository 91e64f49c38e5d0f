' Defines an ArcMap command whose click opens one of two dialogs, chosen by the shared bFloating
' value. When it is set, the command shows the AuditFrequency dialog and then reports a licence
' check through a message box. When it is not set, it opens frmETSRequest. The COM registration
' functions file the class's CLSID under ArcMap's command category, so the toolbar can find it by
' its ProgId. OnCreate sets m_App and m_enabled from the hook before any click is handled.
Imports FenlaNia.ETHelperFunctions
Imports App.Support
Imports ESRI.ArcGIS.ArcMapUI
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ETS41_101

Namespace FenlaNia
<ComClass(ETSRequest.ClassId, ETSRequest.InterfaceId, ETSRequest.EventsId)> _
<ProgId("FenlaNia.ETSRequest")> _
Public NotInheritable Class ETSRequest
    Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseCommand

#Region "COM GUIDs"
    Public Const ClassId As String = "8ffeaf71-72c8-4fa3-88c3-6745f661fee7"
    Public Const InterfaceId As String = "a46e4d5e-785f-4409-b572-f3f47ed73a45"
    Public Const EventsId As String = "45622fd8-16dc-47bb-b426-b3ed5bc67a07"
#End Region

#Region "COM Registration Function(s)"
    <ComRegisterFunction()> _
    <ComVisible(False)> _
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
        ' The key wraps the class GUID in braces, for example
        ' "HKEY_CLASSES_ROOT\CLSID\{8ffeaf71-72c8-4fa3-88c3-6745f661fee7}", and
        ' MxCommands.Register uses it to list the class as an ArcMap command.
        Dim sKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Register(sKey)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim sKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Unregister(sKey)
    End Sub

#End Region

    Public Sub New()
        m_category = "FenlaNia" 'localizable text
        ' The caption, message and tooltip are fixed when the object is built, so a later change
        ' to bFloating does not relabel an existing button.
        If bFloating Then
            m_caption = "Audit Report"
            m_message = "Audit Report"
            m_toolTip = "Audit Report"
        Else
            m_caption = "Requests for Service"
            m_message = "Requests for Service"
            m_toolTip = "Requests for Service"
        End If
        m_name = "ETSRequest" 'unique id, non-localizable (e.g. "MyCategory_arcmap_command")
    End Sub

    'Overide the OnCreate() event if necessary
    Public Overrides Sub OnCreate(ByVal hook As Object)
        If Not hook Is Nothing Then
            ' m_App is stored for any non-null hook; only m_enabled depends on whether the hook is
            ' IMxApplication.
            m_App = hook 'm_App is defined in the globals module, it is a reference to IMxApplication
            If TypeOf hook Is IMxApplication Then
                m_enabled = True
            Else
                m_enabled = False
            End If
        End If

    End Sub

    'Overide the OnClick() event if necessary
    Public Overrides Sub OnClick()
        Dim bL As Boolean
        Dim sN, sR As String
        sN = String.Empty
        sR = String.Empty
        If bFloating Then
            ' The shared STE_GenFR instance is created lazily on first use, so later clicks reuse
            ' the same object.
            If CoreHolder.gv Is Nothing Then
                CoreHolder.gv = New STE_GenFR
            End If
            Dim freq As New AuditFrequency
            ' ShowDialog is modal, so the licence check below runs only after the user closes the
            ' dialog; the DialogResult is not read.
            Dim res As DialogResult = freq.ShowDialog()
            ' sN and sR start empty and are passed to IsLicensed; their values after the call are
            ' not read here.
            bL = CoreHolder.gv.IsLicensed(sN, sR)
            ' Both outcomes of the check end in a message box.
            If bL Then
                MsgBox("Your licence file contains an error. Please recheck the file or contact support@vendor.example to obtain the proper file.")
            Else
                MsgBox("Registration error. Application will time out in 48 hours. Please check with valid license from ETS.")
            End If
        Else
            Dim af As New frmETSRequest
            Dim res2 As DialogResult = af.ShowDialog()
        End If
    End Sub

End Class
End Namespace
