' Runs a value-transfer workflow: an existing Maxent model (.lambdas) from a source project is
' applied to the environmental rasters of the current study area, and the result is converted back
' to rasters and summarised per layer in zonal statistics tables. On load the form lists the model
' projects and builds one checkbox in Panel1 and one Continuous/Categorical combo in Panel2 for
' each raster in the SolVES geodatabase, both in the same sorted order. The project and subgroup
' combos cascade to fill the model list from .lambdas files. The OK handler validates inputs and
' extents, then runs three guarded stages in order: prepare ASCII layers, run Maxent through a
' generated batch file, then build rasters and tables. Each step appends to tb_mess3, which is
' saved as a timestamped log on failure or completion, while an ObjectDisposedException raised
' after Cancel has disposed the form is reported as a cancel.
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.DataSourcesGDB
Imports ESRI.ArcGIS.esriSystem
Imports System.IO
Imports System.Data.OleDb

Public Class frm_transferValues

    ''' <summary>
    ''' Geodatabase whose raster datasets become the selectable environmental layers; HomeDir must
    ''' already be set when the form is constructed, because this initializer runs then.
    ''' </summary>
    Dim database As String = HomeDir & "\Data\SolVES.gdb"
    Dim propertySet As IPropertySet
    Dim pWorkspaceFactory As IWorkspaceFactory
    ''' <summary>
    ''' Writer and stream for the generated maxent.bat; both are recreated on each run.
    ''' </summary>
    Dim pTxtStream As System.IO.StreamWriter
    Dim TxtFS As System.IO.FileStream
    ''' <summary>
    ''' Writer and stream for the run log; each log write opens a new file with FileMode.Create, so
    ''' two writes in the same minute share a name and the later one replaces the earlier.
    ''' </summary>
    Dim pLogStream As System.IO.StreamWriter
    Dim LogFS As System.IO.FileStream
    ''' <summary>
    ''' Holds the status text returned by the latest support step; it is echoed to tb_mess3 and
    ''' scanned for "Failed".
    ''' </summary>
    Dim mess3 As String
    ''' <summary>
    ''' Set once processing begins; bt_cancel_Click reads it to choose between disposing a running
    ''' form and a plain dialog cancel.
    ''' </summary>
    Dim started As Boolean
    ''' <summary>
    ''' Number of raster names listed at load; bt_OK_Click sizes its extent corner arrays from it.
    ''' </summary>
    Dim totEnvLayers

    ''' <summary>
    ''' Fills the project list, then opens the geodatabase and builds matching rows of layer
    ''' checkboxes and data-type combos; any exception is shown in a message box and leaves the form
    ''' partly filled.
    ''' </summary>
    Private Sub TransValForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Dim pTmp As IDataset
            Dim pEnumDS As IEnumDataset

            'populate project choices
            Dim openDir As New System.IO.DirectoryInfo(HomeDir & "\Models")
            Dim foundDir As System.IO.DirectoryInfo
            ' Each direct subfolder of Models is offered as one source project.
            For Each foundDir In openDir.GetDirectories()
                cb_SrcProj.Items.Add(foundDir.Name)
            Next

            'set key environment layer selection options
            ' open geodatabase
            propertySet = New PropertySet
            propertySet.SetProperty("DATABASE", database)
            ' Create an OpenFileGDB workspace factory object and open the gdb file
            pWorkspaceFactory = New ESRI.ArcGIS.DataSourcesGDB.FileGDBWorkspaceFactory
            pGDBWorkspace = pWorkspaceFactory.Open(propertySet, 0)
            pTmp = pGDBWorkspace
            ' The workspace's Subsets enumerate its datasets; Next returns Nothing after the last
            ' one, which ends the loop below.
            pEnumDS = pTmp.Subsets

            pTmp = pEnumDS.Next
            Dim fldrFont As New System.Drawing.Font("Microsoft Sans Serif", 10, FontStyle.Bold)
            Dim totEnvLay As Integer = 0
            Dim layerNames(0) As String
            Dim cbx As System.Windows.Forms.CheckBox

            Do While (Not pTmp Is Nothing)
                ' Only file-geodatabase rasters are kept, and the hillshade raster is skipped
                ' whatever its letter case.
                If pTmp.Category = "Fgdb Raster Dataset" Then
                    If pTmp.Name.ToUpper <> "HILLSHADE" Then
                        ' The array grows by one slot per kept raster; the first kept name reuses
                        ' the slot from the declaration, so three rasters end at indexes 0, 1 and
                        ' 2.
                        ReDim Preserve layerNames(totEnvLay)
                        layerNames(totEnvLay) = pTmp.Name
                        totEnvLay += 1
                    End If
                End If
                pTmp = pEnumDS.Next
            Loop

            ' Sorting fixes one order shared by both panels; bt_OK_Click pairs checkbox i in
            ' Panel1 with combo i in Panel2 purely by position, so both must be added in this same
            ' sequence.
            Array.Sort(layerNames)

            For procIndx = 0 To layerNames.Length - 1
                cbx = New CheckBox()
                cbx.Name = "cbx_" & layerNames(procIndx)
                ' The checkbox Text is the raster name that bt_OK_Click opens and later records in
                ' layName.
                cbx.Text = layerNames(procIndx)
                ' Rows are 20 pixels apart in both panels, so row 3 sits at y = 60 and each
                ' checkbox lines up with its combo.
                cbx.Location = New Drawing.Point(10, (procIndx) * 20)
                cbx.Width = 270
                cbx.Font = fldrFont
                cbx.Checked = True
                sc_envLay.Panel1.Controls.Add(cbx)

                Dim cmb As New ComboBox
                cmb.DropDownStyle = ComboBoxStyle.DropDownList
                ' The combo's Name is the bare raster name; bt_OK_Click builds the extract,
                ' resample and ASCII file names from it.
                cmb.Name = layerNames(procIndx)
                cmb.Width = 100
                cmb.Location = New Drawing.Point(0, (procIndx) * 20)
                cmb.Items.Add("Continuous")
                cmb.Items.Add("Categorical")
                ' Continuous is the default; bt_OK_Click maps it to BILINEAR resampling and
                ' Categorical to NEAREST.
                cmb.SelectedIndex = 0
                sc_envLay.Panel2.Controls.Add(cmb)

            Next
            totEnvLayers = layerNames.Length
            cbx = Nothing

            ' Default upper value for the value-index steps, read back through CInt when they run.
            cb_valIndMax.Text = 10

        Catch ex As Exception
            MsgBox("Error " & ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Lists the chosen project's subfolders as subgroups; clearing first drops entries from a
    ''' previously chosen project.
    ''' </summary>
    Private Sub cb_SrcProj_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cb_SrcProj.SelectedIndexChanged
        Dim openSubDir As New System.IO.DirectoryInfo(HomeDir & "\Models\" & cb_SrcProj.Text)
        Dim foundSubDir As System.IO.DirectoryInfo
        cb_svtSS.Items.Clear()
        For Each foundSubDir In openSubDir.GetDirectories()
            cb_svtSS.Items.Add(foundSubDir.Name)
        Next
        cb_svtSS.Enabled = True
    End Sub

    ''' <summary>
    ''' Lists the model files of the chosen project and subgroup by bare name; bt_OK_Click appends
    ''' ".lambdas" again when it builds the model path for Maxent.
    ''' </summary>
    Private Sub cb_svtSS_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cb_svtSS.SelectedIndexChanged
        Dim files As String() = Directory.GetFiles(HomeDir & "\Models\" & cb_SrcProj.Text & "\" & cb_svtSS.Text, "*.lambdas")
        Dim fileLi As String = Nothing
        cb_model.Items.Clear()
        For Each file In files
            fileLi = Path.GetFileName(file)
            ' Only the final extension is removed. For example, "m1.v2.lambdas" gives "m1.v2".
            fileLi = fileLi.Substring(0, fileLi.LastIndexOf("."))
            cb_model.Items.Add(fileLi)
        Next
        cb_model.Enabled = True
    End Sub

    ''' <summary>
    ''' Validates the inputs and layer extents, creates the subgroup workspace if needed, then runs
    ''' the three processing stages; every failure path restores ArcMap, saves the log and returns.
    ''' </summary>
    Private Sub bt_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bt_OK.Click
        Dim sup As New support
        Dim fmap As New formatMap

        Dim flagCont As Boolean = True

        Dim subGrp As String = cb_svtSS.Text
        ' These globals are paths relative to HomeDir; some calls below prefix HomeDir and others
        ' pass them unchanged to support methods. logFile is an absolute prefix to which a
        ' yyyyMMddHHmm stamp and ".log" are added at write time.
        solvesGDB = "\Data\Solves.gdb"
        ' Results and scratch data go under ProjName, while the model itself is read from the
        ' project chosen in cb_SrcProj.
        resultsGDB = "\Results\" & ProjName & "\" & subGrp & "\Results.gdb"
        scratchGDB = "\Scratch\" & ProjName & "\" & subGrp & "\Scratch.gdb"
        maxentData = "\Results\" & ProjName & "\" & subGrp & "\Maxent_Data"
        logFile = HomeDir & "\Results\" & ProjName & "\" & subGrp & "\" & ProjName & "_"


        'check inputs
        If cb_SrcProj.Text = "" Then
            MsgBox("Source Project is required.", MsgBoxStyle.OkOnly)
            flagCont = False
        End If
        If cb_svtSS.Text = "" Then
            MsgBox("Social Value or Survey Subgroup is required.", MsgBoxStyle.OkOnly)
            flagCont = False
        End If
        If cb_model.Text = "" Then
            MsgBox("Model is required.", MsgBoxStyle.OkOnly)
            flagCont = False
        End If
        If tb_outClSz.Text = "" Then
            MsgBox("Output Cell Size is required.", MsgBoxStyle.OkOnly)
            flagCont = False
        ElseIf (Not IsNumeric(tb_outClSz.Text)) Then
            MsgBox("Output Cell Size must be numeric", MsgBoxStyle.OkOnly)
            flagCont = False
        End If

        'check env layers and snap raster
        Dim lCnt As Integer = 0
        Dim atLeast1 As Boolean = False
        Dim layerName As String = ""
        Dim snapLayer As ESRI.ArcGIS.Carto.IRasterLayer = Nothing
        Dim chkCbx As CheckBox
        ' The extent check opens layers from the SolVES geodatabase; envPath is reassigned later
        ' to the quoted Maxent input folder.
        Dim envPath As String = "\Data\Solves.gdb"
        ' VB array bounds are upper indexes, so each array holds totEnvLayers + 1 points, enough
        ' for every checked layer.
        Dim llPt(totEnvLayers) As IPoint
        Dim urPt(totEnvLayers) As IPoint
        Dim geoSL As IGeoDataset
        Dim spatR As ISpatialReference

        For Each chkCbx In sc_envLay.Panel1.Controls
            If chkCbx.Checked = True Then
                atLeast1 = True
                layerName = chkCbx.Text
                snapLayer = sup.openRasLayer(layerName, envPath)
                llPt(lCnt) = snapLayer.AreaOfInterest.LowerLeft
                urPt(lCnt) = snapLayer.AreaOfInterest.UpperRight

                ' Each checked layer's corners are compared with those of the first checked layer
                ' at index 0; Compare gives 0 only for equal points, and any mismatch returns at
                ' once, before folders or data are created.
                If llPt(lCnt).Compare(llPt(0)) <> 0 Then
                    MsgBox("Environmental layers do not have the same extent.", MsgBoxStyle.OkOnly)
                    Exit Sub
                End If
                If urPt(lCnt).Compare(urPt(0)) <> 0 Then
                    MsgBox("Environmental layers do not have the same extent.", MsgBoxStyle.OkOnly)
                    Exit Sub
                End If

                ' lCnt ends as the number of checked layers and scales the progress bar below.
                lCnt += 1
            End If
        Next
        If atLeast1 = False Then
            MsgBox("At least one Environmental Layer is required.", MsgBoxStyle.OkOnly)
            flagCont = False
        End If

        ' snapLayer is left holding the last checked layer; its spatial reference is later
        ' assigned to the rasters rebuilt from Maxent's ASCII output.
        If snapLayer IsNot Nothing Then
            geoSL = CType(snapLayer, IGeoDataset)
            spatR = geoSL.SpatialReference
        End If

        If flagCont Then
            'modify progress bar
            ProgressBar1.Maximum += 2 * lCnt
            ProgressBar1.Width += 20 * lCnt

            started = True
            bt_OK.Enabled = False

            'Create project workspace
            If System.IO.Directory.Exists(HomeDir & "\Results\" & ProjName & "\" & subGrp) = False Then
                System.IO.Directory.CreateDirectory(HomeDir & "\Results\" & ProjName & "\" & subGrp)
                sup.CreateFGDB("Results.gdb", "Results\" & ProjName & "\" & subGrp)
                System.IO.Directory.CreateDirectory(HomeDir & "\Scratch\" & ProjName & "\" & subGrp)
                sup.CreateFGDB("Scratch.gdb", "Scratch\" & ProjName & "\" & subGrp)
                System.IO.Directory.CreateDirectory(HomeDir & "\Results\" & ProjName & "\" & subGrp & "\Maxent_Data")
                System.IO.Directory.CreateDirectory(HomeDir & "\Results\" & ProjName & "\" & subGrp & "\Maxent_Data\Environmental")
                System.IO.Directory.CreateDirectory(HomeDir & "\Results\" & ProjName & "\" & subGrp & "\Maxent_Data\Output")
                System.IO.Directory.CreateDirectory(HomeDir & "\Results\" & ProjName & "\" & subGrp & "\Maxent_Data\Samples")
                ' Study_Area_Final is the area argument given to the extraction, resampling, ASCII
                ' export, value-index and zonal steps below.
                sup.copyFeats(HomeDir & solvesGDB & "\Study_Area", HomeDir & resultsGDB & "\Study_Area_Final")
            End If


            ' ArcMap stays hidden while processing and is shown again on completion, on an error
            ' or by Cancel.
            m_application.Visible = False

            'start log process
            mess3 = "PROCESSING STARTED " & Now()
            tb_mess3.AppendText(mess3 & vbNewLine & vbNewLine)

            'increment progress bar
            ProgressBar1.Value += 1

            sup.setFocus()

            Dim srcProjName As String
            srcProjName = Nothing
            Dim modelValue As String
            modelValue = cb_model.Text
            Dim environLayers As String
            environLayers = Nothing
            Dim fi As Integer = 0

            Try
                'output cell size
                Dim outCellSize As Double
                ' A Double keeps fractional sizes: "30.6" stays 30.6 meters.
                outCellSize = tb_outClSz.Text

                'provide value settings
                srcProjName = cb_SrcProj.Text

                'change environment layer settings
                'establish environmental layers used in model 
                For Each chkCbx In sc_envLay.Panel1.Controls
                    fi += 1
                Next
                ' Both arrays are sized to every checkbox, checked or not, so index i refers to
                ' checkbox i and combo i.
                ReDim layCheck(fi - 1)
                ReDim layName(fi - 1)

                'check those used in model, record name, and get total number used
                Dim ci As Integer = 0
                Dim ti As Integer = 0
                For Each chkCbx In sc_envLay.Panel1.Controls
                    ' layName is filled only at checked indexes; every later reader tests layCheck
                    ' first.
                    If chkCbx.Checked = True Then
                        layCheck(ci) = True
                        layName(ci) = chkCbx.Text
                        ti += 1
                    Else
                        layCheck(ci) = False
                    End If
                    ci += 1
                Next

                ' strType gets one "name:type" entry per checked layer, for example
                ' "Slope:Continuous".
                ReDim strType(ti - 1)


                Dim di As Integer = 0
                Dim bi As Integer = 0
                'filter just those layers used in model
                For Each cmb As ComboBox In sc_envLay.Panel2.Controls
                    If layCheck(di) = True Then
                        Dim bilNearNeigh As String
                        ' Each checked layer is clipped into scratch as name_extract, resampled to
                        ' the output cell size as scratch name, then exported to
                        ' Maxent_Data\Environmental\name.asc, the folder Maxent reads.
                        strType(bi) = cmb.Name & ":" & cmb.Text
                        If cmb.Text = "Categorical" Then
                            bilNearNeigh = "NEAREST"
                        Else
                            bilNearNeigh = "BILINEAR"
                        End If

                        'extract by mask
                        mess3 = sup.extractByMask(cmb.Name, scratchGDB & "\" & cmb.Name & "_extract", HomeDir & resultsGDB & "\Study_Area_Final")
                        tb_mess3.AppendText(mess3 & vbNewLine & vbNewLine)
                        ' A status message containing "Failed" at any index above zero throws, so
                        ' the general catch below saves the log and stops.
                        If mess3.IndexOf("Failed") > 0 Then
                            Throw New Exception("Processing failed... " & vbCrLf & " See log file in " & HomeDir & "\Logs\ for more information")
                        End If

                        'resample
                        mess3 = sup.resampleDS(scratchGDB & "\" & cmb.Name & "_extract", scratchGDB & "\" & cmb.Name, outCellSize, bilNearNeigh, HomeDir & resultsGDB & "\Study_Area_Final")
                        tb_mess3.AppendText(mess3 & vbNewLine & vbNewLine)
                        If mess3.IndexOf("Failed") > 0 Then
                            Throw New Exception("Processing failed... " & vbCrLf & " See log file in " & HomeDir & "\Logs\ for more information")
                        End If

                        'export to ascii
                        mess3 = sup.rasToASCII(scratchGDB & "\" & cmb.Name, maxentData & "\Environmental\" & cmb.Name & ".asc", HomeDir & resultsGDB & "\Study_Area_Final")
                        tb_mess3.AppendText(mess3 & vbNewLine & vbNewLine)
                        If mess3.IndexOf("Failed") > 0 Then
                            Throw New Exception("Processing failed... " & vbCrLf & " See log file in " & HomeDir & "\Logs\ for more information")
                        End If

                        bi += 1

                        'provide progress
                        ProgressBar1.Value += 1

                    End If
                    di += 1
                Next
            Catch exO As ObjectDisposedException
                ' This path comes from touching the form after Cancel has disposed it; no log is
                ' written, and Cancel has already shown ArcMap again.
                MsgBox("Cancelled")
                Exit Sub
            Catch exG As System.Exception
                m_application.Visible = True
                MsgBox("Error looping through environmental layers. " & exG.Message)
                ' ArcMap is shown again and the whole on-screen log is saved at the point of
                ' failure before returning.
                LogFS = New System.IO.FileStream(logFile & Format(Now(), "yyyyMMddHHmm") & ".log", FileMode.Create, FileAccess.Write)
                pLogStream = New System.IO.StreamWriter(LogFS)
                pLogStream.WriteLine(tb_mess3.Text)
                pLogStream.Close()
                Exit Sub
            End Try

            'define file paths
            Dim samplepath As String = Chr(34) & HomeDir & maxentData & "\Samples" & Chr(34)
            ' The geodatabase path used for the extent check is replaced with the quoted ASCII
            ' folder passed to Maxent.
            envPath = Chr(34) & HomeDir & maxentData & "\Environmental" & Chr(34)
            ' Maxent writes the projected surface here; the last stage reads this file and a
            ' "_clamping.asc" file beside it from the Output folder.
            Dim outputpath As String = Chr(34) & HomeDir & maxentData & "\Output\" & modelValue & ".asc" & Chr(34)
            ' The model comes from the source project and subgroup, not from ProjName.
            Dim modelpath As String = Chr(34) & HomeDir & "\Models\" & srcProjName & "\" & subGrp & "\" & modelValue & ".lambdas" & Chr(34)

            Dim proc As System.Diagnostics.Process = Nothing
            Dim sInfo As ProcessStartInfo = Nothing

            'run maxent.bat
            Try
                ' maxent.bat is regenerated on each run; FileMode.Create replaces the previous
                ' file.
                TxtFS = New System.IO.FileStream(HomeDir & "\Maxent\maxent.bat", FileMode.Create, FileAccess.Write)
                pTxtStream = New System.IO.StreamWriter(TxtFS)
                ' density.Project applies the .lambdas model to the ASCII layers in the
                ' Environmental folder and writes outputpath; -mx900m caps the Java heap at 900
                ' MB.
                pTxtStream.WriteLine("java -mx900m -cp " & Chr(34) & HomeDir & "\Maxent\maxent.jar" & Chr(34) & " density.Project " & modelpath & " " & envPath & " " & outputpath & " autorun")
                ' A nonzero exit code from java pauses the window so the error stays on screen.
                pTxtStream.WriteLine("@if errorlevel 1 pause")
                pTxtStream.Close()
                tb_mess3.AppendText("Starting Maxent..." & vbNewLine & vbNewLine)

                sInfo = New ProcessStartInfo(HomeDir & "\Maxent\maxent.bat")
                ' The batch runs through the shell in a visible window, so a paused error prompt can
                ' be seen.
                sInfo.UseShellExecute = True
                sInfo.CreateNoWindow = False
                proc = System.Diagnostics.Process.Start(sInfo)
                ' WaitForExit blocks this handler, and so the form, until the batch window closes,
                ' so the next stage reads Maxent output only after the run ends.
                proc.WaitForExit()
                tb_mess3.AppendText("...Maxent ended" & vbNewLine & vbNewLine)

                'provide progress
                ProgressBar1.Value += 1

            Catch exO As ObjectDisposedException
                MsgBox("Cancelled")
                Exit Sub
            Catch exS As System.Exception
                m_application.Visible = True
                MsgBox("Error processing maxent.bat")
                tb_mess3.AppendText("Error processing maxent.bat." & vbNewLine & vbNewLine)
                LogFS = New System.IO.FileStream(logFile & Format(Now(), "yyyyMMddHHmm") & ".log", FileMode.Create, FileAccess.Write)
                pLogStream = New System.IO.StreamWriter(LogFS)
                pLogStream.WriteLine(tb_mess3.Text)
                pLogStream.Close()
                Exit Sub
            Finally
                ' The process handle is released whether the run succeeded, failed or was
                ' cancelled.
                If proc IsNot Nothing Then proc.Close()
            End Try

            ' Both ASCII outputs become float rasters, the main surface in scratch and the
            ' clamping grid in results; defineProj then assigns spatR, taken from the last checked
            ' layer.
            Try
                'convert output to float value raster and snap
                mess3 = sup.asciiToRas(HomeDir & maxentData & "\Output\" & modelValue & ".asc", scratchGDB & "\" & modelValue, "FLOAT")
                tb_mess3.AppendText(mess3 & vbNewLine & vbNewLine)
                If mess3.IndexOf("Failed") > 0 Then
                    Throw New Exception("Processing failed... " & vbCrLf & " See log file in " & HomeDir & "\Logs\ for more information")
                End If

                mess3 = sup.asciiToRas(HomeDir & maxentData & "\Output\" & modelValue & "_clamping.asc", resultsGDB & "\" & modelValue & "_clamping", "FLOAT")
                tb_mess3.AppendText(mess3 & vbNewLine & vbNewLine)
                If mess3.IndexOf("Failed") > 0 Then
                    Throw New Exception("Processing failed... " & vbCrLf & " See log file in " & HomeDir & "\Logs\ for more information")
                End If

                'define projections
                mess3 = sup.defineProj(resultsGDB & "\" & modelValue & "_clamping", spatR)
                tb_mess3.AppendText(mess3 & vbNewLine & vbNewLine)
                If mess3.IndexOf("Failed") > 0 Then
                    Throw New Exception("Processing failed... " & vbCrLf & " See log file in " & HomeDir & "\Logs\ for more information")
                End If

                'value index surface
                mess3 = sup.valIndSurf(modelValue, CInt(cb_valIndMax.Text), HomeDir & resultsGDB & "\Study_Area_Final")
                tb_mess3.AppendText(mess3 & vbNewLine & vbNewLine)
                If mess3.IndexOf("Failed") > 0 Then
                    Throw New Exception("Processing failed... " & vbCrLf & " See log file in " & HomeDir & "\Logs\ for more information")
                End If

                ' valIndSurf runs first in this order, and the raster under resultsGDB named after
                ' the model must exist before defineProj can set its reference.
                mess3 = sup.defineProj(resultsGDB & "\" & modelValue, spatR)
                tb_mess3.AppendText(mess3 & vbNewLine & vbNewLine)
                If mess3.IndexOf("Failed") > 0 Then
                    Throw New Exception("Processing failed... " & vbCrLf & " See log file in " & HomeDir & "\Logs\ for more information")
                End If

                ' The zonal loop reads scratchGDB\model_100 as its zone raster, so that raster
                ' must exist once this step has run.
                mess3 = sup.valIndSurf100(modelValue, CInt(cb_valIndMax.Text), HomeDir & resultsGDB & "\Study_Area_Final")
                tb_mess3.AppendText(mess3 & vbNewLine & vbNewLine)
                If mess3.IndexOf("Failed") > 0 Then
                    Throw New Exception("Processing failed... " & vbCrLf & " See log file in " & HomeDir & "\Logs\ for more information")
                End If

                'transfer values
                For fi = 0 To layCheck.Length - 1
                    If layCheck(fi) = True Then
                        ' Zones come from the VALUE field of the _100 raster and values from the
                        ' original layer in the SolVES geodatabase, not the resampled scratch
                        ' copy; the table is named model_layer_stats.
                        mess3 = sup.zonStatTbl(scratchGDB & "\" & modelValue & "_100", "VALUE", solvesGDB & "\" & layName(fi), resultsGDB & "\" & modelValue & "_" & layName(fi) & "_stats", HomeDir & resultsGDB & "\Study_Area_Final")
                        tb_mess3.AppendText(mess3 & vbNewLine & vbNewLine)
                        If mess3.IndexOf("Failed") > 0 Then
                            Throw New Exception("Processing failed... " & vbCrLf & " See log file in " & HomeDir & "\Logs\ for more information")
                        End If

                        'provide progress
                        ProgressBar1.Value += 1

                        'add VI field
                        mess3 = sup.addFld(resultsGDB & "\" & modelValue & "_" & layName(fi) & "_stats", "VI", "FLOAT", 0, True)
                        tb_mess3.AppendText(mess3 & vbNewLine & vbNewLine)
                        If mess3.IndexOf("Failed") > 0 Then
                            Throw New Exception("Processing failed... " & vbCrLf & " See log file in " & HomeDir & "\Logs\ for more information")
                        End If

                        'calc VI field
                        mess3 = sup.calcFld(resultsGDB & "\" & modelValue & "_" & layName(fi) & "_stats", "VI", "[VALUE] / 10")
                        tb_mess3.AppendText(mess3 & vbNewLine & vbNewLine)
                        If mess3.IndexOf("Failed") > 0 Then
                            Throw New Exception("Processing failed... " & vbCrLf & " See log file in " & HomeDir & "\Logs\ for more information")
                        End If

                    End If
                Next

                'provide progress
                ProgressBar1.Value += 1

            Catch exO As ObjectDisposedException
                MsgBox("Cancelled")
                Exit Sub
            Catch ex As System.Exception
                m_application.Visible = True
                MsgBox("Error: " & ex.Message)
                LogFS = New System.IO.FileStream(logFile & Format(Now(), "yyyyMMddHHmm") & ".log", FileMode.Create, FileAccess.Write)
                pLogStream = New System.IO.StreamWriter(LogFS)
                pLogStream.WriteLine(tb_mess3.Text)
                pLogStream.Close()
                Exit Sub
            End Try

            'create graphs
            sup.createGraphs(subGrp)

            'end log process
            mess3 = "PROCESSING COMPLETE " & Now()
            tb_mess3.AppendText(mess3 & vbNewLine & vbNewLine)
            ' The completion log is a new timestamped file holding the whole session text, from
            ' the start line to the completion line.
            LogFS = New System.IO.FileStream(logFile & Format(Now(), "yyyyMMddHHmm") & ".log", FileMode.Create, FileAccess.Write)
            pLogStream = New System.IO.StreamWriter(LogFS)
            pLogStream.WriteLine(tb_mess3.Text)
            pLogStream.Close()

            ' ArcMap is shown again, the maps are cleared and the form closes only after every
            ' stage has finished.
            m_application.Visible = True

            'clear data frames
            fmap.ClearMap()

            Me.Close()

        End If

    End Sub

    ''' <summary>
    ''' Shows ArcMap again, then either tears down a running form or returns a plain Cancel result.
    ''' </summary>
    Private Sub bt_cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bt_cancel.Click
        Try
            m_application.Visible = True
            If started = True Then
                ' While processing, closing and disposing the form makes the running handler's
                ' next control access raise ObjectDisposedException, which its catches report as
                ' "Cancelled".
                TopMost = False
                MsgBox("Process is being cancelled - please wait")
                Me.Close()
                Me.Dispose()
            Else
                ' Before processing starts, the form simply closes with Cancel as its dialog
                ' result.
                Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
                Me.Close()
            End If
        Catch ex As Exception
        End Try
    End Sub

End Class
