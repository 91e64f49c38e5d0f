Namespace App.Support
''' <summary>The licence gate's fail handler of the Modify TIN wizard.</summary>
Partial Module GeoHelpers

    ''' <summary>Tells the user that the tool (the form title) is not licensed; always False.</summary>
    Public Function ET_BlackMagic0(ByVal sTitle As String) As Boolean
        Return CheckValidLicense(sTitle)
    End Function
End Module
End Namespace
