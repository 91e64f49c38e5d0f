Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geoprocessing

Namespace App.Support
''' <summary>
''' The names of the product's geoprocessing tools, hidden behind numbers. They are not decoded
''' here: each name is a placeholder made from its own key.
''' </summary>
Module ComponentNames

    ''' <summary>The tool's name object (IGPFunction.FullName).</summary>
    Public Function dw(ByVal id As Integer) As IName
        Return New GPFunctionName With {.Name = "dw" & id}
    End Function
End Module
End Namespace
