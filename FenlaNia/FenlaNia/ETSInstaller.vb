Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports App.Support


Namespace FenlaNia
    'The following attribute is mandatory for all Installer Classes
    <RunInstaller(True)> Public Class ETSInstaller

        Inherits System.Configuration.Install.Installer

        'Required by the Component Designer
        Private components As System.ComponentModel.IContainer

        Public Sub New()
            MyBase.New()

            'This call is required by the Component Designer.
            InitializeComponent()

        End Sub

        'Installer overrides dispose to clean up the component list.
        <System.Diagnostics.DebuggerNonUserCode()> _
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            Try
                If disposing Then
                    If Not (components Is Nothing) Then
                        components.Dispose()
                    End If
                End If
            Finally
                MyBase.Dispose(disposing)
            End Try
        End Sub

        'NOTE: The following procedure is required by the Component Designer
        'It can be modified using the Component Designer.  
        'Do not modify it using the code editor.
        <System.Diagnostics.DebuggerStepThrough()> _
        Private Sub InitializeComponent()
            components = New System.ComponentModel.Container()
        End Sub

        ''' <summary>
        ''' Runs during setup, after the base installer actions.
        ''' </summary>
        Public Overrides Sub Install(ByVal stateSaver As System.Collections.IDictionary)
            MyBase.Install(stateSaver)

            Dim objRegistrationServices As New RegistrationServices
            ' SetCodeBase records the assembly path, so COM loads it from the install folder.
            ' RegisterAssembly also calls each class's ComRegisterFunction, which adds the
            ' commands and menu to the ArcMap categories.
            Dim isOK As Boolean = objRegistrationServices.RegisterAssembly(Me.GetType().Assembly, AssemblyRegistrationFlags.SetCodeBase)

            Dim sVersion As String = GeoHelpers.ET_App_Version()

            Dim sBase As String
            Dim sTarget As String
            Dim sXML As String

            ' Left keeps at most four characters: "abcdef" gives "abcd", and shorter values pass
            ' unchanged.
            Dim sLang As String = Left(GeoHelpers.getLang(), 4)

            ' The Mac version string has its own address; any other version is prefixed onto the
            ' common one.
            If sVersion = MAC_APP_VERSION Then
                sXML = ET_CHECKVERSION_XML_URL_MAC

            Else

                sXML = sVersion + ET_CHECKVERSION_XML_URL

            End If

            sBase = Me.GetType().Assembly.Location
            sTarget = ET_help_url + "checkversion.php" + "?prod=" + sLang + "&trg=" + Uri.EscapeDataString(sBase) + "&lic="

            ' The check-version request (the address with its query) opens in the default browser.
            Process.Start(sTarget)

        End Sub

        Public Overrides Sub Uninstall(ByVal savedState As System.Collections.IDictionary)
            MyBase.Uninstall(savedState)

            Dim objRegistrationServices As New RegistrationServices
            ' UnregisterAssembly calls each ComUnregisterFunction, which removes the commands and
            ' menu from the ArcMap categories.
            Dim isOK As Boolean = objRegistrationServices.UnregisterAssembly(Me.GetType().Assembly)

            Dim sVersion As String = GeoHelpers.ET_App_Version()

            Dim sBase As String
            Dim sTarget As String
            Dim sXML As String

            Dim sLang As String = Left(GeoHelpers.getLang(), 4)

            If sVersion = MAC_APP_VERSION Then
                sXML = ET_CHECKVERSION_XML_URL_MAC

            Else

                sXML = sVersion + ET_CHECKVERSION_XML_URL

            End If

            sBase = Me.GetType().Assembly.Location
            ' Same request as in Install, with src in place of trg.
            sTarget = ET_help_url + "checkversion.php" + "?prod=" + sLang + "&src=" + Uri.EscapeDataString(sBase) + "&lic="

            Dim proc As Process = Process.Start(sTarget)


        End Sub
    End Class
End Namespace
