Namespace App.Support
''' <summary>
''' Texts and addresses shared by the helpers, the commands and the installer. The workspace kinds
''' are the ones ET_GetWSType (ET_Utilities) hands out, so both classifications agree.
''' </summary>
Partial Module ET_Constants

    Public ReadOnly Property visibleText_FileGDB() As String
        Get
            Return ResourceStrings.uj(2700)
        End Get
    End Property
    Public ReadOnly Property visibleText_PerGDB() As String
        Get
            Return ResourceStrings.uj(2792)
        End Get
    End Property
    Public ReadOnly Property visibleText_SDE() As String
        Get
            Return ResourceStrings.uj(34800)
        End Get
    End Property
    Public ReadOnly Property visibleText_INVALID() As String
        Get
            Return ResourceStrings.uj(5167)
        End Get
    End Property

    Public Const visibleText_FileGDB_ReadOnly As String = "The selected location is read-only. Please choose a location you can write to."
    Public Const visibleMessage_BadWorkspace As String = "The selected location is not a folder, file geodatabase or personal geodatabase that can receive the output."
    Public Const visibleMessage_UnanticipatedError As String = "Unanticipated error: "
    Public Const visibleMessage_CallingFunction As String = "Calling function: "

    ''' <summary>The help file of the tools, as HtmlHelpModule opens it.</summary>
    Public ReadOnly Property ETLHelpFile() As String
        Get
            Return InstallInfo.Info.DirectoryPath & ResourceStrings.uj(6770)
        End Get
    End Property

    ' The installer's version check.
    Public Const MAC_APP_VERSION As String = "MAC"
    Public Const ET_help_url As String = "http://www.shop.example/"
    Public Const ET_CHECKVERSION_XML_URL As String = "http://www.shop.example/checkversion.xml"
    Public Const ET_CHECKVERSION_XML_URL_MAC As String = "http://www.shop.example/checkversion_mac.xml"

    ' The profile output.
    ''' <summary>The name of every element the layout drawing adds to its group.</summary>
    Public Const strDefaultGraphicElementName As String = "ETSProfileGraphic"
    ''' <summary>Number format of scales and axis labels; CDbl reads it back.</summary>
    Public Const sDblFormat As String = "0.##"
    ''' <summary>
    ''' The display type of the profile window that shows sight-line zones. It must equal
    ''' GlobalStrings.g_fprofile_strDisplayType_3D, the type the visibility tools open it with.
    ''' </summary>
    Public Const strDisplayType3D As String = "3D"
End Module
End Namespace
