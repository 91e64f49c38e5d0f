' Defines an ArcMap menu whose entries are named by Catalan resource strings, each placed in its
' own group. It registers through MxCommandBars, the command-bar category, rather than MxCommands
' as the button classes do. The entry list is built once in the constructor, and one entry depends
' on ETHelperFunctions.bFloating at that moment.
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ArcMapUI

Namespace FenlaNia
    <ComClass(ETSHelpMenu.ClassId, ETSHelpMenu.InterfaceId, ETSHelpMenu.EventsId), ProgId("FenlaNia.ETSHelpMenu")> _
    Public NotInheritable Class ETSHelpMenu

        Inherits BaseMenu

#Region "COM GUIDs"
        Public Const ClassId As String = "6bb4de29-2fc4-47c2-b596-34efab6219e3"
        Public Const InterfaceId As String = "a5359828-9339-4243-aefa-187f8a448aed"
        Public Const EventsId As String = "50d4d95e-57c2-434d-91d8-e2a4ccbe3ee0"
#End Region

#Region "COM Registration Function(s)"
        <ComRegisterFunction(), ComVisible(False)> _
        Public Shared Sub RegisterFunction(ByVal registerType As Type)
            ' Required for ArcGIS Component Category Registrar support
            ArcGISCategoryRegistration(registerType)
        End Sub

        <ComUnregisterFunction(), ComVisible(False)> _
        Public Shared Sub UnregisterFunction(ByVal registerType As Type)
            ' Required for ArcGIS Component Category Registrar support
            ArcGISCategoryUnregistration(registerType)
        End Sub

        Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
            ' For this class the key is CLSID\{6bb4de29-2fc4-47c2-b596-34efab6219e3}; the doubled
            ' braces produce literal braces.
            Dim sKey As String = String.Format("CLSID\{{{0}}}", registerType.GUID)
            MxCommandBars.Register(sKey)
        End Sub

        Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
            Dim sKey As String = String.Format("CLSID\{{{0}}}", registerType.GUID)
            MxCommandBars.Unregister(sKey)
        End Sub

#End Region

        Public Sub New()
            MyBase.New()

            ' Entries appear in the order they are added; each BeginGroup call starts a new group,
            ' so a separator falls before the next entry.
            AddItem(Catalan.ETS_MenuAjuda)
            BeginGroup() 'Separator
            AddItem(Catalan.ETS_Envia)
            BeginGroup() 'Separator
            AddItem(Catalan.ETS_Can)
            BeginGroup() 'Separator
            AddItem(Catalan.ETS_var)
            BeginGroup() 'Separator
            AddItem(Catalan.ETS_Canviar)
            BeginGroup() 'Separator
            AddItem(Catalan.ETS_varia)
            BeginGroup() 'Separator

            ' The ETS_esborra entry is added only while bFloating is False; the flag is read once
            ' here, so a later change does not alter a menu already built.
            If Not ETHelperFunctions.bFloating Then
                AddItem(Catalan.ETS_esborra)
            End If

            BeginGroup() 'Separator
            AddItem(Catalan.ETS_Sobre)

        End Sub

        ''' <summary>
        ''' ArcMap shows this string as the menu's title, while Name below gives the menu's name.
        ''' </summary>
        Public Overrides ReadOnly Property Caption() As String
            Get
                Return Catalan.ETS_caption
            End Get
        End Property

        Public Overrides ReadOnly Property Name() As String
            Get
                Return Catalan.ETS_Name
            End Get
        End Property
    End Class
End Namespace
