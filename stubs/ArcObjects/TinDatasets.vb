' Stands in for the host's API (ArcObjects): TIN folders as TaldeLia.clsTin.writeTin writes them
' (tdenv.adf, tnxy.adf, tnz.adf, ...), read through TaldeLia.clsTin; a prj.adf in the folder, when
' there is one, holds the spatial reference (WKT).
Imports System.IO
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Namespace ESRI.ArcGIS.DataSourcesFile

    <ProgId("esriDataSourcesFile.TinWorkspaceFactory")> _
    Public Class TinWorkspaceFactory
        Inherits FolderWorkspaceFactory
        Protected Overrides Function OpenFolder(ByVal folder As String) As IWorkspace
            Return New TinWorkspace(folder)
        End Function
    End Class

    Public Class TinWorkspace
        Inherits FolderWorkspace
        Implements ITinWorkspace

        Public Sub New(ByVal folder As String)
            MyBase.New(folder)
        End Sub
        Protected Overrides ReadOnly Property DatasetType() As esriDatasetType
            Get
                Return esriDatasetType.esriDTTin
            End Get
        End Property
        Protected Overrides Function ListNames() As IEnumerable(Of String)
            Return Directory.GetDirectories(PathName).Where(Function(d) File.Exists(IO.Path.Combine(d, "tdenv.adf"))).Select(Function(d) IO.Path.GetFileName(d))
        End Function
        Protected Overrides Sub DeleteDataset(ByVal name As String)
            Directory.Delete(Child(name), True)
        End Sub
        ''' <summary>True when the folder of that name holds a TIN's environment file.</summary>
        Public ReadOnly Property IsTin(ByVal Name As String) As Boolean Implements ITinWorkspace.IsTin
            Get
                Return File.Exists(IO.Path.Combine(Child(Name), "tdenv.adf"))
            End Get
        End Property
        Public Function OpenTin(ByVal Name As String) As ITin Implements ITinWorkspace.OpenTin
            If Not IsTin(Name) Then Throw New COMException("TIN not found: " & Name)
            Return New Tin(Me, Child(Name))
        End Function
    End Class

    ''' <summary>
    ''' Unlike the ArcObjects Tin class, which also implements ISurface and ITinAdvanced, this
    ''' stub's Tin implements only ITin, IDataset and IGeoDataset, so a cast of it to ISurface fails
    ''' here.
    ''' </summary>
    Public Class Tin
        Implements ITin, IDataset, IGeoDataset
        Private ReadOnly m_ws As TinWorkspace, m_folder As String
        Private ReadOnly m_sr As ISpatialReference
        ''' <summary>The TIN's nodes and triangles as TaldeLia reads them.</summary>
        Public ReadOnly TinData As TaldeLia.clsTin

        Friend Sub New(ByVal ws As TinWorkspace, ByVal folder As String)
            m_ws = ws : m_folder = folder
            TinData = New TaldeLia.clsTin(folder)
            m_sr = SpatialReferences.FromPrj(IO.Path.Combine(folder, "prj.adf"))
        End Sub
        Public ReadOnly Property Name() As String Implements IDataset.Name, IDataset.BrowseName
            Get
                Return IO.Path.GetFileName(m_folder)
            End Get
        End Property
        Public ReadOnly Property Workspace() As IWorkspace Implements IDataset.Workspace
            Get
                Return m_ws
            End Get
        End Property
        Public ReadOnly Property Extent() As IEnvelope Implements IGeoDataset.Extent
            Get
                Dim e As New Envelope
                e.PutCoords(TinData.xMin, TinData.yMin, TinData.xMax, TinData.yMax)
                e.SpatialReference = m_sr
                Return e
            End Get
        End Property
        Public ReadOnly Property SpatialReference() As ISpatialReference Implements IGeoDataset.SpatialReference
            Get
                Return m_sr
            End Get
        End Property
    End Class
End Namespace
