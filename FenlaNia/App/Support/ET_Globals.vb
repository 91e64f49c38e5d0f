Namespace App.Support
''' <summary>
''' Texts and keys of the TIN slope and aspect wizard. g_feature3D is the surface key of
''' ET_GfenlaNiaLayers that lists TIN layers and ET TIN layers; g_TIN and g_ETSFC are what
''' ET_SurfaceLayerType returns for a TIN layer and for an ET TIN (PolygonZ) layer.
''' </summary>
Module ET_Globals

    Public Const g_feature3D As String = "TIN"
    Public Const g_TIN As String = "TIN"
    Public Const g_ETSFC As String = "TIN "

    Public Const g_error3D As String = "No TIN surface result: the map holds no TIN or ET TIN layer, or the surface could not be processed."
    Public Const g_help_TinSlope As String = "Classifies the slope of each triangle of a TIN surface and writes the triangles as polygons with their slope class."
    Public Const g_help_TinAspect As String = "Classifies the aspect (the direction each triangle of a TIN surface faces) and writes the triangles as polygons with their aspect class."
    Public Const g_help3DTinSlope As String = "TinSlope.htm"
    Public Const g_help3DTinAspect As String = "TinAspect.htm"
    Public Const g_csFileExists As String = "The output feature class "
    Public Const g_csUseAnother As String = " could not be replaced. Please choose another name."
    ''' <summary>Handed to the core with each run; the core's surface members do not use it.</summary>
    Public g_outFilePaths As String = String.Empty
    Public Const g_strStart As String = "Start"
    Public Const g_csExec3Derr As String = "The operation failed."
    Public Const g_sDash As String = "----------------------------------------"
    Public Const g_strQAok As String = "The operation completed successfully."
    Public Const g_Space As String = " "

    Public Const g_strCancel As String = "Do you want to cancel?"
    Public Const g_csCancel As String = "Cancel"
    Public Const g_strLoad As String = "Exit: the tool is not licensed."
    Public Const g_requireOutLayer As String = "Please select a surface layer first."
    Public Const g_csResultFC As String = "Output feature class"
    Public Const g_chooseBreakFile As String = "Class break file"
End Module
End Namespace
