Namespace App.Support
''' <summary>
''' The tool log: one line per entry, appended to a text file in the user's application data.
''' </summary>
Module LogWriter

    Public ReadOnly Property LogFilePath() As String
        Get
            Return IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "FenlaNia", "FenlaNia.log")
        End Get
    End Property

    ''' <summary>
    ''' Appends the message under the title (the calling routine or form). Returns False when the
    ''' log cannot be written.
    ''' </summary>
    Public Function ET_WriteLogEntry(ByVal sMessage As String, ByVal sTitle As String, ByVal bInfo As Boolean) As Boolean
        Try
            IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(LogFilePath))
            IO.File.AppendAllText(LogFilePath, Now.ToString("yyyy-MM-dd HH:mm:ss") & vbTab & sTitle & vbTab & _
                                  Replace(Replace(sMessage, vbCrLf, " "), vbLf, " ") & Environment.NewLine)
            Return True
        Catch
            Return False
        End Try
    End Function
End Module
End Namespace
