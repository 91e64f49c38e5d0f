Imports ESRI.ArcGIS.Geodatabase

Namespace App.Support
Partial Module RasterHelpers
    ''' <summary>
    ''' Picks a default cell size from the extent area so that the grid holds roughly 100,000 cells.
    ''' Example: a 100,000 by 50,000 extent has area 5e9, and Sqrt(5e9 / 1e7) = 22.36 rounds to 22,
    ''' giving 220, or about 454 x 227 cells. Areas under 1e7 get 10. The result is always a
    ''' multiple of 10 in the extent's units.
    ''' </summary>
    Public Function ETG_GetDefaultCellSize(ByVal pFC As ESRI.ArcGIS.Geodatabase.IFeatureClass) As Double
        'Purpose: This function obtains an appropriate default
        '         for the cell size dialog on a conversion
        Dim dSize As Double
        Dim pEnvelope As ESRI.ArcGIS.Geometry.IEnvelope
        Dim dWidth As Double
        Dim dHeight As Double
        Dim pGeoDataset As ESRI.ArcGIS.Geodatabase.IGeoDataset
        Try

            'Get an extent for the layer
            pGeoDataset = pFC
            pEnvelope = pGeoDataset.Extent
            dWidth = pEnvelope.Width
            dHeight = pEnvelope.Height

            'Check for too few cells
            If dWidth * dHeight < 10000000.0# Then
                'Set to 10 if too few
                dSize = 10.0#
            Else
                'Compute appropriate value otherwise
                dSize = System.Math.Round(System.Math.Sqrt((dWidth * dHeight) / 10000000.0#), 0) * 10.0#
            End If

            'Assign the return value
            ETG_GetDefaultCellSize = dSize

        Catch

            ' On any failure 1000 is returned instead of an error, so the caller always gets a
            ' value.
            ETG_GetDefaultCellSize = 1000.0#

        End Try
    End Function
    ''' <summary>
    ''' Statistics are computed only when the band has none; statistics that already exist are used
    ''' as they are. Note the output order is dMax then dMin.
    ''' </summary>
    Public Function ETG_GetRasterStats(ByVal pRaster As ESRI.ArcGIS.Geodatabase.IRaster, ByVal iBand As Short, ByRef dMax As Double, ByRef dMin As Double) As Boolean
        'Purpose: This function gets the minimum and maximum values associated with
        '         a raster.  In forcing generation of statistics, a band needs to be
        '         specified

        Dim pRasterBandColl As ESRI.ArcGIS.DataSourcesRaster.IRasterBandCollection = pRaster

        'Get the requested band and its statistics
        Dim pRasterBand As ESRI.ArcGIS.DataSourcesRaster.IRasterBand = pRasterBandColl.Item(iBand)
        Dim pRasterStats As ESRI.ArcGIS.DataSourcesRaster.IRasterStatistics = pRasterBand.Statistics

        Try

            If pRasterStats Is Nothing Then

                'Calculate stats at band level if needed
                'Note: We were calculating an histogram
                'for a given band and that would take a long time
                'Now we are going to compute stats and histogram
                pRasterBand.ComputeStatsAndHist()
                pRasterStats = pRasterBand.Statistics
                pRasterStats.Recalculate()

            End If

            'Get the current min and max values for the band
            dMin = pRasterStats.Minimum
            dMax = pRasterStats.Maximum

            ETG_GetRasterStats = True

        Catch ex As Exception

            LogWriter.ET_WriteLogEntry(Err.Description, "ETG_GetRasterStats", False)
            ETG_GetRasterStats = False

        End Try
    End Function
    ''' <summary>
    ''' True only for the unsigned 8, 16 and 32-bit pixel types. False is also returned when the
    ''' raster parameters cannot be read, so False alone does not prove the type can stay.
    ''' </summary>
    Public Function ETG_NeedToChangeType(ByVal pRaster As ESRI.ArcGIS.Geodatabase.IRaster) As Boolean
        'Purpose: Returns a True/False value
        'if the data type of the raster requires a datatype change before being gridded,False otherwise
        Dim bRet As Boolean
        Dim dCellSize As Double
        Dim dNoData As Double
        Dim dLLX As Double
        Dim dLLY As Double
        Dim pSpRef As ESRI.ArcGIS.Geometry.ISpatialReference2 = Nothing
        Dim ePixelType As ESRI.ArcGIS.Geodatabase.rstPixelType
        Dim lCol As Integer
        Dim lRow As Integer
        Dim pEnv As ESRI.ArcGIS.Geometry.IEnvelope = Nothing
        Try

            bRet = ETG_GetGridParamsFromRaster(pRaster, pSpRef, ePixelType, dNoData, dCellSize, dLLX, dLLY, lCol, lRow, pEnv)
            If Not (bRet) Then
                ETG_NeedToChangeType = False
                Exit Function
            End If
            If (ePixelType = rstPixelType.PT_ULONG Or ePixelType = rstPixelType.PT_USHORT Or ePixelType = rstPixelType.PT_UCHAR) Then
                ETG_NeedToChangeType = True
            Else
                ETG_NeedToChangeType = False
            End If

        Catch ex As Exception

            LogWriter.ET_WriteLogEntry(Err.Description, "ETG_NeedToChangeType", False)
            ETG_NeedToChangeType = False
        End Try
    End Function

    ''' <summary>
    ''' Logs and returns False on any exception. ByRef outputs set before the failure keep their new
    ''' values. dLLX and dLLY are the lower-left corner of the extent, not a cell centre. iBand only
    ''' chooses which band's nodata value is read.
    ''' </summary>
    Public Function ETG_GetGridParamsFromRaster(ByVal pRaster As ESRI.ArcGIS.Geodatabase.IRaster, ByRef pSRef As ESRI.ArcGIS.Geometry.ISpatialReference2, ByRef ePixelType As ESRI.ArcGIS.Geodatabase.rstPixelType, ByRef dNodata As Double, ByRef dCellSize As Double, ByRef dLLX As Double, ByRef dLLY As Double, ByRef lCol As Integer, ByRef lRow As Integer, ByRef pEnv As ESRI.ArcGIS.Geometry.IEnvelope, Optional ByVal iBand As Short = 0) As Boolean

        'Purpose: Obtains parameters describing a raster to be gridded in ArcGIS format
        Dim dCellSizeX As Double
        Dim dCellSizeY As Double
        Dim pRasterProps As ESRI.ArcGIS.DataSourcesRaster.IRasterProps
        Dim sProc As String
        Dim sMsg As String
        Try

            pRasterProps = pRaster
            lCol = pRasterProps.Width
            lRow = pRasterProps.Height
            pSRef = pRasterProps.SpatialReference
            dNodata = ETG_GetNoDataValue(pRaster, iBand)
            ePixelType = pRasterProps.PixelType
            pEnv = pRasterProps.Extent
            dLLX = pEnv.LowerLeft.X
            dLLY = pEnv.LowerLeft.Y
            dCellSizeX = pRasterProps.MeanCellSize.X
            dCellSizeY = pRasterProps.MeanCellSize.Y
            ' Non-square cells are logged but not rejected, and the mean is used instead. Example:
            ' 30 by 40 cells give 35.
            If Not (dCellSizeX = dCellSizeY) Then
                sProc = "ComputeRasterParams"
                sMsg = "Unsupported nonsquare raster cell"
                LogWriter.ET_WriteLogEntry(sMsg, sProc, False)
            End If
            dCellSize = (dCellSizeX + dCellSizeY) / 2.0#
            ETG_GetGridParamsFromRaster = True

        Catch ex As Exception
            'Handle an error
            sMsg = "ComputeRasterParams"
            LogWriter.ET_WriteLogEntry(Err.Description, sMsg, False)
            ETG_GetGridParamsFromRaster = False

        End Try
    End Function
    ''' <summary>
    ''' Moves the origin half a cell down and left of the envelope corner. Example: corner (1000,
    ''' 2000) with cell 10 gives (995, 1995). CInt rounds to the nearest integer with halves going
    ''' to even, so a width of 1005 gives 100.5 and then 100 cells. A cell size of 0 makes CInt
    ''' overflow, which is caught here and returns False.
    ''' </summary>
    Public Function ETG_GetGridParamsFromEnvelope(ByVal pEnv As ESRI.ArcGIS.Geometry.IEnvelope, ByVal dCellSize As Double, ByRef dLLX As Double, ByRef dLLY As Double, ByRef iWidth As Integer, ByRef iHeight As Integer) As Boolean
        'This function computes grid parameters from an envelope and a cell size
        Dim dHeight As Double
        Dim dX0 As Double
        Dim dWidth As Double
        Dim dY0 As Double

        Try
            'Obtains parameters of output grid
            dX0 = pEnv.LowerLeft.X
            dY0 = pEnv.LowerLeft.Y

            'Obtain a corner of an ArcGrid
            'Must reduce origins by a half cell size
            dLLX = dX0 - (dCellSize / 2.0#)
            dLLY = dY0 - (dCellSize / 2.0#)
            dWidth = pEnv.Width
            dHeight = pEnv.Height

            'Get global dimensions
            'Number of cells rounded to the nearest integer
            iWidth = CInt(dWidth / dCellSize)
            iHeight = CInt(dHeight / dCellSize)
            ETG_GetGridParamsFromEnvelope = True

        Catch ex As Exception

            LogWriter.ET_WriteLogEntry(Err.Description, "ETG_GetGridParamsFromEnvelope", False)
            ETG_GetGridParamsFromEnvelope = False
        End Try
    End Function
    ''' <summary>
    ''' Returns -1e9 when the band's nodata value cannot be read. -10.0 ^ 9.0 is -(10 ^ 9) because ^
    ''' binds tighter than unary minus.
    ''' </summary>
    Public Function ETG_GetNoDataValue(ByVal pRaster As ESRI.ArcGIS.Geodatabase.IRaster, Optional ByVal iBand As Integer = 0) As Double
        'Purpose: This function obtains the nodata value of a raster band
        Dim pRasterProps As ESRI.ArcGIS.DataSourcesRaster.IRasterProps

        Try

            pRasterProps = pRaster
            ETG_GetNoDataValue = pRasterProps.NoDataValue(iBand)

        Catch

            'Return a very low number
            ETG_GetNoDataValue = -10.0 ^ 9.0#

        End Try

    End Function
    ''' <summary>
    ''' Also returns the source nodata value in dNodata and the output nodata value in dNodataOut:
    ''' 255 for U8, -32768 for I16, and -1e9 for I32, F32 and F64. An unknown sOutType returns False
    ''' before any type check. The range checks use the band's minimum and maximum.
    ''' </summary>
    Public Function ETG_CanChangeType(ByVal pRaster As ESRI.ArcGIS.Geodatabase.IRaster, ByVal iBand As Short, ByVal sOutType As String, ByRef dNodata As Double, ByRef dNodataOut As Double) As Boolean
        'Purpose: This function checks whether copying a raster
        'to a new data type may result in data loss.
        'If such a result is possible, the function returns False.
        'Otherwise, the data type can be changed without fear of data loss

        Dim pPixelType As ESRI.ArcGIS.Geodatabase.rstPixelType
        Dim dCellSize As Double
        Dim dMax As Double
        Dim dMin As Double
        Dim dLLX As Double
        Dim dLLY As Double
        Dim lCol As Integer
        Dim lRow As Integer
        Dim bRet As Boolean
        Dim pSpRef As ESRI.ArcGIS.Geometry.ISpatialReference2 = Nothing
        Dim pEnv As ESRI.ArcGIS.Geometry.IEnvelope = Nothing
        Try

            'Check the supported dimensions
            bRet = ETG_GetGridParamsFromRaster(pRaster, pSpRef, pPixelType, dNodata, dCellSize, dLLX, dLLY, lCol, lRow, pEnv, iBand)
            If Not (bRet) Then
                ETG_CanChangeType = False
                Exit Function
            End If

            'Get the min and max values of the raster
            bRet = ETG_GetRasterStats(pRaster, iBand, dMax, dMin)
            If Not (bRet) Then
                ETG_CanChangeType = False
                Exit Function
            End If

            'Get nodata output value
            Select Case sOutType
                Case "U8"
                    dNodataOut = 255.0#
                Case "I16"
                    dNodataOut = -32768.0#
                Case "I32"
                    ' -1e9 fits in an Integer and is exact as a Single, so the same value serves
                    ' I32, F32 and F64.
                    dNodataOut = -10.0 ^ 9.0#
                Case "F32"
                    dNodataOut = -10.0 ^ 9.0#
                Case "F64"
                    dNodataOut = -10.0 ^ 9.0#
                Case Else
                    ETG_CanChangeType = False
                    Exit Function
            End Select

            'Perform checks based on the current data type of the image
            Select Case pPixelType
                ' The 1, 2 and 4-bit types and unsigned bytes fit every output type, including U8.
                Case rstPixelType.PT_U1
                    ETG_CanChangeType = True
                    Exit Function

                Case rstPixelType.PT_U2
                    ETG_CanChangeType = True
                    Exit Function

                Case rstPixelType.PT_U4
                    ETG_CanChangeType = True
                    Exit Function

                Case rstPixelType.PT_UCHAR
                    ETG_CanChangeType = True
                    Exit Function

                Case rstPixelType.PT_CHAR
                    'Data may be lost if requested output type is U8
                    If sOutType = "U8" Then
                        If dMin < 0.0# Then
                            'If data is less than zero
                            'It won't fit into a U8 without losing data
                            ETG_CanChangeType = False
                            Exit Function
                        Else
                            ETG_CanChangeType = True
                            Exit Function
                        End If
                    Else
                        ETG_CanChangeType = True
                        Exit Function

                    End If

                Case rstPixelType.PT_SHORT
                    If sOutType = "U8" Then
                        'No data loss if data is in the right range
                        If dMin < 0.0# Or dMax > Byte.MaxValue Then
                            ETG_CanChangeType = False
                            Exit Function
                        Else
                            ETG_CanChangeType = True
                            Exit Function
                        End If
                    Else
                        'Other cases: data is never lost
                        ETG_CanChangeType = True
                        Exit Function
                    End If

                ' Unsigned values are never negative, so for I16 only the maximum needs testing.
                Case rstPixelType.PT_USHORT
                    If sOutType = "U8" Then
                        'No data loss if data is in the right range
                        If dMin < 0.0# Or dMax > Byte.MaxValue Then
                            ETG_CanChangeType = False
                            Exit Function
                        Else
                            ETG_CanChangeType = True
                            Exit Function
                        End If
                    ElseIf sOutType = "I16" Then
                        'No data loss if data is in the right range
                        If dMax > Short.MaxValue Then
                            ETG_CanChangeType = False
                            Exit Function
                        Else
                            ETG_CanChangeType = True
                            Exit Function
                        End If
                    Else
                        'All other cases no data is lost
                        ETG_CanChangeType = True
                        Exit Function
                    End If

                Case rstPixelType.PT_LONG
                    If sOutType = "U8" Then
                        'No data loss if data is in the right range
                        If dMin < 0.0# Or dMax > Byte.MaxValue Then
                            ETG_CanChangeType = False
                            Exit Function
                        Else
                            ETG_CanChangeType = True
                            Exit Function
                        End If
                    ElseIf sOutType = "I16" Then
                        'No data loss if data is in the right range
                        If dMin < Short.MinValue Or dMax > Short.MaxValue Then
                            ETG_CanChangeType = False
                            Exit Function
                        Else
                            ETG_CanChangeType = True
                            Exit Function
                        End If
                    Else
                        'Other cases no data is lost
                        ETG_CanChangeType = True
                        Exit Function
                    End If

                Case rstPixelType.PT_ULONG
                    If sOutType = "U8" Then
                        'No data loss if data is in the right range
                        If dMin < 0.0# Or dMax > Byte.MaxValue Then
                            ETG_CanChangeType = False
                            Exit Function
                        Else
                            ETG_CanChangeType = True
                            Exit Function
                        End If
                    ElseIf sOutType = "I16" Then
                        'No data loss if data is in the right range
                        If dMin < Short.MinValue Or dMax > Short.MaxValue Then
                            ETG_CanChangeType = False
                            Exit Function
                        Else
                            ETG_CanChangeType = True
                            Exit Function
                        End If
                    ElseIf sOutType = "I32" Then
                        'No data loss if data is in the right range
                        If dMax > Integer.MaxValue Then
                            ETG_CanChangeType = False
                            Exit Function
                        Else
                            ETG_CanChangeType = True
                            Exit Function
                        End If
                    Else
                        'Other cases no data is lost
                        ETG_CanChangeType = True
                        Exit Function
                    End If

                ' Float input goes only to float outputs. Integer outputs are refused even for
                ' whole-number data, because only the minimum and maximum are known here.
                Case rstPixelType.PT_FLOAT
                    If sOutType = "F32" Then
                        'No data loss moving to F32
                        ETG_CanChangeType = True
                        Exit Function
                    ElseIf sOutType = "F64" Then
                        'No data loss moving to F64
                        ETG_CanChangeType = True
                        Exit Function
                    Else
                        'All other cases, data may be lost
                        ETG_CanChangeType = False
                        Exit Function
                    End If

                Case rstPixelType.PT_DOUBLE
                    'F32
                    If sOutType = "F32" Then
                        ' ±3.4028235E+38 is the largest single-precision magnitude.
                        If dMin < -3.4028235E+38 Or dMax > 3.4028235E+38 Then
                            'No data is lost if data is in the right range
                            ETG_CanChangeType = False
                            Exit Function
                        Else
                            ETG_CanChangeType = True
                            Exit Function
                        End If
                    ElseIf sOutType = "F64" Then
                        'No data is lost moving to F64
                        ETG_CanChangeType = True
                        Exit Function
                    Else
                        ETG_CanChangeType = False
                        Exit Function
                    End If

                ' Any pixel type not listed above returns False.
                Case Else
                    ETG_CanChangeType = False
                    Exit Function

            End Select

        Catch ex As Exception

            LogWriter.ET_WriteLogEntry(Err.Description, "ETG_CanChangeType", False)
            ETG_CanChangeType = False

        End Try
    End Function

    Public Function ETG_ChangeDataType(ByVal pRasterIn As ESRI.ArcGIS.Geodatabase.IRaster, ByVal sDir As String, ByVal sName As String, ByVal sFormat As String, ByVal sOutType As String, ByVal bPerm As Boolean, Optional ByVal bSilent As Boolean = False, Optional ByVal sTit As String = "", Optional ByVal sDesc As String = "") As ESRI.ArcGIS.Geodatabase.IRasterDataset2
        'Purpose: This function copies a raster into a new dataset of the
        'requested data type, named sName when the result is permanent
        'sOutType is one of U8, I16, I32, F32, or F64

        Dim pRasterInBandColl As ESRI.ArcGIS.DataSourcesRaster.IRasterBandCollection

        Dim pOutDS As ESRI.ArcGIS.Geodatabase.IRasterDataset2 = Nothing

        Dim pPnt As ESRI.ArcGIS.Geodatabase.IPnt

        Dim dLLX As Double
        Dim dLLY As Double
        Dim lCol As Integer
        Dim lRow As Integer
        Dim pPixelType As ESRI.ArcGIS.Geodatabase.rstPixelType
        Dim dNodata As Double
        Dim dCellSize As Double
        Dim bRet As Boolean
        Dim bContinue As Boolean
        Dim pSpRef As ESRI.ArcGIS.Geometry.ISpatialReference2 = Nothing
        Dim sPixelType As String
        Dim iDataType As Short
        Dim iBands As Short
        Dim pRasterOutType As ESRI.ArcGIS.Geodatabase.rstPixelType
        Dim pPt As ESRI.ArcGIS.Geometry.IPoint
        Dim lNewXPos As Long
        Dim lNewYPos As Long
        Dim pBlockSize As ESRI.ArcGIS.Geodatabase.IPnt
        Dim iBlockCount As Integer
        Dim pOutRasterBandColl As ESRI.ArcGIS.DataSourcesRaster.IRasterBandCollection
        Dim iBand As Short
        Dim dNodataOut As Double
        Dim iPBXSize As Integer
        Dim iPBYSize As Integer
        Dim iYFromLocation As Integer
        Dim iXFromLocation As Integer
        Dim pInBlockSize As ESRI.ArcGIS.Geodatabase.IPnt
        Dim bResized As Boolean
        Dim iBlockWidth As Integer
        Dim iBlockHeight As Integer
        Dim pPixelBlock As ESRI.ArcGIS.DataSourcesRaster.IPixelBlock3
        Dim pInPixelBlock As ESRI.ArcGIS.Geodatabase.IPixelBlock
        Dim pPBOutPnt As ESRI.ArcGIS.Geodatabase.IPnt
        Dim pPBOutCache As Object
        Dim pPBRawPixels As ESRI.ArcGIS.DataSourcesRaster.IRawPixels
        Dim pRasterOutProps As ESRI.ArcGIS.DataSourcesRaster.IRasterProps
        Dim lRepNum As Int64
        Dim pProgDiag As ESRI.ArcGIS.Framework.IProgressDialog2 = Nothing
        Dim pProgFact As ESRI.ArcGIS.Framework.IProgressDialogFactory
        Dim pRasterOutBand As ESRI.ArcGIS.DataSourcesRaster.IRasterBand
        Dim pRasterOutStats As ESRI.ArcGIS.DataSourcesRaster.IRasterStatistics
        Dim pStepProg As ESRI.ArcGIS.esriSystem.IStepProgressor = Nothing
        Dim pTrackCan As ESRI.ArcGIS.esriSystem.ITrackCancel = Nothing
        Dim pOutEnv As ESRI.ArcGIS.Geometry.IEnvelope = Nothing
        Dim dInValue As Double
        Dim vaOut As System.Array
        Dim iCase As Long
        Dim sMsg As String
        Dim sProc As String
        Try

            pRasterInBandColl = pRasterIn
            iBands = pRasterInBandColl.Count

            'Construct the output envelope
            bRet = ETG_GetGridParamsFromRaster(pRasterIn, pSpRef, pPixelType, dNodata, dCellSize, dLLX, dLLY, lCol, lRow, pOutEnv)
            If Not (bRet) Then

                'Handle an error
                sMsg = "Error obtaining raster grid parameters"
                sProc = "ETG_ChangeDataType"
                LogWriter.ET_WriteLogEntry(sMsg, sProc, False)
                ETG_ChangeDataType = Nothing
                Exit Function

            End If

            'Get the pixel data type of the raster
            sPixelType = RasterHelpers.ETG_GetPixelType(pRasterIn, iDataType)
            If sPixelType = "OK" Then
                sMsg = "Invalid Output ArcGIS Grid Pixel Type"
                sProc = "ETG_ChangeDataType"
                bRet = LogWriter.ET_WriteLogEntry(sMsg, sProc, False)
                ETG_ChangeDataType = Nothing
                Exit Function
            End If

            'Tiff format does not support "F64"
            If sFormat = "TIFF" Then
                If sOutType = "F64" Then
                    sOutType = "F32"
                End If
            End If

            'Handle Pixel Type based on the requested data type
            Select Case sOutType
                Case "U8"
                    'UCHAR
                    pRasterOutType = rstPixelType.PT_UCHAR

                Case "I16"
                    'SHORT
                    pRasterOutType = rstPixelType.PT_SHORT

                Case "I32"
                    'LONG
                    pRasterOutType = rstPixelType.PT_LONG

                Case "F32"
                    'FLOAT
                    pRasterOutType = rstPixelType.PT_FLOAT

                Case "F64"
                    'DOUBLE
                    pRasterOutType = rstPixelType.PT_DOUBLE

                Case Else

                    'Handle an error
                    sMsg = "Invalid Output ArcGIS Grid Pixel Type"
                    sProc = "ETG_ChangeDataType"
                    bRet = LogWriter.ET_WriteLogEntry(sMsg, sProc, False)
                    ETG_ChangeDataType = Nothing
                    Exit Function
            End Select

            'Set the origin of the output dataset
            iCase = 2
            pPt = New ESRI.ArcGIS.Geometry.Point
            ' The output origin is the lower-left corner of the input extent, as returned by
            ' ETG_GetGridParamsFromRaster.
            pPt.PutCoords(dLLX, dLLY)

            'Create a temporary dataset to perform modifications on
            If Not (bPerm) Then

                ' A result that is not permanent goes to a temporary IMG dataset, and sDir, sName
                ' and sFormat are then not used. Either way the output gets the input's band
                ' count, size, cell size and spatial reference.
                pOutDS = RasterHelpers.ETG_CreateRasterDataset(PathHelper.ETG_GetDir(), TempNames.ETG_GetTempRasterName("IMG", ""), "IMG", pPt, lCol, lRow, dCellSize, pRasterOutType, pSpRef, True, iBands)

            Else
                pOutDS = RasterHelpers.ETG_CreateRasterDataset(sDir, sName, sFormat, pPt, lCol, lRow, dCellSize, pRasterOutType, pSpRef, True, iBands)

            End If

            pOutRasterBandColl = pOutDS

            'Cycle through each band copying the data
            For iBand = 0 To iBands - 1
                iCase = 1

                ' The copy goes on even when this check fails. The call still has to run because
                ' it fills dNodata and dNodataOut, which are used for every cell below. Values
                ' that do not fit the output type become nodata in the cell loop. If the call
                ' fails before it picks an output nodata value, dNodataOut keeps the value from
                ' the previous band, or 0 on the first band.
                bRet = ETG_CanChangeType(pRasterIn, iBand, sOutType, dNodata, dNodataOut)
                If Not (bRet) Then

                    'Handle an error
                    sMsg = "Cannot Change Band Type"
                    sProc = "ETG_ChangeDataType"
                    bRet = LogWriter.ET_WriteLogEntry(sMsg, sProc, False)
                End If

                'Get the output band's raw pixels
                iCase = 3

                'Get Destination Raster Band
                'ranges from 0 to iBands-1
                pPBRawPixels = RasterHelpers.ETG_GetRawPixels(pOutDS, iBand)
                If pPBRawPixels Is Nothing Then
                    sMsg = "Error obtaining output image raster band"
                    sProc = "ETG_ChangeDataType"
                    bRet = LogWriter.ET_WriteLogEntry(sMsg, sProc, False)
                    ETG_ChangeDataType = Nothing
                    Exit Function
                End If
                pPBOutCache = pPBRawPixels.AcquireCache()
                pRasterOutProps = pPBRawPixels

                Select Case sOutType

                    Case "U8"
                        ' The nodata value is set with the same .NET type as the output pixels.
                        ' The values 255, -32768 and -1e9 each fit their type.
                        pRasterOutProps.NoDataValue = CByte(dNodataOut)
                    Case "I16"
                        pRasterOutProps.NoDataValue = CShort(dNodataOut)
                    Case "I32"
                        pRasterOutProps.NoDataValue = CInt(dNodataOut)
                    Case "F32"
                        pRasterOutProps.NoDataValue = CSng(dNodataOut)
                    Case "F64"
                        pRasterOutProps.NoDataValue = dNodataOut
                End Select

                'Set a reference point for the upper left corner of output band
                iCase = 4
                pPBOutPnt = New ESRI.ArcGIS.Geodatabase.Pnt

                'The maximum chunk size when reading chunks
                iBlockWidth = 1024
                ' Blocks are at most 1024 x 1024 pixels. A raster smaller than that in one
                ' direction is read as a single block in that direction.
                If lCol < iBlockWidth Then
                    iBlockWidth = lCol
                End If

                'Assume 1024 by 1024 chunks reading
                iBlockHeight = 1024

                'Make sure grid is big enough
                If lRow < iBlockHeight Then
                    iBlockHeight = lRow
                End If

                'Size of the chunks
                pBlockSize = New ESRI.ArcGIS.Geodatabase.Pnt

                pBlockSize.X = iBlockWidth
                pBlockSize.Y = iBlockHeight

                'Compute the total number of chunks
                iBlockCount = System.Math.Round(lCol / iBlockWidth + 0.49) * System.Math.Round(lRow / iBlockHeight + 0.49)

                'Display a progress indicator
                System.Windows.Forms.Application.DoEvents()
                ' Each band gets its own cancel tracker and progress dialog, with a range of 0 to
                ' the block count of one band; the previous band's dialog is hidden first. In
                ' silent mode there is no tracker and the copy cannot be cancelled.
                If Not bSilent Then
                    pTrackCan = New ESRI.ArcGIS.Display.CancelTracker
                    pTrackCan.CheckTime = 10

                    'Create a step progressor
                    pProgFact = New ESRI.ArcGIS.Framework.ProgressDialogFactory
                    If pProgDiag IsNot Nothing Then pProgDiag.HideDialog()
                    pProgDiag = pProgFact.Create(pTrackCan, 0)
                    With pProgDiag
                        .CancelEnabled = True
                        .Description = sDesc
                        .Title = sTit
                        .Animation = ESRI.ArcGIS.Framework.esriProgressAnimationTypes.esriProgressSpiral
                    End With
                    bContinue = True

                    pStepProg = pProgDiag
                    With pStepProg
                        .MinRange = 0
                        .MaxRange = iBlockCount
                        .StepValue = 1
                    End With
                End If

                'Write Rows
                iCase = 5
                lRepNum = 1
                For lNewYPos = 0 To (lRow - 1) Step iBlockHeight

                    'Write Columns
                    For lNewXPos = 0 To (lCol - 1) Step iBlockWidth

                        'The chunks will be variable length
                        If Not bSilent Then

                            ' + binds tighter than &, so the band number is shown counting from 1,
                            ' e.g. "Band: 1 of 3".
                            pStepProg.Message = "Band: " & iBand + 1 & " of " & iBands & vbNewLine & "Block: " & lRepNum & " of " & iBlockCount & vbNewLine
                            bContinue = pTrackCan.Continue
                            pStepProg.Step()
                            ' Exit For leaves only the column loop, and the row loop keeps
                            ' running. A cancellation takes effect through the bContinue test
                            ' after both loops end.
                            If Not (bContinue) Then

                                'Handle cancellation
                                Exit For
                            End If
                        End If

                        'Assume chunk reading
                        If lCol - lNewXPos <= iBlockWidth Then

                            'The value was less that the number of pixels
                            pBlockSize.X = lCol - lNewXPos
                            iPBXSize = pBlockSize.X

                        Else
                            'The value can be a full row length
                            iPBXSize = iBlockWidth

                        End If
                        If lRow - lNewYPos <= iBlockHeight Then
                            pBlockSize.Y = lRow - lNewYPos
                            iPBYSize = pBlockSize.Y

                        Else
                            'The value can be a full column width
                            iPBYSize = iBlockHeight

                        End If

                        'Define the output pixel block
                        iCase = 501
                        pPixelBlock = pPBRawPixels.CreatePixelBlock(pBlockSize)

                        iCase = 502
                        ' The array is indexed (column, row), which is why every SetValue below
                        ' passes x before y.
                        vaOut = pPixelBlock.PixelData(0)

                        'Read the matching block of the input raster
                        iCase = 503
                        pPnt = New ESRI.ArcGIS.Geodatabase.Pnt
                        pPnt.SetCoords(lNewXPos, lNewYPos)
                        pInBlockSize = New ESRI.ArcGIS.Geodatabase.Pnt
                        pInBlockSize.X = pBlockSize.X
                        pInBlockSize.Y = pBlockSize.Y
                        ' The input block has the same size as the output block. iBand is
                        ' passed to ETG_GetPBVal to pick the band being copied.
                        pInPixelBlock = pRasterIn.CreatePixelBlock(pInBlockSize)
                        ' Pixel positions count from the upper left of the raster. The input block
                        ' read at (lNewXPos, lNewYPos) therefore lines up with the output block
                        ' written at the same position below.
                        pRasterIn.Read(pPnt, pInPixelBlock)

                        'Loop through each cell perforing a conversion as needed
                        iCase = 505
                        For iYFromLocation = 0 To iPBYSize - 1
                            For iXFromLocation = 0 To iPBXSize - 1

                                iCase = 506
                                'The safeget functions will not generate errors
                                'If a coordinate is outside of an image
                                dInValue = RasterHelpers.ETG_GetPBVal(dNodata, pInPixelBlock, iBand, iXFromLocation, iYFromLocation)

                                'Set the cell's value
                                iCase = 51
                                ' Cells that match the source nodata value are written as the
                                ' output nodata value, converted to the element type of the output
                                ' array.
                                If isNodata(dInValue, dNodata) Then

                                    'Set No Data if the value was not set
                                    iCase = 52
                                    Select Case sOutType

                                        Case "U8"
                                            vaOut.SetValue(CByte(dNodataOut), iXFromLocation, iYFromLocation)

                                        Case "I16"
                                            vaOut.SetValue(CShort(dNodataOut), iXFromLocation, iYFromLocation)

                                        Case "I32"
                                            vaOut.SetValue(CInt(dNodataOut), iXFromLocation, iYFromLocation)

                                        Case "F32"
                                            vaOut.SetValue(CSng(dNodataOut), iXFromLocation, iYFromLocation)

                                        Case "F64"
                                            vaOut.SetValue(dNodataOut, iXFromLocation, iYFromLocation)

                                    End Select

                                Else
                                    'Copy the value within the range of the output type
                                    iCase = 54
                                    Select Case sOutType

                                        Case "U8"

                                            'Value does not accommodate a value
                                            If dInValue > Byte.MaxValue Or dInValue < 0.0# Then

                                                'Set to nodata
                                                dInValue = dNodataOut
                                            End If
                                            ' CByte rounds any fraction with halves going to even,
                                            ' so 2.5 is written as 2. Values outside 0 to 255 were
                                            ' replaced by dNodataOut just above, and that value is
                                            ' 255 or 0, so CByte does not overflow.
                                            vaOut.SetValue(CByte(dInValue), iXFromLocation, iYFromLocation)
                                        Case "I16"
                                            If dInValue < Short.MinValue Or dInValue > Short.MaxValue Then

                                                'Data are outside acceptable range
                                                dInValue = dNodataOut
                                                vaOut.SetValue(CShort(dInValue), iXFromLocation, iYFromLocation)
                                            Else

                                                'We've already tested and know that the cell is not nodata
                                                'and that we can copy it without a rangechange
                                                'Replace the value in the raster
                                                If iDataType >= 10 Then
                                                    vaOut.SetValue(CShort(System.Math.Round(dInValue, 0)), iXFromLocation, iYFromLocation)
                                                Else
                                                    vaOut.SetValue(CShort(dInValue), iXFromLocation, iYFromLocation)
                                                End If
                                            End If

                                        Case "I32"
                                            If dInValue < Integer.MinValue Or dInValue > Integer.MaxValue Then

                                                'Data are outside acceptable range
                                                dInValue = dNodataOut
                                                vaOut.SetValue(CInt(dInValue), iXFromLocation, iYFromLocation)
                                            Else

                                                'We've already tested and know that the cell is not nodata
                                                'and that we can copy it without a rangechange
                                                'Replace the value in the raster
                                                If iDataType >= 10 Then
                                                    vaOut.SetValue(CInt(System.Math.Round(dInValue, 0)), iXFromLocation, iYFromLocation)
                                                Else
                                                    vaOut.SetValue(CInt(dInValue), iXFromLocation, iYFromLocation)
                                                End If
                                            End If

                                        Case "F32"
                                            ' Doubles outside the single-precision range become
                                            ' nodata. In range, CSng keeps the nearest
                                            ' single-precision value.
                                            If dInValue < -3.4028235E+38 Or dInValue > 3.4028235E+38 Then

                                                'Data are outside acceptable range
                                                dInValue = dNodataOut
                                                vaOut.SetValue(CSng(dInValue), iXFromLocation, iYFromLocation)
                                            Else

                                                'We've already tested and know that the cell is not nodata
                                                'and that we can copy it without a rangechange
                                                'Replace the value in the raster
                                                vaOut.SetValue(CSng(dInValue), iXFromLocation, iYFromLocation)
                                            End If

                                        Case "F64"
                                            If dInValue < Double.MinValue Or dInValue > Double.MaxValue Then

                                                'Data are outside acceptable range
                                                dInValue = dNodataOut
                                                vaOut.SetValue(dInValue, iXFromLocation, iYFromLocation)
                                            Else

                                                'We've already tested and know that the cell is not nodata
                                                'and that we can copy it without a rangechange
                                                vaOut.SetValue(dInValue, iXFromLocation, iYFromLocation)
                                            End If

                                    End Select
                                End If

                            Next

                        Next

                        'Write the pixel block to the output band
                        iCase = 55
                        pPBOutPnt.X = lNewXPos
                        pPBOutPnt.Y = lNewYPos
                        pPixelBlock.PixelData(0) = vaOut
                        pPBRawPixels.Write(pPBOutPnt, pPixelBlock)

                        'Clear the pixel blocks
                        vaOut = Nothing
                        pInPixelBlock = Nothing

                        lRepNum = lRepNum + 1

                    Next

                    'Set the pixel block back to full arrangement
                    iCase = 6
                    bResized = False
                    ' When lCol is not a multiple of the block width, each row ends on a narrow
                    ' block and pBlockSize.X still holds that narrow width. It is widened back here
                    ' so the next row starts with full-width blocks again.
                    If pBlockSize.X <> iBlockWidth Then
                        pBlockSize.X = iBlockWidth
                        bResized = True
                    End If
                    If lRow - lNewYPos < iBlockHeight Then

                        'Found a change of length
                        pBlockSize.Y = lRow - lNewYPos
                        bResized = True
                    End If
                    If bResized Then

                        'Change the size of the pixel block
                        pPixelBlock = pPBRawPixels.CreatePixelBlock(pBlockSize)

                        'Assign the cache to the pixel block
                        vaOut = pPixelBlock.PixelData(0)
                    End If
                    iCase = 61

                Next

                iCase = 7

                'Incrementing and querying the step progress bar must be done
                'Prior to writing and releasing local objects
                If Not bSilent Then
                    pStepProg.Position = 0

                    'The operation may have been canceled
                    If Not bContinue Then
                        sMsg = "Operation not Completed"
                        sProc = ""

                        'Handle cancellation
                        bRet = LogWriter.ET_WriteLogEntry(sMsg, sProc, False)
                        ETG_ChangeDataType = Nothing
                        Exit Function

                    End If
                End If

                ' The cache taken with AcquireCache is handed back once every block of the band
                ' has been written.
                pPBRawPixels.ReturnCache(pPBOutCache) : pPBOutCache = Nothing

                'read a raster band at a time
                iCase = 8
                pRasterOutBand = pOutRasterBandColl.Item(iBand)

                'Change does not have intrinsic no data information
                pRasterOutStats = pRasterOutBand.Statistics

                'Calculate stats
                If pRasterOutStats Is Nothing Then
                    pRasterOutBand.ComputeStatsAndHist()
                    pRasterOutStats = pRasterOutBand.Statistics
                End If
                ' Recalculate runs for every band, because the band's values were just written.
                pRasterOutStats.Recalculate()

                iCase = 9

            Next

            ETG_ChangeDataType = pOutDS

        Catch ex As Exception

            ' The iCase value added to the procedure name marks the stage that failed, e.g.
            ' ETG_Change_type.503 for the input read. The codes are markers only, and their
            ' numbers do not follow the order of the steps.
            LogWriter.ET_WriteLogEntry(Err.Description & GeoHelpers.ET_GetVerString(), "ETG_Change_type." & iCase, False)
            ETG_ChangeDataType = Nothing

        Finally

            'Removing both references results in releasing memory
            If pProgDiag IsNot Nothing Then
                ' The dialog is hidden on every exit path, including errors and cancellation,
                ' before the references are dropped.
                pProgDiag.HideDialog()
            End If
            pTrackCan = Nothing
            pProgFact = Nothing
            pProgDiag = Nothing
            vaOut = Nothing
            ' Clearing pOutDS here does not clear the return value, which already holds its own
            ' reference to the dataset.
            pOutDS = Nothing
            pSpRef = Nothing
            pRasterOutProps = Nothing
            pPixelBlock = Nothing
            pInPixelBlock = Nothing
            pPBOutPnt = Nothing
            pBlockSize = Nothing
            pInBlockSize = Nothing
            If pPBOutCache IsNot Nothing Then pPBRawPixels.ReturnCache(pPBOutCache)
            pPBOutCache = Nothing
            pOutRasterBandColl = Nothing
            pRasterOutBand = Nothing
            pRasterOutStats = Nothing
            pPBRawPixels = Nothing
            pProgFact = Nothing
            pProgDiag = Nothing
            pStepProg = Nothing
            pTrackCan = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns 0 on failure, so a caller that divides by the result must test for 0 first.
    ''' </summary>
    Public Function ETG_GetRasterCellSize(ByVal pRaster As ESRI.ArcGIS.Geodatabase.IRaster) As Double
        'Purpose: This function computes the cell size associated with a raster
        Dim dXCellSize As Double
        Dim dYCellSize As Double
        Dim pRasterProps As ESRI.ArcGIS.DataSourcesRaster.IRasterProps
        Dim sMsg As String
        Dim sProc As String

        Try

            'Verify square cells
            pRasterProps = pRaster
            dXCellSize = pRasterProps.MeanCellSize.X
            dYCellSize = pRasterProps.MeanCellSize.Y
            If Not (dXCellSize = dYCellSize) Then
                sProc = "ComputeRasterParams"
                sMsg = "Unsupported nonsquare raster cell"
                LogWriter.ET_WriteLogEntry(sMsg, sProc, False)
            End If
            ETG_GetRasterCellSize = (dXCellSize + dYCellSize) / 2.0#

        Catch ex As Exception

            'Handle an error
            sMsg = "ETG_GetRasterCellSize"
            LogWriter.ET_WriteLogEntry(Err.Description, sMsg, False)
            ETG_GetRasterCellSize = 0.0#

        End Try
    End Function
    ''' <summary>
    ''' Errors are swallowed. Because the renderer is assigned last, a failure leaves the layer's
    ''' existing renderer in place.
    ''' </summary>
    Public Sub ETG_RenderRasterSlope(ByVal pRLayer As ESRI.ArcGIS.Carto.IRasterLayer)
        'Purpose: This function renders a slope raster in classes
        'using a green to red color ramp

        Dim iCount As Integer
        Dim pFromColor As ESRI.ArcGIS.Display.IColor
        Dim pToColor As ESRI.ArcGIS.Display.IColor
        Dim pColorRamp As ESRI.ArcGIS.Display.IAlgorithmicColorRamp
        Dim pRres As ESRI.ArcGIS.Carto.IRasterRenderer
        Dim pRasterRen As ESRI.ArcGIS.Carto.IRasterClassifyColorRampRenderer
        Dim bRampOK As Boolean
        Dim pRSym As ESRI.ArcGIS.Display.ISimpleFillSymbol

        Const iNum As Integer = 9

        Try

            'Start with a green to red color ramp
            pFromColor = New ESRI.ArcGIS.Display.RgbColor
            pFromColor.RGB = RGB(56, 168, 0)

            'Create intermediate colors and a ramp for the symbology
            pToColor = New ESRI.ArcGIS.Display.RgbColor
            pToColor.RGB = RGB(255, 0, 0)
            pColorRamp = New ESRI.ArcGIS.Display.AlgorithmicColorRamp
            pColorRamp.Size = iNum
            pColorRamp.FromColor = pFromColor
            pColorRamp.ToColor = pToColor
            bRampOK = True
            pColorRamp.CreateRamp(bRampOK)

            'Set colors for class breaks raster renderer
            pRasterRen = New ESRI.ArcGIS.Carto.RasterClassifyColorRampRenderer
            pRres = pRasterRen
            pRres.Raster = pRLayer.Raster
            ' ClassCount is set before Update so that the breaks are computed for 9 classes.
            pRasterRen.ClassCount = iNum

            'Create class break groups
            pRres.Update()
            pRSym = New ESRI.ArcGIS.Display.SimpleFillSymbol

            For iCount = 0 To pRasterRen.ClassCount - 1

                pRSym.Color = pColorRamp.Color(iCount)
                pRasterRen.Symbol(iCount) = pRSym

            Next

            pRLayer.Renderer = pRasterRen

        Catch

        End Try
    End Sub

    ''' <summary>
    ''' Ten classes. Index 0, starting at -1, is labelled Flat. Indexes 1 to 9 split 0 to 360
    ''' degrees at 22.5 and then every 45 degrees. North appears at both ends because it spans 337.5
    ''' through 360 to 22.5. Index 9 reuses index 1's colour value so both parts of North draw
    ''' alike. dBreaks, pSymbols and sLabels must keep the same indexes.
    ''' </summary>
    Public Sub ETG_GetClassBreaksRasterAspect(ByVal pRLayer As ESRI.ArcGIS.Carto.IRasterLayer)
        'Purpose: This function sets a classified rendering to a raster to show aspect
        'numeric codes instead of value colors
        Dim pSym As ESRI.ArcGIS.Display.ISimpleFillSymbol
        Dim pRGB As ESRI.ArcGIS.Display.IColor
        Dim sLabels(0 To 9) As String
        Dim dBreaks(0 To 9) As Double
        Dim pSymbols(0 To 9) As ESRI.ArcGIS.Display.ISimpleFillSymbol

        Try

            'Legend Descriptions
            'Flat
            'North
            'Northeast
            'East
            'Southeast
            'South
            'Southwest
            'West
            'Northwest
            'North (just below 360)

            'And define default reclass values
            dBreaks(0) = -1.0
            dBreaks(1) = 0.0
            dBreaks(2) = 22.5
            dBreaks(3) = 67.5
            dBreaks(4) = 112.5
            dBreaks(5) = 157.5
            dBreaks(6) = 202.5
            dBreaks(7) = 247.5
            dBreaks(8) = 292.5
            dBreaks(9) = 337.5

            pSym = New ESRI.ArcGIS.Display.SimpleFillSymbol
            pRGB = New ESRI.ArcGIS.Display.RgbColor
            pRGB.RGB = 45068207
            pSym.Color = pRGB
            pSymbols(0) = pSym
            sLabels(0) = "Flat"
            pSym = New ESRI.ArcGIS.Display.SimpleFillSymbol
            pRGB = New ESRI.ArcGIS.Display.RgbColor
            pRGB.RGB = 33554687
            pSym.Color = pRGB
            pSymbols(1) = pSym
            sLabels(1) = "North"
            pSym = New ESRI.ArcGIS.Display.SimpleFillSymbol
            pRGB = New ESRI.ArcGIS.Display.RgbColor
            pRGB.RGB = 33596927
            pSym.Color = pRGB
            pSymbols(2) = pSym
            sLabels(2) = "Northeast"
            pSym = New ESRI.ArcGIS.Display.SimpleFillSymbol
            pRGB = New ESRI.ArcGIS.Display.RgbColor
            pRGB.RGB = 33619967
            pSym.Color = pRGB
            pSymbols(3) = pSym
            sLabels(3) = "East"
            pSym = New ESRI.ArcGIS.Display.SimpleFillSymbol
            pRGB = New ESRI.ArcGIS.Display.RgbColor
            pRGB.RGB = 33619712
            pSym.Color = pRGB
            pSymbols(4) = pSym
            sLabels(4) = "Southeast"
            pSym = New ESRI.ArcGIS.Display.SimpleFillSymbol
            pRGB = New ESRI.ArcGIS.Display.RgbColor
            pRGB.RGB = 50331392
            pSym.Color = pRGB
            pSymbols(5) = pSym
            sLabels(5) = "South"
            pSym = New ESRI.ArcGIS.Display.SimpleFillSymbol
            pRGB = New ESRI.ArcGIS.Display.RgbColor
            pRGB.RGB = 50308352
            pSym.Color = pRGB
            pSymbols(6) = pSym
            sLabels(6) = "Southwest"
            pSym = New ESRI.ArcGIS.Display.SimpleFillSymbol
            pRGB = New ESRI.ArcGIS.Display.RgbColor
            pRGB.RGB = 50266112
            pSym.Color = pRGB
            pSymbols(7) = pSym
            sLabels(7) = "West"
            pSym = New ESRI.ArcGIS.Display.SimpleFillSymbol
            pRGB = New ESRI.ArcGIS.Display.RgbColor
            pRGB.RGB = 50266367
            pSym.Color = pRGB
            pSymbols(8) = pSym
            sLabels(8) = "Northwest"
            pSym = New ESRI.ArcGIS.Display.SimpleFillSymbol
            pRGB = New ESRI.ArcGIS.Display.RgbColor
            pRGB.RGB = 33554687
            pSym.Color = pRGB
            pSymbols(9) = pSym
            sLabels(9) = "North"
            ETG_SetClassBreaksRaster(pRLayer, dBreaks, pSymbols, sLabels)

        Catch

        End Try
    End Sub

    ''' <summary>
    ''' The class count comes from dBreaks, so pSymbols and sLabels need at least as many entries or
    ''' the loop fails. Errors are swallowed and the layer then keeps its old renderer. Update
    ''' computes default breaks first, and the loop then overwrites each one with dBreaks.
    ''' </summary>
    Public Sub ETG_SetClassBreaksRaster(ByVal pRLayer As ESRI.ArcGIS.Carto.IRasterLayer, ByVal dBreaks() As Double, ByVal pSymbols() As ESRI.ArcGIS.Display.ISimpleFillSymbol, ByVal sLabels() As String)
        'Purpose: To set a classification grid for a raster
        Dim lCount As Integer
        Dim pRasterRen As ESRI.ArcGIS.Carto.IRasterClassifyColorRampRenderer
        Dim pRres As ESRI.ArcGIS.Carto.IRasterRenderer
        Dim iNumRecl As Integer
        Try

            'Set renderer for new discrete dataset
            pRasterRen = New ESRI.ArcGIS.Carto.RasterClassifyColorRampRenderer
            pRres = pRasterRen
            iNumRecl = UBound(dBreaks) + 1
            pRres.Raster = pRLayer.Raster
            pRasterRen.ClassCount = iNumRecl
            pRres.Update()

            'Now set values at specific breaks
            For lCount = 0 To pRasterRen.ClassCount - 1
                pRasterRen.Symbol(lCount) = pSymbols(lCount)
                pRasterRen.Break(lCount) = dBreaks(lCount)
                pRasterRen.Label(lCount) = sLabels(lCount)
            Next

            pRLayer.Renderer = pRasterRen
        Catch

        End Try
    End Sub
    ''' <summary>
    ''' The sign of dReal is dropped. Example: 123 with cell 10 leaves 3, which is not over half a
    ''' cell, so the result is CInt(12.3) = 12. There is no Try here, so a dCell of 0 makes CInt
    ''' throw OverflowException to the caller.
    ''' </summary>
    Public Function ETG_GetOffset(ByVal dReal As Double, ByVal dCell As Double) As Integer
        'Purpose: Obtains the number of pixels stopping before a value
        Dim dResid As Double

        'Deal with offset
        dReal = Math.Abs(dReal)
        dResid = (dReal Mod dCell)
        If dResid > dCell * 0.5 Then
            ETG_GetOffset = Fix(dReal / dCell) + 1

        Else
            ETG_GetOffset = CInt(dReal / dCell)
        End If

    End Function
    ''' <summary>
    ''' Compares with a tolerance of 1e-10. The test is absolute when either value is 0 and
    ''' otherwise relative to the nodata value. Example: nodata -1e9 and value -1000000000.05 give a
    ''' ratio within 5e-11 of 1 and count as nodata. A NaN value is never nodata, because every
    ''' comparison with NaN is false.
    ''' </summary>
    Public Function isNodata(ByVal dVal As Double, ByVal dNodata As Double) As Boolean

        'Purpose: Checks whether the value is nodata
        Dim dClose As Double
        Dim dDiff As Double

        Dim dRatio As Double
        dClose = 0.0000000001

        Try
            ' This branch keeps the ratio below from dividing by a zero nodata value.
            If dNodata = 0.0 Or dVal = 0.0 Then
                dDiff = Math.Abs(dVal - dNodata)

                'The output cell is nodata
                If dDiff < dClose Then
                    isNodata = True
                Else
                    isNodata = False
                End If

            Else
                dRatio = dVal / dNodata

                If Math.Abs(1.0 - dRatio) < dClose Then
                    'The output cell is nodata
                    isNodata = True

                Else
                    isNodata = False
                End If

            End If

        Catch

            'Assume they aren't
            isNodata = False

        End Try
    End Function

End Module
End Namespace
