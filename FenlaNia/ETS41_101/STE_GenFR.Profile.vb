Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Namespace ETS41_101
Partial Public Class STE_GenFR

    ''' <summary>
    ''' A new, empty polyline feature class sName for the profile drawn on the map, with the text
    ''' field Cmpnt_Typ (which part of the drawing a line is), in the focus map's spatial reference.
    ''' It is a shapefile (sType "ESRI Shapefile", the one kind callers ask for) in the working folder
    ''' (App.Support.PathHelper.ETG_GetDir); an existing class of that name is an error.
    ''' </summary>
    Public Function PE_CreateProfileFClass(ByVal sName As String, ByVal sType As String, ByVal pApp As IApplication) As IFeatureClass
        Dim pMap = CType(pApp.Document, IMxDocument).FocusMap
        Dim pGeomDef As IGeometryDefEdit = New GeometryDef
        pGeomDef.GeometryType_2 = esriGeometryType.esriGeometryPolyline
        pGeomDef.SpatialReference_2 = pMap.SpatialReference
        Dim pShape As IFieldEdit = New Field
        pShape.Name = "Shape"
        pShape.Type_2 = esriFieldType.esriFieldTypeGeometry
        pShape.GeometryDef_2 = pGeomDef
        Dim pType As IFieldEdit = New Field
        pType.Name = "Cmpnt_Typ"
        pType.Type_2 = esriFieldType.esriFieldTypeString
        pType.Length_2 = 50
        Dim pFields As IFieldsEdit = New Fields
        pFields.AddField(pShape)
        pFields.AddField(pType)
        Dim pWS As IFeatureWorkspace = New ShapefileWorkspaceFactory().OpenFromFile(App.Support.PathHelper.ETG_GetDir(), 0)
        Return pWS.CreateFeatureClass(sName, pFields, Nothing, Nothing, esriFeatureType.esriFTSimple, "Shape", "")
    End Function
End Class
End Namespace
