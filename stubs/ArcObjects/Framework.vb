' Stands in for the host's API (ArcObjects): ESRI.ArcGIS.Framework interfaces and enums.
Imports ESRI.ArcGIS.esriSystem

Namespace ESRI.ArcGIS.Framework

    Public Interface IDocument
    End Interface

    ''' <summary>
    ''' Declares only Document and hWnd; the host's IApplication has many more members, such as
    ''' Caption and StatusBar.
    ''' </summary>
    Public Interface IApplication
        ReadOnly Property Document() As IDocument
        ''' <summary>The handle of the host's main window.</summary>
        ReadOnly Property hWnd() As Integer
    End Interface

    Public Enum esriProgressAnimationTypes
        esriProgressSpiral = 0
        esriProgressGlobe = 1
        esriDownloadFile = 2
    End Enum

    Public Interface IProgressDialog2
        Property CancelEnabled() As Boolean
        Property Description() As String
        Property Title() As String
        Property Animation() As esriProgressAnimationTypes
        Sub ShowDialog()
        Sub HideDialog()
    End Interface

    Public Interface IProgressDialogFactory
        Function Create(ByVal trackCancel As ITrackCancel, ByVal parentWnd As Integer) As IStepProgressor
    End Interface
End Namespace
