Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.Geodatabase

Namespace ETS41_101
Partial Public Class STE_GenFR

    ''' <summary>
    ''' The finishing step of a raster output once its cells are written: statistics of every band.
    ''' Pyramids only serve the host's display and are not built here. False when no dataset is
    ''' given or a band fails.
    ''' </summary>
    Public Function ETS_Finalize2(ByVal pRDS As IRasterDataset2) As Boolean
        Try
            Dim pBands As IRasterBandCollection = pRDS
            For i As Integer = 0 To pBands.Count - 1
                pBands.Item(i).ComputeStatsAndHist()
            Next
            Return True
        Catch
            Return False
        End Try
    End Function
End Class
End Namespace
