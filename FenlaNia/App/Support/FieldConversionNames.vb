Imports System.Collections.Generic
Imports ESRI.ArcGIS.Geodatabase

Namespace App.Support
''' <summary>Field names that fit the output's format.</summary>
Partial Module FieldConversion

    ''' <summary>
    ''' For an output in dBASE form (sOutFName ending in .shp or .dbf), the new names of the fields
    ''' whose names are longer than dBASE's 10 characters, by field index: cut to 10, or to 8 and a
    ''' number where the cut name is taken. bTrunc is True when any name changed.
    ''' </summary>
    Public Function ET_DefineFieldsNameDic(ByVal sOutFName As String, ByVal pFields As IFields, ByRef bTrunc As Boolean) As Dictionary(Of Integer, String)
        Dim dNames As New Dictionary(Of Integer, String)
        Dim sExt As String = LCase(IO.Path.GetExtension(If(sOutFName, "")))
        bTrunc = False
        If sExt <> ".shp" AndAlso sExt <> ".dbf" Then Return dNames

        Dim used As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        For i As Integer = 0 To pFields.FieldCount - 1
            If Len(pFields.Field(i).Name) <= 10 Then used.Add(pFields.Field(i).Name)
        Next
        For i As Integer = 0 To pFields.FieldCount - 1
            Dim sName As String = pFields.Field(i).Name
            If Len(sName) > 10 Then
                Dim sNew As String = Left(sName, 10)
                Dim n As Integer = 1
                While used.Contains(sNew) AndAlso n < 99
                    sNew = Left(sName, 8) & n
                    n += 1
                End While
                used.Add(sNew)
                dNames(i) = sNew
            End If
        Next
        bTrunc = dNames.Count > 0
        Return dNames
    End Function
End Module
End Namespace
