' Opens a topic of the installed compiled HTML help file by calling HtmlHelpA in hhctrl.ocx with
' the display-topic command.
Namespace App.Support
Module HtmlHelpModule
    Private sHelpFile As String
    Private returnValue As Integer
    Const HH_DISPLAY_TOPIC As Int32 = &H0 ': Display a topic of the help file
    Const HH_SET_WIN_TYPE As Int32 = &H4
    Const HH_GET_WIN_TYPE As Int32 = &H5
    Const HH_GET_WIN_HANDLE As Int32 = &H6
    Const HH_DISPLAY_TEXT_POPUP As Int32 = &HE
    Const HH_HELP_CONTEXT As Int32 = &HF
    Const HH_TP_HELP_CONTEXTMENU As Int32 = &H10
    Const HH_TP_HELP_WM_HELP As Int32 = &H11
    Private Declare Function HtmlHelpA Lib "hhctrl.ocx" (ByVal hwndCaller As Int32, ByVal pszFile As String, ByVal uCommand As Int32, ByVal dwData As String) As Int32

    Sub ET_ShowHelp(ByVal hwndCaller As Integer, ByRef sTopic As String)
        ' The install directory and the resource suffix are joined with no separator added, so the
        ' suffix must supply any path separator.
        sHelpFile = InstallInfo.Info.DirectoryPath + ResourceStrings.uj(6770)

        returnValue = HtmlHelpA(hwndCaller, sHelpFile, HH_DISPLAY_TOPIC, sTopic)

    End Sub
End Module
End Namespace
