' Stands in for the host's API (ArcObjects): ESRI.ArcGIS.DataSourcesRaster interfaces.
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Namespace ESRI.ArcGIS.DataSourcesRaster

    ''' <summary>
    ''' Declares raster property, band, statistics, pixel-block and pyramid interfaces as member
    ''' lists only. Nothing here reads or writes a raster or computes statistics, so these
    ''' declarations show no raster behaviour.
    ''' </summary>
    Public Interface IRasterProps
        ReadOnly Property Width() As Integer
        ReadOnly Property Height() As Integer
        ReadOnly Property SpatialReference() As ISpatialReference
        ReadOnly Property PixelType() As rstPixelType
        ReadOnly Property Extent() As IEnvelope
        ReadOnly Property MeanCellSize() As IPnt
        ''' <summary>On a raster, an array with one value per band; on a band, that band's value.</summary>
        Property NoDataValue() As Object
    End Interface

    Public Interface IRasterBandCollection
        ReadOnly Property Count() As Integer
        ReadOnly Property Item(ByVal Index As Integer) As IRasterBand
    End Interface

    Public Interface IRasterStatistics
        ReadOnly Property Minimum() As Double
        ReadOnly Property Maximum() As Double
        Sub Recalculate()
    End Interface

    Public Interface IRasterBand
        ReadOnly Property Statistics() As IRasterStatistics
        Sub ComputeStatsAndHist()
    End Interface

    Public Interface IRawPixels
        Function AcquireCache() As Object
        Sub ReturnCache(ByVal cache As Object)
        Function CreatePixelBlock(ByVal Size As IPnt) As IPixelBlock
        Sub Write(ByVal tlc As IPnt, ByVal block As IPixelBlock)
    End Interface

    Public Interface IPixelBlock3
        Inherits IPixelBlock
        Property PixelData(ByVal plane As Integer) As Object
        ReadOnly Property PixelDataByRef(ByVal plane As Integer) As Object
    End Interface

    Public Interface IRasterPyramid
        ReadOnly Property Present() As Boolean
        Sub Create()
    End Interface

    Public Interface IRasterPyramid2
        ReadOnly Property Present() As Boolean
        Sub Create()
    End Interface
End Namespace
