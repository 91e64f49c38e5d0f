Imports System.Runtime.InteropServices
Imports System.Xml
Imports ESRI.ArcGIS
Imports ESRI.ArcGIS.ADF
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.Geometry
Imports LORVEVO_101
Imports App.Support


Namespace FenlaNia
''' <summary>
''' Geoprocessing tool with one required layer input. Execute does not read the parameter values, so
''' the input only has to pass validation.
''' </summary>
Public Class LORBEVANReleaseLicense
    Implements IGPFunction

#Region "Member Variables"

    Private gpValueLayer As ESRI.ArcGIS.Geodatabase.IGPValue
    Private m_gpParams As esriSystem.IArray
    Private m_Utilities As GPUtilities
    Private m_gpSTEGenFR As STE_GenFR

#End Region
    Public Sub New()
        m_Utilities = New GPUtilities()
    End Sub


#Region "IGPFunction Members"

    Public ReadOnly Property DisplayName() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DisplayName
        Get
            Return "释放密匙"
        End Get
    End Property

    Public ReadOnly Property FullName() As ESRI.ArcGIS.esriSystem.IName Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.FullName
        Get
            Dim functionIndex As Integer = 68
            Return CType(ComponentNames.dw(functionIndex), ESRI.ArcGIS.esriSystem.IName)
        End Get
    End Property

    Public ReadOnly Property HelpContext() As Integer Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpContext
        Get
            'Return the help topic ID in the compiled help file.
            Return 2050
        End Get
    End Property

    Public ReadOnly Property HelpFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpFile
        Get
            'Return the help file name, with the path if not installed into the system directory.
            Return InstallInfo.Info.DirectoryPath & "WELMELOR_CH.chm"
        End Get
    End Property

    Public ReadOnly Property MetadataFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.MetadataFile
        Get
            'Return the metadata file name in the form <function_toolname>.xml
            Return "LORBEVANReleaseLicense.xml"
        End Get
    End Property

    Public ReadOnly Property Name() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Name
        Get
            'Return the toolname with no spaces.
            Return "ETReleaseLicense"
        End Get
    End Property

    Public ReadOnly Property DialogCLSID() As ESRI.ArcGIS.esriSystem.UID Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DialogCLSID
        Get
            'Return nothing if UI is not implemented for this function.
            Return Nothing

        End Get
    End Property

    Public Function GetRenderer(ByVal pParam As ESRI.ArcGIS.Geoprocessing.IGPParameter) As Object Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.GetRenderer
        'Providing a renderer only makes sense if the data is being drawn
        Return Nothing
    End Function

    'The following code will check out the extension license. It will be called when the tool is open in the dialog, and when the tool is executed. 
    Public Function IsLicensed() As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.IsLicensed

        Dim strErrorMessage As String = String.Empty
        Dim strUnlockInfo As String = String.Empty
        Dim blnRes As Boolean

        Try
            ' Each call replaces m_gpSTEGenFR with a new instance. Any exception is reported as
            ' unlicensed instead of being raised to the framework.
            m_gpSTEGenFR = New STE_GenFR
            blnRes = m_gpSTEGenFR.IsLicensed(strUnlockInfo, strErrorMessage)
            ' A False result falls through to the final Return False.
            If blnRes = False Then

            Else
                Return True
            End If
        Catch
            Return False
        End Try
        Return False
    End Function

    Public ReadOnly Property ParameterInfo() As ESRI.ArcGIS.esriSystem.IArray Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.ParameterInfo
        Get
            ' Any failure while building the parameters returns Nothing instead of raising.
            Try
                Dim SourceInfo As esriSystem.IArray = New esriSystem.ArrayClass
                Dim gpParamDrawSurface As IGPParameterEdit = New GPParameter
                With gpParamDrawSurface
                    'Set the data type 
                    .DataType = New GPFeatureLayerType

                    'Set the value object to a new instance of the default data type 
                    .Value = New GPFeatureLayer

                    'Define other parameter properties
                    .Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                    .DisplayName = "要释放的项目"
                    .Name = "ProjectName"
                    .Enabled = True
                    ' Because the parameter is required, a layer must be supplied before the tool
                    ' can run.
                    .ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                    ' This is element 0, the index Validate uses to match it with paramvalues.
                    SourceInfo.Add(gpParamDrawSurface)
                End With
                Return SourceInfo
            Catch
                Return Nothing
            End Try
        End Get
    End Property

    'This is called when the values are submitted and internally validated.
    Public Function Validate(ByVal paramvalues As esriSystem.IArray, ByVal updateValues As Boolean, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager) As ESRI.ArcGIS.Geodatabase.IGPMessages Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Validate

        Dim i As Integer
        Dim count As Integer
        Dim gpMsgs As IGPMessages = New GPMessages
        Dim gpMSg As IGPMessage
        Dim FeatureClass As IFeatureClass = Nothing

        Dim gpParam, gpParamSpwCode As IGPParameter
        Dim strErrorMessage As String = String.Empty
        Try
            ' The parameter array is built once and cached, so later validations reuse the same
            ' objects.
            If m_gpParams Is Nothing Then
                m_gpParams = Me.ParameterInfo
            Else
            End If
            ' The returned messages are indexed like the parameters, which is why GetMessage(i)
            ' below lines up with parameter i.
            gpMsgs = m_Utilities.InternalValidate(m_gpParams, paramvalues, updateValues, True, envMgr)
            count = m_gpParams.Count - 1
            ' This assumes paramvalues has at least as many elements as m_gpParams. A shorter
            ' array throws, and the Catch reports it as an error.
            For i = 0 To count
                gpParam = CType(m_gpParams.Element(i), IGPParameter)
                gpParamSpwCode = CType(paramvalues.Element(i), IGPParameter)
                ' The field keeps only the value of the last parameter once the loop ends.
                gpValueLayer = m_Utilities.UnpackGPValue(gpParamSpwCode)
                'Get the last message for this parameter.
                gpMSg = gpMsgs.GetMessage(i)

                If gpValueLayer.IsEmpty = False Then
                    If i = 0 Then
                    End If

                End If
            Next i
            Return gpMsgs
        Catch
            ' Messages already gathered by InternalValidate are kept, and this error is added to
            ' them.
            gpMsgs.AddError(2, "An unexpected error has occurred. " & Err.Description & ".")
            Return gpMsgs
        End Try
    End Function

    'This is what is executed to release the license. 
    Public Sub Execute(ByVal paramvalues As esriSystem.IArray, ByVal trackcancel As esriSystem.ITrackCancel, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager, ByVal message As ESRI.ArcGIS.Geodatabase.IGPMessages) Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Execute
        Dim intSuccess As Boolean
        Dim FeatureClass As IFeatureClass = Nothing
        Try
            ' A fresh instance is created here, so Execute does not depend on IsLicensed having
            ' run first.
            Me.m_gpSTEGenFR = New STE_GenFR
            Dim strErrorMessage As String = String.Empty
            intSuccess = m_gpSTEGenFR.ETFReleaseLicense()
            ' Only a False result adds an error. Success adds no message.
            If intSuccess = True Then
            Else
                message.AddError(2, "There is an error licensing this extension. " & strErrorMessage)
                Return
            End If

        Catch
            ' Exceptions become a tool error message instead of propagating. Err.Description
            ' carries the exception text.
            message.AddError(2, "发生了一个错误. " & Err.Description)
        End Try
    End Sub

#End Region

End Class
End Namespace
