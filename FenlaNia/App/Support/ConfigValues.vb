Imports Microsoft.Win32

Namespace App.Support
''' <summary>
''' Registry reads, and the licence digit arrays that the wizards' licence gate adds up. Nothing in
''' this program fills the arrays with licence digits: they hold zeros, so the gate stays shut.
''' </summary>
Module ConfigValues

    Public LicenseModules(9) As Integer
    Public LicenseCodes(9) As Integer
    Public db(9) As Integer
    Public intSettings(9) As Integer
    Public CheckDigits(9) As Integer

    ''' <summary>
    ''' The registry value as text, or sDefault when the key or value is missing. lHive is the Win32
    ''' handle value of the hive: -2147483646 HKEY_LOCAL_MACHINE, -2147483647 HKEY_CURRENT_USER.
    ''' </summary>
    Public Function bGetRegValue(ByVal lHive As Integer, ByVal sSubKey As String, ByVal sValueName As String, ByVal sDefault As String) As String
        Try
            Dim root As RegistryKey = HiveKey(lHive)
            If root Is Nothing Then Return sDefault
            Using key As RegistryKey = root.OpenSubKey(sSubKey, False)
                If key Is Nothing Then Return sDefault
                Dim v As Object = key.GetValue(sValueName)
                If v Is Nothing Then Return sDefault
                Return CStr(v)
            End Using
        Catch
            Return sDefault
        End Try
    End Function

    Friend Function HiveKey(ByVal lHive As Integer) As RegistryKey
        Select Case lHive
            Case RegistryHive.LocalMachine
                Return Registry.LocalMachine
            Case RegistryHive.CurrentUser
                Return Registry.CurrentUser
            Case Else
                Return Nothing
        End Select
    End Function
End Module
End Namespace
