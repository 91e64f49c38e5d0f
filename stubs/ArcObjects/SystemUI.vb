' Stands in for the host's API (ArcObjects): ESRI.ArcGIS.SystemUI, the interfaces through which the
' host drives commands, tools, tool controls, toolbars and menus.
Namespace ESRI.ArcGIS.SystemUI

    Public Interface ICommand
        ReadOnly Property Caption() As String
        ReadOnly Property Category() As String
        ReadOnly Property Checked() As Boolean
        ReadOnly Property Enabled() As Boolean
        ReadOnly Property Message() As String
        ReadOnly Property Name() As String
        ReadOnly Property Tooltip() As String
        Sub OnCreate(ByVal hook As Object)
        Sub OnClick()
    End Interface

    Public Interface ITool
        Sub OnMouseDown(ByVal button As Integer, ByVal shift As Integer, ByVal x As Integer, ByVal y As Integer)
        Sub OnMouseMove(ByVal button As Integer, ByVal shift As Integer, ByVal x As Integer, ByVal y As Integer)
        Sub OnMouseUp(ByVal button As Integer, ByVal shift As Integer, ByVal x As Integer, ByVal y As Integer)
        Function Deactivate() As Boolean
    End Interface

    Public Enum esriCmdBarType
        esriCmdBarTypeToolbar = 0
        esriCmdBarTypeMenu = 1
        esriCmdBarTypeShortcutMenu = 2
    End Enum

    Public Interface ICompletionNotify
        Sub SetComplete()
    End Interface

    Public Interface IToolControl
        ''' <summary>The handle of the window the host places on its toolbar.</summary>
        ReadOnly Property hWnd() As Integer
        Function OnDrop(ByVal barType As esriCmdBarType) As Boolean
        Sub OnFocus(ByVal complete As ICompletionNotify)
    End Interface

    Public Interface IItemDef
        Property ID() As String
        Property Group() As Boolean
    End Interface

    ''' <summary>A toolbar's items, as ProgIds in order; Group marks a separator before the item.</summary>
    Public Interface IToolBarDef
        ReadOnly Property ItemCount() As Integer
        Sub GetItemInfo(ByVal pos As Integer, ByVal itemDef As IItemDef)
        ReadOnly Property Caption() As String
        ReadOnly Property Name() As String
    End Interface

    Public Interface IMenuDef
        ReadOnly Property ItemCount() As Integer
        Sub GetItemInfo(ByVal pos As Integer, ByVal itemDef As IItemDef)
        ReadOnly Property Caption() As String
        ReadOnly Property Name() As String
    End Interface
End Namespace
