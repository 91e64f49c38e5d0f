' Stands in for the host's API (ArcObjects): the plain geoprocessing classes a tool uses and a host
' runs it with. A host takes the tool's ParameterInfo, puts a value in each parameter
' (GPUtilities.MakeGPValueFromObject(map layer) gives a GPFeatureLayer), calls Validate and then
' Execute with a GPMessages that collects the tool's messages.
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geoprocessing

Namespace ESRI.ArcGIS.esriSystem

    ''' <summary>
    ''' Offers only Count, Element and Add; the library's array also has members such as Insert,
    ''' Remove and RemoveAll, which code built against this stub cannot call.
    ''' </summary>
    Public Class ArrayClass
        Implements IArray
        Private ReadOnly m_items As New List(Of Object)
        Public ReadOnly Property Count() As Integer Implements IArray.Count
            Get
                Return m_items.Count
            End Get
        End Property
        Public ReadOnly Property Element(ByVal index As Integer) As Object Implements IArray.Element
            Get
                Return m_items(index)
            End Get
        End Property
        Public Sub Add(ByVal unk As Object) Implements IArray.Add
            m_items.Add(unk)
        End Sub
    End Class
End Namespace

Namespace ESRI.ArcGIS.Geodatabase

    Public Class GPMessage
        Implements IGPMessage
        Private ReadOnly m_type As esriGPMessageType, m_code As Integer, m_text As String
        Public Sub New(ByVal type As esriGPMessageType, ByVal errorCode As Integer, ByVal description As String)
            m_type = type : m_code = errorCode : m_text = description
        End Sub
        Public ReadOnly Property Type() As esriGPMessageType Implements IGPMessage.Type
            Get
                Return m_type
            End Get
        End Property
        Public ReadOnly Property ErrorCode() As Integer Implements IGPMessage.ErrorCode
            Get
                Return m_code
            End Get
        End Property
        Public ReadOnly Property Description() As String Implements IGPMessage.Description
            Get
                Return m_text
            End Get
        End Property
        Public Function IsError() As Boolean Implements IGPMessage.IsError
            Return m_type = esriGPMessageType.esriGPMessageTypeError
        End Function
    End Class

    ''' <summary>The messages of one validation or run, in the order added.</summary>
    Public Class GPMessages
        Implements IGPMessages
        Private ReadOnly m_messages As New List(Of IGPMessage)
        Public ReadOnly Property Count() As Integer Implements IGPMessages.Count
            Get
                Return m_messages.Count
            End Get
        End Property
        Public Function GetMessage(ByVal index As Integer) As IGPMessage Implements IGPMessages.GetMessage
            Return m_messages(index)
        End Function
        ''' <summary>
        ''' AddError is the only public way to add a message here; the library's GPMessages also has
        ''' AddMessage and AddWarning, so a tool run against this stub can report only errors or the
        ''' empty messages that validation adds.
        ''' </summary>
        Public Sub AddError(ByVal errorCode As Integer, ByVal description As String) Implements IGPMessages.AddError
            m_messages.Add(New GPMessage(esriGPMessageType.esriGPMessageTypeError, errorCode, description))
        End Sub
        Friend Sub Add(ByVal message As IGPMessage)
            m_messages.Add(message)
        End Sub
    End Class
End Namespace

Namespace ESRI.ArcGIS.Geoprocessing

    Public Class GPParameter
        Implements IGPParameter, IGPParameterEdit
        Private m_name As String = "", m_displayName As String = "", m_enabled As Boolean = True
        Private m_dataType As IGPDataType, m_value As IGPValue
        Private m_direction As esriGPParameterDirection, m_type As esriGPParameterType
        Public Property Name() As String Implements IGPParameter.Name, IGPParameterEdit.Name
            Get
                Return m_name
            End Get
            Set(ByVal v As String)
                m_name = v
            End Set
        End Property
        Public Property DisplayName() As String Implements IGPParameter.DisplayName, IGPParameterEdit.DisplayName
            Get
                Return m_displayName
            End Get
            Set(ByVal v As String)
                m_displayName = v
            End Set
        End Property
        Public Property DataType() As IGPDataType Implements IGPParameter.DataType, IGPParameterEdit.DataType
            Get
                Return m_dataType
            End Get
            Set(ByVal v As IGPDataType)
                m_dataType = v
            End Set
        End Property
        Public Property Value() As IGPValue Implements IGPParameter.Value, IGPParameterEdit.Value
            Get
                Return m_value
            End Get
            Set(ByVal v As IGPValue)
                m_value = v
            End Set
        End Property
        Public Property Direction() As esriGPParameterDirection Implements IGPParameter.Direction, IGPParameterEdit.Direction
            Get
                Return m_direction
            End Get
            Set(ByVal v As esriGPParameterDirection)
                m_direction = v
            End Set
        End Property
        Public Property ParameterType() As esriGPParameterType Implements IGPParameter.ParameterType, IGPParameterEdit.ParameterType
            Get
                Return m_type
            End Get
            Set(ByVal v As esriGPParameterType)
                m_type = v
            End Set
        End Property
        Public Property Enabled() As Boolean Implements IGPParameter.Enabled, IGPParameterEdit.Enabled
            Get
                Return m_enabled
            End Get
            Set(ByVal v As Boolean)
                m_enabled = v
            End Set
        End Property
    End Class

    Public Class GPFeatureLayerType
        Implements IGPDataType
        Public ReadOnly Property Name() As String Implements IGPDataType.Name
            Get
                Return "GPFeatureLayerType"
            End Get
        End Property
        Public ReadOnly Property DisplayName() As String Implements IGPDataType.DisplayName
            Get
                Return "Feature Layer"
            End Get
        End Property
    End Class

    ''' <summary>A feature layer value: empty until it holds a layer of the map.</summary>
    Public Class GPFeatureLayer
        Implements IGPValue
        Private m_layer As IFeatureLayer
        Public Property Layer() As IFeatureLayer
            Get
                Return m_layer
            End Get
            Set(ByVal v As IFeatureLayer)
                m_layer = v
            End Set
        End Property
        Public Function IsEmpty() As Boolean Implements IGPValue.IsEmpty
            Return m_layer Is Nothing
        End Function
        Public Function GetAsText() As String Implements IGPValue.GetAsText
            If m_layer Is Nothing Then Return ""
            Return m_layer.Name
        End Function
    End Class

    ''' <summary>The name object of a geoprocessing tool (IGPFunction.FullName).</summary>
    Public Class GPFunctionName
        Implements esriSystem.IName
        Public Name As String = ""
    End Class

    Public Class GPUtilities
        ''' <summary>The value a parameter holds, or the value itself.</summary>
        Public Function UnpackGPValue(ByVal pValue As Object) As IGPValue
            If TypeOf pValue Is IGPParameter Then Return CType(pValue, IGPParameter).Value
            Return CType(pValue, IGPValue)
        End Function

        ''' <summary>The value that holds a map object: a GPFeatureLayer for a feature layer.</summary>
        Public Function MakeGPValueFromObject(ByVal pObject As Object) As IGPValue
            ' Only a feature layer gives a value here and any other object throws, whereas the
            ' library also makes values from other map objects such as raster layers and tables.
            If TypeOf pObject Is IFeatureLayer Then Return New GPFeatureLayer With {.Layer = CType(pObject, IFeatureLayer)}
            Throw New ArgumentException("No geoprocessing value holds a " & pObject.GetType().Name & ".")
        End Function

        ''' <summary>
        ''' One message per parameter, in the parameters' order: an error when a required input has
        ''' no value, or (checkInputExistence) when its layer's data is missing; else an empty one.
        ''' updateValues copies each value into the parameter description.
        ''' </summary>
        Public Function InternalValidate(ByVal paramInfo As esriSystem.IArray, ByVal values As esriSystem.IArray, ByVal updateValues As Boolean, _
                                         ByVal checkInputExistence As Boolean, ByVal envMgr As IGPEnvironmentManager) As IGPMessages
            ' Checks only for a missing required input value and a feature layer with no data; the
            ' library's validation also checks each value against its parameter's data type, which
            ' this loop never does.
            Dim msgs As New GPMessages
            For i As Integer = 0 To paramInfo.Count - 1
                Dim p As IGPParameter = CType(paramInfo.Element(i), IGPParameter)
                Dim v As IGPValue = Nothing
                If i < values.Count Then v = UnpackGPValue(values.Element(i))
                Dim isInput As Boolean = p.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                If isInput AndAlso p.ParameterType = esriGPParameterType.esriGPParameterTypeRequired AndAlso (v Is Nothing OrElse v.IsEmpty()) Then
                    msgs.AddError(735, p.DisplayName & ": Value is required")
                ElseIf isInput AndAlso checkInputExistence AndAlso TypeOf v Is GPFeatureLayer AndAlso Not v.IsEmpty() AndAlso Not CType(v, GPFeatureLayer).Layer.Valid Then
                    msgs.AddError(732, p.DisplayName & ": Dataset " & v.GetAsText() & " does not exist or is not supported")
                Else
                    msgs.Add(New GPMessage(esriGPMessageType.esriGPMessageTypeEmpty, 0, ""))
                End If
                If updateValues AndAlso v IsNot Nothing Then CType(p, IGPParameterEdit).Value = v
            Next
            Return msgs
        End Function
    End Class
End Namespace
