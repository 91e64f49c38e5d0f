' Stands in for the host's API (ArcObjects): ESRI.ArcGIS.CatalogUI interfaces.
Imports ESRI.ArcGIS.Catalog

Namespace ESRI.ArcGIS.CatalogUI

    ''' <summary>
    ''' Declares the catalog dialog's settings and its modal open and save calls, with no behaviour.
    ''' </summary>
    Public Interface IGxDialog
        Property ObjectFilter() As IGxObjectFilter
        Property Title() As String
        Property AllowMultiSelect() As Boolean
        Property Name() As String
        ReadOnly Property FinalLocation() As IGxObject
        ReadOnly Property InternalCatalog() As IGxCatalog
        Function DoModalSave(ByVal parentWindow As Integer) As Boolean
        Function DoModalOpen(ByVal parentWindow As Integer, ByRef Selection As IEnumGxObject) As Boolean
    End Interface
End Namespace
