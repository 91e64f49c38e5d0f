' Stands in for the host's API (ArcObjects): ESRI.ArcGIS.GeoAnalyst interfaces and enums.
Imports ESRI.ArcGIS.Geodatabase

Namespace ESRI.ArcGIS.GeoAnalyst

    Public Enum esriGeoAnalysisResampleEnum
        esriGeoAnalysisResampleNearest = 0
        esriGeoAnalysisResampleBilinear = 1
    End Enum

    Public Interface ITransformationOp
        Function Resample(ByVal inRaster As IGeoDataset, ByVal newCellsize As Double, ByVal resampleType As esriGeoAnalysisResampleEnum) As IGeoDataset
    End Interface
End Namespace
