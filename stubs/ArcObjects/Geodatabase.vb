' Stands in for the host's API (ArcObjects): ESRI.ArcGIS.Geodatabase interfaces and enums.
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry

Namespace ESRI.ArcGIS.Geodatabase

    Public Enum esriDatasetType
        esriDTAny = 1
        esriDTFeatureClass = 5
        esriDTTable = 10
        esriDTRasterDataset = 12
        esriDTTin = 14
    End Enum

    Public Enum esriFieldType
        esriFieldTypeSmallInteger = 0
        esriFieldTypeInteger = 1
        esriFieldTypeSingle = 2
        esriFieldTypeDouble = 3
        esriFieldTypeString = 4
        esriFieldTypeDate = 5
        esriFieldTypeOID = 6
        esriFieldTypeGeometry = 7
        esriFieldTypeBlob = 8
        esriFieldTypeRaster = 9
        esriFieldTypeGUID = 10
        esriFieldTypeGlobalID = 11
    End Enum

    Public Enum esriFeatureType
        esriFTSimple = 1
        esriFTAnnotation = 11
    End Enum

    Public Enum esriSpatialRelEnum
        esriSpatialRelUndefined = 0
        esriSpatialRelIntersects = 1
        esriSpatialRelEnvelopeIntersects = 2
        esriSpatialRelTouches = 4
        esriSpatialRelOverlaps = 5
        esriSpatialRelCrosses = 6
        esriSpatialRelWithin = 7
        esriSpatialRelContains = 8
    End Enum

    Public Enum rstPixelType
        PT_UNKNOWN = -1
        PT_U1 = 0
        PT_U2 = 1
        PT_U4 = 2
        PT_UCHAR = 3
        PT_CHAR = 4
        PT_USHORT = 5
        PT_SHORT = 6
        PT_ULONG = 7
        PT_LONG = 8
        PT_FLOAT = 9
        PT_DOUBLE = 10
    End Enum

    Public Interface IDataset
        ReadOnly Property Name() As String
        ReadOnly Property BrowseName() As String
        ReadOnly Property Workspace() As IWorkspace
    End Interface

    Public Interface IGeoDataset
        ReadOnly Property Extent() As IEnvelope
        ReadOnly Property SpatialReference() As ISpatialReference
    End Interface

    Public Interface IWorkspace
        ReadOnly Property PathName() As String
        ReadOnly Property DatasetNames(ByVal DatasetType As esriDatasetType) As IEnumDatasetName
    End Interface

    Public Interface IWorkspace2
        ReadOnly Property NameExists(ByVal Type As esriDatasetType, ByVal Name As String) As Boolean
    End Interface

    Public Interface IFeatureWorkspace
        Function OpenFeatureClass(ByVal Name As String) As IFeatureClass
        Function CreateFeatureClass(ByVal Name As String, ByVal Fields As IFields, ByVal CLSID As UID, ByVal EXTCLSID As UID, _
                                    ByVal FeatureType As esriFeatureType, ByVal ShapeFieldName As String, ByVal ConfigKeyword As String) As IFeatureClass
    End Interface

    Public Interface IFeatureWorkspaceManage
        Function CanDelete(ByVal aName As IName) As Boolean
        Sub DeleteByName(ByVal aName As IDatasetName)
    End Interface

    Public Interface IWorkspaceFactory
        Function OpenFromFile(ByVal fileName As String, ByVal hWnd As Integer) As IWorkspace
        Function Open(ByVal ConnectionProperties As IPropertySet, ByVal hWnd As Integer) As IWorkspace
    End Interface

    Public Interface IWorkspaceFactory2
        Inherits IWorkspaceFactory
    End Interface

    Public Interface IWorkspaceName
        Property ConnectionProperties() As IPropertySet
        Property WorkspaceFactoryProgID() As String
        ReadOnly Property WorkspaceFactory() As IWorkspaceFactory
    End Interface

    Public Interface IDatasetName
        ReadOnly Property Name() As String
        ReadOnly Property Type() As esriDatasetType
    End Interface

    Public Interface IEnumDatasetName
        Function [Next]() As IDatasetName
        Sub Reset()
    End Interface

    Public Interface IGeometryDef
        ReadOnly Property GeometryType() As esriGeometryType
        ReadOnly Property HasZ() As Boolean
        ReadOnly Property HasM() As Boolean
        ReadOnly Property SpatialReference() As ISpatialReference
    End Interface

    Public Interface IGeometryDefEdit
        WriteOnly Property GeometryType_2() As esriGeometryType
        WriteOnly Property HasZ_2() As Boolean
        WriteOnly Property HasM_2() As Boolean
        WriteOnly Property SpatialReference_2() As ISpatialReference
    End Interface

    Public Interface IField
        ReadOnly Property Name() As String
        ReadOnly Property Type() As esriFieldType
        ReadOnly Property Length() As Integer
        ReadOnly Property Scale() As Integer
        ReadOnly Property GeometryDef() As IGeometryDef
    End Interface

    Public Interface IFieldEdit
        ''' <summary>
        ''' Name can be both read and set here. ArcObjects sets a field's name through Name_2 and
        ''' reads it through IField.Name.
        ''' </summary>
        Property Name() As String
        WriteOnly Property Type_2() As esriFieldType
        WriteOnly Property Length_2() As Integer
        WriteOnly Property Scale_2() As Integer
        WriteOnly Property GeometryDef_2() As IGeometryDef
    End Interface

    Public Interface IFields
        ReadOnly Property FieldCount() As Integer
        ReadOnly Property Field(ByVal Index As Integer) As IField
        Function FindField(ByVal Name As String) As Integer
    End Interface

    Public Interface IFieldsEdit
        ''' <summary>
        ''' FieldCount can be set here. ArcObjects sets the field count through FieldCount_2.
        ''' </summary>
        Property FieldCount() As Integer
        Property Field(ByVal Index As Integer) As IField
        Sub AddField(ByVal Field As IField)
    End Interface

    Public Interface IFieldChecker
        WriteOnly Property ValidateWorkspace() As IWorkspace
        Function ValidateTableName(ByVal TableName As String, ByRef fixedName As String) As Integer
    End Interface

    Public Interface IQueryFilter
        Property WhereClause() As String
        Property OutputSpatialReference(ByVal FieldName As String) As ISpatialReference
    End Interface

    Public Interface IQueryFilter2
        Inherits IQueryFilter
    End Interface

    Public Interface ISpatialFilter
        Inherits IQueryFilter
        Property Geometry() As IGeometry
        Property GeometryField() As String
        Property SpatialRel() As esriSpatialRelEnum
    End Interface

    Public Interface IFeatureBuffer
        Property Shape() As IGeometry
        Property Value(ByVal Index As Integer) As Object
    End Interface

    Public Interface IFeature
        ReadOnly Property OID() As Integer
        Property Shape() As IGeometry
        Property Value(ByVal Index As Integer) As Object
    End Interface

    Public Interface IFeatureCursor
        Function NextFeature() As IFeature
        Function InsertFeature(ByVal buffer As IFeatureBuffer) As Object
        Sub UpdateFeature(ByVal [Object] As IFeature)
        Sub Flush()
    End Interface

    Public Interface IFeatureClass
        ReadOnly Property AliasName() As String
        ReadOnly Property Fields() As IFields
        Function FindField(ByVal Name As String) As Integer
        ReadOnly Property ShapeType() As esriGeometryType
        ReadOnly Property ShapeFieldName() As String
        ReadOnly Property FeatureType() As esriFeatureType
        ReadOnly Property FeatureCount(ByVal QueryFilter As IQueryFilter) As Integer
        Function Search(ByVal filter As IQueryFilter, ByVal Recycling As Boolean) As IFeatureCursor
        Function Insert(ByVal useBuffering As Boolean) As IFeatureCursor
        Function Update(ByVal filter As IQueryFilter, ByVal Recycling As Boolean) As IFeatureCursor
        Function CreateFeatureBuffer() As IFeatureBuffer
        Sub AddField(ByVal Field As IField)
    End Interface

    Public Interface ISelectionSet
        ReadOnly Property Count() As Integer
    End Interface

    Public Interface IPnt
        Property X() As Double
        Property Y() As Double
        Sub SetCoords(ByVal X As Double, ByVal Y As Double)
    End Interface

    Public Interface IPixelBlock
        ReadOnly Property Width() As Integer
        ReadOnly Property Height() As Integer
        Function GetVal(ByVal plane As Integer, ByVal X As Integer, ByVal Y As Integer) As Object
    End Interface

    Public Interface IRaster
        Function CreatePixelBlock(ByVal Size As IPnt) As IPixelBlock
        Sub Read(ByVal tlc As IPnt, ByVal block As IPixelBlock)
    End Interface

    Public Interface IRasterDataset
    End Interface

    Public Interface IRasterDataset2
        Inherits IRasterDataset
        Function CreateFullRaster() As IRaster
    End Interface

    Public Interface IRasterWorkspace
        Function OpenRasterDataset(ByVal Name As String) As IRasterDataset
    End Interface

    Public Interface IRasterWorkspace2
        Inherits IRasterWorkspace
        Function CreateRasterDataset(ByVal Name As String, ByVal Format As String, ByVal Origin As IPoint, ByVal ColumnCount As Integer, _
                                     ByVal RowCount As Integer, ByVal cellsizeX As Double, ByVal cellsizeY As Double, ByVal NumBands As Integer, _
                                     ByVal PixelType As rstPixelType, ByVal SpatialReference As ISpatialReference, ByVal Permanent As Boolean) As IRasterDataset
    End Interface

    Public Interface ITin
    End Interface

    Public Interface ITinWorkspace
        ReadOnly Property IsTin(ByVal Name As String) As Boolean
        Function OpenTin(ByVal Name As String) As ITin
    End Interface

    Public Enum esriGPMessageType
        esriGPMessageTypeEmpty = 0
        esriGPMessageTypeInformative = 4
        esriGPMessageTypeWarning = 50
        esriGPMessageTypeError = 100
    End Enum

    ''' <summary>A geoprocessing value (a parameter's content).</summary>
    Public Interface IGPValue
        Function IsEmpty() As Boolean
        Function GetAsText() As String
    End Interface

    ''' <summary>The data type of a geoprocessing parameter.</summary>
    Public Interface IGPDataType
        ReadOnly Property Name() As String
        ReadOnly Property DisplayName() As String
    End Interface

    Public Interface IGPMessage
        ReadOnly Property Type() As esriGPMessageType
        ReadOnly Property ErrorCode() As Integer
        ReadOnly Property Description() As String
        Function IsError() As Boolean
    End Interface

    Public Interface IGPMessages
        ReadOnly Property Count() As Integer
        Function GetMessage(ByVal index As Integer) As IGPMessage
        Sub AddError(ByVal errorCode As Integer, ByVal description As String)
    End Interface
End Namespace
