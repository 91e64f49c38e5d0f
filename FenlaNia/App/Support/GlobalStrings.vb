Namespace App.Support
''' <summary>
''' The texts of the sight-line tools: captions and names, log titles, messages, the tags of the
''' start and end markers and the display type of their profile window.
''' </summary>
Module GlobalStrings

    Public Const ET_CommandCategory As String = "FenlaNia Surface Tools"
    Public Const seVisibility_Line_Caption As String = "Sight Line"
    Public Const seVisibility_Line As String = "FenlaNia_SightLine"
    Public Const seSetVisibilityObserver_Caption As String = "Set Sight Line Observer"
    Public Const seVisibilityObserver As String = "FenlaNia_SightLineObserver"

    ' Log titles: where an error was caught.
    Public Const ModuleTitle As String = "ETS_DrawVisLine"
    Public Const seVisibility_Line_OnCreate As String = "ETS_DrawVisLine.OnCreate"
    Public Const seVisibility_Line_OnClick As String = "ETS_DrawVisLine.OnClick"
    Public Const seVisibility_Line_OnMouseDown As String = "ETS_DrawVisLine.OnMouseDown"
    Public Const seVisibility_Line_OnMouseMove As String = "ETS_DrawVisLine.OnMouseMove"
    Public Const seVisibility_Line_OnMouseUp As String = "ETS_DrawVisLine.OnMouseUp"
    Public Const seVisibility_Line_PointDeleted As String = "ETS_DrawVisLine.ElementDeleted"
    Public Const seVisibility_Line_PointChanged As String = "ETS_DrawVisLine.ElementUpdated"
    Public Const seVisibility_Line_DrawProfile As String = "ETS_DrawVisLine.ET_DrawProfile"
    Public Const seVisibility_Observer_NewClass As String = "ETS_DrawVisObserver.New"
    Public Const seVisibility_Observer_OnCreate As String = "ETS_DrawVisObserver.OnCreate"
    Public Const seVisibility_Observer_OnClick As String = "ETS_DrawVisObserver.OnClick"
    Public Const seVisibility_Observer_OnMouseDown As String = "ETS_DrawVisObserver.OnMouseDown"

    Public Const msg_error As String = "An error occurred: "
    Public Const ET_InvalidResolutionString As String = "There is no surface here: choose a surface layer in the layer list and place the point on it."

    ''' <summary>Custom properties of the observer and target markers on the map.</summary>
    Public Const embStartPointCustomProperty As String = "ETS_SightLineObserver"
    Public Const embEndPointCustomProperty As String = "ETS_SightLineTarget"

    ''' <summary>The profile window's display type that shows sight-line zones (ET_Constants.strDisplayType3D).</summary>
    Public Const g_fprofile_strDisplayType_3D As String = ET_Constants.strDisplayType3D
End Module
End Namespace
