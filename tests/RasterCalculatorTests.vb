Imports System.IO
Imports App.Support
Imports ESRI.ArcGIS.Geodatabase
Imports IPoint = ESRI.ArcGIS.Geometry.IPoint
Imports PointClass = ESRI.ArcGIS.Geometry.PointClass
Imports Xunit

''' <summary>
''' The raster calculator on small ASCII grids written here (cell size 10, projected .prj): the
''' expression over rasters on one grid and over different extents, NoData filling, bad expressions.
''' The calculator's variable names are hidden strings; the tests take them from the same lookup.
''' </summary>
Public Class RasterCalculatorTests
    Private ReadOnly m_dir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "rc" & Guid.NewGuid().ToString("N"))).FullName
    Private ReadOnly A As String = ResourceStrings.uj(86659), B As String = ResourceStrings.uj(86923), C As String = ResourceStrings.uj(86926)

    Private Shared ReadOnly Inv As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture

    ''' <summary>An integer grid with NoData -9999 from its rows (top first), opened as a raster.</summary>
    Private Function Grid(name As String, xll As Double, yll As Double, cell As Double, ParamArray rows() As String) As IRaster
        File.WriteAllText(Path.Combine(m_dir, name & ".asc"), String.Join(vbLf, {"ncols " & rows(0).Split(" "c).Length, "nrows " & rows.Length,
            "xllcorner " & xll.ToString("R", Inv), "yllcorner " & yll.ToString("R", Inv), "cellsize " & cell.ToString("R", Inv), "NODATA_value -9999"}.Concat(rows)) & vbLf)
        File.WriteAllText(Path.Combine(m_dir, name & ".prj"), LayerQueryTests.Utm)
        Return RasterHelpers.ETG_OpenRasterDataset(m_dir, name & ".asc").CreateFullRaster()
    End Function

    ''' <summary>The lines of an output grid as written to disk.</summary>
    Private Function Lines(name As String) As String()
        Return File.ReadAllLines(Path.Combine(m_dir, name & ".asc"))
    End Function

    <Fact>
    Public Sub CalcRastersWritesTheExpressionIntoAnOutputOnAsGrid()
        Dim pA = Grid("a", 500000, 4500000, 10, "1 2 3", "4 -9999 6")
        Dim pB = Grid("b", 500000, 4500000, 10, "10 20 -9999", "40 50 60")
        Dim pOrigin As IPoint = New PointClass
        pOrigin.PutCoords(500000, 4500000)
        Dim pOut = RasterHelpers.ETG_CreateRasterDataset(m_dir, "out", "GRID", pOrigin, 3, 2, 10, rstPixelType.PT_FLOAT, Nothing, True, 1)
        Assert.True(RasterCalculator.ETG_CalcRasters(pA, pB, Nothing, Nothing, pOut, A & " + " & B & " * 2"))
        ' NoData in either input gives NoData (A's value, as the inputs share their type).
        Assert.Equal({"NODATA_value -9999", "21 42 -9999", "84 -9999 126"}, Lines("out").Skip(5))
        ' Integer output: results rounded half to even, NoData -32768.
        Assert.True(RasterCalculator.ETG_CalcRasters(pA, Nothing, Nothing, Nothing, pOut, A & " / 4", True, True))
        Assert.Equal({"NODATA_value -32768", "0 0 1", "1 -32768 2"}, Lines("out").Skip(5))
        ' Inputs off A's grid are refused.
        Dim pShifted = Grid("s", 500010, 4500000, 10, "1 2 3", "4 5 6")
        Assert.False(RasterCalculator.ETG_CalcRasters(pA, pShifted, Nothing, Nothing, pOut, A & " + " & B, bSilent:=True))
    End Sub

    <Fact>
    Public Sub CalcRastersAComputesOverTheSharedExtentResamplingOtherCellSizes()
        Dim pA = Grid("a", 500000, 4500000, 10, "1 2 3 4", "5 6 7 8", "9 10 11 12")
        ' B's corner is off A's grid by a rounding error, which must not shift the reads.
        Dim pB = Grid("b", 500019.9999999, 4500010, 10, "100 200 300 400", "500 600 700 800", "900 -9999 1100 1200")
        Dim pC = Grid("c", 500000, 4500000, 20, "1 1", "1 1")
        Assert.NotNull(RasterCalculator.ETG_CalcRastersA(m_dir, "out", "GRID", pA, pB, pC, Nothing, A & " + " & B & " + " & C, True, False, True))
        Assert.Equal({"ncols 2", "nrows 2", "xllcorner 500019.9999999", "yllcorner 4500010", "cellsize 10", "NODATA_value -1000000000",
                      "504 605", "908 -1000000000"}, Lines("out"))
    End Sub

    <Fact>
    Public Sub ReplaceNoDataValuesFillsAsGapsFromBOrAValue()
        Dim pA = Grid("a", 500000, 4500000, 10, "1 -9999", "-9999 4")
        Dim pB = Grid("b", 500000, 4500000, 10, "10 20", "-9999 40")
        Assert.NotNull(RasterCalculator.ETG_ReplaceNoDataValues(m_dir, "fromb", "GRID", pA, pB, 0, True, True))
        Assert.Equal({"NODATA_value -9999", "1 20", "-9999 4"}, Lines("fromb").Skip(5))
        Assert.NotNull(RasterCalculator.ETG_ReplaceNoDataValues(m_dir, "fromv", "GRID", pA, Nothing, 7, True, True))
        Assert.Equal({"1 7", "7 4"}, Lines("fromv").Skip(6))
    End Sub

    <Fact>
    Public Sub BadExpressionsFailWithoutOutput()
        Dim pA = Grid("a", 500000, 4500000, 10, "1 2", "3 4")
        Dim pOrigin As IPoint = New PointClass
        pOrigin.PutCoords(500000, 4500000)
        Dim pOut = RasterHelpers.ETG_CreateRasterDataset(m_dir, "out", "GRID", pOrigin, 2, 2, 10, rstPixelType.PT_FLOAT, Nothing, True, 1)
        Dim before = Lines("out")
        Assert.False(RasterCalculator.ETG_CalcRasters(pA, Nothing, Nothing, Nothing, pOut, A & " +* 2", bSilent:=True))
        Assert.Equal(before, Lines("out"))
        ' B's variable is unknown when no B is given.
        Assert.Null(RasterCalculator.ETG_CalcRastersA(m_dir, "out2", "GRID", pA, Nothing, Nothing, Nothing, A & " + " & B, True, False, True))
    End Sub

    <Fact>
    Public Sub GetPixelTypeTellsSignedFromUnsignedIntegers()
        Dim iType As Short
        ' Integer grids hold signed 32-bit cells.
        Assert.Equal("32sbit", RasterHelpers.ETG_GetPixelType(Grid("a", 500000, 4500000, 10, "1 -2"), iType))
        Dim pOrigin As IPoint = New PointClass
        pOrigin.PutCoords(500000, 4500000)
        Dim pU16 = RasterHelpers.ETG_CreateRasterDataset(m_dir, "u16", "GRID", pOrigin, 2, 1, 10, rstPixelType.PT_USHORT, Nothing, True, 1)
        Assert.Equal("16bit", RasterHelpers.ETG_GetPixelType(pU16.CreateFullRaster(), iType))
    End Sub
End Class
