Imports System.Reflection
Imports System.Windows.Forms

' WinForms under Mono takes one thread at a time, and the tests share the host's application
' (ETHelperFunctions.m_App) and the settings: test classes must not run at once.
<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs code that may show modal dialogs (message boxes, result boxes) and closes each one as it
''' appears, recording "title: text" for the test to check.
''' </summary>
Public Class Dialogs
    Public Shared Function Dismissing(action As Action) As List(Of String)
        Dim seen As New List(Of String)
        Using t As New Threading.Timer(Sub(o)
                                           For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                               Try
                                                   If f.Modal Then f.BeginInvoke(Sub() Close(f, seen))
                                               Catch
                                               End Try
                                           Next
                                       End Sub, Nothing, 100, 100)
            action()
        End Using
        Return seen
    End Function

    Private Shared Sub Close(f As Form, seen As List(Of String))
        If f.IsDisposed OrElse Not f.Visible Then Return
        Dim text = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)?.GetValue(f)
        If text Is Nothing Then text = String.Join(" ", f.Controls.Cast(Of Control)().Select(Function(c) c.Text))
        SyncLock seen
            seen.Add(f.Text & ": " & CStr(text))
        End SyncLock
        f.Close()
    End Sub
End Class
