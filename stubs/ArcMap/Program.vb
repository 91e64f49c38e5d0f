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
        Application.Run(form)
    End Sub
End Module
