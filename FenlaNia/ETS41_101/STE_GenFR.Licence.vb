Namespace ETS41_101
''' <summary>
''' The licence calls of the core library. They ask the licence server, and there is none here:
''' both always refuse.
''' </summary>
Partial Public Class STE_GenFR

    ''' <summary>True when the licence file holds a valid licence. Always False here.</summary>
    Public Function IsLicensed(ByRef sUnlockInfo As String, ByRef sErrorMessage As String) As Boolean
        sErrorMessage = "No licence server is available."
        Return False
    End Function

    ''' <summary>True when the floating licence was handed back to the server. Always False here.</summary>
    Public Function ETFReleaseLicense() As Boolean
        Return False
    End Function
End Class
End Namespace
