Imports System.IO
Imports System.Windows.Forms
Imports App.Support
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports FenlaNia
Imports Microsoft.Win32
Imports Xunit

''' <summary>The licence calls refuse; the log and settings dialogs do their work.</summary>
Public Class DialogCommandTests

    <Fact>
    Public Sub LicenceChecksRefuse()
        ' No key and no trial stored: the settings command stays disabled.
        Dim cmd As New ETSCommandAlternative
        ' Dismissing closes each modal dialog as it appears and returns one "title: text" entry
        ' per dialog, so an empty list means OnCreate showed nothing.
        Assert.Empty(Dialogs.Dismissing(Sub() cmd.OnCreate(New MxApplication)))
        Assert.False(cmd.Enabled)

        ' The geoprocessing tool is not licensed, and releasing the licence reports an error.
        Dim tool As New LORBEVANReleaseLicense
        Assert.False(tool.IsLicensed())
        Dim msgs As New GPMessages
        tool.Execute(tool.ParameterInfo, New ESRI.ArcGIS.Display.CancelTracker, Nothing, msgs)
        ' Assert.Single fails unless exactly one message was written, and that one message must be
        ' an error.
        Assert.True(Assert.Single(Enumerable.Range(0, msgs.Count).Select(Function(i) msgs.GetMessage(i))).IsError())
    End Sub

    <Fact>
    Public Sub LogDialogShowsAndClearsTheLog()
        ' The GUID makes the entry unique, so finding it later can only come from this run's
        ' write.
        Dim entry = "entry " & Guid.NewGuid().ToString("N")
        ' The log's text is kept for the Finally block; with no log file it is empty, and
        ' restoring it then leaves an empty file behind.
        Dim saved = If(File.Exists(LogWriter.LogFilePath), File.ReadAllText(LogWriter.LogFilePath), "")
        Try
            LogWriter.ET_WriteLogEntry(entry, "DialogCommandTests", False)
            ' OnClick shows the log in one modal dialog, which is closed here, and that dialog's
            ' text must hold the entry.
            Assert.Contains(entry, Assert.Single(Dialogs.Dismissing(Sub() Call New ETSLog().OnClick())))
            Using f As New LogDialog
                ' PerformClick raises Click only on a button that can be selected, so the form is
                ' shown first.
                f.Show()
                f.btnClear.PerformClick()
                Assert.Equal("", f.txtLog.Text)
            End Using
            ' Clearing must empty the log file too, not only the text box.
            Assert.DoesNotContain(entry, File.ReadAllText(LogWriter.LogFilePath))
        Finally
            File.WriteAllText(LogWriter.LogFilePath, saved)
        End Try
    End Sub

    <Fact>
    Public Sub SettingsDialogSavesWhatItEdits()
        Dim s = Global.My.Settings
        Dim saved = (s.SampleDistance, s.TinUseSample, s.helpDisplay)
        Dim folder = Path.Combine(Path.GetTempPath(), "wf" & Guid.NewGuid().ToString("N"))
        Try
            Using f As New frmETSettings
                f.Show()
                f.txtSampleDistance.Text = "25"
                ' Negating the saved values makes each check see a change, whatever the settings
                ' held before.
                f.chkTinUseSample.Checked = Not saved.TinUseSample
                f.chkHelpDisplay.Checked = Not saved.helpDisplay
                f.txtTempFolder.Text = folder
                f.btnOK.PerformClick()
                Assert.Equal(DialogResult.OK, f.DialogResult)
            End Using
            ' Reload reads the stored settings again, so the checks prove that OK saved them
            ' rather than only setting them in memory.
            s.Reload()
            Assert.Equal((25.0, Not saved.TinUseSample, Not saved.helpDisplay), (s.SampleDistance, s.TinUseSample, s.helpDisplay))
            Assert.Equal(folder, PathHelper.ETG_GetDir())
        Finally
            s.SampleDistance = saved.SampleDistance : s.TinUseSample = saved.TinUseSample : s.helpDisplay = saved.helpDisplay
            s.Save()
            Using k = Registry.CurrentUser.CreateSubKey(PathHelper.RegistryPath)
                k.DeleteValue("TempFolder", False)
            End Using
            If Directory.Exists(folder) Then Directory.Delete(folder)
        End Try
    End Sub
End Class
