Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ETS41_101
Imports muWrapper

Namespace App.Support
    ''' <summary>
    ''' Cell-by-cell raster calculations: evaluating an expression over up to four rasters and
    ''' filling NoData cells of one raster from another. Every function works in blocks of at most
    ''' 1024 by 1024 cells, shows a cancellable progress dialog unless bSilent is set, and logs
    ''' failures instead of raising them.
    ''' </summary>
    Module RasterCalculator
        '
        ' Raster calculation function library
        ' -----------------------------------
        ' Some important general functions
        '
        ' Detailed description of the routine is attached to the function body
        '
        Public Function ETG_CalcRasters(ByVal pRA As IRaster, ByVal pRB As IRaster, _
            ByVal pRC As IRaster, ByVal pRD As IRaster, _
            ByVal pRDS As IRasterDataset, ByVal sExpression As String, _
            Optional ByVal bInt As Boolean = False, Optional ByVal bSilent As Boolean = False) As Boolean
            ''''''''''''''''''''''''''''''''''''
            ' input: IRaster objects for variables A, B, C and D and a IRasterDataset object for the target raster with mathematical expression as a string
            ''''''''''''''''''''''''''''''''''''
            Dim dCellSizeA, dCellSizeB, dCellSizeC, dCellSizeD As Double ' cell size for input rasters
            ' Evaluates sExpression cell by cell over raster A and up to three more rasters, and
            ' writes the result into the existing dataset pRDS at the same column and row
            ' positions as A. B, C and D must share A's spatial reference, cell size, lower-left
            ' corner and column and row count, otherwise the function logs and returns False. pRDS
            ' must be at least as large as A. Returns True on success and False after a logged
            ' failure, a cancel or an error.
            Dim dXA, dYA, dXB, dYB, dXC, dYC, dXD, dYD As Double  ' x, y coordinates for lower left corner of input rasters
            Dim dNoDataA, dNoDataB, dNoDataC, dNoDataD As Double  ' NoData values of the input rasters
            Dim rstPixelTypA, rstPixelTypB, rstPixelTypC, rstPixelTypD As rstPixelType ' Pixel type used for input rasters
            Dim lPblockXA, lPblockYA, lPblockXB, lPblockYB, lPblockXC, lPblockYC, lPblockXD, lPblockYD As Integer ' Number of columns and rows of the input rasters
            Dim pSRA As ISpatialReference2 = Nothing, pSRB As ISpatialReference2 = Nothing
            Dim pSRC As ISpatialReference2 = Nothing, pSRD As ISpatialReference2 = Nothing
            Dim bRasterBHasData, bRasterCHasData, bRasterDHasData As Boolean  ' set to true, if the respective input rasters exists
            Dim bResult As Boolean

            ''''''''''''''''''''''''''''''''''''
            ' Declarations of work variables
            Dim j, lrowc, lcolc, jTot As Integer
            Dim actblocknum As Integer
            Dim noOfBlocks As Long
            Dim rows, cols As Integer   ' Number of rows and columns of a pixel block
            Dim lResC, lResR As Integer ' Number of columns and rows used in the current pixel block
            Dim dValA, dValB, dValC, dValD As Double    ' Value of variables A, B,C,D
            Dim pPntL As IPnt, pPntOut As IPnt
            Dim bResized As Boolean
            Dim pPixelBlockOut As IPixelBlock3, bSuccess As Boolean
            Dim vaOut As System.Array
            Dim pEnvA As IEnvelope, pEnvB As IEnvelope, pEnvC As IEnvelope, pEnvD As IEnvelope
            Dim pBlockSize As IPnt
            Dim pPixelBlockA As IPixelBlock = Nothing, pPixelBlockB As IPixelBlock = Nothing
            Dim pPixelBlockC As IPixelBlock = Nothing, pPixelBlockD As IPixelBlock = Nothing
            Dim pParsr As Parser
            Dim ActVarA As New ParserVariable, ActVarB As New ParserVariable, ActVarC As New ParserVariable, ActVarD As New ParserVariable
            Dim bFinalizeOk As Boolean
            Dim pRasterBandCollection As IRasterBandCollection
            Dim pRasterBand As IRasterBand, pRasterStats As IRasterStatistics
            Dim sEvalTest As String
            Dim pRasterPropsOut As IRasterProps
            Dim pCache As stdole.IUnknown, pRawPixelsOut As IRawPixels
            Dim varSValue As Object
            Dim pProgDialog2 As IProgressDialog2, pProgressdialogFact As IProgressDialogFactory
            Dim ETgResult As Single, pStepProg As IStepProgressor, pTrackCancel As ITrackCancel
            Dim bOK As Boolean
            Dim iStep As Long = 1

            pEnvA = Nothing : pEnvB = Nothing : pEnvC = Nothing : pEnvD = Nothing
            pProgDialog2 = Nothing : pStepProg = Nothing : pTrackCancel = Nothing

            ' Setup Parser and variables
            ' ---------------------------

            Dim S1, S2, S3, S4 As String
            'Variable definitions
            S1 = "" : S2 = "" : S3 = "" : S4 = ""

            Try

                'Define Parser object class
                pParsr = ExpressionEvaluator.CreateParser(GeoHelpers.ET_GetDecimalSign())

                ' Establishing pseudo-variables with the single pixel values
                ' ----------------------------------------------------------
                '
                'The pseudo-variables get assigned during the function evaluation with
                'acutal values (the single pixels from the pixel block). The names of the
                'pseudo-variables are defined here.

                ' Get the grid parameters (raster dimensions, cell size, SR etc.
                bResult = RasterHelpers.ETG_GetGridParamsFromRaster(pRA, pSRA, rstPixelTypA, _
                    dNoDataA, dCellSizeA, dXA, dYA, lPblockXA, lPblockYA, pEnvA, 0)
                If bResult = False Then Return False
                ' A's variable is always bound; B, C and D are bound only when their rasters are
                ' passed. The start value 1 serves the test evaluation below.
                pParsr.DefineVar(ResourceStrings.uj(86659), ActVarA) : ActVarA.Value = 1.0#

                If Not pRB Is Nothing Then
                    bResult = RasterHelpers.ETG_GetGridParamsFromRaster(pRB, pSRB, rstPixelTypB, _
                        dNoDataB, dCellSizeB, dXB, dYB, lPblockXB, lPblockYB, pEnvB, 0)
                    ' The spatial reference is checked before the grid geometry; a mismatch logs
                    ' and ends the run, and the same rule applies to C and D.
                    If GeoHelpers.ET_CompareSrefs(pSRA, pSRB) = False Then
                        LogWriter.ET_WriteLogEntry(ResourceStrings.uj(86662), ResourceStrings.uj(86775), False)
                        Return False
                    End If
                    ' The comparison is exact, so corners or cell sizes that differ only by
                    ' rounding count as a mismatch; unlike ETG_CalcRastersA, no resampling or
                    ' cropping is done here.
                    If dCellSizeA <> dCellSizeB Or dXA <> dXB Or dYA <> dYB Or _
                       lPblockXA <> lPblockXB Or lPblockYA <> lPblockYB Then
                        LogWriter.ET_WriteLogEntry(ResourceStrings.uj(86806), ResourceStrings.uj(86775), False)
                        Return False
                    End If
                    bRasterBHasData = True
                    pParsr.DefineVar(ResourceStrings.uj(86923), ActVarB) : ActVarB.Value = 1.0#
                Else
                    bRasterBHasData = False
                End If

                If Not pRC Is Nothing Then
                    bResult = RasterHelpers.ETG_GetGridParamsFromRaster(pRC, pSRC, rstPixelTypC, _
                        dNoDataC, dCellSizeC, dXC, dYC, lPblockXC, lPblockYC, pEnvC, 0)
                    If GeoHelpers.ET_CompareSrefs(pSRA, pSRC) = False Then
                        LogWriter.ET_WriteLogEntry(ResourceStrings.uj(86662), ResourceStrings.uj(86775), False)
                        Return False
                    End If
                    If dCellSizeA <> dCellSizeC Or dXA <> dXC Or dYA <> dYC Or _
                       lPblockXA <> lPblockXC Or lPblockYA <> lPblockYC Then
                        LogWriter.ET_WriteLogEntry(ResourceStrings.uj(86806), ResourceStrings.uj(86775), False)
                        Return False
                    End If
                    bRasterCHasData = True
                    pParsr.DefineVar(ResourceStrings.uj(86926), ActVarC) : ActVarC.Value = 1.0#
                Else
                    bRasterCHasData = False
                End If
                If Not pRD Is Nothing Then
                    bResult = RasterHelpers.ETG_GetGridParamsFromRaster(pRD, pSRD, rstPixelTypD, _
                        dNoDataD, dCellSizeD, dXD, dYD, lPblockXD, lPblockYD, pEnvD, 0)
                    If GeoHelpers.ET_CompareSrefs(pSRA, pSRD) = False Then
                        LogWriter.ET_WriteLogEntry(ResourceStrings.uj(86662), ResourceStrings.uj(86775), False)
                        Return False
                    End If
                    If dCellSizeA <> dCellSizeD Or dXA <> dXD Or dYA <> dYD Or _
                       lPblockXA <> lPblockXD Or lPblockYA <> lPblockYD Then
                        LogWriter.ET_WriteLogEntry(ResourceStrings.uj(86806), ResourceStrings.uj(86775), False)
                        Return False
                    End If
                    bRasterDHasData = True
                    pParsr.DefineVar(ResourceStrings.uj(86929), ActVarD) : ActVarD.Value = 1.0#
                Else
                    bRasterDHasData = False
                End If

                ' Define a mathematical expression
                ' --------------------------------
                '
                'Here the mathematical expression is defined which is affected per pixel

                pParsr.SetExpr(LCase(sExpression))
                ' The expression is lower-cased first, so every name it must match has to be
                ' defined in lower case. Evaluating once, with every bound variable at 1, makes an
                ' invalid expression, or one that names the variable of a raster that was not
                ' passed, raise its error here inside the Try. That happens before the output
                ' cache is taken or any block is written; the result itself is only turned into a
                ' string.
                sEvalTest = pParsr.Eval().ToString

                ' Load rasterdataset with write access
                pRawPixelsOut = RasterHelpers.ETG_GetRawPixels(pRDS, 0)
                If pRawPixelsOut Is Nothing Then
                    LogWriter.ET_WriteLogEntry(ResourceStrings.uj(86932), ResourceStrings.uj(86775), False)
                    Return False
                End If
                ' AcquireCache and ReturnCache enclose all writes. Blocks are written into the
                ' cache, and the cache is flushed by ReturnCache after the loops.
                pCache = pRawPixelsOut.AcquireCache

                ' Prepare RasterProperties interface
                pRasterPropsOut = pRawPixelsOut        ' Cast the RasterProps from the PixelBlock object

                ' Set the NoData Value
                ' -------------------
                ' Set NoData property of output raster dataset raster to NoData.
                iStep = 2
                ' When the pixel types differ, A's NoData as Single becomes the output NoData.
                If (bRasterBHasData And rstPixelTypA <> rstPixelTypB) Or (bRasterCHasData And rstPixelTypA <> rstPixelTypC) Or (bRasterDHasData And rstPixelTypA <> rstPixelTypD) Then
                    varSValue = CSng(dNoDataA)
                Else
                    ' With bInt, -32768, the smallest 16-bit integer, marks every missing cell.
                    If bInt Then
                        varSValue = -32768 : rstPixelTypA = rstPixelType.PT_SHORT
                    Else
                        ' With all pixel types equal and bInt off, only float input keeps a Single
                        ' NoData; every other type gets A's NoData as a whole number.
                        Select Case rstPixelTypA
                            Case rstPixelType.PT_FLOAT
                                varSValue = CSng(dNoDataA)
                            Case Else
                                ' CLng raises an overflow error when A's NoData lies outside the
                                ' Long range, which ends the run through the Catch.
                                varSValue = CLng(dNoDataA)
                        End Select
                    End If
                End If
                iStep = 3
                ' The NoData value is set before any block is written; the missing cells below are
                ' filled with this same value.
                pRasterPropsOut.NoDataValue = varSValue

                ' Set up output dimensions
                '-------------------------
                iStep = 31
                pPntOut = New PntClass
                ' Blocks are 1024 by 1024 cells. Here pBlockSize keeps that size for every block,
                ' including those at the right and bottom edges, while only the lResC by lResR
                ' cells inside A are computed.
                cols = 1024 : rows = 1024
                iStep = 32
                pBlockSize = New PntClass
                pBlockSize.X = cols : pBlockSize.Y = rows
                iStep = 33
                ' Calculate the number of passes of the next do loop
                actblocknum = Math.Round(Math.Round(lPblockXA / cols + 0.49) * _
                    Math.Round(lPblockYA / rows + 0.49))
                'Necessary here because the form hide which is in a sense a form show affects waiting for the event
                System.Windows.Forms.Application.DoEvents()

                If Not bSilent Then
                    ' Set up cancel object
                    pTrackCancel = New CancelTracker
                    ' CheckTime is in milliseconds, so the tracker checks for a cancel request at
                    ' most every 10 ms.
                    pTrackCancel.CheckTime = 10

                    ' Setup progress dialog
                    pProgressdialogFact = New ProgressDialogFactory

                    ' The second argument is the parent window handle; 0 gives the dialog no owner
                    ' window.
                    pProgDialog2 = pProgressdialogFact.Create(pTrackCancel, 0)
                    With pProgDialog2
                        .CancelEnabled = True
                        .Description = ResourceStrings.uj(86967)
                        .Title = ResourceStrings.uj(86996)
                        .Animation = esriProgressAnimationTypes.esriProgressSpiral
                    End With
                    bOK = True

                    ' The dialog also serves as the step progressor, with a range from 0 to
                    ' actblocknum and one step per block.
                    pStepProg = pProgDialog2
                    With pStepProg
                        .MinRange = 0
                        .MaxRange = actblocknum
                        .StepValue = 1
                    End With
                End If

                ' ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                ' Process raster or rasters pixel block by pixel block
                ' ------------------------------------------------

                iStep = 4
                noOfBlocks = 0
                ' jTot is the top row and j the left column of the current block, both in A's
                ' cells.
                For jTot = 0 To lPblockYA - 1 Step rows
                    For j = 0 To lPblockXA - 1 Step cols
                        If bSilent = False Then
                            pStepProg.Message = noOfBlocks & ResourceStrings.uj(4648) & actblocknum & ResourceStrings.uj(87037)
                            bOK = pTrackCancel.Continue()
                            pStepProg.Step()
                            If Not bOK Then Exit For
                        End If
                        If (lPblockXA - j) < cols Then
                            lResC = lPblockXA - j
                        Else : lResC = cols
                        End If
                        If (lPblockYA - jTot) < rows Then
                            lResR = lPblockYA - jTot
                        Else : lResR = rows
                        End If

                        iStep = 41
                        pPixelBlockOut = pRawPixelsOut.CreatePixelBlock(pBlockSize)
                        vaOut = pPixelBlockOut.PixelData(0) ' Output PixelBlock
                        pPntL = New PntClass
                        pPntL.SetCoords(j, jTot)
                        ' Create new PixelBlock and read data for input raster A
                        pPixelBlockA = pRA.CreatePixelBlock(pBlockSize)
                        ' pPntL is the top-left column and row of the block in A. B, C and D are
                        ' read at the same position because their grids were checked to match A
                        ' exactly.
                        pRA.Read(pPntL, pPixelBlockA)    'bring raster in memory
                        If bRasterBHasData Then ' If exists: raster B
                            pPixelBlockB = pRB.CreatePixelBlock(pBlockSize)
                            pRB.Read(pPntL, pPixelBlockB)
                        End If
                        If bRasterCHasData Then ' If exists: raster C
                            pPixelBlockC = pRC.CreatePixelBlock(pBlockSize)
                            pRC.Read(pPntL, pPixelBlockC)
                        End If
                        If bRasterDHasData Then ' If exists: raster D
                            pPixelBlockD = pRD.CreatePixelBlock(pBlockSize)
                            pRD.Read(pPntL, pPixelBlockD)
                        End If
                        ' Variable blocks are opened here which have to be read in per block and per pixel
                        iStep = 5
                        For lrowc = 0 To lResR - 1
                            For lcolc = 0 To lResC - 1
                                iStep = 51
                                ' Get single cell value from Raster A
                                dValA = RasterHelpers.ETG_GetPBVal(dNoDataA, pPixelBlockA, 0, lcolc, lrowc)
                                iStep = 52
                                ' A cell gets the output NoData as soon as one input is NoData,
                                ' checked in the order A, B, C, D. Later inputs are then not read
                                ' and the expression is not evaluated for that cell. The parser
                                ' variables keep the values of the last evaluated cell.
                                If RasterHelpers.isNodata(dValA, dNoDataA) Then ' If no data value
                                    ' Set the value of the output to the NoDataOutput
                                    If bInt Then
                                        vaOut.SetValue(CLng(varSValue), lcolc, lrowc)
                                    Else
                                        vaOut.SetValue(CSng(varSValue), lcolc, lrowc)
                                    End If
                                    bSuccess = False
                                Else
                                    bSuccess = True
                                    iStep = 53
                                    ' Values reach the parser as Single, so inputs with more than
                                    ' about seven significant digits are rounded before
                                    ' evaluation; 1234567.89 becomes 1234568.
                                    ActVarA.Value = CSng(dValA)
                                End If
                                iStep = 54

                                ' bSuccess carries the outcome of the earlier checks; each further
                                ' input is read only while it is True.
                                If bSuccess Then
                                    ' Get cell value from Raster B
                                    If bRasterBHasData Then
                                        dValB = RasterHelpers.ETG_GetPBVal(dNoDataB, pPixelBlockB, 0, lcolc, lrowc)
                                        If RasterHelpers.isNodata(dValB, dNoDataB) Then ' If no data value
                                            If bInt Then
                                                vaOut.SetValue(CLng(varSValue), lcolc, lrowc)
                                            Else
                                                vaOut.SetValue(CSng(varSValue), lcolc, lrowc)
                                            End If
                                            bSuccess = False
                                        Else
                                            bSuccess = True
                                            ActVarB.Value = CSng(dValB)
                                        End If
                                    End If
                                End If
                                If bSuccess Then ' if for A or A and B is true
                                    ' Get cell value from Raster C
                                    If bRasterCHasData Then
                                        dValC = RasterHelpers.ETG_GetPBVal(dNoDataC, pPixelBlockC, 0, lcolc, lrowc)
                                        If RasterHelpers.isNodata(dValC, dNoDataC) Then ' If no data value
                                            If bInt Then
                                                vaOut.SetValue(CLng(varSValue), lcolc, lrowc)
                                            Else
                                                vaOut.SetValue(CSng(varSValue), lcolc, lrowc)
                                            End If
                                            bSuccess = False
                                        Else
                                            bSuccess = True
                                            ActVarC.Value = CSng(dValC)
                                        End If
                                    End If
                                End If
                                If bSuccess Then
                                    ' Get cell value from Raster D
                                    If bRasterDHasData Then
                                        dValD = RasterHelpers.ETG_GetPBVal(dNoDataD, pPixelBlockD, 0, lcolc, lrowc)
                                        If RasterHelpers.isNodata(dValD, dNoDataD) Then ' If no data value
                                            If bInt Then
                                                vaOut.SetValue(CLng(varSValue), lcolc, lrowc)
                                            Else
                                                vaOut.SetValue(CSng(varSValue), lcolc, lrowc)
                                            End If
                                            bSuccess = False
                                        Else
                                            bSuccess = True
                                            ActVarD.Value = CSng(dValD)
                                        End If
                                    End If
                                End If

                                iStep = 7
                                ' Get the value of the result grid
                                If bSuccess Then

                                    iStep = 71
                                    ETgResult = ExpressionEvaluator.EvaluateCell(pParsr, CSng(dNoDataA), S1, S2, S3, S4)

                                    iStep = 72
                                    If bInt Then
                                        ' CLng rounds half to even, so a result of 2.5 is stored
                                        ' as 2 and 3.5 as 4. A result outside the Long range
                                        ' raises an overflow error, which the Catch logs.
                                        vaOut.SetValue(CLng(ETgResult), lcolc, lrowc)
                                    Else 'single or double
                                        ' Non-integer results are stored as Single, whatever the
                                        ' output pixel type.
                                        vaOut.SetValue(ETgResult, lcolc, lrowc)
                                    End If
                                    iStep = 74
                                End If
                            Next lcolc
                        Next lrowc
                        ' pPntOut is the write position in the output; in this function it is the same
                        ' as the read position in A.
                        pPntOut.X = j : pPntOut.Y = jTot
                        ' Assigning vaOut back to the block is what puts the computed cells into the
                        ' write; the write uses the block, not vaOut.
                        pPixelBlockOut.PixelData(0) = vaOut
                        ' Write the block to the raster object.
                        pRawPixelsOut.Write(pPntOut, pPixelBlockOut)
                        vaOut = Nothing : pPixelBlockOut = Nothing
                        noOfBlocks = noOfBlocks + 1
                    Next j
                    bResized = False
                    If pBlockSize.X <> cols Then pBlockSize.X = cols : bResized = True
                    If lPblockYA - jTot < rows Then
                        pBlockSize.Y = lPblockYA - jTot
                        bResized = True
                    End If
                    If bResized Then
                        pPixelBlockOut = pRawPixelsOut.CreatePixelBlock(pBlockSize)
                        vaOut = pPixelBlockOut.PixelDataByRef(0)
                    End If
                    noOfBlocks = noOfBlocks + 1
                Next jTot

                'End of loop section for pixel blocks
                ' Finalize progress dialog
                If bSilent = False Then
                    pProgDialog2.HideDialog()
                    ' A cancel leaves bOK False, and the run then stops here after the dialog is
                    ' hidden, before finalizing and statistics; Finally returns the cache.
                    If bOK = False Then
                        LogWriter.ET_WriteLogEntry(ResourceStrings.uj(4696), ResourceStrings.uj(86775), False)
                        Return False
                    End If
                End If

                ' Flushing the raster cache
                ' -------------------------

                ' Calling flush method
                pRawPixelsOut.ReturnCache(pCache) : pCache = Nothing

                ' Declare UFR object if it was not declared before
                If CoreHolder.gv Is Nothing Then CoreHolder.gv = New STE_GenFR

                ' Build UFR and Pyramid files
                bFinalizeOk = CoreHolder.gv.ETS_Finalize2(pRDS)

                'Statistics section:
                pRasterBandCollection = pRDS
                pRasterBand = pRasterBandCollection.Item(0)

                ' Get RasterStatistics object and force a recalculation
                pRasterStats = pRasterBand.Statistics
                ' Statistics can be Nothing when none exist yet; ComputeStatsAndHist builds them,
                ' so Recalculate always has an object to refresh from the newly written cells.
                If pRasterStats Is Nothing Then pRasterBand.ComputeStatsAndHist() : pRasterStats = pRasterBand.Statistics
                pRasterStats.Recalculate()
                Return True

            Catch ex As Exception
                ' The dialog is hidden here as well, since an error skips the normal HideDialog
                ' after the loops.
                If bSilent = False AndAlso Not pProgDialog2 Is Nothing Then
                    pProgDialog2.HideDialog()
                End If
                ' iStep holds the last step marker reached before the error and is appended to the
                ' log text. The Catch does not return, so the function ends with the Boolean
                ' default False.
                LogWriter.ET_WriteLogEntry(Err.Description, ResourceStrings.uj(87058) & iStep, False)

            Finally
                If Not pCache Is Nothing Then pRawPixelsOut.ReturnCache(pCache)
                vaOut = Nothing : pSRA = Nothing : pPixelBlockOut = Nothing : pPixelBlockA = Nothing
                pPixelBlockB = Nothing : pCache = Nothing
                pRawPixelsOut = Nothing : pRasterBandCollection = Nothing
                pRasterBand = Nothing : pRasterStats = Nothing : pRasterPropsOut = Nothing
            End Try

        End Function
        '
        ' Result raster will be a resampled and croped raster of the same Pixelsize but with different boundaries as A
        ' works exactly like the normal one but acts on different raster dimensions and produces a new raster
        ' with two additional parameters (name, directory)
        ' also works if B, C and D are not defined (but is less efficient in this case)
        Public Function ETG_CalcRastersA(ByVal sDir As String, ByVal sName As String, _
            ByVal sFormat As String, ByVal pRA As IRaster, ByVal pRB As IRaster, _
            ByVal pRC As IRaster, ByVal pRD As IRaster, ByVal sExpression As String, _
            Optional ByVal bPerm As Boolean = False, Optional ByVal bInt As Boolean = False, _
            Optional ByVal bSilent As Boolean = False) As IRasterDataset2
            ''''''''''''''''''''''''''''''''''''
            ' input: IRaster objects for variables A, B, C and D
            'name and directory of target raster
            'format and Expression of the target raster (Math. actions as string)
            'the boolean variables for storing the grid in a permanent workspace
            ' and creating a int output raster
            ' output: IRasterDataset2 object for target raster
            '''''''''''''''''''''''''''''''''''''''''''
            ' iStep : some internal variable helping to determine the last accessed Line (for debugging)
            Dim dCellSizeA As Double, dCellSizeB As Double, dCellSizeC As Double, dCellSizeD As Double ' cell size for input rasters
            ' Evaluates sExpression over A and up to three more rasters, which may differ from A
            ' in extent and cell size. Inputs with a different cell size are resampled to A's cell
            ' size. The output covers only the area all inputs share and is a new dataset created
            ' in sDir under sName in sFormat. Returns that dataset, or Nothing after a logged
            ' failure, a cancel or an error.
            Dim dXA As Double, dYA As Double, dXB As Double, dYB As Double, dXC As Double, dYC As Double, dXD As Double, dYD As Double ' x, y coordinates for lower left corner of input rasters
            Dim dNoDataA As Double, dNoDataB As Double, dNoDataC As Double, dNoDataD As Double ' NoData values of the input rasters
            Dim rstPixelTypA As rstPixelType, rstPixelTypB As rstPixelType, rstPixelTypC As rstPixelType, rstPixelTypD As rstPixelType
            Dim lPblockXA As Integer, lPblockYA As Integer, lPblockXB As Integer, lPblockYB As Integer, lPblockXC As Integer, lPblockYC As Integer
            Dim lPblockXD As Integer, lPblockYD As Integer
            Dim pSR As ISpatialReference2 = Nothing, pSRB As ISpatialReference2 = Nothing
            Dim pSRC As ISpatialReference2 = Nothing, pSRD As ISpatialReference2 = Nothing
            Dim bRasterBHasData As Boolean, bRasterCHasData As Boolean, bRasterDHasData As Boolean
            Dim bResult As Boolean
            '''''''''''''''''''''''''''''''''''''
            ' Declarations of work variables
            Dim j As Integer, lrowc As Integer, lcolc As Integer, jTot As Integer
            Dim ncols As Integer, nrows As Integer, actblocknum As Integer
            Dim noOfBlocks As Long
            Dim rows As Integer, cols As Integer     ' Number of rows and columns of a pixel block
            Dim lResC As Integer, lResR As Integer   ' Number of columns and rows of the current pixel block
            Dim dValA As Double, dValB As Double, dValC As Double, dValD As Double    ' Value of variables A, B,C,D
            Dim dOutX As Double, dOutY As Double
            Dim bContinue As Boolean
            Dim pPntL As IPnt, pPntB As IPnt, pPntC As IPnt, pPntD As IPnt, pPntOut As IPnt
            Dim pPixelBlockOut As IPixelBlock3 'Used to access individual pixels in block
            Dim vaOut As System.Array, varSValue As Object
            Dim pEnvA As IEnvelope = Nothing, pEnvB As IEnvelope = Nothing, pEnvC As IEnvelope = Nothing, pEnvD As IEnvelope = Nothing
            Dim pEnvShared As IEnvelope
            Dim lXoffsetA As Integer, lYoffsetA As Integer
            Dim lXoffsetB As Integer, lYoffsetB As Integer
            Dim lXoffsetC As Integer, lYoffsetC As Integer
            Dim lXoffsetD As Integer, lYoffsetD As Integer
            Dim pBlockSize As IPnt
            Dim pPixelBlockA As IPixelBlock = Nothing, pPixelBlockB As IPixelBlock = Nothing
            Dim pPixelBlockC As IPixelBlock = Nothing, pPixelBlockD As IPixelBlock = Nothing
            Dim pParsr As Parser, pNewPnt As IPoint
            Dim ActVarA As New ParserVariable, ActVarB As New ParserVariable
            Dim ActVarC As New ParserVariable, ActVarD As New ParserVariable
            Dim ActVarANoData As New ParserVariable
            Dim pRDS As IRasterDataset2, pRDSRes As IRasterDataset2, bFinalizeOk As Boolean
            Dim pRasterBandCollection As IRasterBandCollection
            Dim pRasterBand As IRasterBand, pRasterStats As IRasterStatistics
            Dim sEvalTest As String, ETgResult As Single
            Dim pRasterPropsOut As IRasterProps
            Dim pCache As stdole.IUnknown, pRawPixelsOut As IRawPixels
            Dim pProgDialog2 As IProgressDialog2 = Nothing, pTrackCancel As ITrackCancel = Nothing, pProgressdialogFact As IProgressDialogFactory
            Dim pStepProg As IStepProgressor = Nothing, bOK As Boolean
            Dim bResized As Boolean
            Dim dEnvelopeLeft As Double, dEnvelopeBottom As Double
            Dim iStep As Long = 1

            ' Setup Parser and variables
            ' ---------------------------

            Dim S1, S2, S3, S4 As String
            'Variable definitions
            S1 = "" : S2 = "" : S3 = "" : S4 = ""

            Try

                'Define Parser object class
                pParsr = ExpressionEvaluator.CreateParser(GeoHelpers.ET_GetDecimalSign())

                ' Establishing pseudo-variables with the single pixel values
                ' ----------------------------------------------------------
                '
                'The pseudo-variables get assigned during the function evaluation with
                'acutal values (the single pixels from the pixel block). The names of the
                'pseudo-variables are defined here.

                ' Get the grid parameters (Raster dimensions, cell size, SR etc.
                bResult = RasterHelpers.ETG_GetGridParamsFromRaster(pRA, pSR, rstPixelTypA, _
                    dNoDataA, dCellSizeA, dXA, dYA, lPblockXA, lPblockYA, pEnvA, 0)
                If bResult = False Then Return Nothing
                pParsr.DefineVar(ResourceStrings.uj(86659), ActVarA)
                pParsr.DefineVar(ResourceStrings.uj(87095), ActVarANoData)
                ' This second variable holds A's NoData value for the whole run, so the expression
                ' can refer to it; it is never changed per cell.
                ActVarANoData.Value = dNoDataA
                ActVarA.Value = 1.0#
                ' pEnvShared refers to the same envelope object as pEnvA, not a copy. Each
                ' Intersect below therefore shrinks both to the area shared so far, so pEnvA no
                ' longer holds A's full extent after this point.
                pEnvShared = pEnvA

                If Not pRB Is Nothing Then
                    bResult = RasterHelpers.ETG_GetGridParamsFromRaster(pRB, pSRB, rstPixelTypB, _
                        dNoDataB, dCellSizeB, dXB, dYB, lPblockXB, lPblockYB, pEnvB, 0)
                    If GeoHelpers.ET_CompareSrefs(pSR, pSRB) = False Then
                        LogWriter.ET_WriteLogEntry(ResourceStrings.uj(86662), ResourceStrings.uj(86775), False)
                        Return Nothing
                    End If
                    ' Cell sizes are compared exactly, so any difference, however small, leads to
                    ' resampling.
                    If dCellSizeA <> dCellSizeB Then
                        ' Input raster B and A have different cell sizes -- need to resample
                        pRDSRes = RasterHelpers.ETG_ResampleRaster(pRB, dCellSizeA)
                        'new raster with new cellsize will be returned
                        If pRDSRes Is Nothing Then
                            LogWriter.ET_WriteLogEntry(ResourceStrings.uj(87108), ResourceStrings.uj(86775), False)
                            Return Nothing
                        End If
                        ' Now, read the resampled raster B into the processing pipe
                        pRB = pRDSRes.CreateFullRaster
                        ' Grid parameters are read again from the resampled raster, so the origin,
                        ' size and NoData used for offsets and reads belong to it and not to the
                        ' original B. pRB is passed ByVal, so the caller's raster variable still
                        ' refers to the original.
                        bResult = RasterHelpers.ETG_GetGridParamsFromRaster(pRB, pSRB, rstPixelTypB, _
                           dNoDataB, dCellSizeB, dXB, dYB, lPblockXB, lPblockYB, pEnvB, 0)
                    End If
                    ' Raster B now has the cell size of raster A
                    bRasterBHasData = True
                    pParsr.DefineVar(ResourceStrings.uj(86923), ActVarB) : ActVarB.Value = 1.0#
                    ' Intersect changes the envelope in place. Example: A over x 0 to 1000 and B
                    ' over x 500 to 1500 leave x 500 to 1000, and C and D narrow it further.
                    pEnvShared.Intersect(pEnvB)
                    ' An empty intersection means the inputs share no cells and nothing can be
                    ' computed.
                    If pEnvShared.IsEmpty Then
                        LogWriter.ET_WriteLogEntry(ResourceStrings.uj(87165), ResourceStrings.uj(86775), False)
                        Return Nothing
                    End If
                Else
                    bRasterBHasData = False
                End If
                If Not pRC Is Nothing Then
                    bResult = RasterHelpers.ETG_GetGridParamsFromRaster(pRC, pSRC, rstPixelTypC, _
                        dNoDataC, dCellSizeC, dXC, dYC, lPblockXC, lPblockYC, pEnvC, 0)
                    If GeoHelpers.ET_CompareSrefs(pSR, pSRC) = False Then
                        LogWriter.ET_WriteLogEntry(ResourceStrings.uj(86662), ResourceStrings.uj(86775), False)
                        Return Nothing
                    End If
                    If dCellSizeA <> dCellSizeC Then
                        ' Input raster C and A have different cell sizes -- need to resample
                        pRDSRes = RasterHelpers.ETG_ResampleRaster(pRC, dCellSizeA)
                        If pRDSRes Is Nothing Then
                            LogWriter.ET_WriteLogEntry(ResourceStrings.uj(87236), ResourceStrings.uj(86775), False)
                            Return Nothing
                        End If
                        pRC = pRDSRes.CreateFullRaster
                        bResult = RasterHelpers.ETG_GetGridParamsFromRaster(pRC, pSRC, rstPixelTypC, _
                           dNoDataC, dCellSizeC, dXC, dYC, lPblockXC, lPblockYC, pEnvC, 0)
                    End If
                    ' Raster C now has the cell size of raster A
                    bRasterCHasData = True
                    pParsr.DefineVar(ResourceStrings.uj(86926), ActVarC) : ActVarC.Value = 1.0#
                    pEnvShared.Intersect(pEnvC)
                    If pEnvShared.IsEmpty Then
                        LogWriter.ET_WriteLogEntry(ResourceStrings.uj(87165), ResourceStrings.uj(86775), False)
                        Return Nothing
                    End If
                Else
                    bRasterCHasData = False
                End If
                If Not pRD Is Nothing Then
                    bResult = RasterHelpers.ETG_GetGridParamsFromRaster(pRD, pSRD, rstPixelTypD, _
                        dNoDataD, dCellSizeD, dXD, dYD, lPblockXD, lPblockYD, pEnvD, 0)
                    If GeoHelpers.ET_CompareSrefs(pSR, pSRD) = False Then
                        LogWriter.ET_WriteLogEntry(ResourceStrings.uj(86662), ResourceStrings.uj(86775), False)
                        Return Nothing
                    End If
                    If dCellSizeA <> dCellSizeD Then
                        pRDSRes = RasterHelpers.ETG_ResampleRaster(pRD, dCellSizeA)
                        If pRDSRes Is Nothing Then
                            LogWriter.ET_WriteLogEntry(ResourceStrings.uj(87293), ResourceStrings.uj(86775), False)
                            Return Nothing
                        End If
                        pRD = pRDSRes.CreateFullRaster
                        ' Raster D now has the cell size of raster A
                        bResult = RasterHelpers.ETG_GetGridParamsFromRaster(pRD, pSRD, rstPixelTypD, _
                           dNoDataD, dCellSizeD, dXD, dYD, lPblockXD, lPblockYD, pEnvD, 0)
                    End If
                    bRasterDHasData = True
                    pParsr.DefineVar(ResourceStrings.uj(86929), ActVarD) : ActVarD.Value = 1.0#
                    pEnvShared.Intersect(pEnvD)
                    If pEnvShared.IsEmpty Then
                        LogWriter.ET_WriteLogEntry(ResourceStrings.uj(87165), ResourceStrings.uj(86775), False)
                        Return Nothing
                    End If
                Else
                    bRasterDHasData = False
                End If

                ' In arrays: lXoffsetA-D, lYoffsetA-D Offset left corner of A for later use
                ' in PBlock segments

                dEnvelopeLeft = pEnvShared.LowerLeft.X
                dEnvelopeBottom = pEnvShared.LowerLeft.Y
                ' Every offset is divided by A's cell size. That holds for B, C and D only because
                ' any input with another cell size was resampled to A's above.
                lXoffsetA = RasterHelpers.ETG_GetOffset(dXA - dEnvelopeLeft, dCellSizeA)
                lYoffsetA = RasterHelpers.ETG_GetOffset(dYA - dEnvelopeBottom, dCellSizeA)
                If bRasterBHasData Then
                    lXoffsetB = RasterHelpers.ETG_GetOffset(dXB - dEnvelopeLeft, dCellSizeA)
                    lYoffsetB = RasterHelpers.ETG_GetOffset(dYB - dEnvelopeBottom, dCellSizeA)
                End If
                If bRasterCHasData Then
                    lXoffsetC = RasterHelpers.ETG_GetOffset(dXC - dEnvelopeLeft, dCellSizeA)
                    lYoffsetC = RasterHelpers.ETG_GetOffset(dYC - dEnvelopeBottom, dCellSizeA)
                End If
                If bRasterDHasData = True Then
                    lXoffsetD = RasterHelpers.ETG_GetOffset(dXD - dEnvelopeLeft, dCellSizeA)
                    lYoffsetD = RasterHelpers.ETG_GetOffset(dYD - dEnvelopeBottom, dCellSizeA)
                End If

                ' Get the output raster dimensions
                ' ---------------------------------------------------------------------
                bResult = RasterHelpers.ETG_GetGridParamsFromEnvelope(pEnvShared, dCellSizeA, dOutY, dOutX, ncols, nrows)
                ' Offsets from ETG_GetOffset are measured between lower-left corners, but
                ' pixel-block reads take a column and row counted from the top-left. This turns
                ' each row offset into the top row of the shared extent within that input. For
                ' example, if A has 100 rows, the output has 60 and the offset is 20, reading
                ' starts at row 100 - 20 - 60 = 20.
                lYoffsetA = lPblockYA - lYoffsetA - nrows
                If bRasterBHasData = True Then
                    lYoffsetB = lPblockYB - lYoffsetB - nrows
                End If
                If bRasterCHasData = True Then
                    lYoffsetC = lPblockYC - lYoffsetC - nrows
                End If
                If bRasterDHasData = True Then
                    lYoffsetD = lPblockYD - lYoffsetD - nrows
                End If

                ' Create output raster dataset
                ' ----------------------------

                pNewPnt = New PointClass
                pNewPnt.PutCoords(dEnvelopeLeft, dEnvelopeBottom)
                ' The output origin is the shared lower-left corner and its size is the shared row
                ' and column count. Output column and row 0 therefore lie at each input's offsets.
                pRDS = RasterHelpers.ETG_CreateRasterDataset(sDir, sName, sFormat, pNewPnt, ncols, nrows, _
                   dCellSizeA, rstPixelType.PT_DOUBLE, pSR, bPerm, 1)

                ' Define a mathematical expression
                ' --------------------------------
                '
                'Here the mathematical expression is defined which is affected per pixel

                pParsr.SetExpr(LCase(sExpression))
                ' As in ETG_CalcRasters, this single evaluation with the start values makes a bad
                ' expression fail inside the Try. By this point the output dataset has already
                ' been created, but nothing has been written to it yet.
                sEvalTest = pParsr.Eval().ToString

                ' Load rasterdataset with write access
                pRawPixelsOut = RasterHelpers.ETG_GetRawPixels(pRDS, 0)
                If pRawPixelsOut Is Nothing Then
                    LogWriter.ET_WriteLogEntry(ResourceStrings.uj(86932), ResourceStrings.uj(86775), False)
                    Return Nothing
                End If
                pCache = pRawPixelsOut.AcquireCache

                ' Prepare RasterProperties interface
                pRasterPropsOut = pRawPixelsOut        ' Cast the RasterProps from the PixelBlock object

                ' Set the NoData Value
                ' -------------------
                ' Set NoData property of output raster dataset raster to NoData.
                iStep = 2
                If (bRasterBHasData And rstPixelTypA <> rstPixelTypB) Or (bRasterCHasData And rstPixelTypA <> rstPixelTypC) Or (bRasterDHasData And rstPixelTypA <> rstPixelTypD) Then
                    ' When pixel types differ, -1000000000 marks missing cells in the output.
                    varSValue = -1000000000
                Else
                    If bInt Then
                        varSValue = -32768 : rstPixelTypA = rstPixelType.PT_SHORT
                    Else
                        Select Case rstPixelTypA
                            ' Integer types up to PT_SHORT in the enumeration keep A's NoData; all
                            ' other types use -1000000000.
                            Case Is <= rstPixelType.PT_SHORT
                                varSValue = CLng(dNoDataA)
                            Case Else
                                varSValue = -1000000000
                        End Select
                    End If
                End If

                iStep = 3
                ' The output NoData value is set only when the raw pixels expose raster
                ' properties.
                If Not pRasterPropsOut Is Nothing Then pRasterPropsOut.NoDataValue = varSValue

                ' Set up output dimensions
                '-------------------------
                iStep = 31
                pPntOut = New PntClass
                cols = 1024 : rows = 1024
                ' Small outputs use one block of exactly their size, so a 300 by 200 output is
                ' processed as a single 300 by 200 block.
                If ncols < cols Then cols = ncols
                If nrows < rows Then rows = nrows
                iStep = 32
                pBlockSize = New PntClass
                pBlockSize.X = cols : pBlockSize.Y = rows
                iStep = 33
                ' Calculate the number of passes of the next do loop
                actblocknum = Math.Round(Math.Round(ncols / cols + 0.49) * _
                             Math.Round(nrows / rows + 0.49))
                'Necessary here because the form hide which is in a sense a form show affects waiting for the event
                System.Windows.Forms.Application.DoEvents()
                If Not bSilent Then
                    ' Set up cancel object
                    pTrackCancel = New CancelTracker
                    pTrackCancel.CheckTime = 10

                    ' Setup progress dialog
                    pProgressdialogFact = New ProgressDialogFactory

                    pProgDialog2 = pProgressdialogFact.Create(pTrackCancel, 0)
                    With pProgDialog2
                        .CancelEnabled = True
                        .Description = ResourceStrings.uj(86967)
                        .Title = ResourceStrings.uj(86996)
                        .Animation = esriProgressAnimationTypes.esriProgressSpiral
                    End With
                    bOK = True

                    pStepProg = pProgDialog2
                    With pStepProg
                        .MinRange = 0
                        .MaxRange = actblocknum
                        .StepValue = 1
                    End With
                End If
                ' ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                ' Process raster or rasters pixel block by pixel block
                ' ------------------------------------------------

                iStep = 4
                noOfBlocks = 0
                ' jTot and j count rows and columns of the output grid, not of any input.
                For jTot = 0 To nrows - 1 Step rows
                    For j = 0 To ncols - 1 Step cols

                        If bSilent = False Then
                            pStepProg.Message = noOfBlocks & ResourceStrings.uj(4648) & actblocknum & ResourceStrings.uj(87037)
                            bOK = pTrackCancel.Continue()
                            pStepProg.Step()
                            If Not bOK Then Exit For
                        End If
                        If (ncols - j) < cols Then
                            lResC = ncols - j
                        Else : lResC = cols
                        End If
                        If (nrows - jTot) < rows Then
                            lResR = nrows - jTot
                        Else : lResR = rows
                        End If
                        ' Each block is sized to the cells that are left, so edge blocks are
                        ' smaller; 2500 columns give blocks of 1024, 1024 and 452. The same size
                        ' is used for the output block and for every input read.
                        pBlockSize.X = lResC : pBlockSize.Y = lResR

                        iStep = 41
                        ' Create new PixelBlock and read data for input raster A
                        'All Read/Write Actions deal then with the pointer to the Variable vaOut...
                        pPixelBlockOut = pRawPixelsOut.CreatePixelBlock(pBlockSize)
                        vaOut = pPixelBlockOut.PixelData(0) 'pointer to the raster block

                        pPntL = New PntClass
                        ' Each input is read at its own offset to the shared extent plus the block
                        ' position, because each input may start at a different corner.
                        pPntL.SetCoords((j + lXoffsetA), (jTot + lYoffsetA))

                        pPixelBlockA = pRA.CreatePixelBlock(pBlockSize)
                        pRA.Read(pPntL, pPixelBlockA)    'to the rastercache

                        If bRasterBHasData = True Then ' If exists: raster B
                            pPntB = New PntClass
                            pPntB.SetCoords((j + lXoffsetB), (jTot + lYoffsetB))
                            pPixelBlockB = pRB.CreatePixelBlock(pBlockSize)
                            pRB.Read(pPntB, pPixelBlockB)    'to the rastercache
                        End If

                        If bRasterCHasData = True Then
                            pPntC = New PntClass
                            pPntC.SetCoords((j + lXoffsetC), (jTot + lYoffsetC))
                            pPixelBlockC = pRC.CreatePixelBlock(pBlockSize)
                            pRC.Read(pPntC, pPixelBlockC)    'to the rastercache
                        End If

                        If bRasterDHasData = True Then
                            pPntD = New PntClass
                            pPntD.SetCoords((j + lXoffsetD), (jTot + lYoffsetD))
                            pPixelBlockD = pRD.CreatePixelBlock(pBlockSize)
                            pRD.Read(pPntD, pPixelBlockD)    'to the rastercache
                        End If

                        ' Variable blocks are opened here which have to be read in per block and per pixel
                        iStep = 5
                        For lrowc = 0 To lResR - 1
                            For lcolc = 0 To lResC - 1
                                iStep = 51
                                ' Get single cell value from Raster A
                                dValA = RasterHelpers.ETG_GetPBVal(dNoDataA, pPixelBlockA, 0, lcolc, lrowc)
                                iStep = 52
                                If RasterHelpers.isNodata(dValA, dNoDataA) Then ' If no data value
                                    ' Set the value of the output to the NoDataOutput
                                    If bInt Then
                                        vaOut.SetValue(CLng(varSValue), lcolc, lrowc)
                                    Else
                                        vaOut.SetValue(CSng(varSValue), lcolc, lrowc)
                                    End If
                                    bContinue = False
                                Else
                                    bContinue = True
                                    iStep = 53
                                    ActVarA.Value = CSng(dValA)
                                End If
                                iStep = 54

                                If bContinue Then
                                    ' Get cell value from Raster B
                                    If bRasterBHasData Then
                                        dValB = RasterHelpers.ETG_GetPBVal(dNoDataB, pPixelBlockB, 0, lcolc, lrowc)
                                        If RasterHelpers.isNodata(dValB, dNoDataB) Then ' If no data value
                                            If bInt Then
                                                vaOut.SetValue(CLng(varSValue), lcolc, lrowc)
                                            Else
                                                vaOut.SetValue(CSng(varSValue), lcolc, lrowc)
                                            End If
                                            bContinue = False
                                        Else
                                            bContinue = True
                                            ActVarB.Value = CSng(dValB)
                                        End If
                                    End If
                                End If
                                If bContinue Then ' if for A or A and B is true
                                    ' Get cell value from Raster C
                                    If bRasterCHasData Then
                                        dValC = RasterHelpers.ETG_GetPBVal(dNoDataC, pPixelBlockC, 0, lcolc, lrowc)
                                        If RasterHelpers.isNodata(dValC, dNoDataC) Then ' If no data value
                                            If bInt Then
                                                vaOut.SetValue(CLng(varSValue), lcolc, lrowc)
                                            Else
                                                vaOut.SetValue(CSng(varSValue), lcolc, lrowc)
                                            End If
                                            bContinue = False
                                        Else
                                            bContinue = True
                                            ActVarC.Value = CSng(dValC)
                                        End If
                                    End If
                                End If
                                If bContinue Then
                                    ' Get cell value from Raster D
                                    If bRasterDHasData Then
                                        dValD = RasterHelpers.ETG_GetPBVal(dNoDataD, pPixelBlockD, 0, lcolc, lrowc)
                                        If RasterHelpers.isNodata(dValD, dNoDataD) Then ' If no data value
                                            If bInt Then
                                                vaOut.SetValue(CLng(varSValue), lcolc, lrowc)
                                            Else
                                                vaOut.SetValue(CSng(varSValue), lcolc, lrowc)
                                            End If
                                            bContinue = False
                                        Else
                                            bContinue = True
                                            ActVarD.Value = CSng(dValD)
                                        End If
                                    End If
                                End If

                                iStep = 7
                                ' Get the value of the result grid
                                If bContinue Then

                                    iStep = 71
                                    ETgResult = ExpressionEvaluator.EvaluateCell(pParsr, CSng(dNoDataA), S1, S2, S3, S4)
                                    iStep = 72
                                    ' A result that isNodata matches against A's NoData is written
                                    ' as the output NoData value instead of being stored as data.
                                    If RasterHelpers.isNodata(ETgResult, dNoDataA) Then
                                        If bInt Then
                                            vaOut.SetValue(CLng(varSValue), lcolc, lrowc)
                                        Else
                                            vaOut.SetValue(CSng(varSValue), lcolc, lrowc)
                                        End If
                                    Else
                                        If bInt Then
                                            vaOut.SetValue(CLng(ETgResult), lcolc, lrowc)
                                        Else 'single or double
                                            vaOut.SetValue(ETgResult, lcolc, lrowc)
                                        End If
                                    End If
                                    iStep = 74
                                End If
                            Next lcolc
                        Next lrowc

                        'This will write the entire Array into the Cache
                        'Finally, write full pixel Block into rasterdataset
                        iStep = 75
                        ' Output blocks are written at the plain block position, without offsets,
                        ' because the output grid starts at the shared corner.
                        pPntOut.X = j : pPntOut.Y = jTot
                        pPixelBlockOut.PixelData(0) = vaOut
                        ' Write the block to the raster object.
                        pRawPixelsOut.Write(pPntOut, pPixelBlockOut)
                        vaOut = Nothing : pPixelBlockOut = Nothing
                        noOfBlocks = noOfBlocks + 1
                        iStep = 79
                    Next j
                    iStep = 8
                    bResized = False
                    If pBlockSize.X <> cols Then pBlockSize.X = cols : bResized = True
                    If lPblockYA - jTot < rows Then
                        pBlockSize.Y = lPblockYA - jTot
                        bResized = True
                    End If
                    If bResized Then
                        pPixelBlockOut = pRawPixelsOut.CreatePixelBlock(pBlockSize)
                        vaOut = pPixelBlockOut.PixelDataByRef(0)
                    End If
                    noOfBlocks = noOfBlocks + 1
                    iStep = 89
                Next jTot

                'End of loop section for pixel blocks
                iStep = 9
                If bSilent = False Then
                    pProgDialog2.HideDialog()
                    If bOK = False Then
                        LogWriter.ET_WriteLogEntry(ResourceStrings.uj(4696), ResourceStrings.uj(86775), False)
                        Return Nothing
                    End If
                End If

                ' Flushing the raster cache
                ' -------------------------

                ' Calling flush method
                pRawPixelsOut.ReturnCache(pCache) : pCache = Nothing
                iStep = 91

                ' Declare UFR object if it was not declared before
                If CoreHolder.gv Is Nothing Then CoreHolder.gv = New STE_GenFR

                ' Build UFR and Pyramid files
                bFinalizeOk = CoreHolder.gv.ETS_Finalize2(pRDS)

                'Statistics section:
                iStep = 92
                pRasterBandCollection = pRDS
                iStep = 93
                pRasterBand = pRasterBandCollection.Item(0)
                ' Get RasterStatistics object and force a recalculation
                iStep = 94
                pRasterStats = pRasterBand.Statistics
                If pRasterStats Is Nothing Then pRasterBand.ComputeStatsAndHist() : pRasterStats = pRasterBand.Statistics
                pRasterStats.Recalculate()
                iStep = 99
                Return pRDS

            Catch ex As Exception
                If bSilent = False AndAlso Not pProgDialog2 Is Nothing Then
                    pProgDialog2.HideDialog()
                End If

                LogWriter.ET_WriteLogEntry(Err.Description, ResourceStrings.uj(87350) & iStep, False)
                Return Nothing

            Finally
                If Not pCache Is Nothing Then pRawPixelsOut.ReturnCache(pCache)
                vaOut = Nothing : pSR = Nothing : pPixelBlockOut = Nothing
                pPixelBlockA = Nothing : pPixelBlockB = Nothing
                pCache = Nothing : pRawPixelsOut = Nothing : pRasterBandCollection = Nothing
                pRasterBand = Nothing : pRasterStats = Nothing : pRasterPropsOut = Nothing
            End Try

        End Function
        '*
        '* ETG_ReplaceNoDataValues
        Public Function ETG_ReplaceNoDataValues(ByVal sDir As String, ByVal sName As String, _
            ByVal sFormat As String, ByVal pRA As IRaster, ByVal pRB As IRaster, _
            ByVal dValue As Double, Optional ByVal bPerm As Boolean = False, _
            Optional ByVal bSilent As Boolean = False) As IRasterDataset2
            ''''''''''''''''''''''''''''''''''''
            ' input: IRaster objects for variables A and B
            ' output: IRasterDataset2 object for target raster
            '''''''''''''''''''''''''''''''''''''''''''''
            Dim dXA As Double, dYA As Double, dXB As Double, dYB As Double ' x, y coordinates
            ' for lower left corner of input rasters
            Dim dCellSizeA As Double, dCellSizeB As Double ' cell size for input rasters
            ' Builds a new dataset over the area A and B share, or over A's extent when B is
            ' Nothing, at A's cell size. Where A has data, A's value is written in the output
            ' type. Where A is NoData, B's value is written, or the output NoData when B is also
            ' NoData; without B, the cell gets dValue. B is resampled to A's cell size when
            ' needed. Returns the new dataset, or Nothing after a logged failure, a cancel or an
            ' error.
            Dim varNoDataOutput As Object ' NoData value to be used later
            Dim rstPixelTypA As rstPixelType, rstPixelTypB As rstPixelType
            Dim lPblockXA As Integer, lPblockYA As Integer, lPblockXB As Integer, lPblockYB As Integer
            Dim pSRA As ISpatialReference2 = Nothing, pSRB As ISpatialReference2 = Nothing
            Dim bRasterBHasData As Boolean
            Dim bResult As Boolean
            ' Declarations of work variables
            Dim iStep As Long = 1
            Dim j As Integer, lrowc As Integer, lcolc As Integer, jTot As Integer
            Dim actblocknum As Integer
            Dim noOfBlocks As Long
            Dim rows As Integer, cols As Integer   ' Number of rows and columns of a pixel block
            Dim lResC As Integer, lResR As Integer ' Number of columns and rows of the current pixel block
            Dim dValA As Double, dValB As Double   ' Value of variables A, B
            Dim dNoData As Double    ' NoData value
            Dim vNoDataB As Double
            Dim pPntL As IPnt, pPntB As IPnt, pPntOut As IPnt
            Dim pPixelBlockOut As IPixelBlock3 'Used to access individual pixels in block
            Dim vaOut As System.Array
            Dim pOutptExtnt As IEnvelope
            Dim pEnvA As IEnvelope = Nothing, pEnvB As IEnvelope = Nothing
            Dim pBlockSize As IPnt, pPixelBlockA As IPixelBlock = Nothing, pPixelBlockB As IPixelBlock = Nothing
            Dim varTmp As Object
            Dim pRDS As IRasterDataset2, bFinalizeOk As Boolean
            Dim pRasterBandCollection As IRasterBandCollection
            Dim pRasterBand As IRasterBand, pRasterStats As IRasterStatistics
            Dim SSep As String
            Dim pNewPnt As IPoint
            Dim pRasterPropsOut As IRasterProps
            Dim pCache As stdole.IUnknown, pRawPixelsOut As IRawPixels
            Dim pRDS2 As IRasterDataset2
            Dim dX As Double, dY As Double
            Dim dOutX As Double, dOutY As Double
            Dim lXoffsetA As Integer, lYoffsetA As Integer, lXoffsetB As Integer, lYoffsetB As Integer
            Dim lOutptRows As Integer, lOutptCols As Integer
            Dim varSValue As Object
            Dim pProgDialog2 As IProgressDialog2 = Nothing, pProgressdialogFact As IProgressDialogFactory
            Dim pStepProg As IStepProgressor = Nothing, pTrackCancel As ITrackCancel = Nothing
            Dim bOK As Boolean, bResized As Boolean

            Try

                SSep = GeoHelpers.ET_GetDecimalSign()
                ' Get the grid parameters (Raster dimensions, cell size, SR etc.
                bResult = RasterHelpers.ETG_GetGridParamsFromRaster(pRA, pSRA, rstPixelTypA, _
                    dNoData, dCellSizeA, dXA, dYA, lPblockXA, lPblockYA, pEnvA, 0)
                If bResult = False Then Return Nothing

                ' pOutptExtnt is the same object as pEnvA; the Intersect with B below narrows both
                ' to the shared area.
                pOutptExtnt = pEnvA
                ' Get the grid parameters from input raster B -- check whether spatial references agree.
                If Not pRB Is Nothing Then

                    bResult = RasterHelpers.ETG_GetGridParamsFromRaster(pRB, pSRB, rstPixelTypB, _
                        vNoDataB, dCellSizeB, dXB, dYB, lPblockXB, lPblockYB, pEnvB, 0)
                    If GeoHelpers.ET_CompareSrefs(pSRA, pSRB) = False Then
                        LogWriter.ET_WriteLogEntry(ResourceStrings.uj(86662), ResourceStrings.uj(87389), False)
                        Return Nothing
                    End If
                    If dCellSizeA <> dCellSizeB Then
                        pRDS = RasterHelpers.ETG_ResampleRaster(pRB, dCellSizeA)
                        If pRDS Is Nothing Then
                            LogWriter.ET_WriteLogEntry(ResourceStrings.uj(87108), ResourceStrings.uj(87389), False)
                            Return Nothing
                        End If
                        pRB = pRDS.CreateFullRaster
                        ' Now, read the resampled raster B into the processing pipe
                        bResult = RasterHelpers.ETG_GetGridParamsFromRaster(pRB, pSRB, rstPixelTypB, _
                            vNoDataB, dCellSizeB, dXB, dYB, lPblockXB, lPblockYB, pEnvB, 0)
                    End If

                    ' Get the envelope for the output raster
                    bRasterBHasData = True
                    pOutptExtnt.Intersect(pEnvB)

                    If pOutptExtnt.IsEmpty Then
                        LogWriter.ET_WriteLogEntry(ResourceStrings.uj(87165), ResourceStrings.uj(87389), False)
                        Return Nothing
                    End If
                Else
                    bRasterBHasData = False
                End If

                ' Lower left corner coordinates
                ' -----------------------------
                '
                ' Set the coordinates for the lower left corner of the xy plane
                dX = pOutptExtnt.LowerLeft.X : dY = pOutptExtnt.LowerLeft.Y

                ' The offsets locate the shared lower-left corner within A and B in cells of A's
                ' size; B has that cell size after any resampling above.
                lXoffsetA = RasterHelpers.ETG_GetOffset(dXA - dX, dCellSizeA)
                lYoffsetA = RasterHelpers.ETG_GetOffset(dYA - dY, dCellSizeA)
                If bRasterBHasData Then
                    lXoffsetB = RasterHelpers.ETG_GetOffset(dXB - dX, dCellSizeA)
                    lYoffsetB = RasterHelpers.ETG_GetOffset(dYB - dY, dCellSizeA)
                End If

                ' Get the output raster dimensions
                ' ---------------------------------------------------------------------

                bResult = RasterHelpers.ETG_GetGridParamsFromEnvelope(pOutptExtnt, dCellSizeA, dOutY, dOutX, lOutptCols, lOutptRows)
                ' As in ETG_CalcRastersA, the bottom-based row offsets become top-based row
                ' indices for the reads. Example: with 500 rows in A, 300 output rows and an
                ' offset of 50, reading starts at row 500 - 50 - 300 = 150.
                lYoffsetA = lPblockYA - lYoffsetA - lOutptRows
                If bRasterBHasData Then lYoffsetB = lPblockYB - lYoffsetB - lOutptRows

                ' The output type is widened from A's type. Types before PT_USHORT, and PT_SHORT
                ' itself, become PT_SHORT; PT_USHORT and PT_LONG become PT_LONG; PT_ULONG and
                ' PT_FLOAT become PT_FLOAT; all others become PT_DOUBLE. A's NoData and dValue are
                ' converted to that type. A value outside its range, such as 40000 for PT_SHORT,
                ' makes CShort raise an overflow error that ends the run through the Catch.
                If rstPixelTypA < rstPixelType.PT_USHORT Or rstPixelTypA = rstPixelType.PT_SHORT Then ' Integer values
                    varNoDataOutput = CShort(dNoData) : varSValue = CShort(dValue)
                    rstPixelTypA = rstPixelType.PT_SHORT
                ElseIf rstPixelTypA = rstPixelType.PT_USHORT Or rstPixelTypA = rstPixelType.PT_LONG Then ' Unsigned integer
                    varNoDataOutput = CInt(dNoData) : varSValue = CInt(dValue)
                    rstPixelTypA = rstPixelType.PT_LONG
                ElseIf rstPixelTypA = rstPixelType.PT_ULONG Or rstPixelTypA = rstPixelType.PT_FLOAT Then ' Single float
                    varNoDataOutput = CSng(dNoData) : varSValue = CSng(dValue)
                    rstPixelTypA = rstPixelType.PT_FLOAT
                Else ' Double float
                    varNoDataOutput = dNoData : varSValue = dValue
                    rstPixelTypA = rstPixelType.PT_DOUBLE
                End If

                ' Create output raster dataset
                ' ----------------------------
                '

                pNewPnt = New PointClass
                pNewPnt.PutCoords(dX, dY)

                pRDS2 = RasterHelpers.ETG_CreateRasterDataset(sDir, sName, sFormat, pNewPnt, lOutptCols, _
                   lOutptRows, dCellSizeA, rstPixelTypA, pSRA, bPerm, 1)

                ' Load rasterdataset with write access
                pRawPixelsOut = RasterHelpers.ETG_GetRawPixels(pRDS2, 0)
                If pRawPixelsOut Is Nothing Then
                    LogWriter.ET_WriteLogEntry(ResourceStrings.uj(86932), ResourceStrings.uj(87389), False)
                    Return Nothing
                End If
                pCache = pRawPixelsOut.AcquireCache           ' sperrt Image in Speicher
                ' Prepare RasterProperties interface
                pRasterPropsOut = pRawPixelsOut        ' Cast the RasterProps from the PixelBlock object

                ' Set the NoData Value
                ' -------------------
                ' Set NoData property of output raster dataset raster to NoData.
                iStep = 2
                iStep = 3
                If Not pRasterPropsOut Is Nothing Then pRasterPropsOut.NoDataValue = varNoDataOutput

                ' Set up output dimensions
                '-------------------------
                iStep = 31
                pPntOut = New PntClass
                cols = 1024 : rows = 1024
                If lOutptCols < cols Then cols = lOutptCols ' in x coordinate
                If lOutptRows < rows Then rows = lOutptRows ' in y coordinate
                iStep = 32
                pBlockSize = New PntClass
                pBlockSize.X = cols : pBlockSize.Y = rows
                iStep = 33

                ' Calculate the number of passes of the next do loop
                actblocknum = Math.Round(Math.Round(lOutptCols / cols + 0.49) * _
                            Math.Round(lOutptRows / rows + 0.49))
                'Necessary here because the form hide which is in a sense a form show affects waiting for the event
                System.Windows.Forms.Application.DoEvents()
                If Not bSilent Then
                    ' Set up cancel object
                    pTrackCancel = New CancelTracker
                    pTrackCancel.CheckTime = 10

                    ' Setup progress dialog
                    pProgressdialogFact = New ProgressDialogFactory

                    pProgDialog2 = pProgressdialogFact.Create(pTrackCancel, 0)
                    With pProgDialog2
                        .CancelEnabled = True
                        .Description = ResourceStrings.uj(86967)
                        .Title = ResourceStrings.uj(86996)
                        .Animation = esriProgressAnimationTypes.esriProgressSpiral
                    End With
                    bOK = True

                    pStepProg = pProgDialog2
                    With pStepProg
                        .MinRange = 0
                        .MaxRange = actblocknum
                        .StepValue = 1
                    End With
                End If

                ' ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                ' Process raster or rasters pixel block by pixel block
                ' ------------------------------------------------

                iStep = 4
                noOfBlocks = 0
                For jTot = 0 To lOutptRows - 1 Step rows
                    For j = 0 To lOutptCols - 1 Step cols

                        If bSilent = False Then
                            pStepProg.Message = noOfBlocks & ResourceStrings.uj(4648) & actblocknum & ResourceStrings.uj(87037)
                            bOK = pTrackCancel.Continue()
                            pStepProg.Step()
                            If Not bOK Then Exit For
                        End If
                        If (lOutptCols - j) < cols Then
                            lResC = lOutptCols - j
                        Else : lResC = cols
                        End If
                        If (lOutptRows - jTot) < rows Then
                            lResR = lOutptRows - jTot
                        Else
                            lResR = rows
                        End If
                        ' Block size follows the cells that are left, as in ETG_CalcRastersA, so
                        ' input reads never reach past the shared extent.
                        pBlockSize.X = lResC : pBlockSize.Y = lResR

                        iStep = 41
                        pPixelBlockOut = pRawPixelsOut.CreatePixelBlock(pBlockSize)
                        vaOut = pPixelBlockOut.PixelData(0) 'pointer to the raster block

                        pPntL = New PntClass
                        pPntL.SetCoords(j + lXoffsetA, jTot + lYoffsetA)
                        ' Create new PixelBlock and read data for input raster A
                        pPixelBlockA = pRA.CreatePixelBlock(pBlockSize)
                        pRA.Read(pPntL, pPixelBlockA)    'to the rastercache

                        If bRasterBHasData = True Then ' If exists: raster B
                            pPntB = New PntClass
                            pPntB.SetCoords(j + lXoffsetB, jTot + lYoffsetB)
                            pPixelBlockB = pRB.CreatePixelBlock(pBlockSize)
                            pRB.Read(pPntB, pPixelBlockB)    'to the rastercache
                        End If

                        iStep = 5
                        For lrowc = 0 To lResR - 1
                            For lcolc = 0 To lResC - 1
                                iStep = 51
                                ' Get single cell value from Raster A
                                dValA = RasterHelpers.ETG_GetPBVal(dNoData, pPixelBlockA, 0, lcolc, lrowc)
                                iStep = 52
                                If RasterHelpers.isNodata(dValA, dNoData) Then ' If nodata in A take the value from B
                                    If bRasterBHasData Then
                                        dValB = RasterHelpers.ETG_GetPBVal(vNoDataB, pPixelBlockB, 0, lcolc, lrowc)
                                        ' Check the value of B against the range of the output type
                                        If rstPixelTypA < rstPixelType.PT_USHORT Or rstPixelTypA = rstPixelType.PT_SHORT Then
                                            If dValB >= Short.MinValue And dValB <= Short.MaxValue Then
                                                varSValue = CShort(dValB)
                                            Else
                                                varSValue = varNoDataOutput
                                            End If
                                        ElseIf rstPixelTypA = rstPixelType.PT_USHORT Or rstPixelTypA = rstPixelType.PT_LONG Then
                                            If dValB >= Integer.MinValue And dValB <= Integer.MaxValue Then
                                                varSValue = CInt(dValB)
                                            Else
                                                varSValue = varNoDataOutput
                                            End If
                                        ElseIf rstPixelTypA = rstPixelType.PT_ULONG Or rstPixelTypA = rstPixelType.PT_FLOAT Then
                                            If dValB >= -3.4028235E+38 And dValB <= 3.4028235E+38 Then
                                                varSValue = CSng(dValB)
                                            Else
                                                varSValue = varNoDataOutput
                                            End If
                                        Else
                                            varNoDataOutput = dNoData : varSValue = dValB
                                            rstPixelTypA = rstPixelType.PT_DOUBLE
                                        End If
                                        ' B's own NoData value, not A's, decides whether B has
                                        ' data there; if it has none, A's NoData in the output
                                        ' type is written.
                                        If RasterHelpers.isNodata(dValB, vNoDataB) Then ' If no data value in 2nd variable
                                            vaOut.SetValue(varNoDataOutput, lcolc, lrowc)
                                        Else
                                            vaOut.SetValue(varSValue, lcolc, lrowc)
                                        End If
                                    Else
                                        ' Without B, every NoData cell of A takes dValue in the
                                        ' output type set above.
                                        vaOut.SetValue(varSValue, lcolc, lrowc)
                                    End If
                                Else
                                    iStep = 55
                                    ' Convert the value of A to the output type
                                    If rstPixelTypA < rstPixelType.PT_USHORT Or rstPixelTypA = rstPixelType.PT_SHORT Then
                                        ' A's value is converted to the output type before it is
                                        ' stored. CShort and CInt round half to even, and PT_ULONG
                                        ' values lose precision as Single: 123456789 is stored as
                                        ' 123456792.
                                        varTmp = CShort(dValA)
                                    ElseIf rstPixelTypA = rstPixelType.PT_USHORT Or rstPixelTypA = rstPixelType.PT_LONG Then
                                        varTmp = CInt(dValA)
                                    ElseIf rstPixelTypA = rstPixelType.PT_ULONG Or rstPixelTypA = rstPixelType.PT_FLOAT Then
                                        varTmp = CSng(dValA)
                                    Else
                                        varTmp = dValA
                                    End If
                                    iStep = 56
                                    vaOut.SetValue(varTmp, lcolc, lrowc)
                                    iStep = 57
                                End If
                            Next lcolc
                        Next lrowc
                        ' Finally, write full pixel Block into rasterdataset
                        ' ''''''''''''''''''''''''''''''''''''''''''''''''''
                        iStep = 7
                        pPntOut.X = j : pPntOut.Y = jTot
                        pPixelBlockOut.PixelData(0) = vaOut
                        ' Write the block to the raster object.
                        pRawPixelsOut.Write(pPntOut, pPixelBlockOut)
                        vaOut = Nothing : pPixelBlockOut = Nothing
                        noOfBlocks = noOfBlocks + 1
                    Next j

                    bResized = False

                    If pBlockSize.X <> cols Then pBlockSize.X = cols : bResized = True
                    If lPblockYA - jTot < rows Then
                        pBlockSize.Y = lPblockYA - jTot
                        bResized = True
                    End If
                    If bResized Then
                        pPixelBlockOut = pRawPixelsOut.CreatePixelBlock(pBlockSize)
                        vaOut = pPixelBlockOut.PixelDataByRef(0)
                    End If
                    noOfBlocks = noOfBlocks + 1
                Next jTot

                'End of loop section for pixel blocks
                If bSilent = False Then
                    pProgDialog2.HideDialog()
                    If bOK = False Then
                        LogWriter.ET_WriteLogEntry(ResourceStrings.uj(4696), ResourceStrings.uj(87389), False)
                        Return Nothing
                    End If
                End If

                ' Flushing the raster cache
                ' -------------------------

                ' Calling flush method
                pRawPixelsOut.ReturnCache(pCache) : pCache = Nothing

                ' Declare UFR object if it was not declared before
                If CoreHolder.gv Is Nothing Then CoreHolder.gv = New STE_GenFR

                ' Build UFR and Pyramid files
                bFinalizeOk = CoreHolder.gv.ETS_Finalize2(pRDS2)

                'Statistics section:
                pRasterBandCollection = pRDS2
                pRasterBand = pRasterBandCollection.Item(0)

                ' Get RasterStatistics object and force a recalculation
                pRasterStats = pRasterBand.Statistics
                If pRasterStats Is Nothing Then pRasterBand.ComputeStatsAndHist() : pRasterStats = pRasterBand.Statistics
                pRasterStats.Recalculate()

                ' Output raster dataset
                Return pRDS2

            Catch ex As Exception
                If bSilent = False AndAlso Not pProgDialog2 Is Nothing Then
                    pProgDialog2.HideDialog()
                End If

                ' iStep is appended to the log text to show the last step reached before the error.
                LogWriter.ET_WriteLogEntry(Err.Description, ResourceStrings.uj(87424) & iStep, False)
                Return Nothing

            Finally
                If Not pCache Is Nothing Then pRawPixelsOut.ReturnCache(pCache)
                vaOut = Nothing : pSRA = Nothing : pPixelBlockOut = Nothing : pPixelBlockA = Nothing
                pPixelBlockB = Nothing : pCache = Nothing
                pRawPixelsOut = Nothing : pRasterBandCollection = Nothing : pRasterBand = Nothing
                pRasterStats = Nothing : pRasterPropsOut = Nothing
            End Try

        End Function

    End Module
End Namespace
