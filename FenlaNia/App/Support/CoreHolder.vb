Namespace App.Support
''' <summary>State shared by the commands, tools and forms.</summary>
Partial Module CoreHolder

    ''' <summary>The surface layer chosen in the ETSCommand combo; the sight-line tools need one.</summary>
    Public g_strActiveLayer As String = String.Empty
End Module
End Namespace
