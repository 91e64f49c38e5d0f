Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports App.Support

Namespace FenlaNia
    ''' <summary>
    ''' Opens the TIN slope wizard.
    ''' </summary>
    <ComClass(ETSTinSlope.ClassId, ETSTinSlope.InterfaceId, ETSTinSlope.EventsId), ProgId("FenlaNia.ETSTinSlope")> _
    Public NotInheritable Class ETSTinSlope

        Inherits BaseCommand

#Region "COM GUIDs"
        ''' <summary>
        ''' These GUIDs form the COM identity through ComClass, and registerType.GUID below returns
        ''' ClassId, so editing them registers a different class.
        ''' </summary>
        Public Const ClassId As String = "54513097-a37e-4044-8fa6-67107d1f42a7"
        Public Const InterfaceId As String = "bbd7ed20-202a-4f66-9179-56eea6dbb2a6"
        Public Const EventsId As String = "f29820f7-74db-424a-af19-df96a4fa4de4"
#End Region

#Region "COM Registration Function(s)"
        ''' <summary>
        ''' Hidden from COM by ComVisible(False); registration still calls it through the
        ''' ComRegisterFunction attribute.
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
            ' ClassId becomes "CLSID\{54513097-a37e-4044-8fa6-67107d1f42a7}" here, since the
            ' doubled braces are written as literal braces.
            Dim sKey As String = String.Format("CLSID\{{{0}}}", registerType.GUID)
            MxCommands.Register(sKey)
        End Sub

        Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
            ' Must build the same key as ArcGISCategoryRegistration, or unregistering leaves the
            ' category entry in place.
            Dim sKey As String = String.Format("CLSID\{{{0}}}", registerType.GUID)
            MxCommands.Unregister(sKey)
        End Sub

#End Region

        Public Sub New()
            MyBase.New()

            ' Catalan.Descarrega groups this command with the other wizard commands in the
            ' Customize dialog.
            MyBase.m_category = Catalan.Descarrega
            MyBase.m_caption = "TIN Slope"
            MyBase.m_message = "Slope classes of the triangles of a TIN surface, as polygons"
            MyBase.m_toolTip = "Slope classes of the triangles of a TIN surface, as polygons"
            ' The unique command name; TIN Aspect uses the same pattern with its own suffix.
            MyBase.m_name = "FenlaNia_ETSTinSlope"
        End Sub

        Public Overrides Sub OnCreate(ByVal hook As Object)

            If Not hook Is Nothing Then

                ' Stores the hook in the shared ETHelperFunctions.m_App before the ArcMap test,
                ' overwriting whatever another command put there.
                ETHelperFunctions.m_App = CType(hook, ESRI.ArcGIS.ArcMapUI.IMxApplication)

                ' m_enabled changes only when a hook is given; a Nothing hook leaves it as the
                ' base class set it.
                If TypeOf hook Is ESRI.ArcGIS.ArcMapUI.IMxApplication Then
                    m_enabled = True
                Else
                    m_enabled = False
                End If
            End If

        End Sub

        Public Overrides Sub OnClick()

            ' Passing "Slope" instead of "Aspect" is what makes this the slope wizard; the form is
            ' created afresh on each click and shown modally.
            Dim frm As New frmTINSlopeAspect("Slope")
            ' The wizard closes itself in its constructor when the map holds no layer it can use.
            If Not frm.IsDisposed Then frm.ShowDialog()

        End Sub
    End Class
End Namespace
