' Stands in for the host's API (ArcObjects): the .NET ADF base classes for commands, tools, toolbars
' and menus, and the component categories MxCommands and MxCommandBars, which record the class keys
' that registration hands them so that a host can find the registered classes.
Imports ESRI.ArcGIS.SystemUI

Namespace ESRI.ArcGIS.ADF.BaseClasses

    Public MustInherit Class BaseCommand
        Implements ICommand
        Protected m_category As String = "", m_caption As String = "", m_message As String = ""
        Protected m_toolTip As String = "", m_name As String = ""
        Protected m_enabled As Boolean = True, m_checked As Boolean
        Protected m_bitmap As System.Drawing.Bitmap
        Protected m_helpID As Integer, m_helpFile As String = ""

        Public MustOverride Sub OnCreate(ByVal hook As Object) Implements ICommand.OnCreate
        Public Overridable Sub OnClick() Implements ICommand.OnClick
        End Sub
        Public Overridable ReadOnly Property Enabled() As Boolean Implements ICommand.Enabled
            Get
                Return m_enabled
            End Get
        End Property
        Public Overridable ReadOnly Property Checked() As Boolean Implements ICommand.Checked
            Get
                Return m_checked
            End Get
        End Property
        Public Overridable ReadOnly Property Caption() As String Implements ICommand.Caption
            Get
                Return m_caption
            End Get
        End Property
        Public Overridable ReadOnly Property Category() As String Implements ICommand.Category
            Get
                Return m_category
            End Get
        End Property
        Public Overridable ReadOnly Property Message() As String Implements ICommand.Message
            Get
                Return m_message
            End Get
        End Property
        Public Overridable ReadOnly Property Name() As String Implements ICommand.Name
            Get
                Return m_name
            End Get
        End Property
        Public Overridable ReadOnly Property Tooltip() As String Implements ICommand.Tooltip
            Get
                Return m_toolTip
            End Get
        End Property
        ''' <summary>The button image the command set, for the host to show.</summary>
        Public ReadOnly Property Bitmap() As System.Drawing.Bitmap
            Get
                ' In ArcObjects ICommand.Bitmap is a bitmap handle (an integer), while this stub
                ' returns the image itself, outside ICommand. It also has no HelpFile or
                ' HelpContextID, though it holds fields for them.
                Return m_bitmap
            End Get
        End Property
    End Class

    Public MustInherit Class BaseTool
        Inherits BaseCommand
        Implements ITool
        Protected m_cursor As System.Windows.Forms.Cursor

        ''' <summary>
        ''' Unlike the ADF's BaseTool, this one offers no OnDblClick, OnKeyDown, OnKeyUp,
        ''' OnContextMenu or Refresh to override.
        ''' </summary>
        Public Overridable Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer) Implements ITool.OnMouseDown
        End Sub
        Public Overridable Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer) Implements ITool.OnMouseMove
        End Sub
        Public Overridable Sub OnMouseUp(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer) Implements ITool.OnMouseUp
        End Sub
        Public Overridable Function Deactivate() As Boolean Implements ITool.Deactivate
            Return True
        End Function
        ''' <summary>The map cursor the tool set, for the host to show.</summary>
        Public ReadOnly Property Cursor() As System.Windows.Forms.Cursor
            Get
                ' Here the cursor is a Windows Forms Cursor outside ITool, where ArcObjects'
                ' ITool.Cursor gives a cursor handle.
                Return m_cursor
            End Get
        End Property
    End Class

    ''' <summary>Items (ProgIds) in the order added; BeginGroup puts a separator before the next one.</summary>
    Public MustInherit Class BaseItems
        Private ReadOnly m_items As New List(Of KeyValuePair(Of String, Boolean))
        Private m_group As Boolean
        Public Sub AddItem(ByVal itemID As String)
            m_items.Add(New KeyValuePair(Of String, Boolean)(itemID, m_group))
            m_group = False
        End Sub
        Public Sub BeginGroup()
            m_group = True
        End Sub
        Public ReadOnly Property ItemCount() As Integer
            Get
                Return m_items.Count
            End Get
        End Property
        Public Sub GetItemInfo(ByVal pos As Integer, ByVal itemDef As IItemDef)
            itemDef.ID = m_items(pos).Key
            itemDef.Group = m_items(pos).Value
        End Sub
        Public MustOverride ReadOnly Property Caption() As String
        Public MustOverride ReadOnly Property Name() As String
    End Class

    Public MustInherit Class BaseToolbar
        Inherits BaseItems
        Implements IToolBarDef
        Private ReadOnly Property DefItemCount() As Integer Implements IToolBarDef.ItemCount
            Get
                Return ItemCount
            End Get
        End Property
        Private Sub DefGetItemInfo(ByVal pos As Integer, ByVal itemDef As IItemDef) Implements IToolBarDef.GetItemInfo
            GetItemInfo(pos, itemDef)
        End Sub
        Private ReadOnly Property DefCaption() As String Implements IToolBarDef.Caption
            Get
                Return Caption
            End Get
        End Property
        Private ReadOnly Property DefName() As String Implements IToolBarDef.Name
            Get
                Return Name
            End Get
        End Property
    End Class

    Public MustInherit Class BaseMenu
        Inherits BaseItems
        Implements IMenuDef
        Private ReadOnly Property DefItemCount() As Integer Implements IMenuDef.ItemCount
            Get
                Return ItemCount
            End Get
        End Property
        Private Sub DefGetItemInfo(ByVal pos As Integer, ByVal itemDef As IItemDef) Implements IMenuDef.GetItemInfo
            GetItemInfo(pos, itemDef)
        End Sub
        Private ReadOnly Property DefCaption() As String Implements IMenuDef.Caption
            Get
                Return Caption
            End Get
        End Property
        Private ReadOnly Property DefName() As String Implements IMenuDef.Name
            Get
                Return Name
            End Get
        End Property
    End Class
End Namespace

Namespace ESRI.ArcGIS.ADF.CATIDs

    ''' <summary>The registry keys ("CLSID\{...}" or "HKEY_CLASSES_ROOT\CLSID\{...}") registered per category.</summary>
    Public MustInherit Class ComponentCategory
        Protected Shared ReadOnly Keys As New Dictionary(Of String, List(Of String))
        Protected Shared Function Of_(ByVal category As String) As List(Of String)
            SyncLock Keys
                If Not Keys.ContainsKey(category) Then Keys(category) = New List(Of String)
                Return Keys(category)
            End SyncLock
        End Function
    End Class

    ''' <summary>ArcMap's command category: commands and tools.</summary>
    Public NotInheritable Class MxCommands
        Inherits ComponentCategory
        Public Shared ReadOnly Property Registered() As List(Of String)
            Get
                Return Of_("MxCommands")
            End Get
        End Property
        Public Shared Sub Register(ByVal regKey As String)
            ' Registering only adds the key, once, to an in-process list that lasts as long as the
            ' process, while the ADF's Register writes the category into the registry.
            If Not Registered.Contains(regKey) Then Registered.Add(regKey)
        End Sub
        Public Shared Sub Unregister(ByVal regKey As String)
            Registered.Remove(regKey)
        End Sub
    End Class

    ''' <summary>ArcMap's command bar category: toolbars and menus.</summary>
    Public NotInheritable Class MxCommandBars
        Inherits ComponentCategory
        Public Shared ReadOnly Property Registered() As List(Of String)
            Get
                Return Of_("MxCommandBars")
            End Get
        End Property
        Public Shared Sub Register(ByVal regKey As String)
            If Not Registered.Contains(regKey) Then Registered.Add(regKey)
        End Sub
        Public Shared Sub Unregister(ByVal regKey As String)
            Registered.Remove(regKey)
        End Sub
    End Class
End Namespace
