' Shows statistics for one profile surface chosen in a drop-down list. When the selection changes,
' the form walks that profile's points, which it gets through the main form passed to the
' constructor. It adds up horizontal, sloped, flat and no-data lengths, tracks the height range
' and gradients, and fills a two-column grid. The export button hands an open writer to
' WriteToFile, which copies the grid row by row, and then closes the form with OK. Handlers log
' their exceptions with ET_WriteLogEntry instead of passing them on, except the close button,
' which ignores them.
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.SystemUI
Imports System.IO
Imports ESRI.ArcGIS.Geoprocessing
Imports App.Support

Namespace FenlaNia
Public Class frmETS_Stats

    'Private variables
    Public pPolyline As ESRI.ArcGIS.Geometry.IPolyline

    ''' <summary>
    ''' Set once in the constructor; its cControl.ColProfiles collection is the only source of the
    ''' profiles shown here.
    ''' </summary>
    Dim m_mainForm As frmETS_Profile

    '************************************************************************
    'Form Constructor
    '************************************************************************
    Public Sub New(ByRef mainForm As frmETS_Profile)
        InitializeComponent()
        ' Greys the label column like a control background and right-aligns the value column; the
        ' names "colHeader" and "colValue" must match the grid's columns, or the lookup throws and
        ' the form keeps default styles after logging.
        Try
            m_mainForm = mainForm
            Dim cols As DataGridViewColumnCollection = StatsGrid.Columns
            Dim col As DataGridViewColumn = cols.Item("colHeader")
            col.DefaultCellStyle.BackColor = SystemColors.Control
            col = cols.Item("colValue")
            col.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        Catch ex As Exception
            Dim msg As String = "Error in Load Form." & ex.Message & ET_GetVerString()
            Dim strSource As String = Me.Name & ".New"
            ET_WriteLogEntry(msg, strSource, Nothing)
        End Try
    End Sub
    

    '************************************************************************
    'On Export click, write table contents to a text file selected by user.
    '************************************************************************
    Private Sub btnExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExportButton.Click
        Try
            ' Any result other than OK leaves the form open with nothing written.
            If SaveDialog.ShowDialog = Windows.Forms.DialogResult.OK Then
                Dim writeOK As Boolean
                ' The Using block disposes the writer before the message appears; WriteToFile
                ' reports its own failures as False rather than throwing, so both outcomes reach
                ' the message below.
                Using tOut As New StreamWriter(SaveDialog.FileName)
                    writeOK = WriteToFile(tOut)
                End Using
                If writeOK Then
                    MsgBox("Profile statistics have been written to " & SaveDialog.FileName)
                Else
                    MsgBox(My.Resources.Msg_ExportStatsFail)
                End If
                ' The form closes with OK whether or not the write succeeded, so a caller cannot
                ' tell the two apart from DialogResult.
                DialogResult = Windows.Forms.DialogResult.OK
                Me.Close()
            End If
        Catch ex As Exception
            Dim msg As String = "Error in Load Form." & ex.Message & ET_GetVerString()
            Dim strSource As String = Me.Name & ".btnExport_Click"
            ET_WriteLogEntry(msg, strSource, Nothing)
        End Try
    End Sub

    '************************************************************************
    'Button to close the form
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitButton.Click
        Try
            DialogResult = Windows.Forms.DialogResult.Cancel
            Me.Close()
        Catch ex As Exception
        End Try
    End Sub

    '****************************************************************************************
    'When drop-down list selection changes, run routine to generate values in the data grid.
    '(Mono raises no TextChanged for a drop-down list's selection, hence SelectedIndexChanged too.)
    '****************************************************************************************
    Private Sub cmbSurface_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SurfaceCombo.TextChanged, SurfaceCombo.SelectedIndexChanged
        Try
            Dim surfaceName As String = SurfaceCombo.Text
            ' Clearing first means each selection rebuilds every row rather than appending to the
            ' previous surface's rows.
            StatsGrid.Rows.Clear()

            Dim i As Integer = 0
            Dim minHeight As Double = 0
            Dim maxHeight As Double = 0
            Dim prof As FenlaNia.ETprofile.Profile
            Dim samplePoint As FenlaNia.ETprofile.profPoint
            Dim prevPoint As FenlaNia.ETprofile.profPoint

            Dim rowIndex As Integer
            Dim currentRow As DataGridViewRow
            Dim totalLen As Double = 0
            Dim totalActLen As Double = 0
            Dim maxNegGradient As Double = 0 'Steepest downhill gradient in degrees, stored as a positive value
            Dim maxPosGradient As Double = 0
            Dim totPosLen As Double = 0
            Dim totPosHorLen As Double = 0
            Dim totPosVertLen As Double = 0
            Dim totNegLen As Double = 0
            Dim totNegHorLen As Double = 0
            Dim totNegVertLen As Double = 0
            Dim totPosGradient As Double
            Dim totNegGradient As Double
            Dim horizLen As Double = 0
            Dim noDataLen As Double = 0

            ' The profile is fetched by the combo's text, so the combo entries must match the keys
            ' of ColProfiles; a failed lookup or cast ends up in the Catch and leaves the grid
            ' empty.
            prof = CType(m_mainForm.cControl.ColProfiles.Item(surfaceName), FenlaNia.ETprofile.Profile)

            'Loop through the profile points stored in a generic list of profile points
            For Each samplePoint In prof.pointList
                ' The first point only seeds prevPoint and the height range, because lengths come
                ' from legs between consecutive points. If it has no height, the range starts at
                ' 999999 and -999999 so the first real height replaces both; if no point has a
                ' height, those two numbers are what the grid shows.
                If i = 0 Then
                    prevPoint = samplePoint
                    If prevPoint.Height = NO_DATA Then
                        minHeight = 999999
                        maxHeight = -999999
                    Else
                        minHeight = prevPoint.Height
                        maxHeight = prevPoint.Height
                    End If
                Else
                    Dim currPoint As FenlaNia.ETprofile.profPoint = samplePoint
                    ' The leg's horizontal run is the change in station between the two points.
                    Dim dist As Double = currPoint.Station - prevPoint.Station
                    totalLen += dist

                    ' Both ends need a height. Otherwise the leg counts only toward totalLen and
                    ' noDataLen.
                    If prevPoint.Height <> NO_DATA And currPoint.Height <> NO_DATA Then
                        Dim heightChange = currPoint.Height - prevPoint.Height

                        ' Atan2 keeps the sign of the height change, which decides uphill,
                        ' downhill or flat below. For example, a rise of 3 over a run of 4 gives
                        ' about 36.87 degrees and a sloped leg length of 5.
                        Dim angle = Math.Atan2(heightChange, dist)
                        Dim degrees = angle * (180.0 / Math.PI)

                        ' Sloped length of the leg; summing these makes totalActLen at least the
                        ' sum of the runs of legs that have heights.
                        Dim legLength = Math.Sqrt(dist * dist + heightChange * heightChange)
                        totalActLen += legLength

                        If degrees > 0 Then
                            totPosLen += legLength
                            totPosHorLen += dist
                            totPosVertLen += heightChange

                            If degrees > maxPosGradient Then
                                maxPosGradient = degrees
                            End If

                        ElseIf degrees < 0 Then
                            totNegLen += legLength
                            totNegHorLen += dist
                            ' heightChange is negative here, so totNegVertLen grows more negative;
                            ' the overall downhill gradient later takes the absolute value.
                            totNegVertLen += heightChange

                            ' Steepest gradient because neg udulation is negative value
                            If Math.Abs(degrees) > maxNegGradient Then
                                maxNegGradient = Math.Abs(degrees)
                            End If
                        Else
                            'must be 0
                            horizLen += dist
                        End If

                    Else
                        ' Such a leg still adds to totalLen above, but to no sloped, gradient or
                        ' flat total.
                        noDataLen += dist
                    End If
                    ' Every point with a height counts, also one next to a point without.
                    If currPoint.Height <> NO_DATA Then
                        If currPoint.Height < minHeight Then
                            minHeight = currPoint.Height
                        End If
                        If currPoint.Height > maxHeight Then
                            maxHeight = currPoint.Height
                        End If
                    End If
                    ' prevPoint advances even past points without height, so the next leg always
                    ' starts at the current point.
                    prevPoint = currPoint
                End If
                i += 1
            Next

            'Calculate the slopes
            If totPosLen > 0 Then
                ' The overall uphill gradient is the angle of the summed rise over the summed run,
                ' not an average of leg angles. Legs rising 1 over 10 and 9 over 10 give atan2(10,
                ' 20), about 26.57 degrees, while averaging their angles would give about 26.7.
                ' With no uphill leg it stays 0.
                Dim angl = Math.Atan2(totPosVertLen, totPosHorLen)
                totPosGradient = Math.Abs(angl * (180.0 / Math.PI))
            Else
                totPosGradient = 0
            End If

            If totNegLen > 0 Then
                Dim angl = Math.Atan2(totNegVertLen, totNegHorLen)
                ' totNegVertLen is negative, so the angle is negative; Abs reports it as a
                ' positive value, like maxNegGradient.
                totNegGradient = Math.Abs(angl * (180.0 / Math.PI))
            Else
                totNegGradient = 0
            End If

            ' Populate the table
            rowIndex = StatsGrid.Rows.Add()
            currentRow = StatsGrid.Rows(rowIndex)
            currentRow.Cells("colHeader").Value = My.Resources.TblStat_Name
            currentRow.Cells("colValue").Value = surfaceName

            rowIndex = StatsGrid.Rows.Add()
            currentRow = StatsGrid.Rows(rowIndex)
            currentRow.Cells("colHeader").Value = My.Resources.TblStat_HorDist
            currentRow.Cells("colValue").Value = totalLen.ToString(My.Resources.Msg_StatsPrecision)

            rowIndex = StatsGrid.Rows.Add()
            currentRow = StatsGrid.Rows(rowIndex)
            currentRow.Cells("colHeader").Value = My.Resources.TblStat_TotNegDist
            currentRow.Cells("colValue").Value = totalActLen.ToString(My.Resources.Msg_StatsPrecision)

            rowIndex = StatsGrid.Rows.Add()
            currentRow = StatsGrid.Rows(rowIndex)
            currentRow.Cells("colHeader").Value = My.Resources.TblStat_MinHgt
            currentRow.Cells("colValue").Value = minHeight.ToString(My.Resources.Msg_StatsPrecision)

            rowIndex = StatsGrid.Rows.Add()
            currentRow = StatsGrid.Rows(rowIndex)
            currentRow.Cells("colHeader").Value = My.Resources.TblStat_MaxHgt
            currentRow.Cells("colValue").Value = maxHeight.ToString(My.Resources.Msg_StatsPrecision)

            rowIndex = StatsGrid.Rows.Add()
            currentRow = StatsGrid.Rows(rowIndex)
            currentRow.Cells("colHeader").Value = My.Resources.TblStat_HeightDist
            currentRow.Cells("colValue").Value = totPosLen.ToString(My.Resources.Msg_StatsPrecision)

            rowIndex = StatsGrid.Rows.Add()
            currentRow = StatsGrid.Rows(rowIndex)
            currentRow.Cells("colHeader").Value = My.Resources.TblStat_TotNegSegAct
            currentRow.Cells("colValue").Value = totNegLen.ToString(My.Resources.Msg_StatsPrecision)

            ' This row is only added when some flat leg exists, so the number of rows differs
            ' between surfaces.
            If horizLen > 0 Then
                rowIndex = StatsGrid.Rows.Add()
                currentRow = StatsGrid.Rows(rowIndex)
                currentRow.Cells("colHeader").Value = My.Resources.TblStat_LenHorSeg
                currentRow.Cells("colValue").Value = horizLen.ToString(My.Resources.Msg_StatsPrecision)
            End If

            rowIndex = StatsGrid.Rows.Add()
            currentRow = StatsGrid.Rows(rowIndex)
            currentRow.Cells("colHeader").Value = My.Resources.TblStat_TotGrade
            currentRow.Cells("colValue").Value = totPosGradient.ToString(My.Resources.Msg_StatsPrecision)

            rowIndex = StatsGrid.Rows.Add()
            currentRow = StatsGrid.Rows(rowIndex)
            currentRow.Cells("colHeader").Value = My.Resources.TblStat_TotNegGrade
            currentRow.Cells("colValue").Value = totNegGradient.ToString(My.Resources.Msg_StatsPrecision)

            rowIndex = StatsGrid.Rows.Add()
            currentRow = StatsGrid.Rows(rowIndex)
            currentRow.Cells("colHeader").Value = My.Resources.TblStat_MaxPosGrad
            currentRow.Cells("colValue").Value = maxPosGradient.ToString(My.Resources.Msg_StatsPrecision)

            rowIndex = StatsGrid.Rows.Add()
            currentRow = StatsGrid.Rows(rowIndex)
            currentRow.Cells("colHeader").Value = My.Resources.TblStat_MaxNegGrad
            currentRow.Cells("colValue").Value = maxNegGradient.ToString(My.Resources.Msg_StatsPrecision)

            ' Likewise only present when some leg lacked a height at one end or both.
            If noDataLen > 0 Then
                rowIndex = StatsGrid.Rows.Add()
                currentRow = StatsGrid.Rows(rowIndex)
                currentRow.Cells("colHeader").Value = My.Resources.TblStat_LenNoData
                currentRow.Cells("colValue").Value = noDataLen.ToString(My.Resources.Msg_StatsPrecision)
            End If

        Catch ex As Exception
            Dim msg As String = "Error in Load Form." & ex.Message & ET_GetVerString()
            Dim strSource As String = Me.Name & ".cmbSurface_TextChanged"
            ET_WriteLogEntry(msg, strSource, Nothing)
        End Try
    End Sub


    '************************************************************************
    'Write all of the data in the table to a text file
    Private Function WriteToFile(ByVal tOut As StreamWriter) As Boolean
        ' The separator comes from resources and goes between cells only, not after the last cell
        ' of a row.
        Dim sep As String = My.Resources.Word_TabChar
        Try
            For i = 0 To StatsGrid.Rows.Count - 1 Step 1
                Dim aRow = StatsGrid.Rows(i)
                For j = 0 To aRow.Cells.Count - 1 Step 1
                    ' A cell whose Value is Nothing makes ToString throw, which lands in the
                    ' Catch; any rows already written stay in the file.
                    tOut.Write(aRow.Cells(j).Value.ToString)
                    ' The empty branch skips the separator after the last cell, so each line ends
                    ' with a value followed by the line break.
                    If j >= aRow.Cells.Count - 1 Then
                    Else
                        tOut.Write(sep)
                    End If
                Next
                tOut.WriteLine()
            Next
            Return True
        Catch ex As Exception
            Dim msg As String = "Error in Load Form." & ex.Message & ET_GetVerString()
            Dim strSource As String = Me.Name & ".WriteToFile"
            ET_WriteLogEntry(msg, strSource, Nothing)
            ' Returning False instead of rethrowing lets btnExport_Click show the failure message
            ' and still close the form.
            Return False
        End Try
    End Function
End Class
End Namespace
