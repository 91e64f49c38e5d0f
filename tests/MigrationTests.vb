Imports System.IO
Imports App.Support
Imports Microsoft.Win32
Imports Xunit

''' <summary>The 2.0 settings in the registry are copied to the 3.0 settings once.</summary>
Public Class MigrationTests
    <Fact>
    Public Sub Transfer20To30CopiesTheRegistryValuesOnce()
        Dim target = PathHelper.Settings30Path
        ' The current settings file is kept so the Finally block can put it back; Nothing marks
        ' that there was none.
        Dim saved As Byte() = If(File.Exists(target), File.ReadAllBytes(target), Nothing)
        Try
            ' Deleting it means the transfer starts with no target file.
            If saved IsNot Nothing Then File.Delete(target)
            Using k = Registry.CurrentUser.CreateSubKey("Software\FenlaNia\Connections")
                k.SetValue("0", "server1")
            End Using
            Using k = Registry.CurrentUser.CreateSubKey("Software\FenlaNia")
                k.SetValue("InValued", "in1")
                k.SetValue("OutValued", "out1")
            End Using
            GeoHelpers.transfer20to30()
            ' Each registry value becomes a key=value line, with the Connections entry first.
            Assert.Equal({"Connections=server1", "InValued=in1", "OutValued=out1"}, File.ReadAllLines(target))

            Using k = Registry.CurrentUser.CreateSubKey("Software\FenlaNia")
                k.SetValue("InValued", "in2")
            End Using
            ' A second run keeps the first copy: the changed value in2 does not reach the file.
            GeoHelpers.transfer20to30()
            Assert.Equal("InValued=in1", File.ReadAllLines(target)(1))
        Finally
            ' This removes the whole Software\FenlaNia tree, including any values it held before
            ' the test; False ignores a missing key.
            Registry.CurrentUser.DeleteSubKeyTree("Software\FenlaNia", False)
            If saved IsNot Nothing Then File.WriteAllBytes(target, saved) Else If File.Exists(target) Then File.Delete(target)
        End Try
    End Sub
End Class
