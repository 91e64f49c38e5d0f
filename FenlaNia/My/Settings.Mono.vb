Imports System.Configuration

Namespace My
''' <summary>
''' Mono writes roaming user settings to the roaming folder but reads them from the local one, so
''' what My.Settings.Save() stored never came back. Under Mono the settings are kept in the local
''' user file; on Windows nothing changes.
''' </summary>
<SettingsProvider(GetType(MySettingsProvider))> _
Partial Friend NotInheritable Class MySettings
End Class

Friend Class MySettingsProvider
    Inherits LocalFileSettingsProvider

    Private Shared ReadOnly s_mono As Boolean = Type.GetType("Mono.Runtime") IsNot Nothing

    Public Overrides Function GetPropertyValues(ByVal context As SettingsContext, ByVal properties As SettingsPropertyCollection) As SettingsPropertyValueCollection
        For Each p As SettingsProperty In properties
            NotRoaming(p)
        Next
        Return MyBase.GetPropertyValues(context, properties)
    End Function

    Public Overrides Sub SetPropertyValues(ByVal context As SettingsContext, ByVal values As SettingsPropertyValueCollection)
        For Each v As SettingsPropertyValue In values
            NotRoaming(v.Property)
            ' Mono writes a value that was never read as empty: reading it first keeps its default.
            If s_mono Then v.PropertyValue = v.PropertyValue
        Next
        MyBase.SetPropertyValues(context, values)
    End Sub

    Private Shared Sub NotRoaming(ByVal p As SettingsProperty)
        If s_mono Then p.Attributes.Remove(GetType(SettingsManageabilityAttribute))
    End Sub
End Class
End Namespace
