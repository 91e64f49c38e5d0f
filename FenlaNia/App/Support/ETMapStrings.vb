Namespace App.Support
''' <summary>The texts of the Build TIN wizard, looked up with ET_GetMapString.</summary>
Public Enum ETMapStrings
    ''' <summary>
    ''' Members take the values 0 to 21 in order of declaration. ET_GetMapString matches them by
    ''' member, so a new member needs its own Case, or the lookup hands back the member's name.
    ''' </summary>
    lyrPointLinePolygon
    info_UnprojectedLeftOut
    info_NoPolygonLayers
    HelpString_BuildTinReadme
    help_HelpDocument
    info_ConfirmCancel
    m_AppName
    logS_Start
    logS_Exit
    logS_Complete
    info_ToGridWorkspaceLocRO
    warningS_None
    info_ErrorPartial
    warning_SaveFCFail
    info_SharingViolation
    info_CreateLayerFirst
    title_ExportSelectTinWorkspace
    title_ExportSelectFeatureClass
    info_None
    info_shp_Polygon
    info_shp_Poly
    info_linear
End Enum

Module MapStrings

    ''' <summary>The caption of the tools' message boxes.</summary>
    Public Const m_AppName As String = "FenlaNia"

    ''' <summary>
    ''' The text of one entry. lyrPointLinePolygon is the ET_GetProjectedFL key listing point, line and
    ''' polygon layers (the sources of a TIN); info_shp_Polygon/Poly are ET_GetShapeType's polygon
    ''' name; info_None is the Z-field entry meaning the shape's own Z.
    ''' </summary>
    Public Function ET_GetMapString(ByVal sKey As ETMapStrings) As String
        ' Each Case returns at once, so at most one text is produced and nothing after the Select
        ' runs for a matched key.
        Select Case sKey
            Case ETMapStrings.lyrPointLinePolygon : Return "esriGeometryLine"
            Case ETMapStrings.info_UnprojectedLeftOut : Return "At least one layer without a projected coordinate system was left out of the list."
            Case ETMapStrings.info_NoPolygonLayers : Return "There is no point, line or polygon layer with a projected coordinate system in the map."
            Case ETMapStrings.HelpString_BuildTinReadme
                Return "Pick a layer and the output: a TIN folder, or a PolygonZ ET TIN (one triangle per feature). " & _
                       "Heights: the shape's Z (None) or a numeric field. PolygonZ: one node per pixel of the pixel " & _
                       "resolution; triangles with a side longer than the edge length are left out."
            Case ETMapStrings.help_HelpDocument : Return "ESRI/index.html#surface_creation_wizard.htm"
            Case ETMapStrings.info_ConfirmCancel : Return "Do you want to close the wizard?"
            ' The bare m_AppName here is the module's constant, not the enum member, so this key
            ' gives the same caption the message boxes use.
            Case ETMapStrings.m_AppName : Return m_AppName
            Case ETMapStrings.logS_Start : Return "Enter Build TIN Wizard"
            Case ETMapStrings.logS_Exit : Return "Exit Build TIN Wizard"
            Case ETMapStrings.logS_Complete : Return "The surface was created."
            Case ETMapStrings.info_ToGridWorkspaceLocRO : Return "The output folder is read-only. Please choose another location."
            Case ETMapStrings.warningS_None : Return "No warnings."
            Case ETMapStrings.info_ErrorPartial : Return "The output could not be created."
            ' This text ends in a space and the next one starts with a colon, so each is a
            ' fragment for other text to be joined to.
            Case ETMapStrings.warning_SaveFCFail : Return "Cannot replace "
            Case ETMapStrings.info_SharingViolation : Return ": it is in use."
            Case ETMapStrings.info_CreateLayerFirst : Return "Select a layer first."
            Case ETMapStrings.title_ExportSelectTinWorkspace : Return "Specify the folder and name of the new TIN"
            Case ETMapStrings.title_ExportSelectFeatureClass : Return "Specify the PolygonZ feature class to create"
            Case ETMapStrings.info_None : Return "None"
            ' Both keys give the same text, so a caller comparing against either key's text sees
            ' one polygon name.
            Case ETMapStrings.info_shp_Polygon, ETMapStrings.info_shp_Poly : Return "Polygon"
            Case ETMapStrings.info_linear : Return "Linear"
        End Select
        ' Every member has a Case above, so this runs only for an integer cast to the enum with no
        ' matching member. For example, CType(99, ETMapStrings) gives "99".
        Return sKey.ToString()
    End Function
End Module
End Namespace
