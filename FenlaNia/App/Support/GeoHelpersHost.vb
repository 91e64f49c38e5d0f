Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geometry

Namespace App.Support
''' <summary>The host's version and language, map references and progress dialogs.</summary>
Partial Module GeoHelpers

    Public Const PROGRESS_DEF_TITLE As String = "FenlaNia"
    Public Const PROGRESS_DEF_MSG As String = "Processing..."
    Public Const PROGRESS_STATSMSG As String = "Computing statistics, band "

    ''' <summary>The version (major.minor) of the host program, "" when it is not known.</summary>
    Public Function ET_App_Version() As String
        Dim host As Reflection.Assembly = Reflection.Assembly.GetEntryAssembly()
        If host Is Nothing Then Return ""
        Return host.GetName().Version.ToString(2)
    End Function

    ''' <summary>The user's language as Windows' three-letter code ("ENU", "CAT", ...).</summary>
    Public Function getLang() As String
        Return Globalization.CultureInfo.CurrentUICulture.ThreeLetterWindowsLanguageName
    End Function

    ''' <summary>True when the reference agrees with the focus map's (see ET_CompareSrefs).</summary>
    Public Function ET_CompareSrefWithMapSref(ByVal inSref As ISpatialReference) As Boolean
        Dim pApp As IApplication = FenlaNia.ETHelperFunctions.m_App
        Dim pMxDoc As IMxDocument = pApp.Document
        Return ET_CompareSrefs(inSref, pMxDoc.FocusMap.SpatialReference)
    End Function

    ''' <summary>How raster pyramids are built on this host: by level (IRasterPyramid2).</summary>
    Public Function ET_GetCalcString() As String
        Return "by level"
    End Function

    ''' <summary>
    ''' Opens a progress dialog of lMax steps of lStep with a cancel tracker; False when it cannot be
    ''' made. The dialog, its step progressor and the tracker come back through the first three.
    ''' </summary>
    Public Function ET_ProgDlg_Start(ByRef pPDialog As IProgressDialog2, ByRef pStepProg As IStepProgressor, ByRef pTrackCancel As ITrackCancel, _
                                     ByVal lMax As Integer, ByVal lStep As Integer, ByVal sTitle As String, ByVal sMsg As String, _
                                     ByVal bCancelEnabled As Boolean) As Boolean
        Try
            pTrackCancel = New ESRI.ArcGIS.Display.CancelTracker
            Dim pFactory As IProgressDialogFactory = New ProgressDialogFactory
            pStepProg = pFactory.Create(pTrackCancel, 0)
            pPDialog = pStepProg
            pPDialog.CancelEnabled = bCancelEnabled
            pPDialog.Title = sTitle
            pPDialog.Description = sMsg
            pPDialog.Animation = esriProgressAnimationTypes.esriProgressSpiral
            pStepProg.MinRange = 0
            pStepProg.MaxRange = lMax
            pStepProg.StepValue = lStep
            pStepProg.Message = sMsg
            pPDialog.ShowDialog()
            Return True
        Catch
            LogWriter.ET_WriteLogEntry(Err.Description, "ET_ProgDlg_Start", False)
            Return False
        End Try
    End Function

    ''' <summary>Closes the progress dialog and lets go of the three objects.</summary>
    Public Function ET_ProgDlg_End(ByRef pPDialog As IProgressDialog2, ByRef pStepProg As IStepProgressor, ByRef pTrackCancel As ITrackCancel) As Boolean
        If pPDialog IsNot Nothing Then pPDialog.HideDialog()
        pPDialog = Nothing
        pStepProg = Nothing
        pTrackCancel = Nothing
        Return True
    End Function
End Module
End Namespace
