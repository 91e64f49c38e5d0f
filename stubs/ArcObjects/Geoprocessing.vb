' Stands in for the host's API (ArcObjects): ESRI.ArcGIS.Geoprocessing interfaces and enums, through
' which a host lists a geoprocessing tool's parameters, validates and runs it.
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase

Namespace ESRI.ArcGIS.Geoprocessing

    Public Enum esriGPParameterDirection
        esriGPParameterDirectionInput = 0
        esriGPParameterDirectionOutput = 1
    End Enum

    Public Enum esriGPParameterType
        esriGPParameterTypeRequired = 0
        esriGPParameterTypeOptional = 1
        esriGPParameterTypeDerived = 2
    End Enum

    ''' <summary>The host's environment settings, handed to a tool as they are.</summary>
    Public Interface IGPEnvironmentManager
    End Interface

    Public Interface IGPParameter
        ReadOnly Property Name() As String
        ReadOnly Property DisplayName() As String
        ReadOnly Property DataType() As IGPDataType
        ReadOnly Property Value() As IGPValue
        ReadOnly Property Direction() As esriGPParameterDirection
        ReadOnly Property ParameterType() As esriGPParameterType
        ReadOnly Property Enabled() As Boolean
    End Interface

    Public Interface IGPParameterEdit
        Property Name() As String
        Property DisplayName() As String
        Property DataType() As IGPDataType
        Property Value() As IGPValue
        Property Direction() As esriGPParameterDirection
        Property ParameterType() As esriGPParameterType
        Property Enabled() As Boolean
    End Interface

    ''' <summary>A geoprocessing tool: the host reads its parameters, validates and executes it.</summary>
    Public Interface IGPFunction
        ReadOnly Property Name() As String
        ReadOnly Property DisplayName() As String
        ReadOnly Property FullName() As IName
        ReadOnly Property HelpContext() As Integer
        ReadOnly Property HelpFile() As String
        ReadOnly Property MetadataFile() As String
        ReadOnly Property DialogCLSID() As UID
        ReadOnly Property ParameterInfo() As IArray
        Function GetRenderer(ByVal pParam As IGPParameter) As Object
        Function IsLicensed() As Boolean
        Function Validate(ByVal paramvalues As IArray, ByVal updateValues As Boolean, ByVal envMgr As IGPEnvironmentManager) As IGPMessages
        Sub Execute(ByVal paramvalues As IArray, ByVal trackcancel As ITrackCancel, ByVal envMgr As IGPEnvironmentManager, ByVal message As IGPMessages)
    End Interface
End Namespace
