Namespace App.Support
Partial Module CoreHolder
    ''' <summary>The shared core library object (licence calls, raster finishing), made when first needed.</summary>
    Public gv As ETS41_101.STE_GenFR
    ''' <summary>The computing core of the TIN wizards, made when first needed.</summary>
    Public gWizardCore As ETS41_101.ETS_Core
    Public g_pETS As ETS41_101.ETS_Core
End Module
End Namespace
