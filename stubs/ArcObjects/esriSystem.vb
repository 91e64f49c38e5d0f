' Stands in for the host's API (ArcObjects): ESRI.ArcGIS.esriSystem, interfaces and the small
' classes behind them.
Namespace ESRI.ArcGIS.esriSystem

    ''' <summary>
    ''' This stub's IUID has only Value and Generate; the ArcObjects interface also carries SubType.
    ''' </summary>
    Public Interface IUID
        Property Value() As Object
        Sub Generate()
    End Interface

    ''' <summary>A class or interface identifier, "{...}" text.</summary>
    Public Class UID
        Implements IUID
        Private m_value As Object
        Public Property Value() As Object Implements IUID.Value
            Get
                Return m_value
            End Get
            Set(ByVal v As Object)
                m_value = v
            End Set
        End Property
        Public Sub Generate() Implements IUID.Generate
            m_value = "{" & Guid.NewGuid().ToString().ToUpperInvariant() & "}"
        End Sub
    End Class

    Public Enum esriUnits
        esriUnknownUnits = 0
        esriInches = 1
        esriPoints = 2
        esriFeet = 3
        esriYards = 4
        esriMiles = 5
        esriNauticalMiles = 6
        esriMillimeters = 7
        esriCentimeters = 8
        esriMeters = 9
        esriKilometers = 10
        esriDecimalDegrees = 11
        esriDecimeters = 12
    End Enum

    Public Interface IUnitConverter
        Function ConvertUnits(ByVal dValue As Double, ByVal inUnits As esriUnits, ByVal outUnits As esriUnits) As Double
    End Interface

    Public Interface IName
    End Interface

    Public Interface IClone
        Function Clone() As IClone
    End Interface

    ''' <summary>
    ''' Only SetProperty and GetProperty are here; the ArcObjects IPropertySet also has Count,
    ''' GetProperties, SetProperties and RemoveProperty.
    ''' </summary>
    Public Interface IPropertySet
        Sub SetProperty(ByVal name As String, ByVal value As Object)
        Function GetProperty(ByVal name As String) As Object
    End Interface

    Public Class PropertySet
        Implements IPropertySet
        Private ReadOnly m_values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Public Sub SetProperty(ByVal name As String, ByVal value As Object) Implements IPropertySet.SetProperty
            m_values(name) = value
        End Sub
        Public Function GetProperty(ByVal name As String) As Object Implements IPropertySet.GetProperty
            Dim v As Object = Nothing
            m_values.TryGetValue(name, v)
            Return v
        End Function
    End Class

    Public Interface ITrackCancel
        Property CheckTime() As Integer
        Function [Continue]() As Boolean
        Sub Cancel()
    End Interface

    Public Interface IStepProgressor
        Property MinRange() As Integer
        Property MaxRange() As Integer
        Property StepValue() As Integer
        Property Position() As Integer
        Property Message() As String
        Sub [Step]()
    End Interface

    ''' <summary>A list of objects (geoprocessing parameters and values).</summary>
    Public Interface IArray
        ReadOnly Property Count() As Integer
        ReadOnly Property Element(ByVal index As Integer) As Object
        Sub Add(ByVal unk As Object)
    End Interface
End Namespace
