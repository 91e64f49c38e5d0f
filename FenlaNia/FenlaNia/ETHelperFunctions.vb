' Helper routines for an ArcMap tool. They let the user pick output locations through catalog
' dialogs, sort each workspace into folder, file geodatabase, personal geodatabase or other by its
' path suffix, and check write access and whether a target is already loaded in the focus map.
' They also copy and delete outputs. The save pickers fill an FCdetails or FWdetails passed ByRef,
' route the chosen path through ET_GetWorkspaceCategory, and then use ET_ValidateFCName, the
' existence checks, ET_IsFolderWriteble and ET_IsItInTheMap before setting the valid flag they
' return. The host must assign m_App before any dialog or map function runs. Failures are logged
' through ET_WriteLogEntry with ET_GetVerString appended, and most functions then return False or
' an empty string.
Imports App.Support

Namespace FenlaNia
Module ETHelperFunctions

    ''' <summary>
    ''' Host application shared by every picker and by the map lookup. It is cast to IApplication to
    ''' get the owner window handle and the document, so it must be set before those functions are
    ''' called.
    ''' </summary>
    Public m_App As ESRI.ArcGIS.ArcMapUI.IMxApplication

    Public Const sInvalidSurefaceLayerMsg As String = "There is at least one surface layer with" & vbCrLf & _
                                                      " * Undefined Spatial Reference" & vbCrLf & _
                                                      " * Geographic Coordinate System" & vbCrLf & _
                                                      " * Unrecognized Pixel Type" & vbCrLf & _
                                                      " in the Map. Such layers will not be included in the selection."
    Public Const sInvalidRasterMsg As String = "There is at least one raster layer with" & vbCrLf & _
                                               " * Undefined Spatial Reference" & vbCrLf & _
                                               " * Geographic Coordinate System" & vbCrLf & _
                                               " * Unrecognized Pixel Type" & vbCrLf & _
                                               " in the Map. Such layers will not be included in the selection."
    Public Const sInvalidFeatureLayerMsg As String = "There is at least one feature layer with" & vbCrLf & _
                                                     " * Undefined Spatial Reference" & vbCrLf & _
                                                     " * Geographic Coordinate System" & vbCrLf & _
                                                     " in the Map. Such layers will not be included in the selection."
    Public Const sInvalidTINLayerMsg As String = "There is at least one TIN layer with" & vbCrLf & _
                                                 " * Undefined Spatial Reference" & vbCrLf & _
                                                 " * Geographic Coordinate System" & vbCrLf & _
                                                 " in the Map. Such layers will not be included in the selection."

    Public bFloating As Boolean = False
    ''' <summary>
    ''' Created when the module is first used, so all readers of this field share one
    ''' LayerSelectionForm instance.
    ''' </summary>
    Public formCommand As New LayerSelectionForm

    ''' <summary>
    ''' Describes one output feature class or table as chosen through a save dialog. The pickers
    ''' fill it field by field and callers read it back through the ByRef argument.
    ''' </summary>
    Public Structure FCdetails
        ''' <summary>
        ''' Name as it will be written, including ".shp" or ".dbf" for folder outputs and the plain
        ''' validated name inside a geodatabase.
        ''' </summary>
        Dim className As String
        ''' <summary>
        ''' Name without any file extension. ET_IsItInTheMap compares it with a layer's BrowseName.
        ''' </summary>
        Dim baseName As String
        ''' <summary>
        ''' Always locationPath, a backslash, then className, e.g. "C:\data" and "roads.shp" give
        ''' "C:\data\roads.shp".
        ''' </summary>
        Dim fullName As String
        ''' <summary>
        ''' Workspace path with any trailing backslash removed. It is compared case-insensitively
        ''' with layer workspace paths.
        ''' </summary>
        Dim locationPath As String
        ''' <summary>
        ''' One of the labels returned by ET_GetWorkspaceCategory. ET_DeleteFC uses it to choose a
        ''' workspace factory.
        ''' </summary>
        Dim locationCategory As String
        ''' <summary>
        ''' Comes from ET_IsFolderWriteble on fullName, so it reflects the read-only flag of the
        ''' folder or .mdb that holds the output. It is forced True for file geodatabases.
        ''' </summary>
        Dim locationWritable As Boolean
        Dim classExists As Boolean
        ''' <summary>
        ''' Set True when the user answers Yes to overwriting an existing output.
        ''' </summary>
        Dim classReplace As Boolean
        ''' <summary>
        ''' Final verdict of the pickers and the value they return. When it is False, className is
        ''' often cleared as well.
        ''' </summary>
        Dim classValid As Boolean
    End Structure

    ''' <summary>
    ''' Result of the workspace and TIN location pickers: the chosen path, its category label and
    ''' whether it passed the checks.
    ''' </summary>
    Public Structure FWdetails
        Dim wsName As String
        Dim wsCategory As String
        Dim wsValid As Boolean
    End Structure

    ''' <summary>
    ''' Lets the user choose a scratch folder. A missing folder is created and returned. An existing
    ''' folder is returned only if it lacks the ReadOnly attribute. Cancel and a read-only folder
    ''' both give an empty string.
    ''' </summary>
    Public Function ET_GetUserTempFolder() As String

        With New FolderBrowserDialog
            .Description = "Select the user working folder to be used for FenlaNia Tool temporary data operations"
            Dim DResult As DialogResult = .ShowDialog()

            If DResult = Windows.Forms.DialogResult.OK Then

                ' Assigning to the function name sets the return value, so each later Exit
                ' Function returns this path.
                ET_GetUserTempFolder = .SelectedPath

                Dim exist As Boolean = My.Computer.FileSystem.DirectoryExists(ET_GetUserTempFolder)

                ' A folder that did not exist is created and returned at once, without the
                ' read-only check below.
                If exist = False Then
                    My.Computer.FileSystem.CreateDirectory(ET_GetUserTempFolder)
                    Exit Function
                End If

                Dim DirInfo As IO.DirectoryInfo
                ' The read-only test is a bitwise And against the folder's attribute flags. Any
                ' nonzero result means the ReadOnly bit is set.
                DirInfo = My.Computer.FileSystem.GetDirectoryInfo(ET_GetUserTempFolder)

                ' Write access check
                If (DirInfo.Attributes And IO.FileAttributes.ReadOnly) > 0 Then
                    Dim pressedButton As MsgBoxResult = MsgBox("User temporary folder read-only! " + _
                                                               "Folder not acceptable for the FenlaNia Tool operations!")
                    Return String.Empty
                Else
                    Exit Function
                End If


            End If
            ' Reached only when the dialog is cancelled, because every OK path has already exited.
            Return String.Empty

        End With

    End Function

    ''' <summary>
    ''' Pre-flight check on an output. It fails when the write check below fails, or when the target
    ''' is already loaded in the map. sMessage is written only on failure, so on success it keeps
    ''' whatever the caller passed in.
    ''' </summary>
    Public Function ET_CheckOutput(ByRef checkFC As FCdetails, ByRef sMessage As String) As Boolean

        ' Passing the location folder means ET_IsFolderWriteble inspects that folder's parent,
        ' e.g. "D:\out" checks "D:\".
        Dim bGoodDest As Boolean = ET_IsFolderWriteble(checkFC.locationPath)

        If bGoodDest = False Then
            sMessage = "The destination folder is READ-ONLY!"
            Return False
        End If

        ' Check if the output exists already. Prevent margining
        Dim bPostExists As Boolean = ET_IsItInTheMap(checkFC)

        ' The map test runs only after the write test has passed, so a read-only destination never
        ' reaches it.
        If bPostExists Then
            sMessage = "You have the layer " + checkFC.fullName + " in the map. " + _
                        "Please delete the layer and the feature class (if " + _
                        "it exists) and start the tool again."
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' Reports whether any component of a shapefile exists. Either the bare path or the path with
    ''' ".shp" is accepted.
    ''' </summary>
    Public Function ET_DoesShapeFileExist(ByRef pPath As String) As Boolean

        Try
            Dim sShapefilePath As String


            If InStr(1, pPath, ".shp") > 0 Then
                ' The path is cut at the first ".shp", e.g. "C:\data\roads.shp" becomes
                ' "C:\data\roads", so the three extensions can be appended.
                sShapefilePath = Left(pPath, InStr(1, pPath, ".shp") - 1)
            Else
                sShapefilePath = pPath
            End If

            ' Any one of the .shp, .dbf or .shx files is enough for True, so a partial leftover
            ' set still counts as existing.
            If My.Computer.FileSystem.FileExists(sShapefilePath + ".shp") Or _
                My.Computer.FileSystem.FileExists(sShapefilePath + ".dbf") Or _
                My.Computer.FileSystem.FileExists(sShapefilePath + ".shx") Then

                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            ' After logging, the function ends without a Return, so an error gives False.
            Dim sErrMsg As String = Err.Description & ET_GetVerString()
            Dim sFunctionName As String = "Function ET_DoesShapeFileExist()"
            ET_WriteLogEntry(sErrMsg, sFunctionName, False)
        End Try

    End Function

    ' Check if the feature class is loaded by ANY layer in the focus map
    Public Function ET_IsItInTheMap(checkFC As FCdetails) As Boolean
        ' Walks every feature layer, including those nested in group layers, and then every
        ' standalone table of the focus map. It is True when a source's workspace path and browse
        ' name both equal the target's locationPath and baseName, ignoring case.
        Try

            Dim pMxApp As ESRI.ArcGIS.Framework.IApplication
            Dim pMxDoc As ESRI.ArcGIS.ArcMapUI.IMxDocument


            pMxApp = CType(m_App, ESRI.ArcGIS.Framework.IApplication)

            pMxDoc = CType(pMxApp.Document, ESRI.ArcGIS.ArcMapUI.IMxDocument)
            Dim pMap As ESRI.ArcGIS.Carto.IMap = pMxDoc.FocusMap

            Dim pEnumLayer As ESRI.ArcGIS.Carto.IEnumLayer
            Dim pTableColl As ESRI.ArcGIS.Carto.IStandaloneTableCollection
            Dim pFLayer As ESRI.ArcGIS.Carto.IFeatureLayer
            Dim pDS As ESRI.ArcGIS.Geodatabase.IDataset
            Dim pWS As ESRI.ArcGIS.Geodatabase.IWorkspace
            Dim pSTable As ESRI.ArcGIS.Carto.IStandaloneTable
            Dim iCount As Integer

            ' A map with no layers and no tables cannot contain the target, so the enumerator is
            ' not built at all.
            If pMap.LayerCount = 0 And CType(pMap, ESRI.ArcGIS.Carto.IStandaloneTableCollection).StandaloneTableCount = 0 Then
                Return False
            End If

            Dim pUid As ESRI.ArcGIS.esriSystem.UID
            pUid = New ESRI.ArcGIS.esriSystem.UID
            pUid.Value = "{40A9E885-5533-11D0-98BE-00805F7CED21}" 'IFeatureLayer

            ' The UID restricts the enumeration to layers implementing the given interface. True
            ' makes it descend into group layers.
            pEnumLayer = pMap.Layers(pUid, True) 'recursive is true


            'get layers based on the supplied filter based on the implemented interface (IFeatureLayer) and types of layers.
            pEnumLayer.Reset()
            pFLayer = pEnumLayer.Next

            While Not pFLayer Is Nothing

                If Not pFLayer Is Nothing Then
                    pDS = pFLayer
                    pWS = pDS.Workspace
                    ' Both sides are upper-cased, so "C:\Data" matches "c:\data". The name
                    ' compared is baseName, which has no ".shp" suffix.
                    If UCase(pWS.PathName) = UCase(checkFC.locationPath) And _
                        UCase(pDS.BrowseName) = UCase(checkFC.baseName) Then
                        Return True
                    End If
                End If

                pFLayer = pEnumLayer.Next
            End While

            ' Standalone tables are checked too, so a .dbf or geodatabase table opened as a table
            ' also blocks the output.
            pTableColl = pMap
            For iCount = 0 To pTableColl.StandaloneTableCount - 1
                pSTable = pTableColl.StandaloneTable(iCount)

                ' Get the output layer. Make it a bit more efficient by using a TABLE object
                pDS = CType(pSTable, ESRI.ArcGIS.Geodatabase.IDataset)
                pWS = pDS.Workspace
                If UCase(pWS.PathName) = UCase(checkFC.locationPath) And _
                    UCase(pDS.BrowseName) = UCase(checkFC.baseName) Then
                    Return True
                End If

            Next

            Return False

        Catch
            ' Exit Function in the Catch returns the default False, so any error is reported as
            ' "not in the map".
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Reports whether the parent of pPath lacks the ReadOnly attribute. For "C:\out\roads.shp" the
    ''' flag checked belongs to "C:\out". On any exception, such as a path with no parent, it shows
    ''' the error, logs it and returns False.
    ''' </summary>
    Public Function ET_IsFolderWriteble(ByVal pPath As String) As Boolean
        Try
            Dim DirInfo As IO.DirectoryInfo
            Dim FolderDirInfo As IO.DirectoryInfo
            Dim pFolderName As String
            DirInfo = My.Computer.FileSystem.GetDirectoryInfo(pPath)
            pFolderName = DirInfo.Name()
            FolderDirInfo = DirInfo.Parent()
            Dim sParentPath As String = DirInfo.Parent.FullName()
            If (FolderDirInfo.Attributes And IO.FileAttributes.ReadOnly) > 0 Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            Dim pressedButton As MsgBoxResult = MsgBox("Error writing to : " + pPath + vbCrLf + vbCrLf + ex.Message)
            ET_WriteLogEntry((Err.Description & ET_GetVerString()), "ET_IsFolderWriteble Error:  ", False)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Save dialog for an output feature class. It fills TosaveInfo from the chosen location and
    ''' name, normalises and validates the name for that workspace type, then settles classValid. An
    ''' unwritable location, a target loaded in the map or a refused overwrite gives False. Only
    ''' folders and file or personal geodatabases are accepted.
    ''' </summary>
    Friend Function PickFeatureClassOutput(ByRef strTitle As String, ByRef TosaveInfo As FCdetails, _
          Optional ByRef pForm As Windows.Forms.Form = Nothing) As Boolean

        Dim bResult As Boolean
        Const iMessageButtonStyle As Integer = vbYesNo + vbExclamation
        Const iNoticeStyle As MsgBoxStyle = MsgBoxStyle.OkOnly
        Const sMessageCaption As String = "Attention"
        Const sWarningMessageText As String = "The specified output feature class already exists." + vbCrLf + _
                                              "Do you want to overwrite it?" + vbCrLf + vbCrLf + _
                                              "Press Yes to use the default value." + vbCrLf + _
                                              "Press No to specify a new output value."

        Dim pMxApp As ESRI.ArcGIS.Framework.IApplication = CType(m_App, ESRI.ArcGIS.Framework.IApplication)

        Dim pGxDlg As ESRI.ArcGIS.CatalogUI.IGxDialog = New ESRI.ArcGIS.CatalogUI.GxDialogClass()
        Dim pGxFeatureClassFilter As ESRI.ArcGIS.Catalog.IGxObjectFilter = New ESRI.ArcGIS.Catalog.GxFilterFeatureClassesClass

        Dim pWorkspaceFactory As ESRI.ArcGIS.Geodatabase.IWorkspaceFactory = Nothing
        Dim pGxObject As ESRI.ArcGIS.Catalog.IGxObject = Nothing

        Dim pFeatureWorkspace As ESRI.ArcGIS.Geodatabase.IFeatureWorkspace
        Dim pWorkspace As ESRI.ArcGIS.Geodatabase.IWorkspace

        Try

            pGxDlg.ObjectFilter = pGxFeatureClassFilter
            pGxDlg.Title = strTitle


            ' The dialog is owned by the caller's form when one is given. Otherwise it is owned by
            ' the ArcMap main window.
            If pForm Is Nothing OrElse IsNothing(pForm.Controls) Then
                bResult = pGxDlg.DoModalSave(pMxApp.hWnd)
            Else
                bResult = pGxDlg.DoModalSave(pForm.Handle().ToInt32)
            End If

            ' If the user OK's the save dialog, set the output values from the save dialog
            ' This will then be used to create the Tempurary Outputfile
            If bResult Then

                pGxObject = pGxDlg.FinalLocation

                TosaveInfo.locationPath = pGxObject.FullName

                ' A trailing backslash is dropped, e.g. "C:\data\" becomes "C:\data". Without
                ' this, ET_GetWorkspaceCategory would classify the path as invalid and the joins
                ' below would double the separator.
                If Microsoft.VisualBasic.Right(TosaveInfo.locationPath, 1) = "\" Then
                    TosaveInfo.locationPath = Microsoft.VisualBasic.Left(TosaveInfo.locationPath, Len(TosaveInfo.locationPath) - 1)
                End If

                TosaveInfo.className = pGxDlg.Name

                TosaveInfo.locationCategory = ET_GetWorkspaceCategory(TosaveInfo.locationPath)

                ' The category decides which workspace factory opens the location, which name
                ' rules apply and how existence is tested.
                Select Case TosaveInfo.locationCategory
                    Case Is = "Folder"
                        Dim pObj As Object = CreateObject("esriDataSourcesFile.ShapefileWorkspaceFactory")
                        pWorkspaceFactory = DirectCast(pObj, ESRI.ArcGIS.Geodatabase.IWorkspaceFactory)

                        pWorkspace = pWorkspaceFactory.OpenFromFile(TosaveInfo.locationPath, 0)
                        pFeatureWorkspace = CType(pWorkspace, ESRI.ArcGIS.Geodatabase.IFeatureWorkspace)

                        ' For shapefiles the extension is stripped before validation and added
                        ' back afterwards. For example "roads.shp" goes to "roads", is validated,
                        ' and ends as className "roads.shp" with fullName "C:\data\roads.shp".
                        If InStr(1, TosaveInfo.className, ".shp") > 0 Then
                            TosaveInfo.baseName = Replace(TosaveInfo.className, ".shp", "", 1, -1, CompareMethod.Binary)
                        Else
                            TosaveInfo.baseName = TosaveInfo.className
                        End If

                        TosaveInfo.baseName = ET_ValidateFCName(TosaveInfo.baseName, pFeatureWorkspace)
                        TosaveInfo.className = TosaveInfo.baseName + ".shp"
                        TosaveInfo.fullName = TosaveInfo.locationPath & "\" & TosaveInfo.className
                        ' Existence here means any of .shp, .dbf or .shx being present for that
                        ' base name.
                        TosaveInfo.classExists = ET_DoesShapeFileExist(TosaveInfo.fullName)
                        ' Passing the file path makes the write test look at its parent, which is
                        ' the chosen folder itself.
                        TosaveInfo.locationWritable = ET_IsFolderWriteble(TosaveInfo.fullName)


                    ' Both geodatabase kinds share the naming and existence logic. Only the
                    ' factory and the write test differ.
                    Case Is = visibleText_FileGDB, visibleText_PerGDB
                        If TosaveInfo.locationCategory = visibleText_FileGDB Then
                            Dim pObj As Object = CreateObject("esriDataSourcesGDB.FileGDBWorkspaceFactory")
                            pWorkspaceFactory = DirectCast(pObj, ESRI.ArcGIS.Geodatabase.IWorkspaceFactory)
                        ElseIf TosaveInfo.locationCategory = visibleText_PerGDB Then
                            Dim pObj As Object = CreateObject("esriDataSourcesGDB.AccessWorkspaceFactory")
                            pWorkspaceFactory = DirectCast(pObj, ESRI.ArcGIS.Geodatabase.IWorkspaceFactory)

                        End If

                        pWorkspace = pWorkspaceFactory.OpenFromFile(TosaveInfo.locationPath, 0)
                        Dim pWorkspace2 As ESRI.ArcGIS.Geodatabase.IWorkspace2 = pWorkspace


                        pFeatureWorkspace = CType(pWorkspace, ESRI.ArcGIS.Geodatabase.IFeatureWorkspace)

                        ' Retrieve a valid GDB feature class name
                        TosaveInfo.className = ET_ValidateFCName(TosaveInfo.className, pFeatureWorkspace)
                        TosaveInfo.baseName = TosaveInfo.className
                        ' IWorkspace2.NameExists checks for a feature class of the validated name,
                        ' so className and baseName are identical for geodatabases.
                        TosaveInfo.classExists = pWorkspace2.NameExists(ESRI.ArcGIS.Geodatabase.esriDatasetType.esriDTFeatureClass, TosaveInfo.className)

                        TosaveInfo.fullName = TosaveInfo.locationPath & "\" & TosaveInfo.className
                        ' File geodatabases are taken as writable without a check. For a personal
                        ' geodatabase, the parent of fullName is the .mdb path, so its read-only
                        ' attribute decides.
                        If TosaveInfo.locationCategory = visibleText_FileGDB Then
                            TosaveInfo.locationWritable = True
                        ElseIf TosaveInfo.locationCategory = visibleText_PerGDB Then
                            TosaveInfo.locationWritable = ET_IsFolderWriteble(TosaveInfo.fullName)
                        End If

                    ' SDE connections and invalid paths land here. They are rejected before any
                    ' existence or write check.
                    Case Else
                        ' SHOW MESSAGE
                        Dim pressedButton As MsgBoxResult = MsgBox(visibleMessage_BadWorkspace, MsgBoxStyle.Critical, "Attention")
                        TosaveInfo.className = String.Empty
                        TosaveInfo.classValid = False
                        Return False

                End Select

                ' where the layer is writable and exists already
                If TosaveInfo.locationWritable Then
                    ' Decision order: writable location first, then existence. A target that
                    ' exists and is loaded in the map is refused outright. One that exists
                    ' elsewhere needs the user's consent to overwrite. A new name is accepted.
                    If TosaveInfo.classExists Then

                        ' Check if the selected layer is in the map, so GP cannot over-write it 
                        Dim match As Boolean = ET_IsItInTheMap(TosaveInfo)
                        ' The className is cleared so a caller cannot go on with a target that is
                        ' loaded in the map.
                        If match Then
                            Dim sMsgText As String = "You have the layer " + TosaveInfo.fullName + " feature class is part of the loaded map. Please delete or " + _
                               "remove it from the map before running this tool again."
                            Dim pressedButton As MsgBoxResult = MsgBox(sMsgText, iNoticeStyle, sMessageCaption)
                            TosaveInfo.className = String.Empty
                            TosaveInfo.classValid = False

                        ElseIf TosaveInfo.locationWritable = False Then

                            Dim pressedButton As MsgBoxResult = MsgBox(visibleText_FileGDB_ReadOnly, MsgBoxStyle.Critical, "Attention")
                            TosaveInfo.classValid = False
                        Else
                            ' Yes marks the output for replacement and accepts it. No clears
                            ' className and rejects it, so the user must pick again.
                            Dim pressedButton As MsgBoxResult = MsgBox(sWarningMessageText, iMessageButtonStyle, sMessageCaption)
                            If pressedButton = vbYes Then
                                TosaveInfo.classReplace = True
                                TosaveInfo.classValid = True
                            Else
                                TosaveInfo.className = String.Empty
                                TosaveInfo.classValid = False
                            End If
                        End If
                    Else : TosaveInfo.classValid = True
                    End If
                Else ' .locationWriteable = false
                    Dim pressedButton As MsgBoxResult = MsgBox(visibleText_FileGDB_ReadOnly, MsgBoxStyle.Critical, "Attention")
                    TosaveInfo.classValid = False

                End If

                Return TosaveInfo.classValid


            Else
                TosaveInfo.classValid = False
            End If

            ' Reached only when the dialog was cancelled, which leaves classValid False.
            Return TosaveInfo.classValid

        Catch
            ' Any exception, including a workspace that fails to open, is logged and gives False.
            ' Fields already written into TosaveInfo stay as they are.
            Dim sErrMsg As String = visibleMessage_UnanticipatedError & Err.Description & ET_GetVerString()
            Dim sFunctionName As String = "Function: GetFileFromSaveDialog()"
            ET_WriteLogEntry(sErrMsg, (visibleMessage_CallingFunction & sFunctionName), False)
            Return False
        Finally

        End Try

    End Function


    ''' <summary>
    ''' Open dialog for choosing an output workspace. It writes the path, category and validity into
    ''' WS. Read-only folders and personal geodatabases are refused, file geodatabases are accepted
    ''' outright, and every other category is marked invalid.
    ''' </summary>
    Friend Function PickWorkspace(ByRef strTitle As String, ByRef WS As FWdetails, _
          Optional ByRef pForm As Windows.Forms.Form = Nothing) As Boolean
        Dim pMxApp As ESRI.ArcGIS.Framework.IApplication
        Dim bResult As Boolean

        Dim pGxDlg As ESRI.ArcGIS.CatalogUI.IGxDialog = Nothing
        Dim pGxWorkspaceFilter As ESRI.ArcGIS.Catalog.IGxObjectFilter = Nothing
        Dim pGxBasicFilter As ESRI.ArcGIS.Catalog.IGxObjectFilter = Nothing
        Dim pGxFilterColl As ESRI.ArcGIS.Catalog.IGxObjectFilterCollection = Nothing

        Dim pGxObject As ESRI.ArcGIS.Catalog.IGxObject = Nothing

        Dim pEnumGxObj As ESRI.ArcGIS.Catalog.IEnumGxObject = Nothing

        Try

            pMxApp = CType(m_App, ESRI.ArcGIS.Framework.IApplication)


            pGxDlg = New ESRI.ArcGIS.CatalogUI.GxDialogClass
            pGxWorkspaceFilter = New ESRI.ArcGIS.Catalog.GxFilterWorkspacesClass
            pGxBasicFilter = New ESRI.ArcGIS.Catalog.GxFilterBasicTypesClass
            pGxDlg = New ESRI.ArcGIS.CatalogUI.GxDialogClass
            pGxFilterColl = CType(pGxDlg, ESRI.ArcGIS.Catalog.IGxObjectFilterCollection)

            ' Other filter objects include: 
            '                               GxFilterBasicTypes, GxFilterDatasets, GxFilterFeatureClasses, GxFilterRasterDatasets,
            '                               IGxFilterRasterCatalogs

            pGxFilterColl.AddFilter(pGxBasicFilter, True) ' allows for the reading of the containig folders

            ' The basic-types filter is added as the default so folders can be browsed. The
            ' workspace filter lets geodatabases be selected.
            pGxFilterColl.AddFilter(pGxWorkspaceFilter, False) ' allows for the selection of FGDB, PGDB

            pGxDlg.Title = strTitle

            ' The owner window comes from the caller's form when one is given, else from the
            ' ArcMap main window.
            If pForm Is Nothing Then
                bResult = pGxDlg.DoModalOpen(pMxApp.hWnd, pEnumGxObj)
            Else
                bResult = pGxDlg.DoModalOpen(CType(pForm.Handle, Integer), pEnumGxObj)

            End If


            ' If the user OK's the browse dialog, set the output values from the save dialog
            ' This will then be used to create the Tempurary Outputfile
            If bResult Then
                ' Only the first selected object is used. Any further selections are ignored.
                pGxObject = pEnumGxObj.Next

                WS.wsName = pGxObject.FullName
                ' The path goes to the category function unchanged, so a drive root such as "C:\"
                ' ends with a backslash and is classified invalid.
                WS.wsCategory = ET_GetWorkspaceCategory(WS.wsName)
                ' Validity starts from the catalog object's own IsValid. A writable folder keeps
                ' that value.
                WS.wsValid = pGxObject.IsValid
                Select Case WS.wsCategory
                    Case Is = "Folder"
                        Dim pDirInfo As IO.DirectoryInfo = My.Computer.FileSystem.GetDirectoryInfo(WS.wsName)

                        'Check if the WS is READ-ONLY. If Yes, then NOT ACCEPTABLE
                        If (pDirInfo.Attributes And IO.FileAttributes.ReadOnly) > 0 Then
                            Dim pressedButton As MsgBoxResult = _
                                MsgBox(visibleText_FileGDB_ReadOnly, MsgBoxStyle.Critical, "Attention")
                            WS.wsValid = False
                            Return False
                        End If

                    ' File geodatabases skip the read-only check and are always accepted.
                    Case Is = visibleText_FileGDB
                        WS.wsValid = True
                    Case Is = visibleText_PerGDB
                        'Check if the WS is READ-ONLY. If Yes, then NOT ACCEPTABLE
                        Dim pDirInfo As IO.DirectoryInfo = My.Computer.FileSystem.GetDirectoryInfo(WS.wsName)
                        If (pDirInfo.Attributes And IO.FileAttributes.ReadOnly) > 0 Then
                            Dim pressedButton As MsgBoxResult = _
                                MsgBox(visibleText_FileGDB_ReadOnly, MsgBoxStyle.Critical, "Attention")
                            WS.wsValid = False
                            Return False
                        End If
                    ' SDE connections and invalid paths are refused, and wsCategory is overwritten
                    ' with the invalid label.
                    Case Else
                        Dim pressedButton As MsgBoxResult = MsgBox(visibleMessage_BadWorkspace, MsgBoxStyle.Critical, "Attention")
                        WS.wsCategory = visibleText_INVALID
                        WS.wsValid = False
                        Return False
                End Select
            Else : WS.wsValid = False
            End If

            Return WS.wsValid

        Catch ex As Exception
            ' After logging, the function ends without a Return, so an error gives False.
            Dim sErrMsg As String = visibleMessage_UnanticipatedError & Err.Description & ET_GetVerString()
            Dim sFunctionName As String = "Function: GetWSfromBrowseDialog()"
            ET_WriteLogEntry(sErrMsg, (visibleMessage_CallingFunction & sFunctionName), False)

        Finally

        End Try

    End Function

    ''' <summary>
    ''' Save dialog for a new TIN. The chosen folder and name come back through sWSpath and sWSname.
    ''' The name is refused if a TIN already exists there. WS receives the combined path, which must
    ''' classify as a folder that is either missing or not read-only.
    ''' </summary>
    Friend Function PickTinSaveLocation(ByRef strTitle As String, ByRef WS As FWdetails, _
          ByRef sWSpath As String, ByRef sWSname As String, Optional ByRef pForm As Windows.Forms.Form = Nothing) As Boolean
        Dim pMxApp As ESRI.ArcGIS.Framework.IApplication
        Dim bResult As Boolean

        Dim pGxDlg As ESRI.ArcGIS.CatalogUI.IGxDialog = Nothing
        Dim pGxTinFilter As ESRI.ArcGIS.Catalog.IGxObjectFilter = Nothing
        Dim pGxBasicFilter As ESRI.ArcGIS.Catalog.IGxObjectFilter = Nothing
        Dim pGxFilterColl As ESRI.ArcGIS.Catalog.IGxObjectFilterCollection = Nothing

        Dim pGxObject As ESRI.ArcGIS.Catalog.IGxObject = Nothing

        Dim pEnumGxObj As ESRI.ArcGIS.Catalog.IEnumGxObject = Nothing
        Try

            pMxApp = CType(m_App, ESRI.ArcGIS.Framework.IApplication)

            pGxDlg = New ESRI.ArcGIS.CatalogUI.GxDialogClass
            pGxTinFilter = New ESRI.ArcGIS.Catalog.GxFilterTINDatasetsClass
            pGxBasicFilter = New ESRI.ArcGIS.Catalog.GxFilterBasicTypesClass

            pGxDlg = New ESRI.ArcGIS.CatalogUI.GxDialogClass
            pGxFilterColl = CType(pGxDlg, ESRI.ArcGIS.Catalog.IGxObjectFilterCollection)

            ' Other filter objects include: 
            '                               GxFilterBasicTypes, GxFilterDatasets, GxFilterFeatureClasses, GxFilterRasterDatasets,
            '                               IGxFilterRasterCatalogs

            pGxFilterColl.AddFilter(pGxTinFilter, True) ' allows for the selection of the named Dataset
                                                              ' note: input filter types are either-or. Only one TRUE; all other FALSE

            pGxDlg.Title = strTitle

            ' The owner window is the caller's form when one is given, else the ArcMap main
            ' window.
            If pForm Is Nothing Then
                bResult = pGxDlg.DoModalSave(pMxApp.hWnd)
            Else
                bResult = pGxDlg.DoModalSave(CType(pForm.Handle, Integer))
            End If


            ' If the user OK's the browse dialog, set the output values from the save dialog
            ' This will then be used to create the ReferenceGrid/DEM script output

            If bResult Then

                pGxObject = pGxDlg.InternalCatalog.SelectedObject
                Dim pGXobjCategory As String
                pGXobjCategory = pGxObject.Category
                Dim sClassId As String
                sClassId = pGxObject.ClassID.Value.ToString


                ' These ByRef outputs are written before any check, so the caller sees them even
                ' when the function returns False.
                sWSpath = pGxDlg.FinalLocation.FullName ' Return the path to the workspace
                sWSname = pGxDlg.Name                   ' Return the name of the TIN dataset


                ' Make sure the input TIN dataset path is valid
                Dim pObj As Object = CreateObject("esriDataSourcesFile.TinWorkspaceFactory")
                Dim pWSFactory As ESRI.ArcGIS.Geodatabase.IWorkspaceFactory = DirectCast(pObj, ESRI.ArcGIS.Geodatabase.IWorkspaceFactory)

                ' The chosen folder is opened as a TIN workspace so IsTin can test whether the
                ' entered name is already an existing TIN dataset.
                Dim pTinWS As ESRI.ArcGIS.Geodatabase.ITinWorkspace = CType(pWSFactory.OpenFromFile(sWSpath, 0), ESRI.ArcGIS.Geodatabase.ITinWorkspace)
                Dim bIsTin As Boolean = pTinWS.IsTin(sWSname)

                ' An existing TIN under that name stops the pick: the message is shown, WS is
                ' marked invalid and False is returned.
                If bIsTin Then
                    Dim pressedButton As MsgBoxResult = MsgBox("Valid TIN dataset selected.")
                    WS.wsValid = False
                    Return False
                End If

                ' Folder and name are joined with a backslash, e.g. "C:\tins" and "dem" give
                ' "C:\tins\dem". That path is then classified and checked.
                WS.wsName = pGxDlg.FinalLocation.FullName & "\" & pGxDlg.Name

                WS.wsCategory = ET_GetWorkspaceCategory(WS.wsName)
                Select Case WS.wsCategory
                    Case Is = "Folder"
                        Dim pDirInfo As IO.DirectoryInfo = My.Computer.FileSystem.GetDirectoryInfo(WS.wsName)
                        ' A directory that does not exist yet is accepted. An existing one is
                        ' accepted only without the ReadOnly attribute.
                        If pDirInfo.Exists Then
                            'Check if the WS is READ-ONLY. If Yes, then NOT ACCEPTABLE
                            If (pDirInfo.Attributes And IO.FileAttributes.ReadOnly) > 0 Then
                                Dim pressedButton As MsgBoxResult = _
                                        MsgBox(visibleText_FileGDB_ReadOnly, MsgBoxStyle.Critical, "Attention")
                                WS.wsValid = False
                                Return False
                            Else
                                WS.wsValid = True
                            End If
                        Else
                            WS.wsValid = True
                        End If
                    ' A combined path ending in .gdb, .mdb or .sde, or one ending in a backslash,
                    ' is refused here.
                    Case Else

                        MsgBox(visibleMessage_BadWorkspace, MsgBoxStyle.Critical, "Attention")
                        WS.wsCategory = visibleText_INVALID
                        WS.wsValid = False
                        Return False
                End Select

            Else
                WS.wsValid = False

            End If

            ' The result is set by assigning to the function name. An exception skips this line
            ' and leaves the default False.
            PickTinSaveLocation = WS.wsValid
        Catch ex As Exception
            Dim sErrMsg As String = visibleMessage_UnanticipatedError & ex.Message & ET_GetVerString()
            Dim sFunctionName As String = "Function: GetWSfromBrowseDialog()"
            ET_WriteLogEntry(sErrMsg, (visibleMessage_CallingFunction & sFunctionName), False)
        Finally

        End Try

    End Function

    ''' <summary>
    ''' Copies one file. My.Computer.FileSystem.CopyFile without an overwrite argument throws if the
    ''' destination exists, so an existing target shows an error, is logged and gives False.
    ''' </summary>
    Public Function ET_CopyFile(ByVal sSourceName As String, ByVal sDestName As String) As Boolean
        Try
            My.Computer.FileSystem.CopyFile(sSourceName, sDestName)
            Return True
        Catch ex As Exception
            Dim pressedButton As MsgBoxResult = MsgBox("Error copying file : " + sSourceName + vbCrLf + vbCrLf + ex.Message)
            ET_WriteLogEntry((Err.Description & ET_GetVerString()), "ET_CopyFile Error:  ", False)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Deletes the dataset called sName from the workspace at sPath. The category chooses the
    ''' workspace factory. It returns True after a deletion, False when the dataset cannot be
    ''' deleted or an error occurs, and also True when no dataset of that name is found.
    ''' </summary>
    Public Function ET_DeleteFC(ByVal sPath As String, ByVal sName As String, ByVal sCategory As String) As Boolean

        Try

            ET_DeleteFC = False

            Dim pPropSet As ESRI.ArcGIS.esriSystem.IPropertySet
            Dim pWorkspaceFactory As ESRI.ArcGIS.Geodatabase.IWorkspaceFactory
            Dim pDSName As ESRI.ArcGIS.Geodatabase.IDatasetName
            Dim pEnumDSName As ESRI.ArcGIS.Geodatabase.IEnumDatasetName
            Dim pFeatureWSManage As ESRI.ArcGIS.Geodatabase.IFeatureWorkspaceManage

            Dim pWorkspace As ESRI.ArcGIS.Geodatabase.IWorkspace

            pPropSet = New ESRI.ArcGIS.esriSystem.PropertySet
            ' The workspace is opened from a property set whose DATABASE entry is the path. This
            ' property is used for shapefile folders as well as geodatabases.
            pPropSet.SetProperty("DATABASE", sPath)

            Dim pWSName As ESRI.ArcGIS.Geodatabase.IWorkspaceName
            pWSName = New ESRI.ArcGIS.Geodatabase.WorkspaceName
            pWSName.ConnectionProperties = pPropSet

            ' Only the folder and the two geodatabase labels set a factory ProgID. Any other
            ' category leaves it unset.
            Select Case sCategory
                Case "Folder"
                    pWSName.WorkspaceFactoryProgID = "esriDataSourcesFile.ShapefileWorkspaceFactory"
                Case Is = visibleText_FileGDB
                    pWSName.WorkspaceFactoryProgID = "esriDataSourcesGDB.FileGDBWorkspaceFactory"
                Case Is = visibleText_PerGDB
                    pWSName.WorkspaceFactoryProgID = "esriDataSourcesGDB.AccessWorkspaceFactory"
            End Select


            pWorkspaceFactory = pWSName.WorkspaceFactory
            pWorkspace = pWorkspaceFactory.Open(pPropSet, 0)


            'Datasets in the workspace
            pEnumDSName = pWorkspace.DatasetNames(ESRI.ArcGIS.Geodatabase.esriDatasetType.esriDTAny)
            ' All dataset types are enumerated, then matched by name below.
            pDSName = pEnumDSName.Next

            pFeatureWSManage = CType(pWorkspace, ESRI.ArcGIS.Geodatabase.IFeatureWorkspaceManage)

            'should use pDSName as IName instead of as DatasetName in IFeatureWorkspaceManage Interface
            While Not pDSName Is Nothing

                ' Only the first dataset whose name equals sName is considered. Whether it can be
                ' deleted decides the result.
                If pDSName.Name = sName Then
                    If pFeatureWSManage.CanDelete(CType(pDSName, ESRI.ArcGIS.esriSystem.IName)) Then
                        pFeatureWSManage.DeleteByName(pDSName)
                        Return True
                    Else : Return False

                    End If

                End If

                pDSName = pEnumDSName.Next

            End While


            ' The enumeration ended without a match, which is still reported as success.
            Return True
        Catch ex As Exception
            MsgBox("Err deleting FC: " + sPath + "\" + sName + vbCrLf + vbCrLf + ex.Message)
            ET_WriteLogEntry((Err.Description & ET_GetVerString()), "ETHelpers.ET_DeleteRasters Error:  ", False)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Save dialog for a text output path. It keeps a name that already contains ".txt", ".inf" or
    ''' ".ta", and appends ".txt" otherwise. It deletes any existing file at that path and returns
    ''' the full path. Cancel or an error gives an empty string.
    ''' </summary>
    Public Function ET_CreateTextFile(ByVal sTitle As String, _
          Optional ByRef pForm As Windows.Forms.Form = Nothing) As String
        Dim bResult As Boolean

        Dim pMxApp As ESRI.ArcGIS.Framework.IApplication = CType(m_App, ESRI.ArcGIS.Framework.IApplication)
        Dim pGxDlg As ESRI.ArcGIS.CatalogUI.IGxDialog = New ESRI.ArcGIS.CatalogUI.GxDialogClass()
        Dim pGxObjectFilter As ESRI.ArcGIS.Catalog.IGxObjectFilter = New ESRI.ArcGIS.Catalog.GxFilterTextFilesClass
        Dim pGxObject As ESRI.ArcGIS.Catalog.IGxObject = Nothing

        Try

            pGxDlg.ObjectFilter = pGxObjectFilter
            pGxDlg.Title = sTitle

            If pForm Is Nothing OrElse IsNothing(pForm.Controls) Then
                bResult = pGxDlg.DoModalSave(pMxApp.hWnd)
            Else
                bResult = pGxDlg.DoModalSave(pForm.Handle.ToInt32)
            End If


            ' If the user OK's the save dialog, set the output values from the save dialog
            ' This will then be used to create the Tempurary Outputfile
            If bResult Then
                pGxObject = pGxDlg.FinalLocation

                Dim sFilePath As String ' Manage the possible input path names (file has different terminating character)
                ' InStr finds the extension anywhere in the name, so "a.txt.bak" is also kept as
                ' typed. Either way the separator is added only when the folder path lacks a
                ' trailing backslash.
                If InStr(1, pGxDlg.Name, ".txt") > 0 Or InStr(1, pGxDlg.Name, ".inf") > 0 Or InStr(1, pGxDlg.Name, ".ta") > 0 Then
                    If Microsoft.VisualBasic.Right(pGxObject.FullName, 1) = "\" Then
                        sFilePath = pGxObject.FullName & pGxDlg.Name
                    Else
                        sFilePath = pGxObject.FullName & "\" & pGxDlg.Name
                    End If
                Else
                    If Microsoft.VisualBasic.Right(pGxObject.FullName, 1) = "\" Then
                        ' Example: location "C:\" and name "log" give "C:\log.txt". Location
                        ' "C:\work" gives "C:\work\log.txt".
                        sFilePath = pGxObject.FullName & pGxDlg.Name & ".txt"
                    Else
                        sFilePath = pGxObject.FullName & "\" & pGxDlg.Name & ".txt"
                    End If
                End If

                ' Remove file if it already exists
                If Microsoft.VisualBasic.Len(Dir(sFilePath, FileAttribute.Normal)) > 0 Then Kill(sFilePath)
                ' Any existing file at this path has already been removed, so the caller receives
                ' a path that is free to create.
                Return sFilePath

            Else : Return String.Empty
            End If

        Catch
            Dim sErrMsg As String = Err.Description & ET_GetVerString()
            Dim sFunctionName As String = "Function: ET_GetFileFromTextDialog()"
            ET_WriteLogEntry(sErrMsg, sFunctionName, False)
            Return String.Empty
        Finally

        End Try

    End Function


    ''' <summary>
    ''' Open dialog restricted to text files with single selection. It returns the full path of the
    ''' chosen file, or an empty string on cancel or error.
    ''' </summary>
    Public Function ET_GetUserFileName(ByVal sTitle As String, _
                                           Optional ByRef pForm As Windows.Forms.Form = Nothing) As String

        Dim bResult As Boolean
        Dim pMxApp As ESRI.ArcGIS.Framework.IApplication = CType(m_App, ESRI.ArcGIS.Framework.IApplication)
        Dim pGxDlg As ESRI.ArcGIS.CatalogUI.IGxDialog = New ESRI.ArcGIS.CatalogUI.GxDialogClass()
        Dim pGxObjectFilter As ESRI.ArcGIS.Catalog.IGxObjectFilter = New ESRI.ArcGIS.Catalog.GxFilterTextFilesClass()
        Dim pGxObject As ESRI.ArcGIS.Catalog.IGxObject = Nothing
        Dim pEnumGxObjects As ESRI.ArcGIS.Catalog.IEnumGxObject = Nothing

        Try

            pGxDlg.ObjectFilter = pGxObjectFilter
            pGxDlg.Title = sTitle
            pGxDlg.AllowMultiSelect = False


            If pForm Is Nothing OrElse IsNothing(pForm.Controls) Then
                bResult = pGxDlg.DoModalOpen(pMxApp.hWnd, pEnumGxObjects)
            Else
                bResult = pGxDlg.DoModalOpen(pForm.Handle.ToInt32, pEnumGxObjects)

            End If

            If bResult Then
                ' User clicked the open button
                pGxObject = pGxDlg.FinalLocation

                ' The enumerator is reset so that Next returns the first and only selected file.
                ' That object replaces the folder read from FinalLocation just above.
                pEnumGxObjects.Reset()
                pGxObject = pEnumGxObjects.Next
                Dim pName As ESRI.ArcGIS.esriSystem.IName = pGxObject.InternalObjectName
                Return pGxObject.FullName()
            Else
                Return String.Empty
            End If

        Catch
            Dim sErrMsg As String = Err.Description & ET_GetVerString()
            Dim sFunctionName As String = "Function: ET_GetUserFileName()"
            ET_WriteLogEntry(sErrMsg, sFunctionName, False)
            Return String.Empty
        Finally

        End Try

    End Function


    ''' <summary>
    ''' Checks a tolerance value in text form against the minimum tolerance of a named layer's
    ''' feature class. It returns False with a message when the value is above 100,000 times that
    ''' minimum. It returns True otherwise, leaving an advisory in sMessage for values that are too
    ''' small or too large.
    ''' </summary>
    Public Function validateFuzzy(ByRef sLayer As String, ByRef sFuzzy As String, ByRef sMessage As String) As Boolean
        Dim fMinTolerance As Double
        Dim ipass As Long
        Dim fResultFuzzy As Double

        Try
            ' ipass records the stage reached, so an error message can say which step failed.
            ipass = 1
            If sLayer <> "" Then
                Dim pFLayer As ESRI.ArcGIS.Carto.IFeatureLayer
                Dim pFC As ESRI.ArcGIS.Geodatabase.IFeatureClass

                pFLayer = ET_getLayer(sLayer)

                pFC = pFLayer.FeatureClass

                ' With an empty layer name this is skipped and the minimum stays 0. Then any
                ' positive value exceeds 0 × 100000 and is rejected.
                fMinTolerance = ET_CalcFuzzyToleranceFC(pFC)
            End If

            ' validate the max tolerance size
            ipass = 2
            ' An empty string counts as 0. Non-numeric text makes CDbl throw and ends up in the
            ' Catch.
            If Len(sFuzzy) > 0 Then
                fResultFuzzy = CDbl(sFuzzy)
            Else
                fResultFuzzy = 0.0
            End If

            ' Example with a minimum tolerance of 0.001: above 100 is rejected. Below 0.00001 or
            ' above 1 it passes with a warning. Anything between those gets an empty message.
            ipass = 3
            ' ensure that the fuzzy is within valid ranges
            If fResultFuzzy > fMinTolerance * 100000 Then
                sMessage = "The concatenate fuzzy value is out of range. Cannot exceed 100,000 times the minimum cluster tolerance."
                Return False
            End If

            ipass = 4
            If fResultFuzzy < fMinTolerance / 100 Then
                sMessage = "The fuzzy value specified is below 1% of the minimum cluster tolerance. We suggest" & _
                           " increasing this value to at least twice the minimum cluster tolerance " & _
                           "to ensure that the feature concatenation process will work."
            ElseIf fResultFuzzy > fMinTolerance * 1000 Then
                sMessage = "The fuzzy value specified is larger than 1000 times the minimum " & _
                           "cluster tolerance, and is not recommended. We suggest decreasing " & _
                           "this value to less than 100-200 times the minimum cluster tolerance " & _
                           "to ensure that the feature concatenation process will work."
            Else : sMessage = ""

            End If

            ipass = 5
            ' True means usable, even when sMessage holds a warning, so callers must check the
            ' message separately.
            Return True

        Catch ex As Exception
            ' The error is shown with the stage number, and the function returns the default
            ' False.
            MsgBox(Err.Description & vbCrLf & "validateFuzzy() in Pass #" & ipass)
        End Try

    End Function


    ''' <summary>
    ''' Save dialog for a standalone dBASE table in a folder. The name is normalised to
    ''' "&lt;base&gt;.dbf" and refused when a shapefile of the same base name exists. If the table
    ''' already exists the user must agree to overwrite. Geodatabases and every other workspace type
    ''' are refused.
    ''' </summary>
    Friend Function PickBaseFileSaveLocation(ByRef strTitle As String, ByRef TosaveInfo As FCdetails, _
          Optional ByRef pForm As Windows.Forms.Form = Nothing) As Boolean

        Dim bResult As Boolean
        Const iMessageButtonStyle As Integer = vbYesNo + vbExclamation
        Const sMessageCaption As String = "Attention"
        Const sWarningMessageText As String = "The specified output feature class already exists." + vbCrLf + _
                                              "Do you want to overwrite it?" + vbCrLf + vbCrLf + _
                                              "Press Yes to use the default value." + vbCrLf + _
                                              "Press No to specify a new output value."

        Dim pMxApp As ESRI.ArcGIS.Framework.IApplication = CType(m_App, ESRI.ArcGIS.Framework.IApplication)

        Dim pGxDlg As ESRI.ArcGIS.CatalogUI.IGxDialog = New ESRI.ArcGIS.CatalogUI.GxDialogClass()
        Dim pGxDbfFilter As ESRI.ArcGIS.Catalog.IGxObjectFilter = New ESRI.ArcGIS.Catalog.GxFilterdBASEFilesClass
        Dim pGxObject As ESRI.ArcGIS.Catalog.IGxObject = Nothing

        Dim pWorkspaceFactory As ESRI.ArcGIS.Geodatabase.IWorkspaceFactory = Nothing

        Dim pFeatureWorkspace As ESRI.ArcGIS.Geodatabase.IFeatureWorkspace
        Dim pWorkspace As ESRI.ArcGIS.Geodatabase.IWorkspace

        Try

            pGxDlg.ObjectFilter = pGxDbfFilter
            pGxDlg.Title = strTitle


            If pForm Is Nothing OrElse IsNothing(pForm.Controls) Then
                bResult = pGxDlg.DoModalSave(pMxApp.hWnd)
            Else
                bResult = pGxDlg.DoModalSave(pForm.Handle.ToInt32)
            End If


            ' If the user OK's the save dialog, set the output values from the save dialog
            ' This will then be used to create the Tempurary Outputfile
            If bResult Then

                pGxObject = pGxDlg.FinalLocation

                TosaveInfo.locationPath = pGxObject.FullName

                ' A trailing backslash is removed so the category test and the path joins below
                ' work.
                If Microsoft.VisualBasic.Right(TosaveInfo.locationPath, 1) = "\" Then
                    TosaveInfo.locationPath = Microsoft.VisualBasic.Left(TosaveInfo.locationPath, Microsoft.VisualBasic.Len(TosaveInfo.locationPath) - 1)
                End If

                TosaveInfo.className = pGxDlg.Name

                TosaveInfo.locationCategory = ET_GetWorkspaceCategory(TosaveInfo.locationPath)

                Select Case TosaveInfo.locationCategory
                    Case Is = "Folder"
                        Dim pObj As Object = CreateObject("esriDataSourcesFile.ShapefileWorkspaceFactory")
                        pWorkspaceFactory = DirectCast(pObj, ESRI.ArcGIS.Geodatabase.IWorkspaceFactory)

                        pWorkspace = pWorkspaceFactory.OpenFromFile(TosaveInfo.locationPath, 0)
                        pFeatureWorkspace = CType(pWorkspace, ESRI.ArcGIS.Geodatabase.IFeatureWorkspace)

                        ' ".dbf" is stripped before validation and added back afterwards, e.g.
                        ' "stats.dbf" becomes base "stats" and is written as "stats.dbf".
                        If InStr(1, TosaveInfo.className, ".dbf") > 0 Then
                            TosaveInfo.baseName = Replace(TosaveInfo.className, ".dbf", "", 1, -1, CompareMethod.Binary)
                        Else
                            TosaveInfo.baseName = TosaveInfo.className
                        End If

                        ' A shapefile uses a .dbf of the same base name as its attribute table, so
                        ' writing here would overwrite that table. The pick is refused.
                        If My.Computer.FileSystem.FileExists(TosaveInfo.locationPath & "\" & TosaveInfo.baseName & ".shp") Then
                            Dim pressedButton As MsgBoxResult = MsgBox("A shapefile of the same name exists in the selected folder. " & _
                                            "Please specify a different name.", MsgBoxStyle.OkOnly, "Attention")
                            Return False
                        End If

                        TosaveInfo.baseName = ET_ValidateFCName(TosaveInfo.baseName, pFeatureWorkspace)
                        TosaveInfo.className = TosaveInfo.baseName + ".dbf"
                        TosaveInfo.fullName = TosaveInfo.locationPath & "\" & TosaveInfo.className
                        ' Existence is a plain file test on the full .dbf path, unlike the
                        ' shapefile case, which also looks at the other parts.
                        TosaveInfo.classExists = My.Computer.FileSystem.FileExists(TosaveInfo.fullName)
                        ' The write test is applied to the parent of the .dbf path, which is the
                        ' chosen folder.
                        TosaveInfo.locationWritable = ET_IsFolderWriteble(TosaveInfo.fullName)


                    ' Only plain folders are accepted for a dBASE output.
                    Case Else

                        Dim pressedButton As MsgBoxResult = MsgBox(visibleMessage_BadWorkspace, MsgBoxStyle.Critical, "Attention")
                        TosaveInfo.className = String.Empty
                        TosaveInfo.classValid = False
                        Return False

                End Select

                ' where the folder is writable 
                If TosaveInfo.locationWritable Then
                    ' Proceed to check if the file name is clean
                    If TosaveInfo.classExists Then

                        If TosaveInfo.locationWritable = False Then

                            MsgBox(visibleText_FileGDB_ReadOnly, MsgBoxStyle.Critical, "Attention")
                            TosaveInfo.classValid = False
                        Else
                            ' Yes marks the table for replacement and accepts it. No clears
                            ' className and rejects it.
                            Dim pressedButton As MsgBoxResult = MsgBox(sWarningMessageText, iMessageButtonStyle, sMessageCaption)

                            If pressedButton = vbYes Then
                                TosaveInfo.classReplace = True
                                TosaveInfo.classValid = True
                            Else
                                TosaveInfo.className = String.Empty
                                TosaveInfo.classValid = False
                            End If
                        End If

                    Else : TosaveInfo.classValid = True
                    End If

                Else ' .locationWriteable = false
                    Dim pressedButton As MsgBoxResult = MsgBox(visibleText_FileGDB_ReadOnly, MsgBoxStyle.Critical, "Attention")
                    TosaveInfo.classValid = False

                End If


            Else
                TosaveInfo.classValid = False

            End If

            ' Cancel and every branch above return classValid, which is True only for a new name
            ' or an agreed overwrite.
            Return TosaveInfo.classValid

        Catch ex As Exception
            Dim sErrMsg As String = visibleMessage_UnanticipatedError & Err.Description & ET_GetVerString()
            Dim sFunctionName As String = "Function: GetFCfromBrowseDialog()"
            ET_WriteLogEntry(sErrMsg, (visibleMessage_CallingFunction & sFunctionName), False)
            Return False

        Finally

        End Try
    End Function


    ''' <summary>
    ''' Classifies a workspace path by its ending alone, without touching the disk. A trailing
    ''' backslash gives the invalid label. A final four characters of .mdb, .gdb or .sde, matched
    ''' without regard to case, give the personal, file or SDE label. Anything else is taken to be a
    ''' folder.
    ''' </summary>
    Private Function ET_GetWorkspaceCategory(ByVal sPath As String) As String
        Dim sMsg As String
        Dim sFunctionName As String
        Dim bLogFile As Boolean

        Try
            ' If the workspace is the folder root ... then error
            If Microsoft.VisualBasic.Right(sPath, 1) = "\" Then
                ' A trailing backslash, such as a drive root "C:\", is logged and classified
                ' invalid. This is why the pickers strip it first.
                sMsg = visibleMessage_BadWorkspace
                sFunctionName = "Function ET_GetWorkspaceCategory"
                bLogFile = ET_WriteLogEntry(sMsg, sFunctionName, False)
                Return visibleText_INVALID

                ' Check if the workspace is a personal geodatabase
            ElseIf UCase(Microsoft.VisualBasic.Right(sPath, 4)) = ".MDB" Then
                Return visibleText_PerGDB

                ' Check if the workspace is a file geodatabase
            ElseIf UCase(Microsoft.VisualBasic.Right(sPath, 4)) = ".GDB" Then
                Return visibleText_FileGDB

            ElseIf UCase(Microsoft.VisualBasic.Right(sPath, 4)) = ".SDE" Then
                Return visibleText_SDE

            Else ' Assume it is a folder
                ' Example: "D:\work\proj.gdb" gives the file geodatabase label, while
                ' "D:\work\proj" and "D:\work\x.shp" both give "Folder".
                Return "Folder"
            End If

        Catch ex As Exception
            ' Any error is logged and gives the invalid label, so callers fall into their reject
            ' branches.
            sMsg = visibleMessage_UnanticipatedError & Err.Description & ET_GetVerString()
            sFunctionName = "Function ET_GetWorkspaceCategory"
            bLogFile = ET_WriteLogEntry(sMsg, sFunctionName, False)
            Return visibleText_INVALID
        End Try
    End Function

End Module
End Namespace
