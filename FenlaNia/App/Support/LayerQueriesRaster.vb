Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Namespace App.Support
''' <summary>Checks of surface layers: their coordinate system and their raster's path.</summary>
Partial Module LayerQueries

    ''' <summary>
    ''' True only for a layer in a projected coordinate system; an undefined, unknown or geographic
    ''' one is invalid for the surface tools (see the sInvalid...Msg texts).
    ''' </summary>
    Function ETG_IsValidRasterCS(ByVal pLayer As ILayer) As Boolean
        Try
            Dim pGeoDataset As IGeoDataset = pLayer
            Return TypeOf pGeoDataset.SpatialReference Is IProjectedCoordinateSystem
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Splits a raster path into its folder (sDir), dataset name (sDSName, the file name) and raster
    ''' name (sRasterName, without extension). bIsGRID is set for a grid: a name without extension or
    ''' an ESRI ASCII grid (.asc). With bCheckExists the dataset must exist. Returns "" when the path
    ''' names a usable raster, otherwise the reason.
    ''' </summary>
    Function ETG_IsValidRasterName(ByVal sPath As String, ByRef sDir As String, ByRef sDSName As String, ByRef sRasterName As String, _
                                   ByRef bIsGRID As Boolean, ByVal bCheckExists As Boolean) As String
        bIsGRID = False
        If Len(Trim(sPath)) = 0 Then Return "No raster path"
        Dim sFull As String = sPath.Replace("\"c, IO.Path.DirectorySeparatorChar)
        sDir = IO.Path.GetDirectoryName(sFull)
        sDSName = IO.Path.GetFileName(sFull)
        sRasterName = IO.Path.GetFileNameWithoutExtension(sFull)
        Dim sExt As String = LCase(IO.Path.GetExtension(sFull))
        If bCheckExists AndAlso Not (IO.File.Exists(sFull) OrElse IO.File.Exists(sFull & ".asc") OrElse IO.Directory.Exists(sFull)) Then
            Return "Raster not found: " & sPath
        End If
        bIsGRID = (sExt = "" OrElse sExt = ".asc")
        Return ""
    End Function
End Module
End Namespace
