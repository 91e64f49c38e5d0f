' A plain stand-in for the host program (ArcMap): the main window. It creates the application (with
' its document and focus map), loads the extension, builds its registered toolbars and menus, puts
' every other registered command and tool on the toolbar "Other commands", and shows a layer list,
' the map (or, while the page layout is the active view, the layout; menu View) and a status line. Exceptions from the extension are reported in the status line and on
' standard error instead of ending the program.
Imports System.IO
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.SystemUI

Friend Class MainForm
    Inherits Form
    Public ReadOnly App As New MxApplication
    Private ReadOnly m_map As Map
    Private ReadOnly m_files As String()
    Private ReadOnly m_menu As New MenuStrip
    Private ReadOnly m_status As New ToolStripStatusLabel With {.Spring = True, .TextAlign = ContentAlignment.MiddleLeft}
    Private ReadOnly m_coords As New ToolStripStatusLabel
    Private ReadOnly m_toc As New CheckedListBox With {.Dock = DockStyle.Fill, .CheckOnClick = True, .IntegralHeight = False}
    Private ReadOnly m_panel As MapPanel
    Private ReadOnly m_timer As New Timer With {.Interval = 500}
    Private ReadOnly split As New SplitContainer With {.Dock = DockStyle.Fill, .FixedPanel = FixedPanel.Panel1}
    Private m_host As CommandHost
    Private m_filling As Boolean

    Public Sub New(ByVal files As String())
        m_files = files
        m_map = CType(CType(App.Document, IMxDocument).FocusMap, Map)
        m_panel = New MapPanel(m_map) With {.Dock = DockStyle.Fill, .Report = AddressOf Report}
        Text = "ArcMap (stand-in)"
        Size = New Size(1100, 760)
        split.Panel1.Controls.Add(m_toc)
        split.Panel1.Controls.Add(New Label With {.Text = "Layers", .Dock = DockStyle.Top, .Height = 20})
        split.Panel2.Controls.Add(m_panel)
        Controls.Add(split)
        Dim status As New StatusStrip
        status.Items.Add(m_status)
        status.Items.Add(m_coords)
        Controls.Add(status)
        MainMenuStrip = m_menu
        AddHandler m_map.Refreshed, Sub() RefreshView()
        AddHandler CType(Doc.PageLayout, PageLayout).Refreshed, Sub() RefreshView()
        AddHandler m_toc.ItemCheck, AddressOf TocItemCheck
        AddHandler m_panel.MouseDown, Sub(s, e) m_host.Mouse("down", e)
        AddHandler m_panel.MouseMove, AddressOf PanelMouseMove
        AddHandler m_panel.MouseUp, Sub(s, e) m_host.Mouse("up", e)
        AddHandler m_timer.Tick, Sub() m_host.UpdateStates()
        AddHandler m_timer.Tick, Sub() If (m_panel.Layout Is Nothing) = (TypeOf Doc.ActiveView Is PageLayout) Then RefreshView()
    End Sub

    Private ReadOnly Property Doc() As IMxDocument
        Get
            Return CType(App.Document, IMxDocument)
        End Get
    End Property

    ''' <summary>Menu View: the data view (the focus map) or the layout view (the page layout).</summary>
    Private Function ViewMenu() As ToolStripMenuItem
        Dim mi As New ToolStripMenuItem("View")
        mi.DropDownItems.Add("Data View", Nothing, Sub() Doc.ActiveView = CType(m_map, IActiveView))
        mi.DropDownItems.Add("Layout View", Nothing, Sub() Doc.ActiveView = CType(Doc.PageLayout, IActiveView))
        AddHandler mi.DropDownItemClicked, Sub() BeginInvoke(New Action(AddressOf RefreshView))
        Return mi
    End Function

    ''' <summary>A line in the status line and on standard error.</summary>
    Public Sub Report(ByVal text As String)
        m_status.Text = text
        Console.Error.WriteLine("[ArcMap] " & text)
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        App.WindowHandle = Handle.ToInt32()
        m_host = New CommandHost(App, AddressOf Report)
        AddHandler m_host.Hover, Sub(msg) m_status.Text = msg
        AddHandler m_host.ActiveToolChanged, AddressOf ToolChanged
        Dim bars As New List(Of Control)
        Try
            LoadExtension(bars)
        Catch ex As Exception
            Report("The extension could not be loaded: " & Extension.Describe(ex))
        End Try
        ' Docking goes from the last control added outwards: the menu on top, then the toolbars.
        For i = bars.Count - 1 To 0 Step -1
            Controls.Add(bars(i))
        Next
        Controls.Add(m_menu)
        split.SplitterDistance = 200
        For Each f In m_files
            Try
                m_map.AddLayer(MapFiles.Open(f))
            Catch ex As Exception
                Report("Cannot load " & f & ": " & Extension.Describe(ex))
            End Try
        Next
        RefreshView()
        m_host.UpdateStates()
        m_timer.Start()
    End Sub

    ''' <summary>Registers the extension's classes and builds its bars and the toolbar of the other commands.</summary>
    Private Sub LoadExtension(ByVal bars As List(Of Control))
        ' The extension is always loaded from FenlaNia.dll beside this executable, whereas ArcMap
        ' finds extension classes through their COM component category registration rather than by
        ' a file path.
        Dim ext As New Extension(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "FenlaNia.dll"))
        ext.Register(AddressOf Report)
        Dim onToolbars As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Dim menus As New List(Of IMenuDef)
        For Each t In ext.Bars
            Dim bar As Object = Nothing
            Try
                bar = Activator.CreateInstance(t)
            Catch ex As Exception
                Report("Command bar " & t.FullName & ": " & Extension.Describe(ex))
                Continue For
            End Try
            If TypeOf bar Is IToolBarDef Then
                Dim def = CType(bar, IToolBarDef)
                Dim items = CommandHost.ItemsOf(def)
                Dim ts As New ToolStrip With {.Text = def.Caption}
                ts.Items.Add(New ToolStripLabel(def.Caption & ":") With {.Font = New Font(ts.Font, FontStyle.Bold)})
                Dim skipped = m_host.Fill(ts.Items, items, True)
                onToolbars.UnionWith(items.Select(Function(d) d.ID))
                Console.Error.WriteLine("[ArcMap] toolbar " & def.Name & ": " & items.Count & " items, skipped (no class): " & String.Join(", ", skipped))
                bars.Add(ts)
            ElseIf TypeOf bar Is IMenuDef Then
                menus.Add(CType(bar, IMenuDef))
            End If
        Next
        Dim others As New ToolStrip With {.Text = "Other commands", .LayoutStyle = ToolStripLayoutStyle.Flow}
        others.Items.Add(New ToolStripLabel("Other commands:") With {.Font = New Font(others.Font, FontStyle.Bold)})
        ' Registered commands that no toolbar lists are given an extra toolbar here; ArcMap places
        ' no such toolbar and offers them only through its Customize dialog.
        Dim rest = ext.Commands.Select(AddressOf Extension.ProgIdOf).Where(Function(p) Not onToolbars.Contains(p)) _
                   .Select(Function(p) New ItemDef With {.ID = p}).ToList()
        m_host.Fill(others.Items, rest, True)
        bars.Add(others)
        For Each def In menus
            Dim items = CommandHost.ItemsOf(def)
            Dim mi As New ToolStripMenuItem(def.Caption)
            Dim skipped = m_host.Fill(mi.DropDownItems, items, False)
            Console.Error.WriteLine("[ArcMap] menu " & def.Name & ": " & items.Count & " items, skipped (no class): " & String.Join(", ", skipped))
            m_menu.Items.Add(mi)
        Next
        m_menu.Items.Add(GeoprocessingMenu.Build(ext.Assembly, m_map, AddressOf Report))
        m_menu.Items.Add(ViewMenu())
        Report("Extension loaded: " & ext.Commands.Count & " commands and tools, " & ext.Bars.Count & " command bars registered")
    End Sub

    ''' <summary>The layer list and the map drawn again (the map's active view was refreshed).</summary>
    Private Sub RefreshView()
        m_filling = True
        Dim names = m_map.LayerList.Select(Function(l) l.Name).ToList()
        If Not names.SequenceEqual(m_toc.Items.Cast(Of Object)().Select(Function(o) CStr(o))) Then
            m_toc.Items.Clear()
            names.ForEach(Sub(n) m_toc.Items.Add(n))
        End If
        For i = 0 To names.Count - 1
            If m_toc.GetItemChecked(i) <> m_map.LayerList(i).Visible Then m_toc.SetItemChecked(i, m_map.LayerList(i).Visible)
        Next
        m_filling = False
        m_panel.Layout = TryCast(Doc.ActiveView, PageLayout)
        m_panel.UpdateTransformation()
        m_panel.Invalidate()
    End Sub

    Private Sub TocItemCheck(ByVal sender As Object, ByVal e As ItemCheckEventArgs)
        If m_filling OrElse e.Index >= m_map.LayerList.Count Then Return
        m_map.LayerList(e.Index).Visible = (e.NewValue = CheckState.Checked)
        m_panel.Invalidate()
    End Sub

    Private Sub ToolChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim bt = TryCast(m_host.ActiveTool, ESRI.ArcGIS.ADF.BaseClasses.BaseTool)
        m_panel.Cursor = If(bt IsNot Nothing AndAlso bt.Cursor IsNot Nothing, bt.Cursor, Cursors.Cross)
    End Sub

    Private Sub PanelMouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)
        Dim p = m_map.ScreenDisplay.DisplayTransformation.ToMapPoint(e.X, e.Y)
        m_coords.Text = String.Format(Globalization.CultureInfo.InvariantCulture, "{0:0.0}, {1:0.0}", p.X, p.Y)
        m_host.Mouse("move", e)
    End Sub
End Class
