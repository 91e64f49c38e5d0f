' A plain stand-in for the host program (ArcMap): opens the files named on the command line as
' layers through the stand-in API: a shapefile (.shp) as a feature layer, an ESRI ASCII grid (.asc)
' as a raster layer, a TIN folder (one holding tdenv.adf) as a TIN layer.
Imports System.IO
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.Geodatabase

Friend Module MapFiles
    Public Function Open(ByVal file As String) As ILayer
        Dim full = FolderWorkspace.FullPath(file)
        Dim folder = Path.GetDirectoryName(full), name = Path.GetFileName(full)
        If Directory.Exists(full) Then
            Dim tin = CType(New TinWorkspaceFactory().OpenFromFile(folder, 0), ITinWorkspace).OpenTin(name)
            Return New TinLayer With {.Name = name, .Dataset = tin}
        End If
        Select Case Path.GetExtension(full).ToLowerInvariant()
            Case ".shp"
                Dim fc = CType(New ShapefileWorkspaceFactory().OpenFromFile(folder, 0), IFeatureWorkspace).OpenFeatureClass(Path.GetFileNameWithoutExtension(name))
                Return New FeatureLayer With {.FeatureClass = fc, .Name = fc.AliasName}
            Case ".asc"
                Dim rl As New RasterLayer
                rl.CreateFromFilePath(full)
                Return rl
        End Select
        Throw New NotSupportedException("not a shapefile, ASCII grid or TIN folder")
    End Function
End Module
