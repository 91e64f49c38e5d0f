Namespace App.Support
''' <summary>Where the extension is installed: InstallInfo.Info.DirectoryPath.</summary>
    Friend Class InstallInfo
        Private Shared ReadOnly s_info As New InstallInfo

        Public Shared ReadOnly Property Info() As InstallInfo
            Get
                Return s_info
            End Get
        End Property

        ''' <summary>The folder of the extension's assembly, with a trailing separator.</summary>
        Public ReadOnly Property DirectoryPath() As String
            Get
                Return IO.Path.GetDirectoryName(GetType(InstallInfo).Assembly.Location) & IO.Path.DirectorySeparatorChar
            End Get
        End Property
    End Class
End Namespace
