' Provides an ArcMap toolbar control: a COM-registered command whose window on the toolbar is the
' layer combo box of ETHelperFunctions.formCommand. The registration functions file the class
' under ArcMap's command category when the assembly is registered for COM. ArcMap calls OnCreate
' with its application hook, which is stored in ETHelperFunctions.m_App and in formCommand before
' m_enabled is set from a PathHelper check. ArcMap then reads hWnd for the window to embed and
' calls OnDrop to learn which bars may hold it.
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.ArcMapUI
Imports App.Support

Namespace FenlaNia
    <ComClass(ETSCommand.ClassId, ETSCommand.InterfaceId, ETSCommand.EventsId), ProgId("FenlaNia.ETSCommand")> _
    Public NotInheritable Class ETSCommand

        Inherits BaseCommand
        Implements IToolControl

#Region "COM GUIDs"
        ''' <summary>
        ''' ComClass uses these as the COM identities of the class, its interface and its events,
        ''' and registration is keyed on ClassId, so entries made under an old value would no longer
        ''' match.
        ''' </summary>
        Public Const ClassId As String = "25210a21-f6c5-4604-bab6-d6b361e0a184"
        Public Const InterfaceId As String = "c53cd2b6-c901-488d-95e2-b0e84af4489e"
        Public Const EventsId As String = "324e825d-3e77-4845-9a56-c412a36e9929"
#End Region

#Region "COM Registration Function(s)"
        ''' <summary>
        ''' Runs when the assembly is registered for COM, for example through
        ''' RegistrationServices.RegisterAssembly, and receives this class's Type.
        ''' </summary>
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
            ' For this class the key is CLSID\{25210a21-f6c5-4604-bab6-d6b361e0a184}; the doubled
            ' braces in the format string become literal braces.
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

            ' Category and caption share one resource string, as do message and tooltip.
            MyBase.m_category = Catalan.Descarrega
            MyBase.m_caption = Catalan.Descarrega
            MyBase.m_message = Catalan.EnviaComanda
            MyBase.m_toolTip = Catalan.EnviaComanda
            MyBase.m_name = Catalan.ETS
        End Sub

        Public Overrides Sub OnCreate(ByVal hook As Object)
            Try
                ' Runs before the hook is checked, so it runs even for a Nothing hook; if it
                ' throws, the hook is not stored and control goes to the message box.
                GeoHelpers.transfer20to30()

                If Not hook Is Nothing Then
                    If TypeOf hook Is IMxApplication Then
                        ETHelperFunctions.m_App = CType(hook, IMxApplication)
                        ETHelperFunctions.formCommand.Application = CType(hook, ESRI.ArcGIS.Framework.IApplication)

                        Dim sLicencia As String = ""
                        Dim bTime As Boolean = False

                        ' A non-empty result from MiraClaus enables the command outright; an empty
                        ' one leaves the decision to CheckTime, which enables it only when it
                        ' returns True.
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
                        ' A hook of another type disables the command; a Nothing hook leaves
                        ' m_enabled as it was.
                        m_enabled = False
                    End If

                End If
            Catch ex As Exception
                ' Err.Description carries the caught exception's message; the box's result is
                ' discarded and OnCreate returns normally.
                Dim kk As MsgBoxResult = MsgBox(Err.Description, MsgBoxStyle.OkOnly, Catalan.DeCarrega)

            End Try
        End Sub

        Public ReadOnly Property hWnd() As Integer Implements IToolControl.hWnd
            Get

                Dim lHwnd As Integer = ETHelperFunctions.formCommand.Handle.ToInt32
                ' ArcMap places the window whose handle this property returns on the toolbar; the
                ' value returned is that of formCommand.LayerCombo.
                lHwnd = ETHelperFunctions.formCommand.LayerCombo.Handle.ToInt32

                Return lHwnd

            End Get
        End Property

        Public Function OnDrop(ByVal barType As esriCmdBarType) As Boolean _
            Implements IToolControl.OnDrop
            If barType = esriCmdBarType.esriCmdBarTypeToolbar Then
                Return True
            End If
            ' Nothing converts to False for a Boolean, so any bar type other than a toolbar
            ' refuses the drop.
            Return Nothing

        End Function

        Public Sub OnFocus(ByVal complete As ICompletionNotify) Implements IToolControl.OnFocus

            'Do nothing

        End Sub

        ''' <summary>
        ''' Reports the command as enabled in every case, whatever OnCreate stored in m_enabled.
        ''' </summary>
        Public Overrides ReadOnly Property Enabled() As Boolean

            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Clicking the command does nothing; its behaviour lives in the embedded combo box.
        ''' </summary>
        Public Overrides Sub OnClick()

        End Sub

    End Class
End Namespace
