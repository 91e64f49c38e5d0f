' Stands in for the host's API (ArcObjects): feature, raster and TIN layers over the stand-in's
' shapefiles, ASCII grids and TIN folders.
Imports System.IO
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Namespace ESRI.ArcGIS.Carto

    ''' <summary>Name and visibility, common to the layers.</summary>
    Public MustInherit Class LayerBase
        Implements ILayer, IDataLayer, IGeoDataset
        Private m_name As String = "", m_visible As Boolean = True
        Protected MustOverride ReadOnly Property Data() As IGeoDataset
        Public Property Name() As String Implements ILayer.Name
            Get
                Return m_name
            End Get
            Set(ByVal v As String)
                m_name = v
            End Set
        End Property
        Public ReadOnly Property Valid() As Boolean Implements ILayer.Valid
            Get
                Return Data IsNot Nothing
            End Get
        End Property
        Public Property Visible() As Boolean Implements ILayer.Visible
            Get
                Return m_visible
            End Get
            Set(ByVal v As Boolean)
                m_visible = v
            End Set
        End Property
        Public ReadOnly Property Extent() As IEnvelope Implements IGeoDataset.Extent
            Get
                Return Data.Extent
            End Get
        End Property
        Public ReadOnly Property SpatialReference() As ISpatialReference Implements IGeoDataset.SpatialReference
            Get
                Return If(Data Is Nothing, Nothing, Data.SpatialReference)
            End Get
        End Property
    End Class

    Public Class FeatureLayer
        Inherits LayerBase
        Implements IGeoFeatureLayer, IDataset
        Private m_fc As IFeatureClass, m_renderer As IFeatureRenderer, m_displayField As String = ""
        Protected Overrides ReadOnly Property Data() As IGeoDataset
            Get
                Return TryCast(m_fc, IGeoDataset)
            End Get
        End Property
        Public Property Renderer() As IFeatureRenderer Implements IGeoFeatureLayer.Renderer
            Get
                Return m_renderer
            End Get
            Set(ByVal v As IFeatureRenderer)
                m_renderer = v
            End Set
        End Property
        Public Property DisplayField() As String Implements IGeoFeatureLayer.DisplayField
            Get
                Return m_displayField
            End Get
            Set(ByVal v As String)
                m_displayField = v
            End Set
        End Property
        Public Property FeatureClass() As IFeatureClass Implements IFeatureLayer.FeatureClass
            Get
                Return m_fc
            End Get
            Set(ByVal v As IFeatureClass)
                m_fc = v
            End Set
        End Property
        ''' <summary>
        ''' Always reports a shapefile source, whatever feature class is set, whereas the library
        ''' reports the type of the layer's actual data source.
        ''' </summary>
        Public ReadOnly Property DataSourceType() As String Implements IFeatureLayer.DataSourceType
            Get
                Return "Shapefile Feature Class"
            End Get
        End Property
        Private ReadOnly Property DatasetName() As String Implements IDataset.Name
            Get
                Return CType(m_fc, IDataset).Name
            End Get
        End Property
        Public ReadOnly Property BrowseName() As String Implements IDataset.BrowseName
            Get
                Return CType(m_fc, IDataset).BrowseName
            End Get
        End Property
        Public ReadOnly Property Workspace() As IWorkspace Implements IDataset.Workspace
            Get
                Return CType(m_fc, IDataset).Workspace
            End Get
        End Property
    End Class

    Public Class RasterLayer
        Inherits LayerBase
        Implements IRasterLayer
        Private m_path As String, m_ds As RasterDataset, m_renderer As IRasterRenderer
        Protected Overrides ReadOnly Property Data() As IGeoDataset
            Get
                Return m_ds
            End Get
        End Property
        ''' <summary>Opens the ASCII grid at the path; the layer is named after the file.</summary>
        Public Sub CreateFromFilePath(ByVal sFilePath As String) Implements IRasterLayer.CreateFromFilePath
            ' Only an ASCII grid can be opened here, through the stub's raster workspace; the
            ' library's raster layer opens any raster format it supports.
            m_path = FolderWorkspace.FullPath(sFilePath)
            Dim ws = CType(New RasterWorkspaceFactory().OpenFromFile(IO.Path.GetDirectoryName(m_path), 0), IRasterWorkspace)
            m_ds = CType(ws.OpenRasterDataset(IO.Path.GetFileName(m_path)), RasterDataset)
            Name = IO.Path.GetFileName(m_path)
        End Sub
        Public ReadOnly Property FilePath() As String Implements IRasterLayer.FilePath
            Get
                Return m_path
            End Get
        End Property
        Public ReadOnly Property Raster() As IRaster Implements IRasterLayer.Raster
            Get
                Return If(m_ds Is Nothing, Nothing, m_ds.CreateFullRaster())
            End Get
        End Property
        Public Property Renderer() As IRasterRenderer Implements IRasterLayer.Renderer
            Get
                Return m_renderer
            End Get
            Set(ByVal v As IRasterRenderer)
                m_renderer = v
            End Set
        End Property
    End Class

    Public Class TinLayer
        Inherits LayerBase
        Implements ITinLayer
        Private m_tin As ITin
        Protected Overrides ReadOnly Property Data() As IGeoDataset
            Get
                Return TryCast(m_tin, IGeoDataset)
            End Get
        End Property
        Public Property Dataset() As ITin Implements ITinLayer.Dataset
            Get
                Return m_tin
            End Get
            Set(ByVal v As ITin)
                m_tin = v
            End Set
        End Property
    End Class
End Namespace
