Namespace App.Support
''' <summary>
''' The product's texts are hidden behind numbers. They are not decoded here: each lookup returns
''' a placeholder made from its own key, so two lookups of one key agree.
''' </summary>
Module ResourceStrings

    Public Function uj(ByVal id As Integer) As String
        Return "uj" & id
    End Function

    Public Function GetString(ByVal id As Integer) As String
        Return "gs" & id
    End Function

    Public Function GetThemeString(ByVal id As Integer) As String
        Return "ts" & id
    End Function
End Module
End Namespace
