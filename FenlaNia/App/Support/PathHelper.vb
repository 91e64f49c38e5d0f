Imports Microsoft.Win32

Namespace App.Support
''' <summary>
''' The licence key and trial date kept in the registry, the 3.0 settings file, and the folder for
''' temporary rasters. Nothing in this program stores a key or a trial date.
''' </summary>
Module PathHelper

    Friend Const RegistryPath As String = "Software\FenlaNia"

    ''' <summary>The licence key stored in the registry (machine first, then user), "" where none is.</summary>
    Public Function MiraClaus() As String
        Dim sKey As String = ConfigValues.bGetRegValue(-2147483646, RegistryPath, "LicenseKey", "")
        If sKey = "" Then sKey = ConfigValues.bGetRegValue(-2147483647, RegistryPath, "LicenseKey", "")
        Return sKey.Trim()
    End Function

    ''' <summary>True only while the trial end date stored in the user's registry lies ahead.</summary>
    Public Function CheckTime() As Boolean
        Dim dEnd As Date
        Dim sEnd As String = ConfigValues.bGetRegValue(-2147483647, RegistryPath, "TrialEnd", "")
        If Not Date.TryParse(sEnd, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, dEnd) Then Return False
        Return dEnd > Now
    End Function

    ''' <summary>The file holding the 3.0 settings; transfer20to30 copies nothing once it exists.</summary>
    Friend ReadOnly Property Settings30Path() As String
        Get
            Return IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "MilaTro", "ETS")
        End Get
    End Property

    ''' <summary>
    ''' Writes the settings migrated from 2.0 (connections, in and out values) as the 3.0 settings
    ''' file, one "name=value" line each. Returns False when the file cannot be written.
    ''' </summary>
    Public Function bWriteSettings30(ByVal sConnections As String, ByVal sInValued As String, ByVal sOutValued As String) As Boolean
        Try
            IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(Settings30Path))
            IO.File.WriteAllLines(Settings30Path, New String() {"Connections=" & sConnections, "InValued=" & sInValued, "OutValued=" & sOutValued})
            Return True
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The folder for temporary rasters (created when missing): the working folder chosen in the
    ''' settings dialog, else FenlaNia in the system's temporary folder.
    ''' </summary>
    Public Function ETG_GetDir() As String
        Dim sDir As String = ConfigValues.bGetRegValue(RegistryHive.CurrentUser, RegistryPath, "TempFolder", "")
        If sDir = "" Then sDir = IO.Path.Combine(IO.Path.GetTempPath(), "FenlaNia")
        IO.Directory.CreateDirectory(sDir)
        Return sDir
    End Function

    ''' <summary>
    ''' Stores a value under the program's key in the user's registry (the working folder, the
    ''' surface data path). Returns False when it cannot be written.
    ''' </summary>
    Public Function bSetUserValue(ByVal sValueName As String, ByVal sValue As String) As Boolean
        Try
            Using key As RegistryKey = Registry.CurrentUser.CreateSubKey(RegistryPath)
                key.SetValue(sValueName, sValue)
            End Using
            Return True
        Catch
            Return False
        End Try
    End Function
End Module
End Namespace
