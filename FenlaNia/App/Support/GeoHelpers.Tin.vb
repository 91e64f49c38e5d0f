Namespace App.Support
''' <summary>The licence gate's fail handlers of the Build TIN and PolygonZ to TIN wizards.</summary>
Partial Module GeoHelpers

    Public Const sNotLicensedMsg As String = "This tool is not licensed. No output was created."

    ''' <summary>Tells the user that the tool (the form title) is not licensed; always False.</summary>
    Public Function CheckValidLicense(ByVal sTitle As String) As Boolean
        MsgBox(sNotLicensedMsg, MsgBoxStyle.Critical, sTitle)
        Return False
    End Function

    ''' <summary>Tells the user that the tool (the form title) is not licensed; always False.</summary>
    Public Function cn(ByVal sTitle As String) As Boolean
        Return CheckValidLicense(sTitle)
    End Function
End Module
End Namespace
