' Builds new field collections for copying a feature class's attribute schema into another
' workspace: one keeps every field, the other drops raster, blob, GUID and GlobalID fields and
' fits names to ten characters. Both first ask ET_DefineFieldsNameDic for an index-to-name map.
' They then clone each field, rename the clone and record each old-to-new name pair in the
' caller's dictionary, so that later row copying can find the matching output field. Errors are
' logged and yield Nothing.
Imports System.Data.OleDb
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports ESRI.ArcGIS.ADF
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.System
Imports ESRI.ArcGIS.esriSystem
Imports System.Collections.Generic
Imports parserClass.exprParser
Imports ESRI.ArcGIS.AnalysisTools
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.GeoAnalyst
Imports ESRI.ArcGIS.DataManagementTools

Namespace App.Support
Partial Module FieldConversion

#Region "pgdb to dbf"

    Public Function ET_WSNameAsString(ByVal pFC As IFeatureClass) As String

        Try
            Dim pDataSet As IDataset
            ' Assigning to IDataset queries the feature class for that interface; any failure here
            ' or below is caught.
            pDataSet = pFC

            Dim pWorkspace As IWorkspace
            pWorkspace = pDataSet.Workspace
            Return pWorkspace.PathName
        Catch
            ' Every failure returns an empty string, so callers cannot tell a failed lookup from
            ' an empty path.
            Return ""
        End Try


    End Function


    ''' <summary>
    ''' Output keeps the same number and order of fields as the input; only names may change.
    ''' </summary>
    Public Function ET_ConvertToPGDBFields(ByVal pFields As IFields, ByRef fieldDic As Dictionary(Of String, String), ByVal sOutFName As String) As IFields

        Dim bTrunc As Boolean = False

        Try
            Dim dFNameDic As Dictionary(Of Integer, String) = ET_DefineFieldsNameDic(sOutFName, pFields, bTrunc)

            Dim pRetFields As IFields = New Fields
            Dim pRetFieldsEdit As IFieldsEdit
            pRetFieldsEdit = pRetFields
            ' Sizing the output to the input count lets each clone go into the same slot index as
            ' its source field.
            pRetFieldsEdit.FieldCount = pFields.FieldCount

            Dim fieldNameList As New List(Of String)

            Dim iCount As Integer
            Dim pField As IField
            Dim sTrunFName As String
            For iCount = 0 To pFields.FieldCount - 1
                pField = pFields.Field(iCount)

                Dim sOldFName As String = pField.Name
                Dim sNewFName As String

                ' The index map is consulted only when bTrunc is True after ET_DefineFieldsNameDic
                ' returns; fields absent from the map keep their original name.
                If bTrunc Then
                    If dFNameDic.ContainsKey(iCount) Then
                        sNewFName = dFNameDic(iCount)
                    Else
                        sNewFName = sOldFName
                    End If
                Else
                    sNewFName = sOldFName
                End If

                sTrunFName = sNewFName
                ' Colons become underscores, so "A:B" is written as "A_B".
                If InStr(sTrunFName, ":") <> 0 Then
                    sTrunFName = Replace(sTrunFName, ":", "_")
                End If
                If Not fieldNameList.Contains(sTrunFName) Then
                    fieldNameList.Add(sTrunFName)
                End If

                ' fieldDic is ByRef and may already hold entries; an existing key keeps its
                ' earlier mapping rather than being overwritten.
                If Not fieldDic.ContainsKey(sOldFName) Then
                    fieldDic.Add(sOldFName, sTrunFName)
                End If


                Dim pClone As IClone
                Dim pNewClone As IField

                ' Cloning keeps the source field's type and other properties and leaves the input
                ' collection untouched; only the clone's name is changed.
                pClone = pField
                pNewClone = pClone.Clone

                Dim pNewFieldEdit As IFieldEdit
                pNewFieldEdit = pNewClone
                pNewFieldEdit.Name = sTrunFName

                pRetFieldsEdit.Field(iCount) = pNewClone

            Next


            Dim pUID As New UID
            pUID.Generate()


            Return pRetFields

        Catch ex As Exception
            ' Err.Description is logged with the version string, and the caller receives Nothing
            ' instead of an exception.
            ET_WriteLogEntry(Err.Description & ET_GetVerString(), "ET_ConvertToDbfFields", False)
            Return Nothing
        End Try

    End Function


    ''' <summary>
    ''' Output omits field types that cannot be stored this way, so output positions can differ from
    ''' input positions.
    ''' </summary>
    Public Function ET_ConvertToDbfFields(ByVal pFields As IFields, ByRef fieldDic As Dictionary(Of String, String), ByVal sOutFName As String) As IFields

        Dim bTrunc As Boolean = False

        Try
            Dim dFNameDic As Dictionary(Of Integer, String) = ET_DefineFieldsNameDic(sOutFName, pFields, bTrunc)

            Dim pRetFields As IFields = New Fields
            Dim pRetFieldsEdit As IFieldsEdit
            pRetFieldsEdit = pRetFields


            Dim iOutFieldCount As Integer = 0

            ' First pass counts the kept fields, because FieldCount must be set before any slot is
            ' assigned.
            For i As Integer = 0 To pFields.FieldCount - 1
                Dim ipField As IField = pFields.Field(i)
                If Not (ipField.Type = esriFieldType.esriFieldTypeRaster Or ipField.Type = esriFieldType.esriFieldTypeBlob Or ipField.Type = esriFieldType.esriFieldTypeGUID Or ipField.Type = esriFieldType.esriFieldTypeGlobalID) Then
                    iOutFieldCount += 1
                End If
            Next
            pRetFieldsEdit.FieldCount = iOutFieldCount
            Dim fieldNameList As New List(Of String)

            Dim iCount As Integer
            Dim pField As IField
            Dim sTrunFName As String
            ' j tracks the next output slot separately from iCount, since skipped fields leave no
            ' gap in the output.
            Dim j As Integer = 0
            For iCount = 0 To pFields.FieldCount - 1
                pField = pFields.Field(iCount)
                If Not (pField.Type = esriFieldType.esriFieldTypeRaster Or pField.Type = esriFieldType.esriFieldTypeBlob Or pField.Type = esriFieldType.esriFieldTypeGUID Or pField.Type = esriFieldType.esriFieldTypeGlobalID) Then

                    Dim sOldFName As String = pField.Name
                    Dim sNewFName As String

                    If bTrunc Then
                        If dFNameDic.ContainsKey(iCount) Then
                            sNewFName = dFNameDic(iCount)
                        Else
                            sNewFName = sOldFName
                        End If
                    Else
                        sNewFName = sOldFName
                    End If

                    ' Names longer than ten characters are cut to ten, for example "ELEVATION_M"
                    ' becomes "ELEVATION_".
                    If Len(sNewFName) > 10 Then
                        sTrunFName = Left(sNewFName, 10)

                        If InStr(sTrunFName, ":") <> 0 Then
                            sTrunFName = Replace(sTrunFName, ":", "_")
                        End If

                        If fieldNameList.Contains(sTrunFName) Then
                            Dim fieldcounter As Integer = 1
                            Do While fieldNameList.Contains(sTrunFName)
                                ' On a clash, the name becomes its first eight characters plus a
                                ' counter: a second "ELEVATION_FT" would also give "ELEVATION_",
                                ' so it becomes "ELEVATIO1", then "ELEVATIO2" if that is taken
                                ' too.
                                sTrunFName = Left(Replace(sNewFName, ":", "_"), 8) & fieldcounter
                                fieldcounter += 1
                                ' The search stops once the counter passes 98, keeping whatever
                                ' candidate was last built.
                                If fieldcounter > 98 Then
                                    Exit Do
                                End If
                            Loop
                        End If

                    Else
                        sTrunFName = sNewFName
                        If InStr(sTrunFName, ":") <> 0 Then
                            sTrunFName = Replace(sTrunFName, ":", "_")
                        End If
                        ' Short names are also checked against earlier output names and get the
                        ' same eight-character-plus-counter treatment on a clash.
                        If fieldNameList.Contains(sTrunFName) Then
                            Dim fieldcounter As Integer = 1
                            Do While fieldNameList.Contains(sTrunFName)
                                sTrunFName = Left(Replace(sNewFName, ":", "_"), 8) & fieldcounter
                                fieldcounter += 1
                                If fieldcounter > 98 Then
                                    Exit Do
                                End If
                            Loop
                        End If
                    End If
                    fieldNameList.Add(sTrunFName)
                    ' Unlike the PGDB variant, Add throws when the source name is already a key,
                    ' which sends control to the Catch and returns Nothing.
                    fieldDic.Add(sOldFName, sTrunFName)
                    Dim pClone As IClone
                    Dim pNewClone As IField

                    pClone = pField
                    pNewClone = pClone.Clone

                    Dim pNewFieldEdit As IFieldEdit
                    pNewFieldEdit = pNewClone
                    pNewFieldEdit.Name = sTrunFName

                    ' The clone goes into slot j, the next free output position, not into slot
                    ' iCount.
                    pRetFieldsEdit.Field(j) = pNewClone

                    j += 1
                End If

            Next


            Dim pUID As New UID
            pUID.Generate()


            Return pRetFields

        Catch ex As Exception
            ET_WriteLogEntry(Err.Description & ET_GetVerString(), "ET_ConvertToDbfFields", False)
            Return Nothing
        End Try




    End Function

#End Region



End Module
End Namespace
