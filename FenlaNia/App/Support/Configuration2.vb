Namespace App.Support
''' <summary>
''' The user settings of the chart and profile code: the project's own My.Settings.
''' </summary>
Module Configuration2

    Public ReadOnly Property Settings() As Global.My.MySettings
        Get
            Return Global.My.Settings
        End Get
    End Property
End Module
End Namespace
