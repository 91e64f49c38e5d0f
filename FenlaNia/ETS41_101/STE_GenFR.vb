Namespace ETS41_101
''' <summary>
''' The product's core library (own code): licence calls, the finishing step of raster outputs and
''' the profile feature class. Each part of this class holds the members one tool calls.
''' </summary>
Partial Public Class STE_GenFR
End Class

Public Class STE_GenFRClass
    Inherits STE_GenFR
End Class
End Namespace
