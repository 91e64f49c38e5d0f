Namespace App.Support
Partial Module CoreHolder
    ''' <summary>The core object the Build TIN wizard makes when first opened.</summary>
    Public gETWorld As ETS41_101.ETS_Core
End Module
End Namespace
