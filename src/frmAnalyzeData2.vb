Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.DataSourcesGDB
Imports ESRI.ArcGIS.DataManagementTools
Imports ESRI.ArcGIS.ConversionTools
Imports ESRI.ArcGIS.AnalysisTools
Imports ESRI.ArcGIS.Geoprocessor
Imports ESRI.ArcGIS.esriSystem
Imports System.IO
Imports Microsoft.VisualBasic.ControlChars


''' <summary>
''' Dialog that lists one row per record of the AVG_NN table (name, count, R ratio, Z score) with a
''' check box. OK runs the full analysis for the checked names, and unchecked names are excluded
''' from the Maxent run.
''' </summary>
Public Class frmAnalyzeData2
    Dim support As New support
    Dim formMap As New formatMap
    Dim pTxtStream As StreamWriter
    Dim TxtFS As FileStream
    Dim pCVSStream As StreamReader
    Dim CvsFS As FileStream
    Dim pOutStream As StreamWriter
    Dim outFS As FileStream
    Dim pOutTrnStream As StreamWriter
    Dim outTrnFS As FileStream
    Dim pOutTestStream As StreamWriter
    Dim outTestFS As FileStream
    Dim pLogStream As StreamWriter
    Dim LogFS As FileStream
    Dim mess2 As String = ""
    ''' <summary>
    ''' Set by OK before any work starts. Cancel then closes and disposes the form instead of
    ''' returning a Cancel dialog result.
    ''' </summary>
    Dim started As Boolean = False

    Private Sub frmAnalyzeData2_Validate(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Validated
        MsgBox("Validated")
    End Sub

    Private Sub frmAnalyzeData2_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim cbox As CheckBox = Nothing
        Dim i As Integer = 0
        Dim fnt2 As New Font("Microsoft Sans Serif", 10, FontStyle.Bold)
        Dim ANNlbl As Label = Nothing
        Dim cnt As Label = Nothing
        Dim score As Label = Nothing
        Dim ratio As Label = Nothing

        tblLayPnl.BorderStyle = BorderStyle.Fixed3D
        tblLayPnl.AutoScrollPosition = New System.Drawing.Point(841, 109)

        'Open table for ANN statisitcs
        Dim table As ITable = support.openTable("AVG_NN", resultsGDB)
        ' A Nothing filter returns every row. Each row becomes one panel row, so the list order is
        ' the table's cursor order.
        Dim cur As ICursor = table.Search(Nothing, False)
        Dim row As IRow = cur.NextRow

        Do While Not row Is Nothing
            cbox = New CheckBox
            ANNlbl = New Label
            cnt = New Label
            score = New Label
            ratio = New Label
            cbox.Width = 525
            cbox.Checked = True
            cbox.Text = row.Value(row.Fields.FindField("NAME"))
            cnt.Text = row.Value(row.Fields.FindField("N_COUNT"))
            score.Text = row.Value(row.Fields.FindField("Z_SCORE"))
            ratio.Text = row.Value(row.Fields.FindField("R_RATIO"))
            ' Columns follow the header labels: name, N_COUNT, R_RATIO, Z_SCORE. Ratio goes in
            ' column 2 and score in column 3 even though they are filled in the other order above.
            tblLayPnl.Controls.Add(cbox, 0, i)
            tblLayPnl.Controls.Add(cnt, 1, i)
            tblLayPnl.Controls.Add(ratio, 2, i)
            tblLayPnl.Controls.Add(score, 3, i)
            i = i + 1
            row = cur.NextRow
        Loop
        ESRI.ArcGIS.ADF.ComReleaser.ReleaseCOMObject(cur)
    End Sub

    ' Function: Cancel out of the program
    Private Sub bt_cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bt_cancel.Click
        Try
            ' OK hides the application window, so every cancel path shows it again.
            m_application.Visible = True
            ' Disposing the form makes later use of its controls raise ObjectDisposedException,
            ' which the steps in bt_ok_Click catch and report as "Cancelled". Any error here is
            ' swallowed.
            If started Then
                Me.TopMost = False
                MsgBox("Process is being cancelled - please wait")
                Me.Close()
                Me.Dispose()
            Else
                Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
                Me.Close()
            End If
        Catch ex As System.Exception
        End Try
    End Sub

    ' Function: This routine does multiple items based on the Users previously selected data
    '   1) Creates the value index grid for each selected Social Value.
    '   2) Writes and runs a maxent batch file that creates the response surfaces (.asc files)
    '      of each selected Social Value in the directory Output.
    '   3) Converts each .asc file to a raster and creates its 10-point and 100-point index grids.
    '   4) Runs zonal statistics of each 100-point grid for every checked environmental layer
    '      and calculates the VI field.
    '   5) Reads the AUC values from maxentResults.csv and writes them with their rating
    '      into model_fit.txt in the output directory.
    '   6) Splits the sample predictions into training and test files and creates point layers
    '      for the training, test and background points.
    '   7) Creates the graphs and clears the map.
    Private Sub bt_ok_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bt_ok.Click
        Dim checked As Boolean = False 'does the user have at least one thing checked
        '------------------Create and load bat file to run maxent----------------------------------
        'Setup step count for number of grids
        Dim thing As Object
        Dim cbox As CheckBox
        Dim numberOfGrids As Integer
        Dim tempRS As String = ""
        started = True
        m_application.Visible = False
        mess2 = "PROCESSING STARTED " + Now
        tb_mess2.AppendText(mess2 + CrLf + CrLf)
        numberOfGrids = 0
        Try
            ' The panel also holds the count, ratio and score labels, so only CheckBox controls
            ' are counted as grids.
            For Each thing In Me.tblLayPnl.Controls
                If TypeOf thing Is CheckBox Then
                    cbox = CType(thing, CheckBox)
                    If cbox.Checked Then
                        checked = True
                        numberOfGrids += 1
                    End If
                End If
            Next

            Dim pFiles1 As String = HomeDir + maxentData + "\Environmental"
            Dim envTar As String = "*.asc"
            Dim envFiles() As String = Directory.GetFiles(pFiles1, envTar)
            Dim asciiGrid As String
            Dim ascCount As Integer = 0
            ' ascCount equals envFiles.Length; every .asc in Environmental counts as one layer.
            For Each asciiGrid In envFiles
                ascCount += 1
            Next

            ' The designer maximum of 7 covers the fixed steps. One step is added per selected
            ' grid per environmental layer, plus two per selected grid. Example: 3 layers and 2
            ' selected names give 7 + 6 + 4 = 17.
            ProgressBar1.Maximum += (ascCount * numberOfGrids) + (2 * numberOfGrids)
            ' The bar grows 20 pixels per selected grid, so it starts at 169 and is 209 for two
            ' grids.
            ProgressBar1.Width += (20 * numberOfGrids)
            ProgressBar1.Value += 1
        Catch ex As Exception
            MsgBox("Error in setup " + ex.Message)
        End Try
        'we need at least one item selected for maxent to handle else
        'we have no SocialValye 
        If checked = False Then
            MsgBox("At least one Social Value Type or Survey Subgroup is required")
            Return
        Else
            ' Disabled so a second click cannot start another run over the same output files.
            bt_ok.Enabled = False

            '------------------Read tblLayPnl object to find non-check items---------------------------------
            Try
                For Each thing In Me.tblLayPnl.Controls
                    If TypeOf thing Is CheckBox Then
                        cbox = CType(thing, CheckBox)
                        'replace blank spaces with underscore to make filenames work in maxent
                        If cbox.Checked = False Then
                            Dim tmp As String = cbox.Text
                            tmp = tmp.Replace(" ", "_")
                            ' Spaces become underscores because the name is one command-line token
                            ' for Maxent. The same replacement is used later to find
                            ' <name>_samplePredictions.csv, so the two must stay in step. Each
                            ' unchecked name adds its own togglespeciesselected argument.
                            tempRS = tempRS & "togglespeciesselected=" + tmp + " "
                        Else
                            Dim tmp As String = cbox.Text
                            Dim gridName As String = tmp.Replace(" ", "_")

                            ' Builds the value index grid for each checked name from
                            ' scratchGDB\MAX_GRID, clipped to Study_Area_Final.
                            mess2 = support.valIndGrid(gridName, scratchGDB + "\MAX_GRID", "Study_Area_Final")
                            tb_mess2.AppendText(mess2 + CrLf + CrLf)
                            ' support routines report failure only through the word "Failed" in
                            ' the returned message. This test turns that into an exception so the
                            ' Catch writes the log.
                            If (mess2.IndexOf("Failed")) > 0 Then
                                Throw New System.Exception("Processing failed... " + CrLf + " See log file in " + HomeDir + "\Logs\ for more information")
                            End If
                            ProgressBar1.Value += 1
                        End If
                    End If
                Next
            Catch anExc As ObjectDisposedException
                MsgBox("Cancelled")
                Return
            Catch anExc As Exception
                m_application.Visible = True
                tb_mess2.AppendText("Error processing 10-point index " & CrLf & CrLf)
                ' Every failure branch writes the whole message box text to a new log named by
                ' time to the minute. FileMode.Create overwrites a log with the same name.
                LogFS = New FileStream(logFile + Format(Now(), "yyyyMMddHHmm") + ".log", FileMode.Create, FileAccess.Write)
                pLogStream = New StreamWriter(LogFS)
                pLogStream.WriteLine(tb_mess2.Text)
                pLogStream.Close()
                Return
            End Try

            '------------------Create maxent.bat file and run to create predictions and AUC results ---------------------------------
            Dim samplePath As String = """" + HomeDir + maxentData + "\Samples\Survey_Points.csv" + """"
            Dim envPath As String = """" + HomeDir + maxentData + "\Environmental" + """"
            Dim outPath As String = """" + HomeDir + maxentData + "\Output" + """"
            Dim proc As Process = Nothing
            Dim startInfo As ProcessStartInfo = Nothing
            Try
                ' maxent.bat is rewritten on every run.
                TxtFS = New FileStream(HomeDir + "\Maxent\maxent.bat", FileMode.Create, FileAccess.Write)
                pTxtStream = New StreamWriter(TxtFS)
                ' The two command lines differ only in "nothreshold", added when threshFeat is
                ' False. randomtestpoints=25 holds back 25 percent of the points as test data,
                ' which produces the test AUC column and the "test" rows split out below.
                ' writebackgroundpredictions produces the _backgroundPredictions.csv files read
                ' later. -mx900m sets the Java heap to 900 MB.
                If threshFeat Then
                    pTxtStream.WriteLine("java -mx900m -jar """ + HomeDir + "\Maxent\maxent.jar"" samplesfile=" + samplePath + _
                    " environmentallayers=" + envPath + " outputdirectory=" + outPath + " " + typeTog + " " + tempRS + " responsecurves " + _
                    "jackknife randomtestpoints=25 writebackgroundpredictions nowarnings nopictures noaskoverwrite " + _
                    "noremoveduplicates writeplotdata autorun")
                Else
                    pTxtStream.WriteLine("java -mx900m -jar """ + HomeDir + "\Maxent\maxent.jar"" samplesfile=" + samplePath + _
                    " environmentallayers=" + envPath + " outputdirectory=" + outPath + " " + typeTog + " " + tempRS + " responsecurves " + _
                    "jackknife randomtestpoints=25 writebackgroundpredictions nowarnings nopictures noaskoverwrite " + _
                    "noremoveduplicates writeplotdata nothreshold autorun")

                End If
                ' Keeps the console open when Maxent exits with an error. WaitForExit below then
                ' waits until the user closes it.
                pTxtStream.WriteLine("@if errorlevel 1 pause")
                pTxtStream.Close()
                tb_mess2.AppendText("Starting Maxent..." & CrLf & CrLf)
                tb_mess2.AppendText("Please Wait..." & CrLf & CrLf)
                startInfo = New ProcessStartInfo(HomeDir + "\Maxent\maxent.bat")
                startInfo.UseShellExecute = False
                startInfo.CreateNoWindow = False
                ' WaitForExit blocks the UI thread. The form does not repaint or respond until
                ' Maxent ends.
                proc = Process.Start(startInfo)
                proc.WaitForExit()
                tb_mess2.AppendText("...Maxent ended" & CrLf & CrLf)
                ProgressBar1.Value += 1
            Catch anExc As ObjectDisposedException
                ' Nothing to stop when Maxent was not started or has already ended.
                If proc IsNot Nothing AndAlso Not proc.HasExited Then proc.Kill()
                MsgBox("Cancelled")
                Return
            Catch anExc As Exception
                m_application.Visible = True
                MsgBox("Error processing maxent.bat")
                tb_mess2.AppendText("Error processing maxent " & CrLf & CrLf)
                LogFS = New FileStream(logFile + Format(Now(), "yyyyMMddHHmm") + ".log", FileMode.Create, FileAccess.Write)
                pLogStream = New StreamWriter(LogFS)
                pLogStream.WriteLine(tb_mess2.Text)
                pLogStream.Close()
                Return
            Finally
                ' Close releases the process handle only; it does not stop a running process.
                If proc IsNot Nothing Then
                    proc.Close()
                End If
            End Try

            '------------------Create grids for each species based on the output created by maxent ---------------------------------
            outPath = HomeDir + maxentData + "\Output"
            Dim pFiles() As String
            Dim tar As String = "*.asc"  'use this to look through only asc files
            Dim pFIO As String   'And this to capture the whole file path, which is what get file gets
            ' Every .asc file in Output is converted, not only those for the checked names.
            pFiles = Directory.GetFiles(outPath, tar)
            Dim tmpName As String = Nothing
            'get the file name and evoke routine to convert to grid
            Try
                For Each pFIO In pFiles
                    ' Drops the folder and the 4-character ".asc" extension. Example:
                    ' "...\Output\Scenic.asc" gives "Scenic".
                    tmpName = Path.GetFileName(pFIO)
                    tmpName = tmpName.Substring(0, tmpName.Length - 4)
                    mess2 = support.asciiToRas(pFIO, scratchGDB + "\" + tmpName, "FLOAT")
                    tb_mess2.AppendText(mess2 + CrLf + CrLf)
                    If (mess2.IndexOf("Failed")) > 0 Then
                        Throw New System.Exception("Processing failed... " + CrLf + " See log file in " + HomeDir + "\Logs\ for more information")
                    End If
                    'Now create the 10-point index for each species grid modified in v3
                    mess2 = support.valIndGrid10(tmpName, "Study_Area_Final")
                    tb_mess2.AppendText(mess2 + CrLf + CrLf)
                    If (mess2.IndexOf("Failed")) > 0 Then
                        Throw New System.Exception("Processing failed... " + CrLf + " See log file in " + HomeDir + "\Logs\ for more information")
                    End If

                    ' The zonal statistics step below finds rasters by the "_100" name suffix in
                    ' the scratch geodatabase, so it relies on the names written here.
                    mess2 = support.valIndGrid100(tmpName, "Study_Area_Final")
                    tb_mess2.AppendText(mess2 + CrLf + CrLf)
                    If (mess2.IndexOf("Failed")) > 0 Then
                        Throw New System.Exception("Processing failed... " + CrLf + " See log file in " + HomeDir + "\Logs\ for more information")
                    End If
                Next
                ProgressBar1.Value += 1
            Catch anExc As ObjectDisposedException
                MsgBox("Cancelled")
                Return
            Catch ex As Exception
                m_application.Visible = True
                MsgBox("error getting files " + ex.Message)
                LogFS = New FileStream(logFile + Format(Now(), "yyyyMMddHHmm") + ".log", FileMode.Create, FileAccess.Write)
                pLogStream = New StreamWriter(LogFS)
                pLogStream.WriteLine(tb_mess2.Text)
                pLogStream.Close()
                Return
            End Try


            '------------------Run zonal stats for all models and create results AND calc VI ---------------------------------
            Dim scratchPath As String = HomeDir + scratchGDB
            Dim rasName As String
            Try

                ' Set the workspace (to access the scratch geodatabase) 
                Dim pPropertySet As IPropertySet = New PropertySet
                pPropertySet.SetProperty("DATABASE", scratchPath)
                Dim pWorkspaceFactory As IWorkspaceFactory = _
                New FileGDBWorkspaceFactory
                Dim pFeatureWorkspace As IFeatureWorkspace = _
                pWorkspaceFactory.Open(pPropertySet, 0)
                Dim pDataset As IDataset = pFeatureWorkspace
                Dim pEnumDataset As IEnumDataset = pDataset.Subsets
                Dim pGRIDDataset As IDataset = pEnumDataset.Next
                Do Until pGRIDDataset Is Nothing
                    ' Only file geodatabase rasters are considered. Tables and feature classes in
                    ' the scratch geodatabase are skipped.
                    If pGRIDDataset.Category = "Fgdb Raster Dataset" Then
                        rasName = pGRIDDataset.Name
                        ' The length test keeps Substring from failing on names of four characters
                        ' or fewer.
                        If rasName.Length > 4 Then
                            If rasName.Substring(rasName.Length - 4) = "_100" Then
                                ' layCheck and layName are parallel arrays. Each checked index k
                                ' yields one stats table per _100 raster.
                                For k As Integer = 0 To layCheck.Length - 1
                                    If layCheck(k) = True Then
                                        ' Example: "Scenic_100" gives "Scenic", and the table is
                                        ' resultsGDB\Scenic_<layName(k)>_stats.
                                        Dim valName As String = rasName.Substring(0, rasName.Length - 4)
                                        mess2 = support.zonStatTbl(scratchGDB + "\" + rasName, "VALUE", solvesGDB + "\" + layName(k), resultsGDB + "\" + valName + "_" + layName(k) + "_stats", HomeDir + resultsGDB + "\Study_Area_Final")
                                        tb_mess2.AppendText(mess2 + CrLf + CrLf)

                                        If (mess2.IndexOf("Failed")) > 0 Then
                                            Throw New System.Exception("Processing failed... " + CrLf + " See log file in " + HomeDir + "\Logs\ for more information")
                                        End If
                                        ProgressBar1.Value += 1
                                        ' VI is added as FLOAT so the division below keeps its
                                        ' fraction.
                                        mess2 = support.addFld(resultsGDB + "\" + valName + "_" + layName(k) + "_stats", "VI", "FLOAT", 0, True)
                                        tb_mess2.AppendText(mess2 + CrLf + CrLf)
                                        If (mess2.IndexOf("Failed")) > 0 Then
                                            Throw New System.Exception("Processing failed... " + CrLf + " See log file in " + HomeDir + "\Logs\ for more information")
                                        End If
                                        ' Rescales the 100-point zone value to the 10-point scale.
                                        ' Example: VALUE 75 gives VI 7.5.
                                        mess2 = support.calcFld(resultsGDB + "\" + valName + "_" + layName(k) + "_stats", "VI", "[VALUE] / 10")
                                        tb_mess2.AppendText(mess2 + CrLf + CrLf)
                                        If (mess2.IndexOf("Failed")) > 0 Then
                                            Throw New System.Exception("Processing failed... " + CrLf + " See log file in " + HomeDir + "\Logs\ for more information")
                                        End If
                                    End If
                                Next
                            End If
                        End If
                    End If
                    pGRIDDataset = pEnumDataset.Next
                Loop

            Catch ex As Exception
                m_application.Visible = True
                MsgBox("error calculating landscape metrics " + ex.Message)
                LogFS = New FileStream(logFile + Format(Now(), "yyyyMMddHHmm") + ".log", FileMode.Create, FileAccess.Write)
                pLogStream = New StreamWriter(LogFS)
                pLogStream.WriteLine(tb_mess2.Text)
                pLogStream.Close()
                Return
            End Try

            '------------------Now read AUC data from maxentResults.csv -- add it to the model_fit.txt file and split data ---------------------------------
            Try
                CvsFS = New FileStream(HomeDir + maxentData + "\Output\maxentResults.csv", FileMode.Open, FileAccess.Read)
                pCVSStream = New StreamReader(CvsFS)
                'Open model fit file
                outFS = New FileStream(HomeDir + maxentData + "\Output\model_fit.txt", FileMode.Create, FileAccess.Write)
                pOutStream = New StreamWriter(outFS)
                Dim lineIn As String
                Dim valSplit() As String
                Dim resClass As String
                Dim TrnAuc As Double
                Dim TestAuc As Double
                'Read the first line --it contains the header
                pCVSStream.ReadLine()
                Dim tf As Boolean
                While Not pCVSStream.EndOfStream
                    lineIn = pCVSStream.ReadLine()
                    valSplit = lineIn.Split(",")
                    resClass = valSplit(0)
                    ' TryParse uses the current culture. A non-numeric AUC ends the whole run at
                    ' this point, closing both files.
                    tf = Double.TryParse(valSplit(5), TrnAuc)
                    If tf = False Then
                        MsgBox("Training AUC is not a number")
                        pOutStream.Close()
                        pCVSStream.Close()
                        m_application.Visible = True
                        Return
                    End If
                    tf = Double.TryParse(valSplit(8), TestAuc)
                    If tf = False Then
                        MsgBox("Test AUC is not a number")
                        pOutStream.Close()
                        pCVSStream.Close()
                        m_application.Visible = True
                        Return
                    End If

                    pOutStream.WriteLine("")
                    pOutStream.WriteLine(resClass)
                    pOutStream.WriteLine("Training AUC = " & TrnAuc)
                    ' Ratings: above 0.7 acceptable, above 0.5 up to 0.7 needs adjustment, 0.5 or
                    ' below poor. Exactly 0.7 falls in the middle band. A NaN value matches no
                    ' branch and gets no rating line.
                    If TrnAuc > 0.7 Then
                        pOutStream.WriteLine("Acceptable model for study area")
                    ElseIf TrnAuc <= 0.7 And TrnAuc > 0.5 Then
                        pOutStream.WriteLine("Model adjustments are recommended for study area")
                    ElseIf TrnAuc <= 0.5 Then
                        pOutStream.WriteLine("Poor model for study area.  Do not use without adjustments")
                    End If

                    pOutStream.WriteLine("Test AUC = " & TestAuc)
                    If TestAuc > 0.7 Then
                        pOutStream.WriteLine("Potential model for value transfer")
                    ElseIf TestAuc <= 0.7 And TestAuc > 0.5 Then
                        pOutStream.WriteLine("Model adjustments are recommended for value transfer")
                    ElseIf TestAuc <= 0.5 Then
                        pOutStream.WriteLine("Poor model for value transfer.  Do not use without adjustments")
                    End If

                End While
                ProgressBar1.Value += 1
                pOutStream.Close()
                pCVSStream.Close()
                pOutStream = Nothing 'these objects must be set to nothing right after
                pCVSStream = Nothing '  the .close or lines are repeated in some cases
                Dim newNam As String
                Dim samSplit() As String
                'Itemize list of items in tblLayPnl and get out check box and get the box
                For Each thing In Me.tblLayPnl.Controls
                    If TypeOf thing Is CheckBox Then
                        cbox = CType(thing, CheckBox)
                        If cbox.Checked = True Then
                            newNam = cbox.Text
                            newNam = newNam.Replace(" ", "_")
                            'Open the csv file and look for species name - Form2 returns the species name only
                            'The sample predictions are split into sample_predictions_train.csv and sample_predictions_test.csv
                            'so that the training output file contains all training data and no test data.
                            If System.IO.File.Exists(HomeDir + maxentData + "\Output\" + newNam + "_samplePredictions.csv") Then
                                CvsFS = New FileStream(HomeDir + maxentData + "\Output\" + newNam + "_samplePredictions.csv", FileMode.Open, FileAccess.Read)
                                pCVSStream = New StreamReader(CvsFS)
                                outTrnFS = New FileStream(HomeDir + maxentData + "\Output\" + newNam + "_samplePredictions_train.csv", FileMode.Create, FileAccess.Write)
                                pOutTrnStream = New StreamWriter(outTrnFS)
                                outTestFS = New FileStream(HomeDir + maxentData + "\Output\" + newNam + "_samplePredictions_test.csv", FileMode.Create, FileAccess.Write)
                                pOutTestStream = New StreamWriter(outTestFS)
                                'Read the first line --it contains the header so get rid of it
                                pCVSStream.ReadLine()
                                'Write a simula;er header for both files
                                pOutTrnStream.WriteLine("X,Y")
                                pOutTestStream.WriteLine("X,Y")
                                While Not pCVSStream.EndOfStream
                                    lineIn = pCVSStream.ReadLine()
                                    samSplit = lineIn.Split(",")
                                    If samSplit(2) = "train" Then
                                        pOutTrnStream.WriteLine(samSplit(0) + "," + samSplit(1))
                                    ElseIf samSplit(2) = "test" Then
                                        pOutTestStream.WriteLine(samSplit(0) + "," + samSplit(1))
                                    End If

                                End While

                                pOutTestStream.Close() 'close the input strem
                                pOutTrnStream.Close() 'close the input strem
                                pCVSStream.Close() 'close the input strem
                                'set all objects to nothing - not sure that this is
                                '  necessary, but was in the dbf creation code
                                pOutTestStream = Nothing 'these objects must be set to nothing right after
                                pOutTrnStream = Nothing '  the .close or lines are repeated in some cases
                                pCVSStream = Nothing

                                ' The same train.csv, test.csv and background.csv names are
                                ' overwritten for each name. makeXYEvtLay is given paths without
                                ' HomeDir, while copyFeats gets full paths.
                                File.Copy(HomeDir + maxentData + "\Output\" + newNam + "_samplePredictions_train.csv", HomeDir + maxentData + "\Output\train.csv", True)
                                mess2 = support.makeXYEvtLay(maxentData + "\Output\train.csv", scratchGDB + "\" + newNam + "_TRAINING_POINTS_LAY")
                                tb_mess2.AppendText(mess2 + CrLf + CrLf)
                                If (mess2.IndexOf("Failed")) > 0 Then
                                    Throw New System.Exception("Processing failed... " + CrLf + " See log file in " + HomeDir + "\Logs\ for more information")
                                End If
                                mess2 = support.copyFeats(HomeDir + scratchGDB + "\" + newNam + "_TRAINING_POINTS_LAY", HomeDir + resultsGDB + "\" + newNam + "_TRAINING_POINTS")
                                tb_mess2.AppendText(mess2 + CrLf + CrLf)
                                If (mess2.IndexOf("Failed")) > 0 Then
                                    Throw New System.Exception("Processing failed... " + CrLf + " See log file in " + HomeDir + "\Logs\ for more information")
                                End If
                                ' Of the three point layers, only the training layer advances the
                                ' bar.
                                ProgressBar1.Value += 1

                                File.Copy(HomeDir + maxentData + "\Output\" + newNam + "_samplePredictions_test.csv", HomeDir + maxentData + "\Output\test.csv", True)
                                mess2 = support.makeXYEvtLay(maxentData + "\Output\test.csv", scratchGDB + "\" + newNam + "_TEST_POINTS_LAY")
                                tb_mess2.AppendText(mess2 + CrLf + CrLf)
                                If (mess2.IndexOf("Failed")) > 0 Then
                                    Throw New System.Exception("Processing failed... " + CrLf + " See log file in " + HomeDir + "\Logs\ for more information")
                                End If
                                mess2 = support.copyFeats(HomeDir + scratchGDB + "\" + newNam + "_TEST_POINTS_LAY", HomeDir + resultsGDB + "\" + newNam + "_TEST_POINTS")
                                tb_mess2.AppendText(mess2 + CrLf + CrLf)
                                If (mess2.IndexOf("Failed")) > 0 Then
                                    Throw New System.Exception("Processing failed... " + CrLf + " See log file in " + HomeDir + "\Logs\ for more information")
                                End If

                                ' Only the sample predictions file is checked for existence. A
                                ' missing background file raises here and ends the run through the
                                ' Catch below.
                                File.Copy(HomeDir + maxentData + "\Output\" + newNam + "_backgroundPredictions.csv", HomeDir + maxentData + "\Output\background.csv", True)
                                mess2 = support.makeXYEvtLay(maxentData + "\Output\background.csv", scratchGDB + "\" + newNam + "_BACKGROUND_POINTS_LAY")
                                tb_mess2.AppendText(mess2 + CrLf + CrLf)
                                If (mess2.IndexOf("Failed")) > 0 Then
                                    Throw New System.Exception("Processing failed... " + CrLf + " See log file in " + HomeDir + "\Logs\ for more information")
                                End If
                                mess2 = support.copyFeats(HomeDir + scratchGDB + "\" + newNam + "_BACKGROUND_POINTS_LAY", HomeDir + resultsGDB + "\" + newNam + "_BACKGROUND_POINTS")
                                tb_mess2.AppendText(mess2 + CrLf + CrLf)
                                If (mess2.IndexOf("Failed")) > 0 Then
                                    Throw New System.Exception("Processing failed... " + CrLf + " See log file in " + HomeDir + "\Logs\ for more information")
                                End If
                            Else
                                mess2 = HomeDir + maxentData + "\Output\" + newNam + "_samplePredictions.csv was not created by maxent -- continuing"
                                tb_mess2.AppendText(mess2 + CrLf + CrLf)
                            End If

                        End If 'end if for checked box with true
                    End If 'end if for is checkbox
                Next
                ProgressBar1.Value += 1
            Catch ex As Exception
                m_application.Visible = True
                MsgBox("error reading and writing maxent data " + ex.Message)
                ' The files this step left open are closed, so they are not held locked.
                If pCVSStream IsNot Nothing Then pCVSStream.Close()
                If pOutStream IsNot Nothing Then pOutStream.Close()
                If pOutTrnStream IsNot Nothing Then pOutTrnStream.Close()
                If pOutTestStream IsNot Nothing Then pOutTestStream.Close()
                LogFS = New FileStream(logFile + Format(Now(), "yyyyMMddHHmm") + ".log", FileMode.Create, FileAccess.Write)
                pLogStream = New StreamWriter(LogFS)
                pLogStream.WriteLine(tb_mess2.Text)
                pLogStream.Close()
                Return
            End Try


            '--------Create graphs for Social value type--------------
            If valCompTp = "Within Survey Subgroup" Then
                'This is within survey subgroup
                support.createGraphs(subGrp)
            Else
                'This is between survey subgroups
                support.createGraphs(socValType)
            End If

            mess2 = "PROCESSING COMPLETE " + Now
            tb_mess2.AppendText(mess2 + CrLf + CrLf)
            LogFS = New FileStream(logFile + Format(Now(), "yyyyMMddHHmm") + ".log", FileMode.Create, FileAccess.Write)
            pLogStream = New StreamWriter(LogFS)
            pLogStream.WriteLine(tb_mess2.Text)
            pLogStream.Close()
            ' Jumps to the end, since the step count above need not match the maximum set earlier.
            ProgressBar1.Value = ProgressBar1.Maximum
            m_application.Visible = True

            ' -------------Clear the currently open mxd map--------------------
            Dim f As New formatMap
            ' Clears the open map before the form closes.
            f.ClearMap()
            Me.Close()
        End If
    End Sub

    '   This function selects or deselects all fields.  It makes the opposite of what is present
    '   ie. If everything is selected, deselect everything.
    Private Sub bt_select_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bt_select.Click
        Dim thing As Object
        Dim check As CheckBox
        ' When all boxes are checked, all become unchecked; otherwise all become checked unless
        ' the first box is already checked. The new state is always the opposite of the first box.
        ' Example: the first box checked and the rest unchecked leaves all unchecked.
        Dim gs As Boolean = False

        ' This sets the opposite check as the first box
        For Each thing In Me.tblLayPnl.Controls
            If TypeOf thing Is CheckBox Then
                check = CType(thing, CheckBox)
                If check.Checked = True Then
                    gs = False
                Else
                    gs = True
                End If
                Exit For
            End If
        Next

        ' This goes through all of the boxes and sets them equal to the opposite found above
        For Each thing In Me.tblLayPnl.Controls
            If TypeOf thing Is CheckBox Then
                check = CType(thing, CheckBox)
                check.Checked = gs
            End If
        Next
    End Sub

End Class
