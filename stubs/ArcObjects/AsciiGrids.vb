' Stands in for the host's API (ArcObjects): raster folders whose rasters are ESRI ASCII grid files
' (text: ncols, nrows, xllcorner, yllcorner, cellsize, NODATA_value, then rows from the top).
' Every raster dataset is kept in that text form, whatever its name or format; a file holds one
' band. Pixel blocks hold typed 2-D arrays (col, row) of the pixel type; cells outside the raster
' or equal to NoData read as no data. Writes through IRawPixels reach the file at ReturnCache.
Imports System.Globalization
Imports System.IO
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Namespace ESRI.ArcGIS.Geodatabase
    Public Class Pnt
        Implements IPnt
        Private m_x As Double, m_y As Double
        Public Property X() As Double Implements IPnt.X
            Get
                Return m_x
            End Get
            Set(ByVal v As Double)
                m_x = v
            End Set
        End Property
        Public Property Y() As Double Implements IPnt.Y
            Get
                Return m_y
            End Get
            Set(ByVal v As Double)
                m_y = v
            End Set
        End Property
        Public Sub SetCoords(ByVal X As Double, ByVal Y As Double) Implements IPnt.SetCoords
            m_x = X : m_y = Y
        End Sub
    End Class

    ''' <summary>The coclass name of Pnt, as callers create it.</summary>
    Public Class PntClass
        Inherits Pnt
    End Class
End Namespace

Namespace ESRI.ArcGIS.DataSourcesRaster

    <ProgId("esriDataSourcesRaster.RasterWorkspaceFactory")> _
    Public Class RasterWorkspaceFactory
        Inherits FolderWorkspaceFactory
        Protected Overrides Function OpenFolder(ByVal folder As String) As IWorkspace
            Return New RasterWorkspace(folder)
        End Function
    End Class

    Public Class RasterWorkspace
        Inherits FolderWorkspace
        Implements IRasterWorkspace2

        Public Sub New(ByVal folder As String)
            MyBase.New(folder)
        End Sub
        Protected Overrides ReadOnly Property DatasetType() As esriDatasetType
            Get
                Return esriDatasetType.esriDTRasterDataset
            End Get
        End Property
        Protected Overrides Function ListNames() As IEnumerable(Of String)
            Return Directory.GetFiles(PathName, "*.asc").Select(Function(f) IO.Path.GetFileName(f))
        End Function
        Protected Overrides Sub DeleteDataset(ByVal name As String)
            Dim f = FileOf(name)
            File.Delete(f)
            If File.Exists(IO.Path.ChangeExtension(f, ".prj")) Then File.Delete(IO.Path.ChangeExtension(f, ".prj"))
        End Sub
        ''' <summary>The file of a dataset: its name, or the name with ".asc" for a name without extension.</summary>
        Private Function FileOf(ByVal name As String) As String
            Return Child(If(IO.Path.HasExtension(name), name, name & ".asc"))
        End Function

        Public Function OpenRasterDataset(ByVal Name As String) As IRasterDataset Implements IRasterWorkspace.OpenRasterDataset
            If Not File.Exists(FileOf(Name)) Then Throw New COMException("Raster dataset not found: " & Name)
            Return RasterDataset.Load(FileOf(Name))
        End Function

        Public Function CreateRasterDataset(ByVal Name As String, ByVal Format As String, ByVal Origin As IPoint, ByVal ColumnCount As Integer, _
                                            ByVal RowCount As Integer, ByVal cellsizeX As Double, ByVal cellsizeY As Double, ByVal NumBands As Integer, _
                                            ByVal PixelType As rstPixelType, ByVal SpatialReference As ISpatialReference, ByVal Permanent As Boolean) As IRasterDataset Implements IRasterWorkspace2.CreateRasterDataset
            ' cellsizeY and Permanent are ignored here, so every dataset has square cells of
            ' cellsizeX, whereas ArcObjects creates rasters with separate X and Y cell sizes.
            Dim ds As New RasterDataset(FileOf(Name), ColumnCount, RowCount, Origin.X, Origin.Y, cellsizeX, PixelType, NumBands, SpatialReference)
            ds.Save()
            Return ds
        End Function
    End Class

    Public Class RasterStatistics
        Implements IRasterStatistics
        Private ReadOnly m_ds As RasterDataset, m_band As Integer
        Private m_min, m_max As Double
        Friend Sub New(ByVal ds As RasterDataset, ByVal band As Integer)
            m_ds = ds : m_band = band
            Recalculate()
        End Sub
        Public ReadOnly Property Minimum() As Double Implements IRasterStatistics.Minimum
            Get
                Return m_min
            End Get
        End Property
        Public ReadOnly Property Maximum() As Double Implements IRasterStatistics.Maximum
            Get
                Return m_max
            End Get
        End Property
        ''' <summary>Minimum and maximum of the cells that hold data.</summary>
        Public Sub Recalculate() Implements IRasterStatistics.Recalculate
            Dim vals = m_ds.Cells(m_band).Cast(Of Double)().Where(Function(v) v <> m_ds.NoData(m_band)).ToList()
            If vals.Count = 0 Then Return
            m_min = vals.Min() : m_max = vals.Max()
        End Sub
    End Class

    ''' <summary>One band of a dataset: its statistics, NoData value and raw pixel access.</summary>
    Public Class RasterBand
        Implements IRasterBand, IRawPixels, IRasterProps
        Private ReadOnly m_ds As RasterDataset, m_band As Integer
        Friend Sub New(ByVal ds As RasterDataset, ByVal band As Integer)
            m_ds = ds : m_band = band
        End Sub
        Public ReadOnly Property Statistics() As IRasterStatistics Implements IRasterBand.Statistics
            Get
                Return m_ds.Stats(m_band)
            End Get
        End Property
        Public Sub ComputeStatsAndHist() Implements IRasterBand.ComputeStatsAndHist
            ' Only the minimum and maximum are computed and no histogram is built, unlike
            ' ArcObjects, which also computes the mean, the standard deviation and a histogram.
            m_ds.Stats(m_band) = New RasterStatistics(m_ds, m_band)
        End Sub
        Public Function AcquireCache() As Object Implements IRawPixels.AcquireCache
            Return New PixelCache
        End Function
        Public Sub ReturnCache(ByVal cache As Object) Implements IRawPixels.ReturnCache
            m_ds.Save()
        End Sub
        Public Function CreatePixelBlock(ByVal Size As IPnt) As IPixelBlock Implements IRawPixels.CreatePixelBlock
            Return New PixelBlock(CInt(Size.X), CInt(Size.Y), 1, m_ds.PixelType)
        End Function
        ''' <summary>Copies the block into the band at tlc (column, row), clipped to the raster.</summary>
        Public Sub Write(ByVal tlc As IPnt, ByVal block As IPixelBlock) Implements IRawPixels.Write
            Dim pb = DirectCast(block, PixelBlock)
            Dim c0 = CInt(tlc.X), r0 = CInt(tlc.Y)
            For y = 0 To pb.Height - 1
                For x = 0 To pb.Width - 1
                    Dim c = c0 + x, r = r0 + y
                    If c < 0 OrElse r < 0 OrElse c >= m_ds.Cols OrElse r >= m_ds.Rows Then Continue For
                    m_ds.Cells(m_band)(c, r) = If(pb.Mask(0)(x, y), Convert.ToDouble(pb.Planes(0).GetValue(x, y)), m_ds.NoData(m_band))
                Next
            Next
            m_ds.Stats(m_band) = Nothing
        End Sub
        Public ReadOnly Property Width() As Integer Implements IRasterProps.Width
            Get
                Return m_ds.Cols
            End Get
        End Property
        Public ReadOnly Property Height() As Integer Implements IRasterProps.Height
            Get
                Return m_ds.Rows
            End Get
        End Property
        Public ReadOnly Property SpatialReference() As ISpatialReference Implements IRasterProps.SpatialReference
            Get
                Return m_ds.SpatialReference
            End Get
        End Property
        Public ReadOnly Property PixelType() As rstPixelType Implements IRasterProps.PixelType
            Get
                Return m_ds.PixelType
            End Get
        End Property
        Public ReadOnly Property Extent() As IEnvelope Implements IRasterProps.Extent
            Get
                Return m_ds.Extent
            End Get
        End Property
        Public ReadOnly Property MeanCellSize() As IPnt Implements IRasterProps.MeanCellSize
            Get
                Return m_ds.MeanCellSize
            End Get
        End Property
        Public Property NoDataValue() As Object Implements IRasterProps.NoDataValue
            Get
                Return RasterDataset.Typed(m_ds.NoData(m_band), m_ds.PixelType)
            End Get
            Set(ByVal v As Object)
                Dim old = m_ds.NoData(m_band), nd = Convert.ToDouble(v)
                Dim cells = m_ds.Cells(m_band)
                For c = 0 To m_ds.Cols - 1
                    For r = 0 To m_ds.Rows - 1
                        If cells(c, r) = old Then cells(c, r) = nd
                    Next
                Next
                m_ds.NoData(m_band) = nd
            End Set
        End Property
    End Class

    ''' <summary>The cache object IRawPixels hands out; the stand-in keeps nothing in it.</summary>
    Public Class PixelCache
        Implements stdole.IUnknown
    End Class

    ''' <summary>Planes of typed 2-D arrays (col, row) with a mask of the cells that hold data.</summary>
    Public Class PixelBlock
        Implements IPixelBlock3
        Friend ReadOnly Planes As New List(Of Array), Mask As New List(Of Boolean(,))
        Private ReadOnly m_w As Integer, m_h As Integer
        Friend Sub New(ByVal w As Integer, ByVal h As Integer, ByVal planeCount As Integer, ByVal t As rstPixelType)
            m_w = w : m_h = h
            For i = 1 To planeCount
                Planes.Add(Array.CreateInstance(RasterDataset.ElementType(t), w, h))
                Dim m(w - 1, h - 1) As Boolean
                For x = 0 To w - 1
                    For y = 0 To h - 1
                        m(x, y) = True
                    Next
                Next
                Mask.Add(m)
            Next
        End Sub
        Public ReadOnly Property Width() As Integer Implements IPixelBlock.Width
            Get
                Return m_w
            End Get
        End Property
        Public ReadOnly Property Height() As Integer Implements IPixelBlock.Height
            Get
                Return m_h
            End Get
        End Property
        ''' <summary>The cell's value, Nothing where the cell holds no data.</summary>
        Public Function GetVal(ByVal plane As Integer, ByVal X As Integer, ByVal Y As Integer) As Object Implements IPixelBlock.GetVal
            Return If(Mask(plane)(X, Y), Planes(plane).GetValue(X, Y), Nothing)
        End Function
        ''' <summary>A copy of the plane's array, as COM hands one out; setting it stores the array.</summary>
        Public Property PixelData(ByVal plane As Integer) As Object Implements IPixelBlock3.PixelData
            Get
                Return Planes(plane).Clone()
            End Get
            Set(ByVal v As Object)
                Planes(plane) = DirectCast(v, Array)
            End Set
        End Property
        Public ReadOnly Property PixelDataByRef(ByVal plane As Integer) As Object Implements IPixelBlock3.PixelDataByRef
            Get
                Return Planes(plane)
            End Get
        End Property
    End Class

    ''' <summary>An ASCII grid dataset: its cells per band, as doubles (col, row), kept in memory.</summary>
    Public Class RasterDataset
        Implements IRasterDataset2, IRasterBandCollection, IGeoDataset, IDataset, IRasterPyramid, IRasterPyramid2
        Friend ReadOnly FilePath As String
        Friend Cols, Rows As Integer, XLL, YLL, CellSize As Double
        Friend PixelType As rstPixelType
        Friend Cells As New List(Of Double(,)), NoData As New List(Of Double), Stats As New List(Of IRasterStatistics)
        Friend SpatialReference As ISpatialReference
        Private m_pyramids As Boolean

        Friend Sub New(ByVal file As String, ByVal cols As Integer, ByVal rows As Integer, ByVal xll As Double, ByVal yll As Double, _
                       ByVal cellSize As Double, ByVal t As rstPixelType, ByVal bands As Integer, ByVal sr As ISpatialReference)
            FilePath = file : Me.Cols = cols : Me.Rows = rows : Me.XLL = xll : Me.YLL = yll : Me.CellSize = cellSize : PixelType = t
            SpatialReference = If(sr, New UnknownCoordinateSystem)
            Dim nd = DefaultNoData(t)
            For b = 1 To bands
                Dim c(cols - 1, rows - 1) As Double
                For x = 0 To cols - 1
                    For y = 0 To rows - 1
                        c(x, y) = nd
                    Next
                Next
                Cells.Add(c) : NoData.Add(nd) : Stats.Add(Nothing)
            Next
        End Sub

        Friend Shared Function Load(ByVal file As String) As RasterDataset
            Dim header As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            Dim tokens As New List(Of String)
            For Each line In IO.File.ReadAllLines(file)
                Dim parts = line.Split(New Char() {" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
                If parts.Length = 0 Then Continue For
                If tokens.Count = 0 AndAlso Char.IsLetter(parts(0)(0)) Then header(parts(0)) = parts(1) Else tokens.AddRange(parts)
            Next
            Dim inv = CultureInfo.InvariantCulture
            Dim n = Function(k As String) Double.Parse(header(k), inv)
            Dim cs = n("cellsize")
            Dim xll = If(header.ContainsKey("xllcorner"), n("xllcorner"), n("xllcenter") - cs / 2)
            Dim yll = If(header.ContainsKey("yllcorner"), n("yllcorner"), n("yllcenter") - cs / 2)
            Dim isFloat = tokens.Any(Function(s) s.IndexOfAny(".eE".ToCharArray()) >= 0)
            Dim ds As New RasterDataset(file, CInt(n("ncols")), CInt(n("nrows")), xll, yll, cs, _
                                        If(isFloat, rstPixelType.PT_FLOAT, rstPixelType.PT_LONG), 1, _
                                        SpatialReferences.FromPrj(IO.Path.ChangeExtension(file, ".prj")))
            ds.NoData(0) = If(header.ContainsKey("NODATA_value"), n("NODATA_value"), -9999)
            For r = 0 To ds.Rows - 1
                For c = 0 To ds.Cols - 1
                    ds.Cells(0)(c, r) = Double.Parse(tokens(r * ds.Cols + c), inv)
                Next
            Next
            Return ds
        End Function

        ''' <summary>Writes the first band as an ASCII grid, and the reference to the .prj beside it.</summary>
        Friend Sub Save()
            If FilePath Is Nothing Then Return
            Dim inv = CultureInfo.InvariantCulture
            Dim sb As New Text.StringBuilder
            sb.AppendLine("ncols " & Cols).AppendLine("nrows " & Rows)
            sb.AppendLine("xllcorner " & XLL.ToString("R", inv)).AppendLine("yllcorner " & YLL.ToString("R", inv))
            sb.AppendLine("cellsize " & CellSize.ToString("R", inv)).AppendLine("NODATA_value " & Format(NoData(0)))
            For r = 0 To Rows - 1
                Dim row = r
                sb.AppendLine(String.Join(" ", Enumerable.Range(0, Cols).Select(Function(c) Format(Cells(0)(c, row)))))
            Next
            File.WriteAllText(FilePath, sb.ToString())
            Dim wkt = SpatialReferences.WktOf(SpatialReference)
            If wkt <> "" Then File.WriteAllText(IO.Path.ChangeExtension(FilePath, ".prj"), wkt)
        End Sub

        Private Function Format(ByVal v As Double) As String
            If PixelType <= rstPixelType.PT_LONG Then Return Math.Round(v).ToString(CultureInfo.InvariantCulture)
            Return v.ToString("R", CultureInfo.InvariantCulture)
        End Function

        Friend Shared Function ElementType(ByVal t As rstPixelType) As Type
            Select Case t
                Case rstPixelType.PT_CHAR : Return GetType(SByte)
                Case rstPixelType.PT_SHORT : Return GetType(Short)
                Case rstPixelType.PT_USHORT : Return GetType(UShort)
                Case rstPixelType.PT_LONG : Return GetType(Integer)
                Case rstPixelType.PT_ULONG : Return GetType(UInteger)
                Case rstPixelType.PT_FLOAT : Return GetType(Single)
                Case rstPixelType.PT_DOUBLE : Return GetType(Double)
                Case Else : Return GetType(Byte)
            End Select
        End Function

        Friend Shared Function DefaultNoData(ByVal t As rstPixelType) As Double
            Select Case t
                Case rstPixelType.PT_CHAR : Return SByte.MinValue
                Case rstPixelType.PT_SHORT : Return Short.MinValue
                Case rstPixelType.PT_USHORT : Return UShort.MaxValue
                Case rstPixelType.PT_LONG : Return Integer.MinValue
                Case rstPixelType.PT_ULONG : Return UInteger.MaxValue
                Case rstPixelType.PT_FLOAT, rstPixelType.PT_DOUBLE : Return -Single.MaxValue
                Case Else : Return Byte.MaxValue
            End Select
        End Function

        ''' <summary>A value as the element type of the pixel type.</summary>
        Friend Shared Function Typed(ByVal v As Double, ByVal t As rstPixelType) As Object
            Return Convert.ChangeType(v, ElementType(t), CultureInfo.InvariantCulture)
        End Function

        Friend ReadOnly Property Extent() As IEnvelope Implements IGeoDataset.Extent
            Get
                Dim e As New Envelope
                e.PutCoords(XLL, YLL, XLL + Cols * CellSize, YLL + Rows * CellSize)
                e.SpatialReference = SpatialReference
                Return e
            End Get
        End Property
        Private ReadOnly Property GeoSpatialReference() As ISpatialReference Implements IGeoDataset.SpatialReference
            Get
                Return SpatialReference
            End Get
        End Property
        Friend ReadOnly Property MeanCellSize() As IPnt
            Get
                Dim p As New Pnt
                p.SetCoords(CellSize, CellSize)
                Return p
            End Get
        End Property
        Public Function CreateFullRaster() As IRaster Implements IRasterDataset2.CreateFullRaster
            Return New Raster(Me)
        End Function
        Public ReadOnly Property Count() As Integer Implements IRasterBandCollection.Count
            Get
                Return Cells.Count
            End Get
        End Property
        Public ReadOnly Property Item(ByVal Index As Integer) As IRasterBand Implements IRasterBandCollection.Item
            Get
                Return New RasterBand(Me, Index)
            End Get
        End Property
        Public ReadOnly Property Name() As String Implements IDataset.Name, IDataset.BrowseName
            Get
                Return IO.Path.GetFileName(FilePath)
            End Get
        End Property
        Public ReadOnly Property Workspace() As IWorkspace Implements IDataset.Workspace
            Get
                Return New RasterWorkspace(IO.Path.GetDirectoryName(FilePath))
            End Get
        End Property
        Public ReadOnly Property Present() As Boolean Implements IRasterPyramid.Present, IRasterPyramid2.Present
            Get
                Return m_pyramids
            End Get
        End Property
        ''' <summary>ASCII grids have no pyramid files; the stand-in only records the request.</summary>
        Public Sub Create() Implements IRasterPyramid.Create, IRasterPyramid2.Create
            m_pyramids = True
        End Sub
    End Class

    ''' <summary>A raster over a dataset: reads pixel blocks of all bands.</summary>
    Public Class Raster
        Implements IRaster, IRasterProps, IRasterBandCollection, IGeoDataset
        Friend ReadOnly m_ds As RasterDataset
        Friend Sub New(ByVal ds As RasterDataset)
            m_ds = ds
        End Sub
        Public Function CreatePixelBlock(ByVal Size As IPnt) As IPixelBlock Implements IRaster.CreatePixelBlock
            Return New PixelBlock(CInt(Size.X), CInt(Size.Y), m_ds.Count, m_ds.PixelType)
        End Function
        ''' <summary>Fills the block from tlc (column, row); cells past the edge or at NoData hold no data.</summary>
        Public Sub Read(ByVal tlc As IPnt, ByVal block As IPixelBlock) Implements IRaster.Read
            Dim pb = DirectCast(block, PixelBlock)
            Dim c0 = CInt(tlc.X), r0 = CInt(tlc.Y)
            For b = 0 To pb.Planes.Count - 1
                Dim nd = m_ds.NoData(b)
                For y = 0 To pb.Height - 1
                    For x = 0 To pb.Width - 1
                        Dim c = c0 + x, r = r0 + y
                        Dim v = If(c < 0 OrElse r < 0 OrElse c >= m_ds.Cols OrElse r >= m_ds.Rows, nd, m_ds.Cells(b)(c, r))
                        pb.Mask(b)(x, y) = (v <> nd)
                        pb.Planes(b).SetValue(RasterDataset.Typed(v, m_ds.PixelType), x, y)
                    Next
                Next
            Next
        End Sub
        Public ReadOnly Property Width() As Integer Implements IRasterProps.Width
            Get
                Return m_ds.Cols
            End Get
        End Property
        Public ReadOnly Property Height() As Integer Implements IRasterProps.Height
            Get
                Return m_ds.Rows
            End Get
        End Property
        Public ReadOnly Property SpatialReference() As ISpatialReference Implements IRasterProps.SpatialReference, IGeoDataset.SpatialReference
            Get
                Return m_ds.SpatialReference
            End Get
        End Property
        Public ReadOnly Property PixelType() As rstPixelType Implements IRasterProps.PixelType
            Get
                Return m_ds.PixelType
            End Get
        End Property
        Public ReadOnly Property Extent() As IEnvelope Implements IRasterProps.Extent, IGeoDataset.Extent
            Get
                Return m_ds.Extent
            End Get
        End Property
        Public ReadOnly Property MeanCellSize() As IPnt Implements IRasterProps.MeanCellSize
            Get
                Return m_ds.MeanCellSize
            End Get
        End Property
        ''' <summary>An array of the bands' NoData values, typed by the pixel type.</summary>
        Public Property NoDataValue() As Object Implements IRasterProps.NoDataValue
            Get
                Dim a = Array.CreateInstance(RasterDataset.ElementType(m_ds.PixelType), m_ds.Count)
                For b = 0 To m_ds.Count - 1
                    a.SetValue(RasterDataset.Typed(m_ds.NoData(b), m_ds.PixelType), b)
                Next
                Return a
            End Get
            Set(ByVal v As Object)
                For b = 0 To m_ds.Count - 1
                    CType(m_ds.Item(b), IRasterProps).NoDataValue = If(TypeOf v Is Array, DirectCast(v, Array).GetValue(b), v)
                Next
            End Set
        End Property
        Public ReadOnly Property Count() As Integer Implements IRasterBandCollection.Count
            Get
                Return m_ds.Count
            End Get
        End Property
        Public ReadOnly Property Item(ByVal Index As Integer) As IRasterBand Implements IRasterBandCollection.Item
            Get
                Return m_ds.Item(Index)
            End Get
        End Property
    End Class
End Namespace

Namespace ESRI.ArcGIS.GeoAnalyst
    ''' <summary>Resampling of a raster to another cell size over the same extent.</summary>
    Public Class RasterTransformationOp
        Implements ITransformationOp
        Public Function Resample(ByVal inRaster As IGeoDataset, ByVal newCellsize As Double, ByVal resampleType As esriGeoAnalysisResampleEnum) As IGeoDataset Implements ITransformationOp.Resample
            Dim src = TryCast(inRaster, DataSourcesRaster.RasterDataset)
            If src Is Nothing Then src = DirectCast(inRaster, DataSourcesRaster.Raster).m_ds
            Dim e = src.Extent
            Dim cols = Math.Max(1, CInt(Math.Round(e.Width / newCellsize))), rows = Math.Max(1, CInt(Math.Round(e.Height / newCellsize)))
            ' The result has no file path, so Save writes nothing and the resampled raster stays
            ' in memory, whereas ArcObjects writes its output as a raster dataset in a workspace.
            Dim out As New DataSourcesRaster.RasterDataset(Nothing, cols, rows, src.XLL, src.YLL, newCellsize, src.PixelType, src.Count, src.SpatialReference)
            For b = 0 To src.Count - 1
                out.NoData(b) = src.NoData(b)
                For r = 0 To rows - 1
                    For c = 0 To cols - 1
                        ' Cell centre of the output in source cell coordinates (column, row from the top).
                        Dim fx = (c + 0.5) * newCellsize / src.CellSize - 0.5
                        Dim fy = (src.Rows * src.CellSize - (rows - r - 0.5) * newCellsize) / src.CellSize - 0.5
                        out.Cells(b)(c, r) = Sample(src, b, fx, fy, resampleType)
                    Next
                Next
            Next
            Return out
        End Function

        Private Shared Function Sample(ByVal s As DataSourcesRaster.RasterDataset, ByVal b As Integer, ByVal fx As Double, ByVal fy As Double, ByVal t As esriGeoAnalysisResampleEnum) As Double
            Dim nd = s.NoData(b)
            Dim at = Function(c As Integer, r As Integer) s.Cells(b)(Math.Min(Math.Max(c, 0), s.Cols - 1), Math.Min(Math.Max(r, 0), s.Rows - 1))
            ' Nearest is the only type handled apart: every other resampling type, cubic included,
            ' takes the bilinear path below, whereas ArcObjects applies cubic convolution for
            ' esriGeoAnalysisResampleCubic.
            If t = esriGeoAnalysisResampleEnum.esriGeoAnalysisResampleNearest Then Return at(CInt(Math.Round(fx)), CInt(Math.Round(fy)))
            Dim c0 = CInt(Math.Floor(fx)), r0 = CInt(Math.Floor(fy))
            Dim dx = fx - c0, dy = fy - r0
            Dim v = {at(c0, r0), at(c0 + 1, r0), at(c0, r0 + 1), at(c0 + 1, r0 + 1)}
            If v.Contains(nd) Then Return at(CInt(Math.Round(fx)), CInt(Math.Round(fy)))
            Return (v(0) * (1 - dx) + v(1) * dx) * (1 - dy) + (v(2) * (1 - dx) + v(3) * dx) * dy
        End Function
    End Class
End Namespace
