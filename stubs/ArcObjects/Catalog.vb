' Stands in for the host's API (ArcObjects): ESRI.ArcGIS.Catalog interfaces.
Imports ESRI.ArcGIS.esriSystem

Namespace ESRI.ArcGIS.Catalog

    ''' <summary>
    ''' Declares the catalog object, enumeration, filter and catalog interfaces as member lists with
    ''' no behaviour.
    ''' </summary>
    Public Interface IGxObject
        ReadOnly Property FullName() As String
        ReadOnly Property Name() As String
        ReadOnly Property Category() As String
        ReadOnly Property ClassID() As UID
        ReadOnly Property IsValid() As Boolean
        ReadOnly Property InternalObjectName() As IName
    End Interface

    Public Interface IEnumGxObject
        Sub Reset()
        Function [Next]() As IGxObject
    End Interface

    Public Interface IGxObjectFilter
        ReadOnly Property Name() As String
    End Interface

    Public Interface IGxObjectFilterCollection
        Sub AddFilter(ByVal filter As IGxObjectFilter, ByVal defaultFilter As Boolean)
    End Interface

    Public Interface IGxCatalog
        ReadOnly Property SelectedObject() As IGxObject
    End Interface
End Namespace
