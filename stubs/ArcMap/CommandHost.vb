' A plain stand-in for the host program (ArcMap): turns command bars into toolbars and menus. Each
' item is created once by its ProgId (CreateObject) and gets OnCreate(application); ProgIds that no
' class answers are skipped, as the host does. A click calls OnClick (a tool also becomes the
' active tool, which gets the map's mouse events); a tool control's window (IToolControl.hWnd) is
' placed on the toolbar. Enabled and Checked are read again on a timer.
Imports ESRI.ArcGIS.SystemUI

Friend Class CommandHost
    Private ReadOnly m_hook As Object
    Private ReadOnly m_report As Action(Of String)
    Private ReadOnly m_commands As New Dictionary(Of String, ICommand)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly m_items As New List(Of KeyValuePair(Of ToolStripItem, ICommand))
    Private m_tool As ITool
    ''' <summary>Raised when a tool becomes the active tool (the map takes its cursor).</summary>
    Public Event ActiveToolChanged As EventHandler
    ''' <summary>Raised with the command's message when the pointer rests on its item.</summary>
    Public Event Hover As Action(Of String)

    Public Sub New(ByVal hook As Object, ByVal report As Action(Of String))
        m_hook = hook : m_report = report
    End Sub

    Public ReadOnly Property ActiveTool() As ITool
        Get
            Return m_tool
        End Get
    End Property

    ''' <summary>The ProgIds placed on bars so far.</summary>
    Public ReadOnly Property Placed() As ICollection(Of String)
        Get
            Return m_commands.Keys
        End Get
    End Property

    ''' <summary>The command of that ProgId, created and hooked once; Nothing where no class answers.</summary>
    Public Function Command(ByVal progId As String) As ICommand
        If m_commands.ContainsKey(progId) Then Return m_commands(progId)
        Dim cmd = TryCast(Extension.Create(progId), ICommand)
        If cmd IsNot Nothing Then
            Try
                cmd.OnCreate(m_hook)
            Catch ex As Exception
                m_report("OnCreate of " & progId & " failed: " & Extension.Describe(ex))
            End Try
        End If
        m_commands(progId) = cmd
        Return cmd
    End Function

    ''' <summary>A toolbar or menu definition's items in order (ProgId and separator flag).</summary>
    Public Shared Function ItemsOf(ByVal bar As Object) As List(Of ItemDef)
        Dim list As New List(Of ItemDef)
        Dim tb = TryCast(bar, IToolBarDef), md = TryCast(bar, IMenuDef)
        Dim n = If(tb IsNot Nothing, tb.ItemCount, md.ItemCount)
        For i = 0 To n - 1
            Dim d As New ItemDef
            If tb IsNot Nothing Then tb.GetItemInfo(i, d) Else md.GetItemInfo(i, d)
            list.Add(d)
        Next
        Return list
    End Function

    ''' <summary>Fills a toolbar or menu with the items whose ProgIds a class answers; returns the ProgIds skipped.</summary>
    Public Function Fill(ByVal target As ToolStripItemCollection, ByVal items As IEnumerable(Of ItemDef), ByVal onToolbar As Boolean) As List(Of String)
        Dim skipped As New List(Of String)
        For Each d In items
            Dim cmd = Command(d.ID)
            If cmd Is Nothing Then skipped.Add(d.ID) : Continue For
            If d.Group AndAlso target.Count > 0 Then target.Add(New ToolStripSeparator)
            Dim item = NewItem(cmd, onToolbar)
            target.Add(item)
            m_items.Add(New KeyValuePair(Of ToolStripItem, ICommand)(item, cmd))
        Next
        Return skipped
    End Function

    Private Function NewItem(ByVal cmd As ICommand, ByVal onToolbar As Boolean) As ToolStripItem
        Dim tc = TryCast(cmd, IToolControl)
        If onToolbar AndAlso tc IsNot Nothing Then
            Try
                Dim c = If(tc.OnDrop(esriCmdBarType.esriCmdBarTypeToolbar), Control.FromHandle(New IntPtr(tc.hWnd)), Nothing)
                If c IsNot Nothing Then
                    c.Dock = DockStyle.None
                    Dim host As New ToolStripControlHost(c) With {.AutoSize = False, .Width = Math.Max(c.Width, 180), .ToolTipText = cmd.Tooltip}
                    AddHandler host.MouseEnter, Sub() RaiseEvent Hover(cmd.Message)
                    Return host
                End If
            Catch ex As Exception
                m_report("Tool control " & cmd.Name & " failed: " & Extension.Describe(ex))
            End Try
        End If
        Dim item As ToolStripItem = If(onToolbar, CType(New ToolStripButton, ToolStripItem), New ToolStripMenuItem)
        item.Text = cmd.Caption
        item.ToolTipText = cmd.Tooltip
        Dim bc = TryCast(cmd, ESRI.ArcGIS.ADF.BaseClasses.BaseCommand)
        If bc IsNot Nothing AndAlso bc.Bitmap IsNot Nothing Then
            item.Image = bc.Bitmap
            item.DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
        End If
        AddHandler item.Click, Sub() Click(cmd)
        AddHandler item.MouseEnter, Sub() RaiseEvent Hover(cmd.Message)
        Return item
    End Function

    ''' <summary>OnClick; a tool becomes the active tool once the previous one lets go.</summary>
    Public Sub Click(ByVal cmd As ICommand)
        Try
            Dim tool = TryCast(cmd, ITool)
            If tool IsNot Nothing AndAlso tool IsNot m_tool Then
                If m_tool IsNot Nothing AndAlso Not m_tool.Deactivate() Then Return
                m_tool = tool
                RaiseEvent ActiveToolChanged(Me, EventArgs.Empty)
            End If
            cmd.OnClick()
        Catch ex As Exception
            m_report(cmd.Caption & " (" & cmd.Name & "): " & Extension.Describe(ex))
        End Try
        UpdateStates()
    End Sub

    ''' <summary>Reads Enabled and Checked of every placed command again.</summary>
    Public Sub UpdateStates()
        For Each kv In m_items
            Try
                kv.Key.Enabled = kv.Value.Enabled
                Dim b = TryCast(kv.Key, ToolStripButton)
                If b IsNot Nothing Then b.Checked = kv.Value.Checked OrElse kv.Value Is m_tool
            Catch ex As Exception
                kv.Key.Enabled = False
            End Try
        Next
    End Sub

    ''' <summary>Passes a map mouse event to the active tool: buttons 1/2/4, shift 1/2/4 as the host does.</summary>
    Public Sub Mouse(ByVal kind As String, ByVal e As MouseEventArgs)
        If m_tool Is Nothing Then Return
        Dim button = If(e.Button = MouseButtons.Left, 1, 0) Or If(e.Button = MouseButtons.Right, 2, 0) Or If(e.Button = MouseButtons.Middle, 4, 0)
        Dim k = Control.ModifierKeys
        Dim shift = If((k And Keys.Shift) = Keys.Shift, 1, 0) Or If((k And Keys.Control) = Keys.Control, 2, 0) Or If((k And Keys.Alt) = Keys.Alt, 4, 0)
        Try
            Select Case kind
                Case "down" : m_tool.OnMouseDown(button, shift, e.X, e.Y)
                Case "move" : m_tool.OnMouseMove(button, shift, e.X, e.Y)
                Case "up" : m_tool.OnMouseUp(button, shift, e.X, e.Y)
            End Select
        Catch ex As Exception
            m_report("Tool " & CType(m_tool, ICommand).Name & " (mouse " & kind & "): " & Extension.Describe(ex))
        End Try
    End Sub
End Class
