Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports App.Support

Namespace FenlaNia
    ''' <summary>
    ''' Opens the TIN aspect wizard.
    ''' </summary>
    <ComClass(ETSTinAspect.ClassId, ETSTinAspect.InterfaceId, ETSTinAspect.EventsId), ProgId("FenlaNia.ETSTinAspect")> _
    Public NotInheritable Class ETSTinAspect

        Inherits BaseCommand

#Region "COM GUIDs"
        ''' <summary>
        ''' ComClass turns these GUIDs into the COM identity, so registerType.GUID below is ClassId;
        ''' a changed value registers as a new class.
        ''' </summary>
        Public Const ClassId As String = "b1dcf29f-4d19-4cbc-8c32-0ed14303ab95"
        Public Const InterfaceId As String = "4d83cb48-af7d-4839-b119-33f4773d6e93"
        Public Const EventsId As String = "28943cea-a79b-4156-aecf-a0fba112b72d"
#End Region

#Region "COM Registration Function(s)"
        ''' <summary>
        ''' ComVisible(False) keeps this helper off the COM interface, while assembly registration
        ''' still calls it through ComRegisterFunction.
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
            ' With ClassId this gives "CLSID\{b1dcf29f-4d19-4cbc-8c32-0ed14303ab95}", the key
            ' MxCommands files under the ArcMap commands category.
            Dim sKey As String = String.Format("CLSID\{{{0}}}", registerType.GUID)
            MxCommands.Register(sKey)
        End Sub

        Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
            ' Builds exactly the key that registration built, so the category entry added there is
            ' the one removed.
            Dim sKey As String = String.Format("CLSID\{{{0}}}", registerType.GUID)
            MxCommands.Unregister(sKey)
        End Sub

#End Region

        Public Sub New()
            MyBase.New()

            ' Same category as the other wizard commands; m_name must stay unique among the
            ' commands the application loads.
            MyBase.m_category = Catalan.Descarrega
            MyBase.m_caption = "TIN Aspect"
            MyBase.m_message = "Aspect classes of the triangles of a TIN surface, as polygons"
            MyBase.m_toolTip = "Aspect classes of the triangles of a TIN surface, as polygons"
            MyBase.m_name = "FenlaNia_ETSTinAspect"
        End Sub

        Public Overrides Sub OnCreate(ByVal hook As Object)

            ' When hook is Nothing, m_enabled is not touched and keeps the base class value.
            If Not hook Is Nothing Then

                ' Writes the shared m_App that the other wizard commands also set, so it ends up
                ' holding the last created command's hook.
                ETHelperFunctions.m_App = CType(hook, ESRI.ArcGIS.ArcMapUI.IMxApplication)

                If TypeOf hook Is ESRI.ArcGIS.ArcMapUI.IMxApplication Then
                    m_enabled = True
                Else
                    m_enabled = False
                End If
            End If

        End Sub

        Public Overrides Sub OnClick()

            ' The "Aspect" argument is the only thing that sets this click apart from TIN Slope,
            ' which opens the same wizard class; a new dialog is built on each click.
            Dim frm As New frmTINSlopeAspect("Aspect")
            ' The wizard closes itself in its constructor when the map holds no layer it can use.
            If Not frm.IsDisposed Then frm.ShowDialog()

        End Sub
    End Class
End Namespace
