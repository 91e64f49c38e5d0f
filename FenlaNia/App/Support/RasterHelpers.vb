' Opens, creates, inspects and post-processes ArcGIS rasters through COM interfaces, logging
' failures with ET_WriteLogEntry instead of raising them. Opening a dataset goes through
' ETG_OpenRasterWorkspace, which builds a raster workspace factory from its ProgID, and
' ETG_OpenRasterFromLayer adds a layer-path check so that only grid layers are opened. Nearly
' every function catches all errors, logs Err.Description with its own name, and returns Nothing
' or an error code, so callers must test results. Option Strict Off is relied on for the implicit
' interface casts, such as assigning an IRasterDataset to an IRasterDataset2 return value.
Option Strict Off
Option Explicit On

Imports System.Math
Imports System.IO
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.GeoAnalyst
Imports ESRI.ArcGIS.Carto

Namespace App.Support
Partial Module RasterHelpers
	'------------------------------------------------------------------------------------
    ' dir = full path of raster dataset
	' Name = name of Raster dataset
	'------------------------------------------------------------------------------------
    Function ETG_OpenRasterDataset(ByVal sDir As String, ByVal sName As String) As IRasterDataset2
        Try

            Dim pRWS As IRasterWorkspace
            ' If the workspace cannot be opened this is Nothing, and the next call then throws, so
            ' the Catch below logs it and returns Nothing.
            pRWS = ETG_OpenRasterWorkspace(sDir)

            ETG_OpenRasterDataset = pRWS.OpenRasterDataset(sName)

        Catch		'error trap
            ET_WriteLogEntry(Err.Description, "ETG_OpenRasterDataset", False)
            ETG_OpenRasterDataset = Nothing
        End Try

    End Function

	'------------------------------------------------------------------------------------
	' returns the correct workspace from a path.  Returns nothing if error.
	' dir = full path of directory
	''------------------------------------------------------------------------------------
    Function ETG_OpenRasterWorkspace(ByVal sDir As String) As IRasterWorkspace
        Try

            Dim pFact As Type
            Dim pWSfact As IWorkspaceFactory

            ' The factory is created late-bound from its COM ProgID, so a missing or unregistered
            ' class fails here and is caught below.
            pWSfact = CreateObject("esriDataSourcesRaster.RasterWorkspaceFactory")
            ' A window handle of 0 is passed, so no parent window is supplied for any UI the
            ' factory might show.
            ETG_OpenRasterWorkspace = pWSfact.OpenFromFile(sDir, 0)

        Catch
            Dim oRet As Boolean = ET_WriteLogEntry(Err.Description, "ETG_OpenRasterWorkspace", False)
            ETG_OpenRasterWorkspace = Nothing
        End Try
    End Function

	'------------------------------------------------------------------------------------
	Function ETG_OpenRasterFromLayer(ByVal pRL As IRasterLayer) As IRaster
        ' Assigning Nothing to a Boolean gives False, so the flag stays False unless
        ' ETG_IsValidRasterName sets it.
        Dim bIsGRID As Boolean = Nothing
        Dim pRDS As IRasterDataset2
        Dim pRaster As IRaster
        Dim pRWS As IRasterWorkspace
		'Get the raster workspace and raster
		Dim sRDSDir$ = ""
		Dim sRsd$
		Dim sRasterName$ = ""
		Dim sRDSName$ = ""
		Dim oMsg2$

		Try
			sRsd = pRL.FilePath

			' check if grid/image/file etc.
			' returns the dataset directory, the dataset name, the raster name and isgrid
            oMsg2 = ETG_IsValidRasterName(sRsd, sRDSDir, sRDSName, sRasterName, bIsGRID, True)
			' Only paths classed as grids are opened; any other raster kind falls to the Else
			' branch and returns Nothing without a log entry.
			If bIsGRID = True Then
				pRWS = ETG_OpenRasterWorkspace(sRDSDir)
				pRDS = pRWS.OpenRasterDataset(sRDSName)
				If Not pRDS Is Nothing Then
					' CreateFullRaster builds a raster over the whole dataset; if it comes back
					' Nothing, the failure is logged and Nothing is still returned.
					pRaster = pRDS.CreateFullRaster()
					If pRaster Is Nothing Then
						oMsg2 = "Error in creating raster layer"
						Dim oRet As Boolean = ET_WriteLogEntry(oMsg2, "ETG_OpenRasterFromLayer", False)
					End If
					ETG_OpenRasterFromLayer = pRaster
				Else
					ETG_OpenRasterFromLayer = Nothing
				End If

			Else
				ETG_OpenRasterFromLayer = Nothing
			End If

		Catch   'error trap
			ET_WriteLogEntry(Err.Description, "ETG_OpenRasterFromLayer", False)
			ETG_OpenRasterFromLayer = Nothing
		End Try
	End Function

	'------------------------------------------------------------------------------------
	' returns a text description of the pixel type for an ESRI.ArcGIS.Geodatabase.IRaster object
	' nPixelType   returns a character code for each variable TYPE num,CHAR,LONG,INT,FLOAT
	'------------------------------------------------------------------------------------
    Function ETG_GetPixelType(ByVal pRaster As ESRI.ArcGIS.Geodatabase.IRaster, _
                            ByRef iType As Short) As String
        Try

            Dim pRasterProps As ESRI.ArcGIS.DataSourcesRaster.IRasterProps
            Dim ePixelType As rstPixelType

			' A Nothing raster gives the same 99 / "Error" pair as an unknown pixel type, so
			' callers need to check only iType.
			If pRaster Is Nothing Then
                iType = 99			'denotes error
                ETG_GetPixelType = "Error"
                Exit Function
			End If

			pRasterProps = pRaster
			ePixelType = pRasterProps.PixelType

            ' Codes run 1 to 11 in order of increasing bit depth, with signed and unsigned pairs
            ' adjacent; for example PT_FLOAT gives iType 10 and "float", and PT_SHORT gives 6 and
            ' "16sbit".
            Select Case ePixelType
                Case rstPixelType.PT_U1
                    iType = 1 : ETG_GetPixelType = "1bit"
                Case rstPixelType.PT_U2
                    iType = 2 : ETG_GetPixelType = "2bit"
                Case rstPixelType.PT_U4
                    iType = 3 : ETG_GetPixelType = "4bit"
                Case rstPixelType.PT_UCHAR
                    iType = 4 : ETG_GetPixelType = "8bit"
                Case rstPixelType.PT_CHAR
                    iType = 5 : ETG_GetPixelType = "8sbit"
                Case rstPixelType.PT_SHORT
                    iType = 6 : ETG_GetPixelType = "16sbit"
                Case rstPixelType.PT_USHORT
                    iType = 7 : ETG_GetPixelType = "16bit"
                Case rstPixelType.PT_LONG
                    iType = 8 : ETG_GetPixelType = "32sbit"
                Case rstPixelType.PT_ULONG
                    iType = 9 : ETG_GetPixelType = "32bit"
                Case rstPixelType.PT_FLOAT
                    iType = 10 : ETG_GetPixelType = "float"
                Case rstPixelType.PT_DOUBLE
                    iType = 11 : ETG_GetPixelType = "double"
                Case Else
                    iType = 99 : ETG_GetPixelType = "Error"
            End Select

        Catch
            ET_WriteLogEntry(Err.Description, "ETG_GetPixelType", False)
            iType = 99 : ETG_GetPixelType = "Error"
        End Try
    End Function

	'--------------------------------------------------------------------------------------------------
	Function ETG_CreateRasterDataset(ByVal sDir As String, _
                                    ByVal sName As String, _
                                    ByVal sFormat As String, _
                                    ByVal pOrigin As ESRI.ArcGIS.Geometry.IPoint, _
                                    ByVal nCol As Integer, _
                                    ByVal nRow As Integer, _
                                    ByVal dCellSize As Double, _
                                    ByVal ePixelType As ESRI.ArcGIS.Geodatabase.rstPixelType, _
                                    ByVal pSR As ESRI.ArcGIS.Geometry.ISpatialReference2, _
                                    ByVal bPerm As Boolean, _
                                    Optional ByVal lNumBands As Integer = 1 _
                                    ) As ESRI.ArcGIS.Geodatabase.IRasterDataset2

        Dim pRasterDataset As IRasterDataset
		Dim pRasterWorkspaceEx As IRasterWorkspace2
		Dim pWorkspaceFact As IWorkspaceFactory2
		Dim pWS As IWorkspace

		Try
            ' New raster Ws factory
            Dim pFact As Type
            pWorkspaceFact = CreateObject("esriDataSourcesRaster.RasterWorkspaceFactory")
            ' For the ERDAS IMAGINE format a requested double pixel type is quietly narrowed to
            ' float, so the dataset returned may not have the pixel type that was asked for.
            If sFormat = "ERDAS IMAGINE" Then
                If ePixelType = rstPixelType.PT_DOUBLE Then
                    ePixelType = rstPixelType.PT_FLOAT
                End If
            End If

			pWS = pWorkspaceFact.OpenFromFile(sDir, 0)

            ' Creation is only attempted when the opened workspace supports IRasterWorkspace2;
            ' otherwise the failure is logged and Nothing returned.
            If TypeOf pWS Is ESRI.ArcGIS.Geodatabase.IRasterWorkspace2 Then

                pRasterWorkspaceEx = pWS
                ' dCellSize is passed for both the X and Y cell size, so every dataset built here
                ' has square cells; bPerm is passed as the final argument of CreateRasterDataset.
                pRasterDataset = pRasterWorkspaceEx.CreateRasterDataset( _
                                                        sName, _
                                                        sFormat, _
                                                        pOrigin, _
                                                        nCol, _
                                                        nRow, _
                                                        dCellSize, _
                                                        dCellSize, _
                                                        lNumBands, _
                                                        ePixelType, _
                                                        pSR, _
                                                        bPerm _
                                                        )
                ETG_CreateRasterDataset = pRasterDataset
            Else
                ET_WriteLogEntry("Error in creating RasterWorkspace factory", "ETG_CreateRasterDataset", False)
                ETG_CreateRasterDataset = Nothing
            End If

        Catch
            ' The version string from ET_GetVerString is appended to the logged error text.
            ET_WriteLogEntry(Err.Description & ET_GetVerString(), "ETG_CreateRasterDataset", False)
            ETG_CreateRasterDataset = Nothing
        Finally
            ' Clearing the locals in Finally does not affect the value already assigned to the
            ' function result.
            pWorkspaceFact = Nothing
            pWS = Nothing
            pRasterWorkspaceEx = Nothing
            pRasterDataset = Nothing
        End Try

    End Function

	'---------------------------------------------------------------------------------------------
	Function ETG_GetRawPixels(ByVal pRDS As ESRI.ArcGIS.Geodatabase.IRasterDataset, _
                            ByVal band As Integer) _
    As ESRI.ArcGIS.DataSourcesRaster.IRawPixels

        Dim pRasterBandColl As IRasterBandCollection
		Dim pRasterBand As IRasterBand
        Dim pRawPixels As IRawPixels


		Try
			' The dataset is cast to its band collection, and the band is then cast to IRawPixels;
			' an index out of range or a failed cast ends in the Catch and returns Nothing.
			pRasterBandColl = pRDS
			pRasterBand = pRasterBandColl.Item(band)
			pRawPixels = pRasterBand
			ETG_GetRawPixels = pRawPixels

		Catch		'error trap
			Dim oRet As Boolean = ET_WriteLogEntry(Err.Description, "ETG_GetRawPixels", False)
			ETG_GetRawPixels = Nothing

		Finally
			' Only the intermediate references are cleared; pRawPixels is left alone because it is
			' the value being returned.
			pRasterBandColl = Nothing
			pRasterBand = Nothing

		End Try

    End Function

	'------------------------------------------------------------------------------------
	' returns the value of a pixel block cell, or dNodata if the cell is empty
	'------------------------------------------------------------------------------------
	Function ETG_GetPBVal(ByVal dNodata As Double, ByVal pPB As IPixelBlock, _
				ByVal band As Short, ByVal x As Integer, ByVal y As Integer) As Double

		Try
            ' With Option Strict Off, GetVal's Object result is converted to text, so an empty
            ' cell value gives length 0 and dNodata is returned instead. GetVal is called a second
            ' time to fetch the actual value.
            If Len(Trim(pPB.GetVal(band, x, y))) <> 0 Then
                ETG_GetPBVal = pPB.GetVal(band, x, y)
            Else
                ETG_GetPBVal = dNodata
            End If
        Catch
            ' Any error, such as a band or x/y outside the block, also gives dNodata, so callers
            ' cannot tell a bad index from an empty cell.
            ETG_GetPBVal = dNodata      'error trap
        End Try
    End Function

	'----------------------------------------------------------------------------------------------------------------

	Function ETG_ResampleRaster(ByVal pRaster As IRaster, _
							ByVal dCellSize As Double) As IRasterDataset2


		Dim pGeoDataSet As IGeoDataset
        Dim pTrans As ITransformationOp
        Dim pOutDS As IGeoDataset
        Dim pNewRDS As IRasterDataset2

		Try
            ' Change pRaster to a GeoDataset within the Resample function
			pGeoDataSet = pRaster
			pTrans = New RasterTransformationOp
            ' Transform the GeoDataset pGeoDataSet with dCellSize with esriGeoAnalysisResampleBilinear.
            ' Output returned to ESRI.ArcGIS.Geodatabase.IGeoDataset pOutDS
            pOutDS = pTrans.Resample(pGeoDataSet, dCellSize, esriGeoAnalysisResampleEnum.esriGeoAnalysisResampleBilinear)
            ' Attempt to verify that it is now a RDataset and not just IGeoDataset
            pNewRDS = pOutDS
            ETG_ResampleRaster = pNewRDS
            Exit Function

        Catch   'error trap
            ET_WriteLogEntry(Err.Description, "ETG_ResampleRaster", False)
            ETG_ResampleRaster = Nothing
        Finally
            pGeoDataSet = Nothing
            pTrans = Nothing
            pOutDS = Nothing
            pNewRDS = Nothing
        End Try
    End Function

	'----------------------------------------------------------------------------------
	Public Sub ETG_CalcStats(ByVal pRDS As ESRI.ArcGIS.Geodatabase.IRasterDataset2)
        Try
            Dim pRasterBandColl As IRasterBandCollection
            pRasterBandColl = pRDS
            Dim i%
            Dim pRasterBand As IRasterBand
            Dim pRasterStats As IRasterStatistics

			' Bands are indexed from 0 to Count - 1; an error on any band ends the loop, so later
			' bands are left without statistics.
			For i = 0 To pRasterBandColl.Count - 1
				pRasterBand = pRasterBandColl.Item(i)
				pRasterStats = pRasterBand.Statistics
				' Statistics and a histogram are computed only for bands that have none yet, but
				' Recalculate below runs for every band.
				If pRasterStats Is Nothing Then
					pRasterBand.ComputeStatsAndHist()
					pRasterStats = pRasterBand.Statistics
				End If
				pRasterStats.Recalculate()
			Next

        Catch
            ' The generic message is logged in place of Err.Description, so the underlying cause
            ' is not recorded.
            Dim oRet As Boolean = ET_WriteLogEntry("Error computing statistics", "ETG_CalcStats", False)
        End Try
    End Sub
	'----------------------------------------------------------------------------------
	Public Sub ETG_CalcStatsPyr(ByVal pRDS As ESRI.ArcGIS.Geodatabase.IRasterDataset2)
		Dim bRet As Boolean
		Dim pPDialog As IProgressDialog2
		Dim pStepProg As IStepProgressor
		Dim pTrackCancel As ITrackCancel

		Try
			Dim pRasterBandColl As IRasterBandCollection
			Dim i%
			Dim pRasterBand As IRasterBand
			Dim pRasterStats As IRasterStatistics
			Dim nTotBand%

			pRasterBandColl = pRDS
			nTotBand = pRasterBandColl.Count

			' The progressor gets one step per band, with a step size of 1, so it is full after
			' the last band.
			bRet = ET_ProgDlg_Start(pPDialog, pStepProg, pTrackCancel, _
						nTotBand, 1, _
						PROGRESS_DEF_TITLE, PROGRESS_DEF_MSG, True)

			For i = 0 To pRasterBandColl.Count - 1
				' The counter is shown as 1-based, for example "2/3" while processing the band at
				' index 1 of a three-band dataset.
				pStepProg.Message = PROGRESS_STATSMSG & i + 1 & "/" & nTotBand
                ' Cancellation is checked before each band, after the progressor is stepped, so a
                ' cancel leaves that band and every later one unprocessed.
                bRet = pTrackCancel.Continue
                pStepProg.Step()
                If bRet = False Then GoTo BandsDone

                pRasterBand = pRasterBandColl.Item(i)
                pRasterStats = pRasterBand.Statistics
                If pRasterStats Is Nothing Then
                    pRasterBand.ComputeStatsAndHist()
                    pRasterStats = pRasterBand.Statistics
                End If
                pRasterStats.Recalculate()
            Next
' With no bands the loop never runs, so bRet still holds the result of ET_ProgDlg_Start at this
' point. Exit Sub still runs the Finally block, which closes the dialog.
BandsDone:  If Not bRet Then
                ET_WriteLogEntry("User cancelled", "", False)
                Exit Sub
            End If

			' The pyramid interface is chosen by whether ET_GetCalcString starts with "by"; either
			' way, pyramids are built only when none are present.
			If Left(ET_GetCalcString(), 2) = "by" Then
                Dim pPyramid2 As IRasterPyramid2
				pPyramid2 = pRDS
                If pPyramid2.Present Then Exit Sub
                pPyramid2.Create()
            Else
                Dim pPyramid As IRasterPyramid

				pPyramid = pRDS
				If pPyramid.Present Then GoTo PyramidsDone
				pPyramid.Create()
			End If
PyramidsDone:
        Catch
            Dim oRet As Boolean = ET_WriteLogEntry("Error building pyramids", "ETG_CalcStats", False)
        Finally
            ' The progress dialog is closed on every path, including cancel, an error, and the
            ' early exits when pyramids already exist.
            bRet = ET_ProgDlg_End(pPDialog, pStepProg, pTrackCancel)
        End Try

	End Sub

End Module
End Namespace
