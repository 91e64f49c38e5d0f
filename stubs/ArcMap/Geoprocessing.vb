' A plain stand-in for the host program (ArcMap): the geoprocessing tools of the extension (classes
' implementing IGPFunction) on a menu. A click runs the tool as the host's tool dialog would: it
' asks IsLicensed, fills the tool's parameters with the map's first feature layer, validates them
' and, for a licensed tool only, executes it; the messages are shown in a box.
Imports System.Reflection
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.Display

Friend Module GeoprocessingMenu

    ''' <summary>A "Geoprocessing" menu with one item per tool class of the extension.</summary>
    Public Function Build(ByVal ext As Assembly, ByVal map As IMap, ByVal report As Action(Of String)) As ToolStripMenuItem
        Dim menu As New ToolStripMenuItem("Geoprocessing")
        Dim types As Type()
        Try
            types = ext.GetTypes()
        Catch ex As ReflectionTypeLoadException
            types = ex.Types.Where(Function(t) t IsNot Nothing).ToArray()
        End Try
        For Each t In types.Where(Function(x) x.IsClass AndAlso Not x.IsAbstract AndAlso GetType(IGPFunction).IsAssignableFrom(x))
            Dim tool = CType(Activator.CreateInstance(t), IGPFunction)
            menu.DropDownItems.Add(tool.DisplayName, Nothing, Sub() Run(tool, map, report))
        Next
        Return menu
    End Function

    Private Sub Run(ByVal tool As IGPFunction, ByVal map As IMap, ByVal report As Action(Of String))
        Try
            Dim text As New Text.StringBuilder
            Dim licensed As Boolean = tool.IsLicensed()
            text.AppendLine("IsLicensed: " & licensed)
            Dim params As IArray = tool.ParameterInfo
            Dim layer As ILayer = Nothing
            For i = 0 To map.LayerCount - 1
                If TypeOf map.Layer(i) Is IFeatureLayer Then layer = map.Layer(i) : Exit For
            Next
            For i = 0 To params.Count - 1
                If layer IsNot Nothing Then CType(params.Element(i), IGPParameterEdit).Value = New GPUtilities().MakeGPValueFromObject(layer)
            Next
            AppendMessages(text, "Validate", tool.Validate(params, False, Nothing))
            If licensed Then
                Dim messages As New GPMessages
                tool.Execute(params, New CancelTracker, Nothing, messages)
                AppendMessages(text, "Execute", messages)
            Else
                text.AppendLine("The tool is not licensed: it is not run.")
            End If
            report(tool.DisplayName & ": " & text.ToString().Replace(Environment.NewLine, " "))
            MessageBox.Show(text.ToString(), tool.DisplayName)
        Catch ex As Exception
            report(tool.DisplayName & ": " & Extension.Describe(ex))
        End Try
    End Sub

    Private Sub AppendMessages(ByVal text As Text.StringBuilder, ByVal stage As String, ByVal messages As IGPMessages)
        For i = 0 To messages.Count - 1
            Dim m = messages.GetMessage(i)
            If m.Description <> "" Then text.AppendLine(stage & If(m.IsError(), " error: ", ": ") & m.Description)
        Next
    End Sub
End Module
