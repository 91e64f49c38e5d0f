Imports FenlaNia.ETHelperFunctions
Imports App.Support
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Framework
Imports ETS41_101
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports ESRI.ArcGIS.ADF.CATIDs

Namespace FenlaNia
''' <summary>
''' COM identity of this command. The toolbar adds it by the ProgId "FenlaNia.ETSRegister", so
''' renaming the ProgId without changing the toolbar's AddItem string drops the button.
''' </summary>
<ComClass(ETSRegister.ClassId, ETSRegister.InterfaceId, ETSRegister.EventsId)> _
<ProgId("FenlaNia.ETSRegister")> _
Public NotInheritable Class ETSRegister
    Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseCommand

#Region "COM GUIDs"
    ''' <summary>
    ''' Changing these GUIDs makes a new COM class. The registration under the old ClassId stays
    ''' until it is unregistered.
    ''' </summary>
    Public Const ClassId As String = "6fee51ea-7df2-432f-b16b-279de30440c7"
    Public Const InterfaceId As String = "7cf3d939-3853-44a5-92ae-8b6da781b892"
    Public Const EventsId As String = "8c28f93e-af03-4e92-8c0d-568897119e7f"
#End Region

#Region "COM Registration Function(s)"
    <ComRegisterFunction()> _
    <ComVisible(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryRegistration(registerType)

        'Add any COM registration code after the ArcGISCategoryRegistration() call
    End Sub

    <ComUnregisterFunction()> _
  <ComVisible(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryUnregistration(registerType)

        'Add any COM unregistration code after the ArcGISCategoryUnregistration() call

    End Sub

    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        ' The doubled braces become literal braces, so a GUID g gives the key
        ' HKEY_CLASSES_ROOT\CLSID\{g}.
        Dim sKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Register(sKey)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim sKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Unregister(sKey)
    End Sub

#End Region

    'Implement the constructor if necessary
    Public Sub New()
        m_category = "FenlaNia" 'localizable text 
        ' bFloating is read only here, so the labels are fixed when the command is built. In
        ' floating mode the caption, message and tooltip are all empty.
        If bFloating Then
            m_caption = "" 'localizable text 
            m_message = "" 'localizable text 
            m_toolTip = "" 'localizable text 
        Else
            m_caption = "ET Update"
            m_message = "Select Surface Data Path"
            m_toolTip = "Select Surface Data Path"
        End If

        m_name = "ETSRegister" 'unique id, non-localizable (e.g. "MyCategory_arcmap_command")
    End Sub

    'Overide the OnCreate() event if necessary
    Public Overrides Sub OnCreate(ByVal hook As Object)
        If Not hook Is Nothing Then
            ' m_App is set before the type check, so it holds the hook even when the command ends
            ' up disabled.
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
        ' Any exception from the licence call or the dialog is swallowed, so a failed click shows
        ' nothing.
        Try
            Dim bL As Boolean
            Dim sN, sR As String
            sN = String.Empty
            sR = String.Empty
            If bFloating Then
                ' Creates CoreHolder.gv once and then reuses it; ETSRequest shares the same
                ' instance.
                If CoreHolder.gv Is Nothing Then
                    CoreHolder.gv = New STE_GenFR
                End If
                bL = CoreHolder.gv.ETFReleaseLicense()
                If Not bL Then
                    MsgBox("ETS could not confirm you've released your Geohydrologic license. Please contact support@vendor.example for further assistance.")
                End If
            Else
                Dim af As New etsUpdate
                If Not af Is Nothing And Not af.Disposing Then
                    Dim res2 As DialogResult = af.ShowDialog()
                End If
            End If
        Catch

        End Try
    End Sub

End Class
End Namespace
