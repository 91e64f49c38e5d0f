Namespace FenlaNia
''' <summary>
''' Button images and map cursors (EmbeddedResources.resx). The art is missing: each image is a
''' blank 16x16 bitmap and each cursor a blank 32x32 .cur file.
''' </summary>
<Global.System.Diagnostics.DebuggerNonUserCode()> _
Friend Class EmbeddedResources

    ''' <summary>
    ''' Built on first access by ResourceManager and then reused by every getter below.
    ''' </summary>
    Private Shared resourceMan As Global.System.Resources.ResourceManager

    Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
        Get
            If resourceMan Is Nothing Then
                ' The manager looks up resources under the base name FenlaNia.EmbeddedResources in
                ' this class's own assembly, so the embedded resource name must match that string
                ' exactly.
                resourceMan = New Global.System.Resources.ResourceManager("FenlaNia.EmbeddedResources", GetType(EmbeddedResources).Assembly)
            End If
            Return resourceMan
        End Get
    End Property

    Friend Shared ReadOnly Property ETS_Icon_16_16() As Global.System.Drawing.Bitmap
        Get
            ' Each getter looks up its own key; GetObject returns Nothing for a missing key, which
            ' CType passes through as Nothing, while a stored object of another type raises
            ' InvalidCastException.
            Return CType(ResourceManager.GetObject("ETS_Icon_16_16"), Global.System.Drawing.Bitmap)
        End Get
    End Property

    Friend Shared ReadOnly Property calc4() As Global.System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("calc4"), Global.System.Drawing.Bitmap)
        End Get
    End Property

    Friend Shared ReadOnly Property draw_VisTool() As Global.System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("draw_VisTool"), Global.System.Drawing.Bitmap)
        End Get
    End Property

    Friend Shared ReadOnly Property visObserver() As Global.System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("visObserver"), Global.System.Drawing.Bitmap)
        End Get
    End Property

    ''' <summary>
    ''' Cursors come back as raw .cur file bytes, not Cursor objects, so a caller must wrap them in
    ''' a stream before building a Cursor.
    ''' </summary>
    Friend Shared ReadOnly Property cursorProfile() As Byte()
        Get
            Return CType(ResourceManager.GetObject("cursorProfile"), Byte())
        End Get
    End Property

    Friend Shared ReadOnly Property cursorObserver() As Byte()
        Get
            Return CType(ResourceManager.GetObject("cursorObserver"), Byte())
        End Get
    End Property
End Class
End Namespace
