Namespace App.Support
''' <summary>
''' Constants of the profile output.
''' </summary>
Module ET_Constants
    ''' <summary>The name of every element the layout drawing adds to its group.</summary>
    Public Const strDefaultGraphicElementName As String = "ETSProfileGraphic"
    ''' <summary>Number format of scales and axis labels; CDbl reads it back.</summary>
    Public Const sDblFormat As String = "0.##"
    ''' <summary>
    ''' The display type of the profile window that shows sight-line zones. It must equal
    ''' GlobalStrings.g_fprofile_strDisplayType_3D, the type the visibility tools open it with.
    ''' </summary>
    Public Const strChartArea As String = "3D"
End Module
End Namespace
