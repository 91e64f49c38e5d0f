Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports App.Support

Namespace FenlaNia
    ''' <summary>
    ''' Opens the Z characteristics wizard.
    ''' </summary>
    <ComClass(ETSZChars.ClassId, ETSZChars.InterfaceId, ETSZChars.EventsId), ProgId("FenlaNia.ETSZChars")> _
    Public NotInheritable Class ETSZChars

        Inherits BaseCommand

#Region "COM GUIDs"
        ''' <summary>
        ''' ComClass uses these GUIDs for the class, interface and events, so registerType.GUID
        ''' below equals ClassId.
        ''' </summary>
        Public Const ClassId As String = "b9af8d34-e65a-4093-9a38-f7a475563ac8"
        Public Const InterfaceId As String = "36dc5dbe-3e7f-40f5-a740-9924305cef04"
        Public Const EventsId As String = "fa6481c0-b872-4cee-8912-e71d05758233"
#End Region

#Region "COM Registration Function(s)"
        ''' <summary>
        ''' ComVisible(False) keeps the helper out of the COM interface; ComRegisterFunction still
        ''' has it run when the assembly is registered.
        ''' </summary>
        <ComVisibleAttribute(False), ComRegisterFunction()> _
        Public Shared Sub RegisterFunction(ByVal registerType As Type)
            ArcGISCategoryRegistration(registerType)
        End Sub

        <ComUnregisterFunction(), ComVisible(False)> _
        Public Shared Sub UnregisterFunction(ByVal registerType As Type)
            ArcGISCategoryUnregistration(registerType)
        End Sub

        Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
            ' The doubled braces print as literal braces, so ClassId gives
            ' "CLSID\{b9af8d34-e65a-4093-9a38-f7a475563ac8}", the key MxCommands.Register adds to
            ' the ArcMap commands category.
            Dim sKey As String = String.Format("CLSID\{{{0}}}", registerType.GUID)
            MxCommands.Register(sKey)
        End Sub

        Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
            ' The same key as at registration, so this removes exactly the category entry added
            ' there.
            Dim sKey As String = String.Format("CLSID\{{{0}}}", registerType.GUID)
            MxCommands.Unregister(sKey)
        End Sub

#End Region

        Public Sub New()
            MyBase.New()

            ' Shares Catalan.Descarrega with the other wizard commands, so all four sit in one
            ' Customize category.
            MyBase.m_category = Catalan.Descarrega
            MyBase.m_caption = "Z Characteristics"
            MyBase.m_message = "Z characteristics of 3D polylines"
            MyBase.m_toolTip = "Z characteristics of 3D polylines"
            ' m_name is the command's unique identifier, unlike the caption and tooltip, which are
            ' only display text.
            MyBase.m_name = "FenlaNia_ETSZChars"
        End Sub

        Public Overrides Sub OnCreate(ByVal hook As Object)

            If Not hook Is Nothing Then

                ' Writes the shared m_App that all the wizard commands set, so the last command
                ' created decides what it holds.
                ETHelperFunctions.m_App = CType(hook, ESRI.ArcGIS.ArcMapUI.IMxApplication)

                ' Runs only when hook is not Nothing; otherwise m_enabled keeps its earlier value.
                If TypeOf hook Is ESRI.ArcGIS.ArcMapUI.IMxApplication Then
                    m_enabled = True
                Else
                    m_enabled = False
                End If
            End If

        End Sub

        Public Overrides Sub OnClick()

            ' Builds a new wizard on every click and shows it modally.
            Dim frm As New frmZCharsWizard
            ' The wizard closes itself in its constructor when the map holds no layer it can use.
            If Not frm.IsDisposed Then frm.ShowDialog()

        End Sub
    End Class
End Namespace
