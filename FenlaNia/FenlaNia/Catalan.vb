Namespace FenlaNia
''' <summary>
''' The extension's Catalan texts (Catalan.resx), each the word its key names; the help topic;
''' and the ProgIds of the existing commands that the menu's items name.
''' </summary>
<Global.System.Diagnostics.DebuggerNonUserCode()> _
Friend Class Catalan

    ''' <summary>
    ''' Holds the manager built on first access, and every property reads through ResourceManager,
    ''' so they all share this one instance. The null check has no lock, so two first calls at the
    ''' same time may each build one, and the later assignment stays.
    ''' </summary>
    Private Shared resourceMan As Global.System.Resources.ResourceManager

    Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
        Get
            If resourceMan Is Nothing Then
                ' The base name must equal the embedded resource name of the compiled
                ' Catalan.resx, namespace included. If it does not, GetString in every property
                ' below raises MissingManifestResourceException.
                resourceMan = New Global.System.Resources.ResourceManager("FenlaNia.Catalan", GetType(Catalan).Assembly)
            End If
            Return resourceMan
        End Get
    End Property

    ''' <summary>
    ''' Each property fetches its string on every call rather than storing it. The value therefore
    ''' follows the current UI culture at the time of the call, with fallback to the neutral
    ''' resources.
    ''' </summary>
    Friend Shared ReadOnly Property Descarrega() As String
        Get
            ' A key absent from the resources gives Nothing, not an error, so a misspelt key shows
            ' up only as a missing text.
            Return ResourceManager.GetString("Descarrega")
        End Get
    End Property

    ''' <summary>
    ''' Descarrega and DeCarrega differ only in letter case. Lookups are case-sensitive unless
    ''' IgnoreCase is set on the manager, which this code never does, so they are two separate
    ''' entries.
    ''' </summary>
    Friend Shared ReadOnly Property DeCarrega() As String
        Get
            Return ResourceManager.GetString("DeCarrega")
        End Get
    End Property

    Friend Shared ReadOnly Property DescarregarINSEATplus() As String
        Get
            Return ResourceManager.GetString("DescarregarINSEATplus")
        End Get
    End Property

    Friend Shared ReadOnly Property Ajuda() As String
        Get
            Return ResourceManager.GetString("Ajuda")
        End Get
    End Property

    Friend Shared ReadOnly Property LOG() As String
        Get
            Return ResourceManager.GetString("LOG")
        End Get
    End Property

    Friend Shared ReadOnly Property Cataga() As String
        Get
            Return ResourceManager.GetString("Cataga")
        End Get
    End Property

    Friend Shared ReadOnly Property Calculadora_raster() As String
        Get
            Return ResourceManager.GetString("Calculadora_raster")
        End Get
    End Property

    Friend Shared ReadOnly Property Calculadora_raster_desc() As String
        Get
            Return ResourceManager.GetString("Calculadora_raster_desc")
        End Get
    End Property

    Friend Shared ReadOnly Property EnviaComanda() As String
        Get
            Return ResourceManager.GetString("EnviaComanda")
        End Get
    End Property

    Friend Shared ReadOnly Property ETS() As String
        Get
            Return ResourceManager.GetString("ETS")
        End Get
    End Property

    ''' <summary>
    ''' Keys are strings typed into each getter, so renaming an entry in the .resx needs the
    ''' matching string here changed too; the compiler checks neither.
    ''' </summary>
    Friend Shared ReadOnly Property ETS_Ajuda() As String
        Get
            Return ResourceManager.GetString("ETS_Ajuda")
        End Get
    End Property

    Friend Shared ReadOnly Property ETS_log() As String
        Get
            Return ResourceManager.GetString("ETS_log")
        End Get
    End Property

    Friend Shared ReadOnly Property FenlaNia_Cataga() As String
        Get
            Return ResourceManager.GetString("FenlaNia_Cataga")
        End Get
    End Property

    Friend Shared ReadOnly Property ETS_Calculadora() As String
        Get
            Return ResourceManager.GetString("ETS_Calculadora")
        End Get
    End Property

    Friend Shared ReadOnly Property ETS_descarrega_help() As String
        Get
            Return ResourceManager.GetString("ETS_descarrega_help")
        End Get
    End Property

    Friend Shared ReadOnly Property ETS_MenuAjuda() As String
        Get
            Return ResourceManager.GetString("ETS_MenuAjuda")
        End Get
    End Property

    Friend Shared ReadOnly Property ETS_Envia() As String
        Get
            Return ResourceManager.GetString("ETS_Envia")
        End Get
    End Property

    Friend Shared ReadOnly Property ETS_Can() As String
        Get
            Return ResourceManager.GetString("ETS_Can")
        End Get
    End Property

    ''' <summary>
    ''' ETS_var and ETS_varia, like ETS_Can and ETS_Canviar, are distinct keys despite sharing a
    ''' prefix, because GetString matches whole keys only.
    ''' </summary>
    Friend Shared ReadOnly Property ETS_var() As String
        Get
            Return ResourceManager.GetString("ETS_var")
        End Get
    End Property

    Friend Shared ReadOnly Property ETS_Canviar() As String
        Get
            Return ResourceManager.GetString("ETS_Canviar")
        End Get
    End Property

    Friend Shared ReadOnly Property ETS_varia() As String
        Get
            Return ResourceManager.GetString("ETS_varia")
        End Get
    End Property

    Friend Shared ReadOnly Property ETS_esborra() As String
        Get
            Return ResourceManager.GetString("ETS_esborra")
        End Get
    End Property

    Friend Shared ReadOnly Property ETS_Sobre() As String
        Get
            Return ResourceManager.GetString("ETS_Sobre")
        End Get
    End Property

    Friend Shared ReadOnly Property ETS_caption() As String
        Get
            Return ResourceManager.GetString("ETS_caption")
        End Get
    End Property

    ''' <summary>
    ''' ETS_caption and ETS_Name are looked up the same way, and nothing here supplies a default
    ''' when the entry is absent.
    ''' </summary>
    Friend Shared ReadOnly Property ETS_Name() As String
        Get
            Return ResourceManager.GetString("ETS_Name")
        End Get
    End Property
End Class
End Namespace
