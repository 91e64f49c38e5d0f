' Adds a plain ArcMap button, with its own caption and icon, that opens the settings dialog
' frmETSettings. OnCreate runs the same startup sequence as ETSCommand: it calls
' GeoHelpers.transfer20to30, stores the hook in ETHelperFunctions.m_App and formCommand, and sets
' m_enabled from PathHelper.MiraClaus, falling back to PathHelper.CheckTime. Errors during that
' sequence are shown in a message box instead of propagating to ArcMap.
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
    <ComClass(ETSCommandAlternative.ClassId, ETSCommandAlternative.InterfaceId, ETSCommandAlternative.EventsId), ProgId("FenlaNia.ETSCommandAlternative")> _
    Public NotInheritable Class ETSCommandAlternative

        Inherits BaseCommand

#Region "COM GUIDs"
        ''' <summary>
        ''' ComClass uses these as the COM identities; registration is keyed on ClassId.
        ''' </summary>
        Public Const ClassId As String = "89986619-ded5-4e74-ab7d-8fe8a07d4f45"
        Public Const InterfaceId As String = "7f81416a-6a0f-4652-9c39-ed47ad866710"
        Public Const EventsId As String = "849f19f7-fe69-4a18-bfde-af03fe1b3c72"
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
            ' For this class the key is CLSID\{89986619-ded5-4e74-ab7d-8fe8a07d4f45}; the doubled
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

            MyBase.m_category = Catalan.Descarrega
            MyBase.m_caption = Catalan.DescarregarINSEATplus
            MyBase.m_message = Catalan.EnviaComanda
            MyBase.m_toolTip = Catalan.EnviaComanda
            MyBase.m_name = Catalan.ETS

            ' Toolbar image taken from the embedded resources.
            MyBase.m_bitmap = EmbeddedResources.ETS_Icon_16_16
        End Sub


        Public Overrides Sub OnCreate(ByVal hook As Object)
            Try
                ' Runs before the hook is checked; an exception here skips the hook setup and goes
                ' to the message box.
                GeoHelpers.transfer20to30()

                If Not hook Is Nothing Then

                    If TypeOf hook Is IMxApplication Then
                        ETHelperFunctions.m_App = CType(hook, IMxApplication)
                        ETHelperFunctions.formCommand.Application = CType(hook, ESRI.ArcGIS.Framework.IApplication)

                        Dim sLicencia As String = ""
                        Dim bTime As Boolean = False

                        ' A non-empty result enables the command; when it is empty, CheckTime
                        ' returning True is the only other way to enable it.
                        sLicencia = PathHelper.MiraClaus()

                        If sLicencia = String.Empty Then
                            bTime = PathHelper.CheckTime()

                            If bTime Then
                                m_enabled = True
                            Else
                                m_enabled = False
                            End If

                        Else
                            m_enabled = True
                        End If
                    Else
                        ' A hook that is not an IMxApplication disables the command; a Nothing
                        ' hook leaves m_enabled unchanged.
                        m_enabled = False
                    End If

                End If

            Catch ex As Exception
                ' The message box result is discarded and OnCreate returns normally.
                Dim kk As MsgBoxResult = MsgBox(Err.Description, MsgBoxStyle.OkOnly, Catalan.DeCarrega)

            End Try
        End Sub


        Public Overrides Sub OnClick()

            Dim f As New frmETSettings

            If Not f Is Nothing And Not f.Disposing Then
                ' ShowDialog blocks until the form closes; a form shown modally is not disposed on
                ' close, so it is disposed here, and the dialog result is not used.
                Dim res As System.Windows.Forms.DialogResult = f.ShowDialog()
                f.Dispose()
            End If
        End Sub
    End Class
End Namespace
