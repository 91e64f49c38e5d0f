' Stands in for the host's API (ArcObjects): folder workspaces and their factories, dataset names
' and workspace names. The shapefile, raster and TIN workspaces build on these.
Imports System.IO
Imports ESRI.ArcGIS.esriSystem

Namespace ESRI.ArcGIS.Geodatabase

    Public Class DatasetName
        Implements IDatasetName, IName
        Friend m_name As String, m_type As esriDatasetType, Workspace As FolderWorkspace
        Public ReadOnly Property Name() As String Implements IDatasetName.Name
            Get
                Return m_name
            End Get
        End Property
        Public ReadOnly Property Type() As esriDatasetType Implements IDatasetName.Type
            Get
                Return m_type
            End Get
        End Property
    End Class

    Friend Class EnumDatasetName
        Implements IEnumDatasetName
        Private ReadOnly m_names As List(Of IDatasetName)
        Private m_pos As Integer
        Public Sub New(ByVal names As IEnumerable(Of IDatasetName))
            m_names = names.ToList()
        End Sub
        Public Function [Next]() As IDatasetName Implements IEnumDatasetName.Next
            If m_pos >= m_names.Count Then Return Nothing
            m_pos += 1
            Return m_names(m_pos - 1)
        End Function
        Public Sub Reset() Implements IEnumDatasetName.Reset
            m_pos = 0
        End Sub
    End Class

    ''' <summary>A folder on disk seen as a workspace: lists, finds and deletes its datasets.</summary>
    Public MustInherit Class FolderWorkspace
        Implements IWorkspace, IWorkspace2, IFeatureWorkspaceManage
        Private ReadOnly m_path As String

        Protected Sub New(ByVal folder As String)
            m_path = FolderWorkspace.FullPath(folder)
            If Not Directory.Exists(m_path) Then Throw New Runtime.InteropServices.COMException("Workspace does not exist: " & folder)
        End Sub

        ''' <summary>A path with either separator, made absolute, without a trailing separator.</summary>
        Public Shared Function FullPath(ByVal p As String) As String
            p = p.Replace("\"c, Path.DirectorySeparatorChar).Replace("/"c, Path.DirectorySeparatorChar)
            Dim f = Path.GetFullPath(p)
            Return If(f.Length > 1, f.TrimEnd(Path.DirectorySeparatorChar), f)
        End Function

        Friend Function Child(ByVal name As String) As String
            Return Path.Combine(m_path, name)
        End Function

        ''' <summary>The names of the datasets the folder holds and their type.</summary>
        Protected MustOverride Function ListNames() As IEnumerable(Of String)
        Protected MustOverride ReadOnly Property DatasetType() As esriDatasetType
        Protected MustOverride Sub DeleteDataset(ByVal name As String)

        Public ReadOnly Property PathName() As String Implements IWorkspace.PathName
            Get
                Return m_path
            End Get
        End Property
        Public ReadOnly Property DatasetNames(ByVal type As esriDatasetType) As IEnumDatasetName Implements IWorkspace.DatasetNames
            Get
                If type <> esriDatasetType.esriDTAny AndAlso type <> DatasetType Then Return New EnumDatasetName(New IDatasetName() {})
                Return New EnumDatasetName(ListNames().Select(Function(n) CType(New DatasetName With {.m_name = n, .m_type = DatasetType, .Workspace = Me}, IDatasetName)))
            End Get
        End Property
        Public ReadOnly Property NameExists(ByVal type As esriDatasetType, ByVal name As String) As Boolean Implements IWorkspace2.NameExists
            Get
                Return (type = esriDatasetType.esriDTAny OrElse type = DatasetType) AndAlso _
                       ListNames().Any(Function(n) String.Equals(n, name, StringComparison.OrdinalIgnoreCase))
            End Get
        End Property
        Public Function CanDelete(ByVal aName As IName) As Boolean Implements IFeatureWorkspaceManage.CanDelete
            Dim dn = TryCast(aName, DatasetName)
            Return dn IsNot Nothing AndAlso NameExists(esriDatasetType.esriDTAny, dn.Name)
        End Function
        Public Sub DeleteByName(ByVal aName As IDatasetName) Implements IFeatureWorkspaceManage.DeleteByName
            DeleteDataset(aName.Name)
        End Sub
    End Class

    ''' <summary>Opens folder workspaces of one kind, from a path or a DATABASE property.</summary>
    Public MustInherit Class FolderWorkspaceFactory
        Implements IWorkspaceFactory2
        Protected MustOverride Function OpenFolder(ByVal folder As String) As IWorkspace
        ''' <summary>
        ''' hWnd is ignored; in ArcObjects it is the parent window for any dialog the open needs.
        ''' </summary>
        Public Function OpenFromFile(ByVal fileName As String, ByVal hWnd As Integer) As IWorkspace Implements IWorkspaceFactory.OpenFromFile
            Return OpenFolder(fileName)
        End Function
        Public Function Open(ByVal ConnectionProperties As IPropertySet, ByVal hWnd As Integer) As IWorkspace Implements IWorkspaceFactory.Open
            Return OpenFolder(CStr(ConnectionProperties.GetProperty("DATABASE")))
        End Function
    End Class

    Public Class WorkspaceName
        Implements IWorkspaceName, IName
        Private m_props As IPropertySet, m_progId As String
        Public Property ConnectionProperties() As IPropertySet Implements IWorkspaceName.ConnectionProperties
            Get
                Return m_props
            End Get
            Set(ByVal v As IPropertySet)
                m_props = v
            End Set
        End Property
        Public Property WorkspaceFactoryProgID() As String Implements IWorkspaceName.WorkspaceFactoryProgID
            Get
                Return m_progId
            End Get
            Set(ByVal v As String)
                m_progId = v
            End Set
        End Property
        ''' <summary>A new factory of the class whose ProgId is WorkspaceFactoryProgID.</summary>
        Public ReadOnly Property WorkspaceFactory() As IWorkspaceFactory Implements IWorkspaceName.WorkspaceFactory
            Get
                ' Each read creates a new factory, whereas ArcObjects workspace factories are
                ' singletons, so creating one again returns the same instance.
                Return CType(CreateObject(m_progId), IWorkspaceFactory)
            End Get
        End Property
    End Class
End Namespace
