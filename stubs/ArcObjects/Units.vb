' Stands in for the host's API (ArcObjects): the unit converter, between the linear units of
' esriUnits (a point is 1/72 inch).
Namespace ESRI.ArcGIS.esriSystem

    Public Class UnitConverterClass
        Implements IUnitConverter

        Private Shared Function MetersPer(ByVal u As esriUnits) As Double
            Select Case u
                Case esriUnits.esriInches : Return 0.0254
                Case esriUnits.esriPoints : Return 0.0254 / 72
                Case esriUnits.esriFeet : Return 0.3048
                Case esriUnits.esriYards : Return 0.9144
                Case esriUnits.esriMiles : Return 1609.344
                Case esriUnits.esriNauticalMiles : Return 1852
                Case esriUnits.esriMillimeters : Return 0.001
                Case esriUnits.esriCentimeters : Return 0.01
                Case esriUnits.esriMeters : Return 1
                Case esriUnits.esriKilometers : Return 1000
                Case esriUnits.esriDecimeters : Return 0.1
            End Select
            Throw New ArgumentException("Not a linear unit: " & u.ToString())
        End Function

        Public Function ConvertUnits(ByVal dValue As Double, ByVal inUnits As esriUnits, ByVal outUnits As esriUnits) As Double Implements IUnitConverter.ConvertUnits
            If inUnits = outUnits Then Return dValue
            Return dValue * MetersPer(inUnits) / MetersPer(outUnits)
        End Function
    End Class
End Namespace
