' A form that turns a chosen value layer into a dollar value layer. Load lists the subfolders of
' the project's results folder, and choosing one lists the value layers found as .asc files in the
' maxent output folder. OK validates the inputs, sums field 2 of the layer's raster attribute
' table, runs a zonal mean over the study area and passes the dollar amount and that sum to getDV.
' Progress text builds up in tb_mess4 and is written to a timestamped log in the chosen subfolder
' on success or error. An ObjectDisposedException counts as a cancel, since Cancel disposes the
' form while work runs.
Imports System.IO
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.Geodatabase

Public Class frmCDVL
    ''' <summary>
    ''' Each log write opens a new stream over these fields and closes the writer straight after.
    ''' </summary>
    Dim pLogStream As StreamWriter
    Dim LogFS As FileStream
    ''' <summary>
    ''' Set only once validation passes; Cancel reads it to decide whether to dispose the form as
    ''' well as close it.
    ''' </summary>
    Dim started As Boolean

    Private Sub CDVLForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim resultsAllSVTs As DirectoryInfo = Nothing

        If ProjName Is Nothing Then
            MsgBox("A project has not been set up.  Please set up a project and run Calculate Dollar Value Layer.")
            Me.Close()
        Else
            resultsAllSVTs = New DirectoryInfo(HomeDir + "\Results\" + ProjName)
            For Each di As DirectoryInfo In resultsAllSVTs.GetDirectories
                cb_svtSS.Items.Add(di.Name)
            Next
        End If
    End Sub

    Private Sub cb_svtSS_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cb_svtSS.SelectedIndexChanged
        ' The file list comes from the output folder alone, so the chosen subfolder does not
        ' filter it; choosing one only refreshes and enables the layer list.
        Dim svtFiles As String() = Directory.GetFiles(HomeDir & maxentData & "\Output", "*.asc")
        Dim svfile As String
        Dim svname As String = Nothing
        cb_valLayName.Items.Clear()
        For Each svfile In svtFiles
            ' Clamping outputs are skipped, and the last four characters are cut off, so
            ' "C:\H\Output\beach.asc" becomes "beach".
            If svfile.IndexOf("_clamping.") = -1 Then
                svname = svfile.Substring(0, svfile.Length - 4)
                svname = Path.GetFileName(svname)
                cb_valLayName.Items.Add(svname)
            End If
        Next
        cb_valLayName.Enabled = True
    End Sub


    Private Sub bt_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bt_OK.Click
        Dim sup As New support
        Dim PassValidate As Boolean
        PassValidate = True


        ' validate the inputs
        If cb_svtSS.Text = "" Then
            MsgBox("Social Value Type or Survey Subgroup is required")
            PassValidate = False
        End If
        ' Each check runs even after an earlier one fails, so several messages can appear in turn.
        If cb_valLayName.Text = "" Then
            MsgBox("Value Layer Name is required")
            PassValidate = False
        End If
        If tb_totDolAmnt.Text = "" Then
            MsgBox("Total Dollar Amount is required")
            PassValidate = False
        ElseIf Not IsNumeric(tb_totDolAmnt.Text) Then
            MsgBox("Total Dollar Amount must be numeric")
            PassValidate = False
        End If

        ' Log path prefix: HomeDir "C:\H", project "P" and subfolder "Rec" give
        ' "C:\H\Results\P\Rec\P_". Each log then adds "CalcDollarVal_" and a minute-level
        ' timestamp, and FileMode.Create overwrites a log from the same minute.
        logFile = HomeDir & "\Results\" & ProjName & "\" & cb_svtSS.Text & "\" & ProjName & "_"

        If PassValidate Then  ' if the inputs are validated then begin

            Me.started = True
            Dim dvLayerName As String
            Dim dolAmnt As Double
            Dim pMessage As String = Nothing
            dvLayerName = cb_valLayName.Text
            ' This conversion is safe only because IsNumeric passed above.
            dolAmnt = CDbl(tb_totDolAmnt.Text)
            Dim pCursor As ICursor
            Dim pRaster As IRaster
            Dim pRasterBand As IRasterBand
            Dim pRasterBandCol As IRasterBandCollection
            Dim lRLayer As IRasterLayer
            Dim pRow As IRow
            'go to the attributes table and get the pixel count field and then calculate the pixel count


            Dim lPixel_count As Double
            ' Hides the main application window during processing. The success path, the error
            ' handlers and Cancel show it again.
            m_application.Visible = False

            pMessage = "PROCESSING STARTED " & Now

            Try
                ' The layer is opened from resultsGDB, but the zonal step below reads a raster of
                ' the same name from scratchGDB.
                lRLayer = sup.openRasLayer(dvLayerName, resultsGDB)
                pRaster = lRLayer.Raster
                pRasterBandCol = pRaster
                pRasterBand = pRasterBandCol.Item(0)

                Dim pTable As ITable
                Dim bHasTable As Boolean
                pRasterBand.HasTable(bHasTable)
                If bHasTable = False Then
                    Throw New Exception(dvLayerName & " has no attribute table")
                End If

                pTable = pRasterBand.AttributeTable
                pCursor = pTable.Search(Nothing, True)
                pRow = pCursor.NextRow

                ' There are four increments in all, one after each major step.
                ProgressBar1.Value = ProgressBar1.Value + 1

                Do Until pRow Is Nothing
                    ' The value at field index 2 of every row is summed. CInt later rounds the
                    ' total when it is passed to getDV.
                    lPixel_count = lPixel_count + pRow.Value(2)
                    pRow = pCursor.NextRow
                Loop
                ProgressBar1.Value = ProgressBar1.Value + 1
            Catch ex As System.ObjectDisposedException
                MsgBox("Cancelled")
                Exit Sub
            Catch ex As Exception
                m_application.Visible = True
                MsgBox("Error getting count " & ex.Message)
                ' The error log holds the messages so far plus the exception text.
                LogFS = New FileStream(logFile & "CalcDollarVal_" & Format(Now, "yyyyMMddHHmm") & ".log", FileMode.Create, FileAccess.Write)
                pLogStream = New StreamWriter(LogFS)
                tb_mess4.AppendText(ex.Message & vbCrLf & vbCrLf)
                pLogStream.WriteLine(tb_mess4.Text)
                pLogStream.Close()
                Exit Sub
            End Try
            tb_mess4.AppendText(pMessage & vbCrLf & vbCrLf)
            Try
                ' Zones come from STUDY_AREA_FINAL keyed by NAME, and the MEAN of the value raster
                ' per zone is written to AVG_GRID.
                pMessage = sup.zonStat(resultsGDB & "\STUDY_AREA_FINAL", "NAME", scratchGDB & "\" & dvLayerName, scratchGDB & "\AVG_GRID", "MEAN", "DATA")

                tb_mess4.AppendText(pMessage & vbCrLf & vbCrLf)
                ' The helpers report failure in their returned text rather than by throwing, so
                ' the text is searched for "Failed".
                If pMessage.IndexOf("Failed") > 0 Then
                    Throw New Exception("Processing failed... " & vbCrLf & " See log file in " & HomeDir & "\Logs\ for more information")
                End If

                ProgressBar1.Value = ProgressBar1.Value + 1

                pMessage = sup.getDV(dvLayerName, scratchGDB & "\AVG_GRID", dolAmnt, CInt(lPixel_count), "Study_Area_Final")

                tb_mess4.AppendText(pMessage & vbCrLf & vbCrLf)
                If pMessage.IndexOf("Failed") > 0 Then
                    Throw New Exception("Processing failed... " & vbCrLf & " See log file in " & HomeDir & "\Logs\ for more information")
                End If

                ProgressBar1.Value = ProgressBar1.Value + 1

            Catch ex As System.ObjectDisposedException
                MsgBox("Cancelled")
                Exit Sub
            Catch ex As Exception
                m_application.Visible = True
                MsgBox("Error processing: " & ex.Message)
                LogFS = New FileStream(logFile & "CalcDollarVal_" & Format(Now, "yyyyMMddHHmm") & ".log", FileMode.Create, FileAccess.Write)
                pLogStream = New StreamWriter(LogFS)
                pLogStream.WriteLine(tb_mess4.Text)
                pLogStream.Close()
                Exit Sub
            End Try
            pMessage = "PROCESSING ENDED " & Now

            tb_mess4.AppendText(pMessage & vbCrLf & vbCrLf)

            ' The success log holds the start, the helper messages and the end stamp.
            LogFS = New FileStream(logFile & "CalcDollarVal_" & Format(Now, "yyyyMMddHHmm") & ".log", FileMode.Create, FileAccess.Write)
            pLogStream = New StreamWriter(LogFS)
            pLogStream.WriteLine(tb_mess4.Text)
            pLogStream.Close()

            m_application.Visible = True
            Me.Close()
        End If

    End Sub


    ''' <summary>
    ''' While processing runs the form is also disposed, which makes the running handler hit
    ''' ObjectDisposedException. Before that, it just returns Cancel.
    ''' </summary>
    Private Sub bt_cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bt_cancel.Click
        Try
            m_application.Visible = True

            If Me.started Then
                MsgBox("Process is being cancelled - please wait")
                Me.Close()
                Me.Dispose()
            Else
                Me.DialogResult = DialogResult.Cancel
                Me.Close()
            End If

        Catch ex As Exception

        End Try
    End Sub
End Class
