' Stands in for the host's API (ArcObjects): the OLE type library's stdole.IUnknown, the type the
' extension gives to raster pixel caches.
Namespace stdole
    Public Interface IUnknown
    End Interface
End Namespace
