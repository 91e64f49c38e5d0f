Namespace ETS41_101
''' <summary>
''' The product's computing core (own code): slope, aspect and Z characteristics of TIN surfaces
''' and 3D lines. Each part of this class holds the members one tool calls.
''' </summary>
Partial Public Class ETS_Core
End Class

Public Class ETS_CoreClass
    Inherits ETS_Core
End Class
End Namespace
