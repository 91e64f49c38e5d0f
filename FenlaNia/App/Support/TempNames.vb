Namespace App.Support
''' <summary>Unique names for temporary datasets.</summary>
Module TempNames

    ''' <summary>
    ''' sPrefix, "t" and eight hex digits, with sExt as the extension ("IMG" gives ".img"); no
    ''' extension for "" or "GRID", whose names stay short enough for a GRID.
    ''' </summary>
    Public Function ETG_GetTempRasterName(ByVal sExt As String, ByVal sPrefix As String) As String
        Dim sName As String = sPrefix & "t" & Guid.NewGuid().ToString("N").Substring(0, 8)
        If sExt = "" OrElse UCase(sExt) = "GRID" Then Return sName
        Return sName & "." & LCase(sExt)
    End Function
End Module
End Namespace
