Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports App.Support

Namespace FenlaNia
''' <summary>
''' The raster calculator: raster layers of the focus map as A to D, each shown with the variable
''' name the calculator gives it, an expression of them, and the output's folder, name and format.
''' Calculate writes the expression's result (RasterCalculator.ETG_CalcRasters when every input
''' lies on A's grid, ETG_CalcRastersA otherwise); Replace NoData fills A's NoData cells from B, or
''' from the value without B. The result is added to the map as a raster layer.
''' </summary>
Public Class frmETG_RasterCalc
    Inherits System.Windows.Forms.Form

    Private ReadOnly m_cbo(3) As ComboBox
    Private txtExpression As New TextBox With {.Name = "txtExpression", .Bounds = New Rectangle(12, 152, 420, 20)}
    Private txtDir As New TextBox With {.Name = "txtDir", .Bounds = New Rectangle(100, 184, 300, 20), .Text = PathHelper.ETG_GetDir()}
    Private cmdDir As New Button With {.Text = "...", .Bounds = New Rectangle(406, 183, 26, 22)}
    Private txtName As New TextBox With {.Name = "txtName", .Bounds = New Rectangle(100, 212, 140, 20), .Text = TempNames.ETG_GetTempRasterName("", "calc")}
    Private cboFormat As New ComboBox With {.Name = "cboFormat", .Bounds = New Rectangle(312, 212, 120, 20), .DropDownStyle = ComboBoxStyle.DropDownList}
    Private chkInt As New CheckBox With {.Name = "chkInt", .Text = "Integer output", .Bounds = New Rectangle(12, 240, 130, 20)}
    Private chkPerm As New CheckBox With {.Name = "chkPerm", .Text = "Permanent", .Bounds = New Rectangle(150, 240, 100, 20), .Checked = True}
    Private txtNoData As New TextBox With {.Name = "txtNoData", .Bounds = New Rectangle(372, 240, 60, 20), .Text = "0"}
    Private cmdCalc As New Button With {.Name = "cmdCalc", .Text = "Calculate", .Bounds = New Rectangle(12, 274, 100, 25)}
    Private cmdReplace As New Button With {.Name = "cmdReplace", .Text = "Replace NoData", .Bounds = New Rectangle(118, 274, 110, 25)}
    Private cmdClose As New Button With {.Text = "Close", .DialogResult = Windows.Forms.DialogResult.Cancel, .Bounds = New Rectangle(357, 274, 75, 25)}

    ''' <summary>The calculator's variable names of A to D (lower case, as it reads the expression).</summary>
    Private Shared ReadOnly s_vars() As String = {ResourceStrings.uj(86659), ResourceStrings.uj(86923), ResourceStrings.uj(86926), ResourceStrings.uj(86929)}

    Public Sub New()
        Me.Text = Catalan.Calculadora_raster
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.ClientSize = New Size(444, 311)
        For i As Integer = 0 To 3
            Me.Controls.Add(New Label With {.Text = Chr(65 + i) & "   " & s_vars(i), .Bounds = New Rectangle(12, 14 + 26 * i, 120, 20)})
            m_cbo(i) = New ComboBox With {.Name = "cbo" & Chr(65 + i), .Bounds = New Rectangle(140, 12 + 26 * i, 292, 20), .DropDownStyle = ComboBoxStyle.DropDownList}
            Me.Controls.Add(m_cbo(i))
        Next
        Me.Controls.Add(New Label With {.Text = "Expression (NoData of A: " & ResourceStrings.uj(87095) & ")", .Bounds = New Rectangle(12, 128, 420, 20)})
        Me.Controls.Add(New Label With {.Text = "Folder", .Bounds = New Rectangle(12, 186, 86, 20)})
        Me.Controls.Add(New Label With {.Text = "Name", .Bounds = New Rectangle(12, 214, 86, 20)})
        Me.Controls.Add(New Label With {.Text = "Format", .Bounds = New Rectangle(250, 214, 60, 20)})
        Me.Controls.Add(New Label With {.Text = "NoData value", .Bounds = New Rectangle(270, 242, 100, 20)})
        cboFormat.Items.AddRange(New Object() {"GRID", "IMG", "TIFF"})
        cboFormat.SelectedIndex = 0
        Me.Controls.AddRange(New Control() {txtExpression, txtDir, cmdDir, txtName, cboFormat, chkInt, chkPerm, txtNoData, cmdCalc, cmdReplace, cmdClose})
        Me.CancelButton = cmdClose
        AddHandler cmdDir.Click, AddressOf PickDir
        AddHandler cmdCalc.Click, AddressOf Calculate
        AddHandler cmdReplace.Click, AddressOf ReplaceNoData
        ListRasterLayers()
    End Sub

    Private ReadOnly Property Map() As IMap
        Get
            Return CType(CType(ETHelperFunctions.m_App, IApplication).Document, IMxDocument).FocusMap
        End Get
    End Property

    ''' <summary>Fills A to D with the map's raster layers, keeping each choice; B to D may stay empty.</summary>
    Private Sub ListRasterLayers()
        For i As Integer = 0 To 3
            Dim sChosen As Object = m_cbo(i).SelectedItem
            m_cbo(i).Items.Clear()
            If i > 0 Then m_cbo(i).Items.Add("")
            For l As Integer = 0 To Map.LayerCount - 1
                If TypeOf Map.Layer(l) Is IRasterLayer Then m_cbo(i).Items.Add(Map.Layer(l).Name)
            Next
            If m_cbo(i).Items.Count > 0 Then m_cbo(i).SelectedIndex = Math.Max(0, m_cbo(i).Items.IndexOf(If(sChosen, "")))
        Next
    End Sub

    ''' <summary>The raster of the layer chosen in combo i, Nothing for none.</summary>
    Private Function RasterOf(ByVal i As Integer) As IRaster
        For l As Integer = 0 To Map.LayerCount - 1
            If TypeOf Map.Layer(l) Is IRasterLayer AndAlso Map.Layer(l).Name = CStr(m_cbo(i).SelectedItem) Then
                Return RasterHelpers.ETG_OpenRasterFromLayer(Map.Layer(l))
            End If
        Next
        Return Nothing
    End Function

    Private Sub PickDir(ByVal sender As Object, ByVal e As EventArgs)
        Using dlg As New FolderBrowserDialog With {.SelectedPath = txtDir.Text}
            If dlg.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then txtDir.Text = dlg.SelectedPath
        End Using
    End Sub

    ''' <summary>True when every raster given lies on A's grid: cell size, lower-left corner and size.</summary>
    Private Shared Function OnGridOf(ByVal pRA As IRaster, ByVal pRasters() As IRaster) As Boolean
        Dim pSR As ISpatialReference2 = Nothing, ePixelType As rstPixelType, dNoData, dCell, dX, dY As Double, nCols, nRows As Integer, pEnv As IEnvelope = Nothing
        RasterHelpers.ETG_GetGridParamsFromRaster(pRA, pSR, ePixelType, dNoData, dCell, dX, dY, nCols, nRows, pEnv)
        For Each pRaster In pRasters
            Dim dCell2, dX2, dY2 As Double, nCols2, nRows2 As Integer
            If pRaster Is Nothing Then Continue For
            RasterHelpers.ETG_GetGridParamsFromRaster(pRaster, pSR, ePixelType, dNoData, dCell2, dX2, dY2, nCols2, nRows2, pEnv)
            If dCell2 <> dCell Or dX2 <> dX Or dY2 <> dY Or nCols2 <> nCols Or nRows2 <> nRows Then Return False
        Next
        Return True
    End Function

    ''' <summary>Checks the inputs; False (after telling the user) when A or the output is missing.</summary>
    Private Function InputsReady(ByVal pRA As IRaster) As Boolean
        Dim sMsg As String = ""
        If pRA Is Nothing Then sMsg = "Choose a raster layer as A."
        If Trim(txtName.Text) = "" Or Not IO.Directory.Exists(txtDir.Text) Then sMsg = "Choose an existing output folder and a name."
        If sMsg = "" Then Return True
        MsgBox(sMsg, MsgBoxStyle.Exclamation, Me.Text)
        Return False
    End Function

    Private Sub Calculate(ByVal sender As Object, ByVal e As EventArgs)
        Dim pRasters(3) As IRaster, pRDS As IRasterDataset2 = Nothing
        For i As Integer = 0 To 3
            pRasters(i) = RasterOf(i)
        Next
        If Not InputsReady(pRasters(0)) Then Return
        If OnGridOf(pRasters(0), pRasters) And InStr(LCase(txtExpression.Text), ResourceStrings.uj(87095)) = 0 Then
            ' Every input on A's grid: the output is made over A's grid and filled in place.
            Dim pSR As ISpatialReference2 = Nothing, ePixelType As rstPixelType, dNoData, dCell, dX, dY As Double, nCols, nRows As Integer, pEnv As IEnvelope = Nothing
            RasterHelpers.ETG_GetGridParamsFromRaster(pRasters(0), pSR, ePixelType, dNoData, dCell, dX, dY, nCols, nRows, pEnv)
            Dim pOrigin As IPoint = New PointClass
            pOrigin.PutCoords(dX, dY)
            pRDS = RasterHelpers.ETG_CreateRasterDataset(txtDir.Text, Trim(txtName.Text), CStr(cboFormat.SelectedItem), pOrigin, nCols, nRows, dCell, rstPixelType.PT_FLOAT, pSR, chkPerm.Checked, 1)
            If Not pRDS Is Nothing AndAlso Not RasterCalculator.ETG_CalcRasters(pRasters(0), pRasters(1), pRasters(2), pRasters(3), pRDS, txtExpression.Text, chkInt.Checked) Then pRDS = Nothing
        Else
            pRDS = RasterCalculator.ETG_CalcRastersA(txtDir.Text, Trim(txtName.Text), CStr(cboFormat.SelectedItem), pRasters(0), pRasters(1), pRasters(2), pRasters(3), txtExpression.Text, chkPerm.Checked, chkInt.Checked)
        End If
        AddResult(pRDS)
    End Sub

    Private Sub ReplaceNoData(ByVal sender As Object, ByVal e As EventArgs)
        Dim pRA As IRaster = RasterOf(0)
        If Not InputsReady(pRA) Then Return
        If Not IsNumeric(txtNoData.Text) Then
            MsgBox("The NoData value must be a number.", MsgBoxStyle.Exclamation, Me.Text)
            Return
        End If
        AddResult(RasterCalculator.ETG_ReplaceNoDataValues(txtDir.Text, Trim(txtName.Text), CStr(cboFormat.SelectedItem), pRA, RasterOf(1), CDbl(txtNoData.Text), chkPerm.Checked))
    End Sub

    ''' <summary>Adds the output to the map as a raster layer, or tells the user it failed.</summary>
    Private Sub AddResult(ByVal pRDS As IRasterDataset2)
        If pRDS Is Nothing Then
            MsgBox("The raster could not be computed; the log tells why.", MsgBoxStyle.Exclamation, Me.Text)
            Return
        End If
        Dim pDS As IDataset = pRDS
        Dim pRL As IRasterLayer = New RasterLayer
        pRL.CreateFromFilePath(IO.Path.Combine(pDS.Workspace.PathName, pDS.Name))
        Map.AddLayer(pRL)
        CType(CType(ETHelperFunctions.m_App, IApplication).Document, IMxDocument).ActiveView.Refresh()
        ListRasterLayers()
        txtName.Text = TempNames.ETG_GetTempRasterName("", "calc")
    End Sub
End Class
End Namespace
