' A plain stand-in for the host program (ArcMap): starts the main window with the files named on
' the command line as its layers (shapefiles, ASCII grids, TIN folders; the last one named on top).
Friend Module Program
    <STAThread()> _
    Public Sub Main(ByVal args As String())
        Application.EnableVisualStyles()
        Application.SetUnhandledExceptionMode(UnhandledExceptionMode.CatchException)
        Dim form As New MainForm(args)
        ' Exceptions from the extension's own event handlers (its windows) are reported, not fatal.
        AddHandler Application.ThreadException, Sub(s, e) form.Report("Error: " & Extension.Describe(e.Exception))
        Application.AddMessageFilter(New KeyExceptionFilter With {.Main = form})
        Application.Run(form)
    End Sub
End Module

''' <summary>
''' Mono pre-processes keys (a dialog key pressing a button) outside the handling that sends a
''' click's exception to Application.ThreadException, so one raised there ends the window's loop.
''' This filter pre-processes the keys of the other windows itself and reports what they raise.
''' </summary>
Friend Class KeyExceptionFilter
    Implements IMessageFilter
    Public Main As MainForm

    Public Function PreFilterMessage(ByRef m As Message) As Boolean Implements IMessageFilter.PreFilterMessage
        ' WM_KEYDOWN, WM_CHAR, WM_SYSKEYDOWN, WM_SYSCHAR
        If Not {&H100, &H102, &H104, &H106}.Contains(m.Msg) Then Return False
        Dim c = Control.FromHandle(m.HWnd)
        If c Is Nothing OrElse Not TypeOf c.TopLevelControl Is Form OrElse c.TopLevelControl Is Main Then Return False
        Try
            Return c.PreProcessControlMessage(m) = PreProcessControlState.MessageProcessed
        Catch ex As Exception
            Main.Report("Error: " & Extension.Describe(ex))
            Return True
        End Try
    End Function
End Class
