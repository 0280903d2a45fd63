Imports ESRI.ArcGIS
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.DataSourcesGDB
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.Geoprocessor
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geometry

Public Class frmAnalyzeData
    ''' <summary>
    ''' A field initializer, so HomeDir must be set before this form is constructed.
    ''' </summary>
    Dim database As String = HomeDir & "\Data\SolVES.gdb"
    Dim propertySet As IPropertySet
    Dim pWorkspaceFactory As IWorkspaceFactory
    Dim pTable As ITable
    Dim pCursor As ICursor
    Dim pRow As IRow
    Dim mess As String
    Dim pLogStream As System.IO.StreamWriter
    Dim LogFS As System.IO.FileStream
    Dim started As Boolean = False
    ''' <summary>
    ''' Count of raster rows built in ASDForm_Load; it sizes the extent arrays in bt_OK_Click.
    ''' </summary>
    Dim totEnvLayers
    ''' <summary>
    ''' Weighting is on by default, matching rb_weightYes being checked in the designer.
    ''' </summary>
    Dim useVATable As Boolean = True

    ''' <summary>
    ''' Each raster dataset in the source file geodatabase becomes a row: a checkbox in Panel1 and a
    ''' Continuous/Categorical combo in Panel2.
    ''' </summary>
    Private Sub ASDForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try

            'Create a new PropertySet and set its 
            'properties.
            propertySet = New PropertySet
            propertySet.SetProperty("DATABASE", database)

            'Instantiate a file geodatabase workspace factory.
            pWorkspaceFactory = New FileGDBWorkspaceFactory

            'Open the file geodatabase by passing a 
            'propertyset to the IWorkspaceFactory.
            pGDBWorkspace = pWorkspaceFactory.Open(propertySet, 0)

            Dim pDataset As IDataset
            Dim pEnumDataset As IEnumDataset

            pDataset = CType(pGDBWorkspace, IDataset)
            pEnumDataset = pDataset.Subsets
            pDataset = pEnumDataset.Next

            'Create a font variable for the checkboxes
            Dim fnt As New Font("Microsoft Sans Serif", 10, FontStyle.Bold)
            Dim ctr As Integer = 0
            ' lst starts with one slot, so with no raster datasets it still holds one unset entry
            ' and one row is still added below.
            Dim lst(0) As String

            'Find only raster datasets
            Do Until pDataset Is Nothing

                ' Only file geodatabase raster datasets are listed; HILLSHADE is skipped in any
                ' letter case.
                If pDataset.Category = "Fgdb Raster Dataset" Then

                    If pDataset.Name.ToUpper <> "HILLSHADE" Then
                        'add the layer to the raster layer array
                        ReDim Preserve lst(ctr)
                        lst(ctr) = pDataset.Name
                        ctr += 1
                    End If
                End If

                pDataset = pEnumDataset.Next

            Loop

            'Sort the list
            System.Array.Sort(lst)

            Dim chk As CheckBox

            'Loop until all the layers are added to the panel
            For i As Integer = 0 To lst.Length - 1

                'Create a new checkbox and add it to the panel
                chk = New CheckBox
                ' The checkbox Text is the raster name that bt_OK_Click reads back to open layers
                ' for the extent check.
                chk.Name = "cbx_" & lst(i)
                chk.Text = lst(i)
                ' Row i sits at y = i * 20 in both panels, e.g. the fourth raster at y = 60, so a
                ' checkbox and its combo line up.
                chk.Location = New System.Drawing.Point(10, i * 20)
                chk.Width = 270
                chk.Font = fnt
                chk.Checked = True
                SplitContainer1.Panel1.Controls.Add(chk)

                'Create a new dropdown button to go with it and add both to the panel
                Dim cb As New ComboBox
                cb.DropDownStyle = ComboBoxStyle.DropDownList
                ' The combo's Name is the bare raster name; later steps pass cb.Name as the raster
                ' to extract and as the Maxent layer name.
                cb.Name = lst(i)
                cb.Width = 100
                cb.Location = New System.Drawing.Point(0, i * 20)
                cb.Items.Add("Continuous")
                cb.Items.Add("Categorical")
                cb.SelectedIndex = 0
                SplitContainer1.Panel2.Controls.Add(cb)
            Next

            totEnvLayers = lst.Length
            chk = Nothing

        Catch ex As Exception
            MsgBox("Error " & ex.ToString, MsgBoxStyle.OkOnly, Nothing)
        End Try


    End Sub
    ''' <summary>
    ''' Both radio buttons' CheckedChanged come here; the branch follows whichever button is
    ''' checked, not the sender, and the combo is refilled from the table each time.
    ''' </summary>
    Private Sub rb_WSSub_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rb_ASurvSub.CheckedChanged, rb_WSSub.CheckedChanged
        Try
            If rb_WSSub.Checked = True Then
                ' calcStats compares valCompTp by exact text, so both literals must stay in step
                ' with it.
                valCompTp = "Within Survey Subgroup"

                cb_pubUse.Enabled = True
                cb_AttPref.Enabled = True
                cb_SocValTyp.Enabled = False

                'Create a new PropertySet and set its properties.
                propertySet = New PropertySet
                propertySet.SetProperty("DATABASE", database)
                pWorkspaceFactory = New FileGDBWorkspaceFactory
                pGDBWorkspace = pWorkspaceFactory.Open(propertySet, 0)
                pTable = pGDBWorkspace.OpenTable("USE_TYPES")
                ' Each row's value is read before NextRow, as a recycling cursor reuses one row
                ' object.
                pCursor = pTable.Search(Nothing, True)
                pRow = pCursor.NextRow
                cb_pubUse.Items.Clear()
                ' The blank first entry is the "no filter" choice that leads to All Surveys;
                ' cb_SocValTyp gets no blank entry.
                cb_pubUse.Items.Add("")
                Do Until pRow Is Nothing
                    Dim use As String = pRow.Value(pTable.Fields.FindField("use_name"))
                    cb_pubUse.Items.Add(use)
                    pRow = pCursor.NextRow
                Loop
            ElseIf rb_ASurvSub.Checked = True Then
                valCompTp = "Across Survey Subgroups"

                cb_pubUse.Enabled = False
                cb_AttPref.Enabled = False
                cb_SocValTyp.Enabled = True
                'Create a new PropertySet and set its properties.
                propertySet = New PropertySet
                propertySet.SetProperty("DATABASE", database)

                'Instantiate a file geodatabase workspace factory.
                pWorkspaceFactory = New FileGDBWorkspaceFactory

                'Open the file geodatabase by passing a 
                'propertyset to the IWorkspaceFactory.
                pGDBWorkspace = pWorkspaceFactory.Open(propertySet, 0)
                pTable = pGDBWorkspace.OpenTable("VALUE_TYPES")
                pCursor = pTable.Search(Nothing, True)
                pRow = pCursor.NextRow
                cb_SocValTyp.Items.Clear()

                Do Until pRow Is Nothing
                    Dim socValTyp As String = pRow.Value(pTable.Fields.FindField("VALUE_NAME"))
                    cb_SocValTyp.Items.Add(socValTyp)
                    pRow = pCursor.NextRow
                Loop
            End If

            'Catch any exception and display information
        Catch ex As Exception
            MsgBox("Error " & ex.ToString, MsgBoxStyle.OkOnly, Nothing)
        End Try

    End Sub
    Private Sub rb_no_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rb_no.CheckedChanged, rb_yes.CheckedChanged
        If rb_yes.Checked = True Then
            tb_width.Enabled = True
        ElseIf rb_no.Checked = True Then
            tb_width.Enabled = False
        End If
    End Sub
    Private Sub bt_cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bt_cancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
        Try

            'Restore display of ArcMap if it was blanked out earlier
            m_application.Visible = True
            'tell the user to wait if the form is closed while the process is running
            If started Then
                ' The processing steps in bt_OK_Click catch ObjectDisposedException and report it
                ' as a cancel.
                MsgBox("Process is being cancelled - please wait")
                Me.Close()
                Me.Dispose()
            End If
        Catch ex As Exception

        End Try

    End Sub
    Private Sub bt_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bt_OK.Click
        ' Set before validation and never cleared in this form, so Cancel treats the form as
        ' running after any OK click.
        started = True

        Dim pubUse, attPref, bufW As String
        ' Collects validation failures so every check below still runs and shows its message in
        ' one click; processing starts only if it stays True. An extent mismatch or an error
        ' leaves at once instead.
        Dim passed As Boolean = True
        ' Double, so a fractional size such as "25.4" is kept.
        Dim outCell As Double
        ' Long, so the text is rounded on conversion: "25.4" becomes 25, and halves go to the even
        ' number, so "24.5" becomes 24 and "25.5" becomes 26.
        Dim searchRad As Long
        Dim filQueryUse As String = ""
        Dim filQueryAtt As String = ""
        Dim filQueryValTp As String = ""
        Dim useFldNameSR As String = ""
        Dim attFldNameSR As String = ""

        Dim typeCtr As Integer
        Dim rastLayer As IRasterLayer


        Dim support As New support

        Dim lPoints As IPoint()
        Dim uPoints As IPoint()

        pubUse = cb_pubUse.Text
        attPref = cb_AttPref.Text
        ' The width text is read even when No is checked; the buffer step below depends only on
        ' whether this text is empty, so a width typed before switching to No is still used.
        bufW = tb_width.Text
        socValType = cb_SocValTyp.Text
        'Catch any error processing this code
        Try

            'If the selection includes Within Survey Subgroup then check
            'to see if values have been entered for public use and attitude or preference.
            If rb_WSSub.Checked Then
                'If there is no user-specified value for neither public use nor attitude preferance 
                'OR if user specified values are given for BOTH public use and attitude preference, 
                'then set user filters accordingly.
                If (pubUse = "" And attPref <> "") Or (pubUse <> "" And attPref = "") Then
                    MsgBox("Either both or neither 'Public Use' and 'Attitude or Preference' are required")
                    passed = False
                End If

            ElseIf rb_ASurvSub.Checked Then
                'The Across Survey Subgroup analysis requires a social value type
                If socValType = "" Then
                    MsgBox("Social Value Type must be entered.")
                    passed = False
                End If
            End If

            'If no output cell size value is enterred then send an error message
            If tb_outCellSz.Text = "" Then
                MsgBox("Output Cell Size is required")
                passed = False
            ElseIf Not IsNumeric(tb_outCellSz.Text) Then
                'If a numeric value is not provided then send an error message
                MsgBox("Output Cell Size must be numeric")
                passed = False
            Else
                'If user enters value then set it to a variable
                outCell = tb_outCellSz.Text
            End If

            'If no search radius value is enterred then send an error message
            If tb_radius.Text = "" Then
                MsgBox("Search Radius is required")
                passed = False
            ElseIf Not IsNumeric(tb_radius.Text) Then
                'If a numeric value is not provided then send an error message
                MsgBox("Search Radius must be numeric")
                passed = False
            Else
                'If user enters value then set it to a variable
                searchRad = tb_radius.Text
            End If

            'If buffer is selected then user must enter a value
            If rb_yes.Checked And bufW = "" Then
                MsgBox("Width is required")
                passed = False
            ElseIf rb_yes.Checked And Not IsNumeric(bufW) Then
                'However, if a numeric value is not provided then send an error message
                MsgBox("Width must be numeric")
                passed = False
            End If

            'Check solvesGDB to see if envLay exist
            Dim found As Boolean = False
            Dim numSP As Integer = 0
            Dim testLay As String = ""
            Dim testDir As String = "\Data\Solves.gdb"

            'Get extent from first layer extent and find the lower left and upper right points 
            'Check the extent of the other layers to make sure they are all the same 
            ReDim lPoints(totEnvLayers)
            ReDim uPoints(totEnvLayers)

            ' Panel1 holds only the checkboxes added in ASDForm_Load, so the cast in this loop
            ' holds.
            For Each chk As System.Windows.Forms.CheckBox In SplitContainer1.Panel1.Controls
                If chk.Checked = True Then
                    found = True
                    testLay = chk.Text
                    rastLayer = support.openRasLayer(testLay, testDir)
                    lPoints(numSP) = rastLayer.AreaOfInterest.LowerLeft
                    uPoints(numSP) = rastLayer.AreaOfInterest.UpperRight
                    ' IPoint.Compare returns 0 for equal points, which reads as False here, so
                    ' only a layer whose lower-left or upper-right corner differs from the first
                    ' checked layer's stops the run. Index 0 is that first checked layer, so it is
                    ' compared with itself.
                    If lPoints(numSP).Compare(lPoints(0)) Then
                        MsgBox("Environmental layers do not have the same extent.")
                        ' This leaves at once, before any folder or output is created.
                        Exit Sub
                    ElseIf uPoints(numSP).Compare(uPoints(0)) Then
                        MsgBox("Environmental layers do not have the same extent.")
                        Exit Sub
                    End If

                    numSP += 1
                End If
            Next

            If Not found Then
                MsgBox("At least one Environmental Layer is required.")
                passed = False
            End If

            'Modify the progress bar to account for the number of layers, once the run can start
            If passed Then
                ProgressBar1.Maximum += (2 * numSP)
                ProgressBar1.Width += (15 * numSP)
            End If

        Catch ex As Exception
            MsgBox("Error processing: " & ex.Message)
            Exit Sub
        End Try


        'If there is any error detected then process should be aborted
        If passed Then

            Try

                Dim surveyMaxNum As Integer = 0
                ' Disabled so a second click cannot start another run on top of this one.
                bt_OK.Enabled = False

                'If Within Survey Subgroup is selected then the output feature class and raster grids
                'have to be generated for every unique combination of public use and attitude or
                'preference.
                If rb_WSSub.Checked Then

                    'All surveys filter
                    If pubUse = "" And attPref = "" Then

                        subGrp = "All Surveys"

                        'Favor or Strongly Favor filter
                    ElseIf pubUse <> "" And attPref = "Favor or Strongly Favor" Then
                        subGrp = pubUse & "_FAVOR"

                        'Oppose or Strongly Oppose filter
                    ElseIf pubUse <> "" And attPref = "Oppose or Strongly Oppose" Then
                        subGrp = pubUse & "_OPPOSE"

                    End If

                    solvesGDB = "\Data\Solves.gdb"
                    ' Outputs go to a folder per subgroup, e.g. pubUse "Hiking" with Favor gives
                    ' "\Results\<ProjName>\Hiking_FAVOR\Results.gdb". A use name with characters
                    ' not allowed in a path makes CreateDirectory throw, which the catch below
                    ' reports.
                    resultsGDB = "\Results\" & ProjName & "\" & subGrp & "\Results.gdb"
                    scratchGDB = "\Scratch\" & ProjName & "\" & subGrp & "\Scratch.gdb"
                    maxentData = "\Results\" & ProjName & "\" & subGrp & "\Maxent_Data"
                    ' logFile and logDir already include HomeDir, unlike the geodatabase paths;
                    ' logFile is a prefix that the log writers finish with a timestamp and ".log".
                    logFile = HomeDir & "\Results\" & ProjName & "\" & subGrp & "\" & ProjName & "_"
                    logDir = HomeDir & "\Results\" & ProjName & "\" & subGrp

                    System.IO.Directory.CreateDirectory(HomeDir & "\Results\" & ProjName & "\" & subGrp)
                    support.CreateFGDB("Results.gdb", "Results\" & ProjName & "\" & subGrp)
                    System.IO.Directory.CreateDirectory(HomeDir & "\Scratch\" & ProjName & "\" & subGrp)
                    support.CreateFGDB("Scratch.gdb", "Scratch\" & ProjName & "\" & subGrp)
                    System.IO.Directory.CreateDirectory(HomeDir & "\Results\" & ProjName & "\" & subGrp & "\Maxent_Data")
                    System.IO.Directory.CreateDirectory(HomeDir & "\Results\" & ProjName & "\" & subGrp & "\Maxent_Data\Environmental")
                    System.IO.Directory.CreateDirectory(HomeDir & "\Results\" & ProjName & "\" & subGrp & "\Maxent_Data\Output")
                    System.IO.Directory.CreateDirectory(HomeDir & "\Results\" & ProjName & "\" & subGrp & "\Maxent_Data\Samples")

                ElseIf rb_ASurvSub.Checked Then
                    ' Three more steps for this branch; with 4 layers checked the maximum becomes
                    ' 30.
                    ProgressBar1.Maximum += 3
                    solvesGDB = "\Data\Solves.gdb"
                    ' Across Survey Subgroups names its folders after the value type, so each
                    ' value type gets its own Results, Scratch and Maxent_Data folders.
                    resultsGDB = "\Results\" & ProjName & "\" & socValType & "\Results.gdb"
                    scratchGDB = "\Scratch\" & ProjName & "\" & socValType & "\Scratch.gdb"
                    maxentData = "\Results\" & ProjName & "\" & socValType & "\Maxent_Data"
                    logFile = HomeDir & "\Results\" & ProjName & "\" & socValType & "\" & ProjName & "_"
                    logDir = HomeDir & "\Results\" & ProjName & "\" & socValType

                    ''Create a results, scratch, and Maxent Data folder for Across Survey Subgroup results
                    System.IO.Directory.CreateDirectory(HomeDir & "\Results\" & ProjName & "\" & socValType)
                    support.CreateFGDB("Results.gdb", "Results\" & ProjName & "\" & socValType)
                    System.IO.Directory.CreateDirectory(HomeDir & "\Scratch\" & ProjName & "\" & socValType)
                    support.CreateFGDB("Scratch.gdb", "Scratch\" & ProjName & "\" & socValType)
                    System.IO.Directory.CreateDirectory(HomeDir & "\Results\" & ProjName & "\" & socValType & "\Maxent_Data")
                    System.IO.Directory.CreateDirectory(HomeDir & "\Results\" & ProjName & "\" & socValType & "\Maxent_Data\Environmental")
                    System.IO.Directory.CreateDirectory(HomeDir & "\Results\" & ProjName & "\" & socValType & "\Maxent_Data\Output")
                    System.IO.Directory.CreateDirectory(HomeDir & "\Results\" & ProjName & "\" & socValType & "\Maxent_Data\Samples")
                End If


                'Turns off display of ArcMap to speed ArcGIS
                m_application.Visible = False
                mess = "PROCESSING STARTED " & Now()

                tb_mess.AppendText(mess & vbNewLine & vbNewLine)
                support.setFocus()

            Catch ex As Exception
                m_application.Visible = True
                MsgBox("Error processing: " & ex.Message)
                Exit Sub
            End Try

            Try

                ProgressBar1.Value += 1

                'Buffer
                'Buffer the Study_Area feature class based on the user input
                If bufW = "" Then
                    'no need to buffer if no buffer is specified
                    mess = support.copyFeats(HomeDir & solvesGDB & "\Study_Area", HomeDir & resultsGDB & "\Study_Area_Final")
                    tb_mess.AppendText(mess & vbNewLine & vbNewLine)
                    ' Each support call returns status text. "Failed" found after the first
                    ' character stops the run through the catch below, which writes tb_mess to the
                    ' log file.
                    If mess.IndexOf("Failed") > 0 Then
                        Throw New Exception("Processing failed... " & vbNewLine & " See log file in " & logDir & " for more information")
                    End If
                Else
                    mess = support.bufFeat(HomeDir & solvesGDB & "\Study_Area", HomeDir & resultsGDB & "\Study_Area_Final", bufW)
                    tb_mess.AppendText(mess & vbNewLine & vbNewLine)
                    If mess.IndexOf("Failed") > 0 Then
                        Throw New Exception("Processing failed... " & vbNewLine & " See log file in " & logDir & " for more information")
                    End If
                End If


                '' Create the buffer layer that can be used in clipping the survery points
                Dim StudAreaFinLay As IFeatureClass = support.openLayer("Study_Area_Final", resultsGDB)

                mess = support.clipPts(HomeDir & solvesGDB & "\survey_points", HomeDir & resultsGDB & "\Study_Area_Final", HomeDir & scratchGDB & "\Survey_Points_Clip", StudAreaFinLay)
                tb_mess.AppendText(mess & vbNewLine & vbNewLine)
                ProgressBar1.Value += 1
                If mess.IndexOf("Failed") > 0 Then
                    Throw New Exception("Processing failed... " & vbNewLine & " See log file in " & logDir & " for more information")
                End If

                'New field is added to USE_ATTITUDE table to hold the concatenation of use type and attitude
                '(for example, fishing and favor) when Across Value Types is selected
                If rb_ASurvSub.Checked Then
                    ' This adds a field to the source USE_ATTITUDE table itself. It is deleted
                    ' again only after the merge further down, so a run that stops in between
                    ' leaves SUBGROUP in place.
                    mess = support.addFld(solvesGDB & "\USE_ATTITUDE", "SUBGROUP", "TEXT", 255, True)
                    tb_mess.AppendText(mess & vbNewLine & vbNewLine)
                    If mess.IndexOf("Failed") > 0 Then
                        Throw New Exception("Processing failed... " & vbNewLine & " See log file in " & logDir & " for more information")
                    End If
                End If


                ''Create layer for Use_Attitude in memory
                support.CrtView(solvesGDB & "\USE_ATTITUDE", scratchGDB & "\USE_ATTITUDE_VIEW")
                ' Weighting adds VALUE_ALLOCATION to the chain and uses summed allocation amounts
                ' as the density weight; without it no allocation view is made and each point
                ' counts once.
                If useVATable Then
                    support.CrtView(solvesGDB & "\VALUE_ALLOCATION", scratchGDB & "\VAL_ALLOC_VIEW")
                End If

                'Find all polygons with the Use_Attitude table for Within Survey Subgroups
                If rb_WSSub.Checked Then

                    'Add use type name and attitude code to Use_Attitude table
                    mess = support.AddJn(HomeDir & scratchGDB & "\USE_ATTITUDE_VIEW", "ATTITUDE_ID", solvesGDB & "\ATTITUDE_TYPES", "ATTITUDE_ID", "KEEP_ALL")
                    tb_mess.AppendText(mess & vbNewLine & vbNewLine)
                    If mess.IndexOf("Failed") > 0 Then
                        Throw New Exception("Processing failed... " & vbNewLine & " See log file in " & logDir & " for more information")
                    End If

                    mess = support.AddJn(HomeDir & scratchGDB & "\USE_ATTITUDE_VIEW", "USE_ID", solvesGDB & "\USE_TYPES", "USE_ID", "KEEP_ALL")
                    tb_mess.AppendText(mess & vbNewLine & vbNewLine)
                    ProgressBar1.Value += 1
                    If mess.IndexOf("Failed") > 0 Then
                        Throw New Exception("Processing failed... " & vbNewLine & " See log file in " & logDir & " for more information")
                    End If

                    'The Neutral attitude code causes the Use Attitude value allocation amount to be counted twice
                    'If the sub group is all surveys then it is fine and does not need to be excluded.  But for all other 
                    'filters the neutral attitude code needs to be excluded.
                    If subGrp <> "All Surveys" Then

                        'Change maxent parameters to match what is expected in the database for attitude code
                        If attPref = "Favor or Strongly Favor" Then
                            attPref = "FAVOR"
                        ElseIf attPref = "Oppose or Strongly Oppose" Then
                            attPref = "OPPOSE"
                        End If
                        ' Single quotes in the use name are doubled for the SQL literal, e.g.
                        ' Owner's Land becomes 'Owner''s Land'. attPref comes from the fixed list
                        ' and was mapped to FAVOR or OPPOSE above, so it needs no escaping.
                        filQueryAtt = "use_types.use_name='" & pubUse.Replace("'", "''") & "' and  attitude_types.attitude_code ='" & attPref & "'"

                        '' ''Create a new layer to select all rows that meet the filter conditions within the Use_Attitude table
                        mess = support.selValAlloc(scratchGDB & "\USE_ATTITUDE_View", scratchGDB & "\UseAttSel", filQueryAtt, HomeDir & resultsGDB & "\Study_Area_Final")

                        tb_mess.AppendText(mess & vbNewLine & vbNewLine)
                        If mess.IndexOf("Failed") > 0 Then
                            Throw New Exception("Processing failed... " & vbNewLine & " See log file in " & logDir & " for more information")
                        End If

                        If useVATable Then
                            '' ''Join layer to Value_Allocation table and remove fields that are not needed and only keep records in common
                            mess = support.AddJn(HomeDir & scratchGDB & "\VAL_ALLOC_VIEW", "SURVEY_ID", scratchGDB & "\UseAttSel", "USE_ATTITUDE_SURVEY_ID", "KEEP_COMMON")
                            tb_mess.AppendText(mess & vbNewLine & vbNewLine)
                            If mess.IndexOf("Failed") > 0 Then
                                Throw New Exception("Processing failed... " & vbNewLine & " See log file in " & logDir & " for more information")
                            End If
                        End If
                        ProgressBar1.Value += 1


                    Else
                        '' ''Create a new layer to select all rows that meet the filter conditions within the Use_Attitude table
                        mess = support.selValAlloc(scratchGDB & "\USE_ATTITUDE_View", scratchGDB & "\UseAttSel", filQueryAtt, HomeDir & resultsGDB & "\Study_Area_Final")

                        tb_mess.AppendText(mess & vbNewLine & vbNewLine)
                        If mess.IndexOf("Failed") > 0 Then
                            Throw New Exception("Processing failed... " & vbNewLine & " See log file in " & logDir & " for more information")
                        End If
                        ProgressBar1.Value += 1


                    End If
                    ProgressBar1.Value += 1

                    If useVATable Then
                        '' ''Add fields to Use_Attitude_View
                        mess = support.AddJn(HomeDir & scratchGDB & "\VAL_ALLOC_VIEW", "VALUE_ID", solvesGDB & "\Value_Types", "VALUE_ID", "KEEP_ALL")
                        tb_mess.AppendText(mess & vbNewLine & vbNewLine)
                        If mess.IndexOf("Failed") > 0 Then
                            Throw New Exception("Processing failed... " & vbNewLine & " See log file in " & logDir & " for more information")
                        End If

                        ''Summarize Value_Allocations that meet the filter conditions based on the projects that meet the Use_Attitude layer
                        mess = support.sumValAllocSel(scratchGDB & "\VAL_ALLOC_VIEW", scratchGDB & "\VALUE_ALLOCATION_SUM", "VALUE_ALLOCATION.AMOUNT SUM", "VALUE_ALLOCATION.VALUE_ID", HomeDir & resultsGDB & "\Study_Area_Final")
                        tb_mess.AppendText(mess & vbNewLine & vbNewLine)
                        If mess.IndexOf("Failed") > 0 Then
                            Throw New Exception("Processing failed... " & vbNewLine & " See log file in " & logDir & " for more information")
                        End If


                        'Select all survey points that have value allocations that meet the filter conditions
                        'Link the point to map unit and Use_Attitude layer and summarize over the identifiers to get value allocation for selected points.
                        mess = support.CrtLyr(scratchGDB & "\SURVEY_POINTS_CLIP", "VALUE_ID", scratchGDB & "\VALUE_ALLOCATION_SUM", "VALUE_ALLOCATION_VALUE_ID", scratchGDB & "\SurveyPointsLayer", "KEEP_COMMON")
                        tb_mess.AppendText(mess & vbNewLine & vbNewLine)
                        ProgressBar1.Value += 1
                        If mess.IndexOf("Failed") > 0 Then
                            Throw New Exception("Processing failed... " & vbNewLine & " See log file in " & logDir & " for more information")
                        End If

                        'join data to layer
                        mess = support.AddJn(HomeDir & scratchGDB & "\SurveyPointsLayer", "VALUE_ID", solvesGDB & "\Value_Types", "VALUE_ID", "KEEP_ALL")
                        tb_mess.AppendText(mess & vbNewLine & vbNewLine)
                    Else
                        'If the filter within the Value_Allocation table then a link between the survey points and Value_Allocation summary cannot be done.
                        mess = support.CrtLyr(scratchGDB & "\SURVEY_POINTS_CLIP", "VALUE_ID", solvesGDB & "\Value_Types", "VALUE_ID", scratchGDB & "\SurveyPointsLayer", "KEEP_ALL")
                        tb_mess.AppendText(mess & vbNewLine & vbNewLine)
                    End If

                    If mess.IndexOf("Failed") > 0 Then
                        Throw New Exception("Processing failed... " & vbNewLine & " See log file in " & logDir & " for more information")
                    End If

                    'Join data to selected points layer if not all surveys are being processed
                    If subGrp <> "All Surveys" Then
                        mess = support.AddJn(HomeDir & scratchGDB & "\SurveyPointsLayer", "SURVEY_ID", scratchGDB & "\UseAttSel", "USE_ATTITUDE_SURVEY_ID", "KEEP_COMMON")
                        tb_mess.AppendText(mess & vbNewLine & vbNewLine)
                        If mess.IndexOf("Failed") > 0 Then
                            Throw New Exception("Processing failed... " & vbNewLine & " See log file in " & logDir & " for more information")
                        End If
                    End If

                    ''Copy layer to output feature class as a separate feature class
                    mess = support.copyFeats(HomeDir & scratchGDB & "\SurveyPointsLayer", HomeDir & resultsGDB & "\SURVEY_POINTS_SELECT")
                    tb_mess.AppendText(mess & vbNewLine & vbNewLine)
                    ProgressBar1.Value += 1
                    If mess.IndexOf("Failed") > 0 Then
                        Throw New Exception("Processing failed... " & vbNewLine & " See log file in " & logDir & " for more information")
                    End If

                    'Delete all the joins
                    support.RmJn(HomeDir & scratchGDB & "\USE_ATTITUDE_VIEW", "ATTITUDE_TYPES")
                    support.RmJn(HomeDir & scratchGDB & "\USE_ATTITUDE_VIEW", "USE_TYPES")
                    If useVATable Then
                        support.RmJn(HomeDir & scratchGDB & "\VAL_ALLOC_VIEW", "USE_ATTITUDE")
                        support.RmJn(HomeDir & scratchGDB & "\VAL_ALLOC_VIEW", "VALUE_TYPES")
                        support.RmJn(HomeDir & scratchGDB & "\SurveyPointsLayer", "VALUE_ALLOCATION_SUM")
                    End If
                    support.RmJn(HomeDir & scratchGDB & "\SurveyPointsLayer", "Value_Types")

                ElseIf rb_ASurvSub.Checked Then
                    'Query for selecting the specific value id
                    If useVATable Then
                        ' Quotes in the value type name are doubled the same way.
                        filQueryValTp = "value_types.value_name = '" & socValType.Replace("'", "''") & "'"

                        '' ''Join layer to Value_Allocation table and remove fields that are not needed and only keep records in common
                        mess = support.AddJn(HomeDir & scratchGDB & "\VAL_ALLOC_VIEW", "VALUE_ID", solvesGDB & "\VALUE_TYPES", "VALUE_ID", "KEEP_ALL")
                        tb_mess.AppendText(mess & vbNewLine & vbNewLine)
                        ProgressBar1.Value += 1
                        If mess.IndexOf("Failed") > 0 Then
                            Throw New Exception("Processing failed... " & vbNewLine & " See log file in " & logDir & " for more information")
                        End If

                        mess = support.selValAlloc(scratchGDB & "\VAL_ALLOC_VIEW", scratchGDB & "\ValTpSel", filQueryValTp, HomeDir & resultsGDB & "\Study_Area_Final")
                        tb_mess.AppendText(mess & vbNewLine & vbNewLine)
                        If mess.IndexOf("Failed") > 0 Then
                            Throw New Exception("Processing failed... " & vbNewLine & " See log file in " & logDir & " for more information")
                        End If
                    End If

                    'If the filter is across value types then the steps start at a different part of the algorithm
                    '' ''Create a scratch layer for Use_Attitude in memory
                    mess = support.CrtView(solvesGDB & "\USE_ATTITUDE", scratchGDB & "\UseAtt_View")
                    tb_mess.AppendText(mess & vbNewLine & vbNewLine)
                    ProgressBar1.Value += 1
                    If mess.IndexOf("Failed") > 0 Then
                        Throw New Exception("Processing failed... " & vbNewLine & " See log file in " & logDir & " for more information")
                    End If

                    'Add use type name and attitude code to Use_Attitude table
                    mess = support.AddJn(HomeDir & scratchGDB & "\USE_ATTITUDE_VIEW", "ATTITUDE_ID", solvesGDB & "\ATTITUDE_TYPES", "ATTITUDE_ID", "KEEP_ALL")
                    tb_mess.AppendText(mess & vbNewLine & vbNewLine)
                    If mess.IndexOf("Failed") > 0 Then
                        Throw New Exception("Processing failed... " & vbNewLine & " See log file in " & logDir & " for more information")
                    End If
                    mess = support.AddJn(HomeDir & scratchGDB & "\USE_ATTITUDE_VIEW", "USE_ID", solvesGDB & "\USE_TYPES", "USE_ID", "KEEP_ALL")
                    tb_mess.AppendText(mess & vbNewLine & vbNewLine)
                    If mess.IndexOf("Failed") > 0 Then
                        Throw New Exception("Processing failed... " & vbNewLine & " See log file in " & logDir & " for more information")
                    End If

                    'The Neutral attitude code causes the Use Attitude value allocation amount to be counted twice
                    'It needs to be removed
                    filQueryAtt = "ATTITUDE_TYPES.ATTITUDE_CODE<>'NEUTRAL'"

                    mess = support.selValAlloc(scratchGDB & "\USE_ATTITUDE_VIEW", scratchGDB & "\UseAttSel", filQueryAtt, HomeDir & resultsGDB & "\Study_Area_Final")
                    tb_mess.AppendText(mess & vbNewLine & vbNewLine)
                    If mess.IndexOf("Failed") > 0 Then
                        Throw New Exception("Processing failed... " & vbNewLine & " See log file in " & logDir & " for more information")
                    End If

                    ''Copy from memory so that selection can be preserved
                    mess = support.CrtView(scratchGDB & "\UseAttSel", scratchGDB & "\UseAttSel_View")
                    tb_mess.AppendText(mess & vbNewLine & vbNewLine)
                    If mess.IndexOf("Failed") > 0 Then
                        Throw New Exception("Processing failed... " & vbNewLine & " See log file in " & logDir & " for more information")
                    End If

                    If useVATable = True Then
                        ''Link the UseAttSel layer to ValTpSel layer and remove any records that are not in common between the two layers
                        mess = support.AddJn(HomeDir & scratchGDB & "\UseAttSel_View", "USE_ATTITUDE_SURVEY_ID", scratchGDB & "\ValTpSel", "VALUE_ALLOCATION_SURVEY_ID", "KEEP_ALL")
                        tb_mess.AppendText(mess & vbNewLine & vbNewLine)
                        If mess.IndexOf("Failed") > 0 Then
                            Throw New Exception("Processing failed... " & vbNewLine & " See log file in " & logDir & " for more information")
                        End If
                        ' With the ValTpSel join in place the field names carry the "UseAttSel."
                        ' prefix; without it they are the bare names, so both sets must change
                        ' together.
                        filQueryUse = "UseAttSel.USE_ATTITUDE_SUBGROUP"
                        useFldNameSR = "UseAttSel.USE_TYPES_USE_NAME"
                        attFldNameSR = "UseAttSel.ATTITUDE_TYPES_ATTITUDE_CODE"
                    Else
                        filQueryUse = "USE_ATTITUDE_SUBGROUP"
                        useFldNameSR = "USE_TYPES_USE_NAME"
                        attFldNameSR = "ATTITUDE_TYPES_ATTITUDE_CODE"
                    End If


                    'Copy as source to have a permanent output layer that contains all of the joined fields so this
                    'can be used to summarize the categorical variables.
                    mess = support.copyToSrc(scratchGDB & "\UseAttSel_View", scratchGDB & "\USE_ATTITUDE_v")
                    tb_mess.AppendText(mess & vbNewLine & vbNewLine)
                    If mess.IndexOf("Failed") > 0 Then
                        Throw New Exception("Processing failed... " & vbNewLine & " See log file in " & logDir & " for more information")
                    End If
                    ' The subgroup text is the use name, an underscore and the attitude code, e.g.
                    ' use "Hiking" with code "FAVOR" gives "Hiking_FAVOR". The doubled quotes put
                    ' a literal "_" into the expression. NEUTRAL rows were filtered out before
                    ' UseAttSel was made, so no "_NEUTRAL" subgroup appears.
                    mess = support.calcFld(scratchGDB & "\UseAttSel_View", filQueryUse, "[" & useFldNameSR & "] + ""_"" + [" & attFldNameSR & "]")
                    tb_mess.AppendText(mess & vbNewLine & vbNewLine)
                    ProgressBar1.Value += 1
                    If mess.IndexOf("Failed") > 0 Then
                        Throw New Exception("Processing failed... " & vbNewLine & " See log file in " & logDir & " for more information")
                    End If

                    mess = support.copyToSrc(scratchGDB & "\UseAttSel_View", scratchGDB & "\USE_ATTITUDE_JOIN")
                    tb_mess.AppendText(mess & vbNewLine & vbNewLine)
                    If mess.IndexOf("Failed") > 0 Then
                        Throw New Exception("Processing failed... " & vbNewLine & " See log file in " & logDir & " for more information")
                    End If

                    If useVATable Then
                        mess = support.sumValAllocSel(scratchGDB & "\USE_ATTITUDE_JOIN", scratchGDB & "\VALUE_ALLOCATION_SUM", "valTpSel_VALUE_ALLOCATION_AMOUNT SUM", "UseAttSel_USE_ATTITUDE_SUBGROUP", HomeDir & resultsGDB & "\Study_Area_Final")
                        tb_mess.AppendText(mess & vbNewLine & vbNewLine)
                        If mess.IndexOf("Failed") > 0 Then
                            Throw New Exception("Processing failed... " & vbNewLine & " See log file in " & logDir & " for more information")
                        End If
                    End If

                    'remove joins
                    support.RmJn(HomeDir & scratchGDB & "\UseAttSel_View", "ATTITUDE_TYPES")
                    support.RmJn(HomeDir & scratchGDB & "\UseAttSel_View", "USE_TYPES")
                    support.RmJn(HomeDir & scratchGDB & "\UseAttSel_View", "ATTITUDE_ID")
                    support.RmJn(HomeDir & scratchGDB & "\UseAttSel_View", "SURVEY_ID")

                    ' Points are first joined to VALUE_TYPES and narrowed to the chosen value
                    ' type; the loop below then splits them by subgroup.
                    mess = support.CrtLyr(scratchGDB & "\SURVEY_POINTS_CLIP", "VALUE_ID", solvesGDB & "\VALUE_TYPES", "VALUE_ID", scratchGDB & "\SurveyPointsClipLayer", "KEEP_ALL")
                    tb_mess.AppendText(mess & vbNewLine & vbNewLine)
                    ProgressBar1.Value += 1
                    If mess.IndexOf("Failed") > 0 Then
                        Throw New Exception("Processing failed... " & vbNewLine & " See log file in " & logDir & " for more information")
                    End If
                    filQueryValTp = "value_types.value_name = '" & socValType.Replace("'", "''") & "'"
                    mess = support.selSurvPnts(scratchGDB & "\SurveyPointsClipLayer", scratchGDB & "\SURVPOINTSEL", filQueryValTp, HomeDir & resultsGDB & "\Study_Area_Final")
                    tb_mess.AppendText(mess & vbNewLine & vbNewLine)
                    If mess.IndexOf("Failed") > 0 Then
                        Throw New Exception("Processing failed... " & vbNewLine & " See log file in " & logDir & " for more information")
                    End If

                    ' Without weighting, the subgroup frequency table takes the place of the
                    ' allocation sum table, here and in the loop below.
                    If useVATable = False Then
                        ''Determine how large each point should be based on number of points within each subgroup
                        mess = support.frequency(scratchGDB & "\UseAttSel_View", scratchGDB & "\SUBGROUP_FREQ", "USE_ATTITUDE_SUBGROUP")

                        tb_mess.AppendText(mess & vbNewLine & vbNewLine)
                        If mess.IndexOf("Failed") > 0 Then
                            Throw New Exception("Processing failed... " & vbNewLine & " See log file in " & logDir & " for more information")
                        End If

                        ''Join Value_Allocation_Freq table to the UseAttAll point layer based on Subgroup
                        mess = support.AddJn(HomeDir & scratchGDB & "\UseAttSel_View", "USE_ATTITUDE_SUBGROUP", scratchGDB & "\SUBGROUP_FREQ", "USE_ATTITUDE_SUBGROUP", "KEEP_ALL")
                        tb_mess.AppendText(mess & vbNewLine & vbNewLine)
                        If mess.IndexOf("Failed") > 0 Then
                            Throw New Exception("Processing failed... " & vbNewLine & " See log file in " & logDir & " for more information")
                        End If
                    Else
                        ''Join value_allocation_sum table to the UseAttAll point layer based on Subgroup
                        mess = support.AddJn(HomeDir & scratchGDB & "\UseAttSel_View", "USE_ATTITUDE_SUBGROUP", scratchGDB & "\VALUE_ALLOCATION_SUM", "UseAttSel_USE_ATTITUDE_SUBGROUP", "KEEP_ALL")
                        tb_mess.AppendText(mess & vbNewLine & vbNewLine)
                        If mess.IndexOf("Failed") > 0 Then
                            Throw New Exception("Processing failed... " & vbNewLine & " See log file in " & logDir & " for more information")
                        End If
                    End If
                    Dim tbl As ITable
                    Dim cursor As ICursor
                    ' One row per subgroup: the summed allocations when weighted, otherwise the
                    ' point count per subgroup.
                    If useVATable Then
                        tbl = support.openTable("VALUE_ALLOCATION_SUM", scratchGDB)
                        cursor = tbl.Search(Nothing, False)
                    Else
                        tbl = support.openTable("SUBGROUP_FREQ", scratchGDB)
                        cursor = tbl.Search(Nothing, False)
                    End If


                    ProgressBar1.Value += 1

                    ' indCtr numbers the per-subgroup outputs 1, 2, 3 and after the loop holds the
                    ' number of rows read, which the merge list below depends on.
                    Dim indCtr As Integer = 0
                    Dim row_ As IRow = cursor.NextRow
                    Dim idd As Integer

                    Do Until row_ Is Nothing
                        indCtr += 1
                        ' The row's OBJECTID selects that one subgroup from the joined view.
                        idd = row_.Value(row_.Fields.FindField("OBJECTID"))
                        If useVATable Then
                            filQueryValTp = "VALUE_ALLOCATION_SUM.OBJECTID = " & idd
                        Else
                            filQueryValTp = "SUBGROUP_FREQ.OBJECTID = " & idd
                        End If


                        '' ''Find the survey points that contain the combined filter and value allocations
                        mess = support.selValAlloc(scratchGDB & "\UseAttSel_View", scratchGDB & "\valAllSel", filQueryValTp, HomeDir & resultsGDB & "\Study_Area_Final")
                        tb_mess.AppendText(mess & vbNewLine & vbNewLine)
                        If mess.IndexOf("Failed") > 0 Then
                            Throw New Exception("Processing failed... " & vbNewLine & " See log file in " & logDir & " for more information")
                        End If
                        ''Join layer to Value_Allocation table, which limits the points that are available and remove fields that are not needed and only keep records in common
                        mess = support.CrtLyr(scratchGDB & "\SURVPOINTSEL", "Survey_Points_Clip_SURVEY_ID", scratchGDB & "\valAllSel", "UseAttSel_USE_ATTITUDE_SURVEY_ID", scratchGDB & "\SURVPOINTSELLAY" & indCtr, "KEEP_COMMON")
                        tb_mess.AppendText(mess & vbNewLine & vbNewLine)
                        If mess.IndexOf("Failed") > 0 Then
                            Throw New Exception("Processing failed... " & vbNewLine & " See log file in " & logDir & " for more information")
                        End If
                        '' ''Copy from memory so that selection can be preserved
                        mess = support.copyFeats(HomeDir & scratchGDB & "\SURVPOINTSELLAY" & indCtr, HomeDir & scratchGDB & "\SURVEY_POINTS_SELECT" & indCtr)
                        tb_mess.AppendText(mess & vbNewLine & vbNewLine)
                        If mess.IndexOf("Failed") > 0 Then
                            Throw New Exception("Processing failed... " & vbNewLine & " See log file in " & logDir & " for more information")
                        End If

                        ' The join is removed on each pass so the next row can join a fresh
                        ' valAllSel to SURVPOINTSEL.
                        support.RmJn(HomeDir & scratchGDB & "\SURVPOINTSEL", "valAllSel")


                        row_ = cursor.NextRow
                    Loop
                    ProgressBar1.Value += 1

                    Dim mergeFeats As String = " "

                    ' Builds a "; "-separated list for the merge. With indCtr = 3 it reads "
                    ' <HomeDir><scratch>\SURVEY_POINTS_SELECT1; ...SELECT2; ...SELECT3", the
                    ' leading blank coming from the initial value of mergeFeats.
                    For im As Integer = 1 To indCtr - 1
                        mergeFeats += HomeDir & scratchGDB & "\SURVEY_POINTS_SELECT" & im & "; "
                    Next
                    mergeFeats += HomeDir & scratchGDB & "\SURVEY_POINTS_SELECT" & indCtr
                    ''Merge the selected survey point feature classes into a single output in the result location
                    mess = support.merge(mergeFeats, HomeDir & resultsGDB & "\SURVEY_POINTS_SELECT")
                    tb_mess.AppendText(mess & vbNewLine & vbNewLine)
                    If mess.IndexOf("Failed") > 0 Then
                        Throw New Exception("Processing failed... " & vbNewLine & " See log file in " & logDir & " for more information")
                    End If

                    'Delete the Subgroup field that was brought over from Use_Attitude table
                    mess = support.delFld(solvesGDB & "\USE_ATTITUDE", "SUBGROUP")
                    tb_mess.AppendText(mess & vbNewLine & vbNewLine)
                    If mess.IndexOf("Failed") > 0 Then
                        Throw New Exception("Processing failed... " & vbNewLine & " See log file in " & logDir & " for more information")
                    End If


                    'Add a new field to get the subgroup_id from UseAttSel_View
                    mess = support.addFld(resultsGDB & "\SURVEY_POINTS_SELECT", "SUBGROUP_ID", "Long", 0, True)
                    tb_mess.AppendText(mess & vbNewLine & vbNewLine)
                    If mess.IndexOf("Failed") > 0 Then
                        Throw New Exception("Processing failed... " & vbNewLine & " See log file in " & logDir & " for more information")
                    End If

                    'Calculate the subgroup_id field to the objecid from UseAttSel_View
                    If useVATable Then
                        ' SUBGROUP_ID takes the OBJECTID of the summary row each point was joined
                        ' to in the loop above, so subgroups are numbered by that table's
                        ' OBJECTIDs and the later loops run from 1 to its maximum.
                        mess = support.calcFld(resultsGDB & "\SURVEY_POINTS_SELECT", "SUBGROUP_ID", "[valAllSel_VALUE_ALLOCATION_SUM_OBJECTID]")
                        tb_mess.AppendText(mess & vbNewLine & vbNewLine)
                        If mess.IndexOf("Failed") > 0 Then
                            Throw New Exception("Processing failed... " & vbNewLine & " See log file in " & logDir & " for more information")
                        End If
                    Else
                        mess = support.calcFld(resultsGDB & "\SURVEY_POINTS_SELECT", "SUBGROUP_ID", "[valAllSel_SUBGROUP_FREQ_OBJECTID]")
                        tb_mess.AppendText(mess & vbNewLine & vbNewLine)
                        If mess.IndexOf("Failed") > 0 Then
                            Throw New Exception("Processing failed... " & vbNewLine & " See log file in " & logDir & " for more information")
                        End If
                    End If
                End If

                Dim valTpFld As String = Nothing
                Dim usePntFld As String = Nothing
                Dim valTpName As String = Nothing
                Dim valTpAmount As String = Nothing
                Dim valAllDB As String = Nothing
                Dim valTpDB As String = Nothing

                'Get the value fields to use for the kernel density depending upon if the output is
                'Within Survey Subgroup or Across Survey Subgroup.  This will allow both a for loop
                'to increment through all possible values and a while loop to add the where clause to 
                'to select the survey points.
                If rb_WSSub.Checked Then
                    ' Within Survey Subgroup loops over value type IDs and looks names up in
                    ' VALUE_TYPES in the source geodatabase; Across Survey Subgroups loops over
                    ' SUBGROUP_ID and looks names up in SURVEY_POINTS_SELECT in the results
                    ' geodatabase.
                    valTpFld = "VALUE_ID"
                    usePntFld = "Survey_Points_Clip_VALUE_ID"
                    valTpName = "VALUE_NAME"
                    valTpAmount = "VALUE_ALLOCATION_SUM_SUM_VALUE_ALLOCATION_AMOUNT"
                    valAllDB = solvesGDB
                    valTpDB = "VALUE_TYPES"
                ElseIf rb_ASurvSub.Checked Then
                    valTpFld = "SUBGROUP_ID"
                    usePntFld = "SUBGROUP_ID"
                    If useVATable Then
                        valTpName = "valAllSel_VALUE_ALLOCATION_SUM_UseAttSel_USE_ATTITUDE_SUBGROUP"
                    Else
                        valTpName = "valAllSel_SUBGROUP_FREQ_USE_ATTITUDE_SUBGROUP"
                    End If

                    ' The name is exactly 64 characters, the file geodatabase limit for field
                    ' names, which is why it ends in "AMO" and must be written in this shortened
                    ' form.
                    valTpAmount = "valAllSel_VALUE_ALLOCATION_SUM_SUM_ValTpSel_VALUE_ALLOCATION_AMO"
                    valAllDB = resultsGDB
                    valTpDB = "SURVEY_POINTS_SELECT"
                End If

                ''Get the maximum of vType in order to setup the for loop
                Dim maxVT As Integer = support.getMax("SURVEY_POINTS_SELECT", resultsGDB, usePntFld)

                ''Create variables to set up loop
                Dim vTypeCtr As Integer = 1
                Dim pntSelNum As Long = 0
                Dim vTypeName As String = Nothing
                Dim spName As String = ""
                ProgressBar1.Value += 1
                'Perform kernel density for every unique Subgroup or Value Type
                Do While vTypeCtr <= maxVT
                    ' For example "SUBGROUP_ID = 3" or "Survey_Points_Clip_VALUE_ID = 3".
                    filQueryValTp = usePntFld & " = " & vTypeCtr

                    'Select all survey points with specific combination value type or subgroup
                    mess = support.selSurvPnts(resultsGDB & "\SURVEY_POINTS_SELECT", scratchGDB & "\SurvPntSelect_" & vTypeCtr, filQueryValTp, HomeDir & resultsGDB & "\Study_Area_Final")
                    tb_mess.AppendText(mess & vbNewLine & vbNewLine)
                    If mess.IndexOf("Failed") > 0 Then
                        Throw New Exception("Processing failed... " & vbNewLine & " See log file in " & logDir & " for more information")
                    End If

                    ' Two points are enough to go on; IDs with 0 or 1 selected points get no
                    ' density surface and add nothing to spName.
                    pntSelNum = support.getCnt(scratchGDB & "\SurvPntSelect_" & vTypeCtr)
                    'Make certain there are more than two points of a particular survey combination
                    'Otherwise, there is not enough information to create a kernel density map
                    If pntSelNum < 2 Then
                        vTypeCtr += 1
                    Else

                        'Get the name of the value type using the value type ID
                        vTypeName = support.getName(valTpDB, valAllDB, valTpName, vTypeCtr, valTpFld)

                        'If there is specific value type, replace blank spaces with underscores
                        vTypeName = vTypeName.Replace(" ", "_")

                        ' Without weighting, "None" makes the density step count each point once;
                        ' it also stays in valTpAmount for every later ID.
                        If useVATable = False Then
                            valTpAmount = "None"
                        End If
                        ''Produce kernal density layer based on conditions in filQuery and the Value_Type field
                        mess = support.genKernDens(scratchGDB & "\SurvPntSelect_" & vTypeCtr, valTpAmount, scratchGDB & "\" & vTypeName & "_KD", outCell, searchRad, "SQUARE_KILOMETERS", HomeDir & resultsGDB & "\Study_Area_Final")
                        tb_mess.AppendText(mess & vbNewLine & vbNewLine)
                        If mess.IndexOf("Failed") > 0 Then
                            Throw New Exception("Processing failed... " & vbNewLine & " See log file in " & logDir & " for more information")
                        End If

                        ' Each surface path is followed by "; ", so spName ends with a trailing
                        ' separator. If no ID had two or more points, spName is still empty when
                        ' it reaches cellStats.
                        spName += HomeDir & scratchGDB & "\" & vTypeName & "_KD; "
                        vTypeCtr += 1
                    End If
                    ' maxVT \ 2 is integer division, and vTypeCtr rises by one per pass, so this
                    ' extra step fires at most once and only when maxVT is 4 or more; with maxVT =
                    ' 7 it fires right after ID 2 is handled, when vTypeCtr becomes 3.
                    If vTypeCtr = maxVT \ 2 Then
                        ProgressBar1.Value += 1
                    End If
                Loop

                ProgressBar1.Value += 1
                'Compare Layers and get composite of maximum value for each cell
                mess = support.cellStats(spName, scratchGDB & "\MAX_ALL", "MAXIMUM", HomeDir & resultsGDB & "\Study_Area_Final")
                tb_mess.AppendText(mess & vbNewLine & vbNewLine)
                If mess.IndexOf("Failed") > 0 Then
                    Throw New Exception("Processing failed... " & vbNewLine & " See log file in " & logDir & " for more information")

                End If
                ''Summarize based on maximum value and extent of Study_Area_Final to get grid of study area resolution
                mess = support.zonStat(resultsGDB & "\STUDY_AREA_FINAL", "NAME", scratchGDB & "\MAX_ALL", scratchGDB & "\MAX_GRID", "MAXIMUM", "DATA")
                tb_mess.AppendText(mess & vbNewLine & vbNewLine)
                If mess.IndexOf("Failed") > 0 Then
                    Throw New Exception("Processing failed... " & vbNewLine & " See log file in " & logDir & " for more information")
                End If
                ProgressBar1.Value += 1

                'Script below used to just to copy the selected survey points to the scratch location in the MaxEnt data folder.
                ''Add XY coordinates to point feature class for subgroups within suurvey
                mess = support.addXY(resultsGDB & "\SURVEY_POINTS_SELECT")
                tb_mess.AppendText(mess & vbNewLine & vbNewLine)
                If mess.IndexOf("Failed") > 0 Then
                    Throw New Exception("Processing failed... " & vbNewLine & " See log file in " & logDir & " for more information")
                End If


                ' The Maxent copy is taken after addXY so it carries POINT_X and POINT_Y.
                mess = support.copyFeats(HomeDir & resultsGDB & "\SURVEY_POINTS_SELECT", HomeDir & scratchGDB & "\MAXENT_POINTS")
                tb_mess.AppendText(mess & vbNewLine & vbNewLine)
                If mess.IndexOf("Failed") > 0 Then
                    Throw New Exception("Processing failed... " & vbNewLine & " See log file in " & logDir & " for more information")
                End If
                ''Add species field to the point feature class that is copied to the MaxEnt folder
                mess = support.addFld(scratchGDB & "\MAXENT_POINTS", "Species", "Text", 255, True)
                tb_mess.AppendText(mess & vbNewLine & vbNewLine)
                If mess.IndexOf("Failed") > 0 Then
                    Throw New Exception("Processing failed... " & vbNewLine & " See log file in " & logDir & " for more information")
                End If


                'If for Within Survey Subgroup then the attribute chosen in the script below is based on a join
                'in the Value_Types_Subgroup.  Therefore, the name of the join is the table name in this field.
                'However, if the process is Across Subgroups then the field is selected from the survey point feature class
                'that has already been created.  So, that value needs to replace the join layer name
                If rb_WSSub.Checked Then
                    mess = support.calcFld(scratchGDB & "\MAXENT_POINTS", "Species", "[Value_Types_VALUE_NAME]")
                ElseIf rb_ASurvSub.Checked Then
                    If useVATable = True Then
                        mess = support.calcFld(scratchGDB & "\MAXENT_POINTS", "Species", "[valAllSel_VALUE_ALLOCATION_SUM_UseAttSel_USE_ATTITUDE_SUBGROUP]")
                    Else
                        mess = support.calcFld(scratchGDB & "\MAXENT_POINTS", "Species", "[valAllSel_SUBGROUP_FREQ_USE_ATTITUDE_SUBGROUP]")
                    End If
                    If mess.IndexOf("Failed") > 0 Then
                        Throw New Exception("Processing failed... " & vbNewLine & " See log file in " & logDir & " for more information")
                    End If
                End If

                tb_mess.AppendText(mess & vbNewLine & vbNewLine)
                If mess.IndexOf("Failed") > 0 Then
                    Throw New Exception("Processing failed... " & vbNewLine & " See log file in " & logDir & " for more information")
                End If

                ''Add fields for LONG and LAT for tabular model
                mess = support.addFld(scratchGDB & "\MAXENT_POINTS", "Long", "Text", 50, True)
                tb_mess.AppendText(mess & vbNewLine & vbNewLine)
                If mess.IndexOf("Failed") > 0 Then
                    Throw New Exception("Processing failed... " & vbNewLine & " See log file in " & logDir & " for more information")
                End If
                ' Long and Lat are text copies of POINT_X and POINT_Y, so addXY must run before
                ' these steps.
                mess = support.calcFld(scratchGDB & "\MAXENT_POINTS", "Long", "[POINT_X]")
                tb_mess.AppendText(mess & vbNewLine & vbNewLine)
                If mess.IndexOf("Failed") > 0 Then
                    Throw New Exception("Processing failed... " & vbNewLine & " See log file in " & logDir & " for more information")
                End If
                mess = support.addFld(scratchGDB & "\MAXENT_POINTS", "Lat", "Text", 50, True)
                tb_mess.AppendText(mess & vbNewLine & vbNewLine)
                If mess.IndexOf("Failed") > 0 Then
                    Throw New Exception("Processing failed... " & vbNewLine & " See log file in " & logDir & " for more information")
                End If
                mess = support.calcFld(scratchGDB & "\MAXENT_POINTS", "Lat", "[POINT_Y]")
                tb_mess.AppendText(mess & vbNewLine & vbNewLine)
                If mess.IndexOf("Failed") > 0 Then
                    Throw New Exception("Processing failed... " & vbNewLine & " See log file in " & logDir & " for more information")
                End If
                ProgressBar1.Value += 1

            Catch objDIsp As System.ObjectDisposedException
                MsgBox("Cancelled")
                Exit Sub
            Catch ex As Exception
                m_application.Visible = True
                MsgBox("Error processing: " & ex.Message)
                ' The log name is logFile plus a stamp to the minute, with HH as the 24-hour hour;
                ' FileMode.Create replaces any log already there with the same name.
                LogFS = New System.IO.FileStream(logFile & Format(Now(), "yyyyMMddHHmm") & ".log", IO.FileMode.Create, IO.FileAccess.Write)
                pLogStream = New IO.StreamWriter(LogFS)
                pLogStream.WriteLine(tb_mess.Text)
                pLogStream.Close()
                Exit Sub
            End Try

            Try

                'Get all the fields in the survey point feature class based on the MaxEnt scratch location
                Dim point_FC As IFeatureClass = support.openLayer("MAXENT_POINTS", scratchGDB)
                Dim point_FL As IFields = point_FC.Fields
                Dim f_DelFields As New Collection
                Dim f_ToDelete As String = Nothing
                Dim lf As Long = 0


                'Add fields to a collection if the fields are not the corret ones.
                For lf = 0 To point_FL.FieldCount - 1
                    Dim delFields As IField = point_FL.Field(lf)
                    f_ToDelete = delFields.Name.ToUpper
                    ' Only SPECIES, LONG and LAT are kept, compared in upper case; every other
                    ' field name goes into the delete list.
                    If f_ToDelete = "SPECIES" Or f_ToDelete = "LONG" Or f_ToDelete = "LAT" Then
                    Else
                        Dim valueF As Object = delFields.Name
                        f_DelFields.Add(valueF)
                    End If
                Next

                'Loop through the collection of field names that need to be removed and 
                'find the location of the fields based on that name in the location point feature class
                'before removing the field.
                For Each valueF As Object In f_DelFields
                    ' Names were gathered first and each is looked up again by name, because field
                    ' positions change as fields are deleted; -1 means the name is no longer
                    ' found.
                    lf = point_FL.FindField(valueF)
                    If lf <> -1 Then
                        Dim delFields As IField = point_FL.Field(lf)
                        support.delFld(scratchGDB & "/MAXENT_POINTS", delFields.Name)
                    End If
                Next
                ProgressBar1.Value += 1

                'Catch a cancelled exception
            Catch objDIsp As System.ObjectDisposedException
                MsgBox("Cancelled")
                Exit Sub
            Catch ex As Exception
                m_application.Visible = True
                MsgBox("Error deleting fields " & ex.Message)
                LogFS = New System.IO.FileStream(logFile & Format(Now(), "yyyyMMddHHmm") & ".log", IO.FileMode.Create, IO.FileAccess.Write)
                pLogStream = New IO.StreamWriter(LogFS)
                pLogStream.WriteLine(tb_mess.Text)
                pLogStream.Close()
                Exit Sub
            End Try

            Try

                ''Create csv file of samples in the correct samples folder
                mess = support.convToCSV("MAXENT_POINTS", scratchGDB, maxentData & "\Samples\", "Survey_Points.csv")
                tb_mess.AppendText(mess & vbNewLine & vbNewLine)
                If mess.IndexOf("Failed") > 0 Then
                    Throw New Exception("Processing failed... " & vbNewLine & " See log file in " & logDir & " for more information")
                End If
                ProgressBar1.Value += 1

                'Catch a cancelled exeption
            Catch objDIsp As System.ObjectDisposedException
                MsgBox("Cancelled")
                Exit Sub
            Catch ex As Exception
                m_application.Visible = True
                ' A failed CSV export is only logged, with no message box.
                LogFS = New System.IO.FileStream(logFile & Format(Now(), "yyyyMMddHHmm") & ".log", IO.FileMode.Create, IO.FileAccess.Write)
                pLogStream = New IO.StreamWriter(LogFS)
                pLogStream.WriteLine(tb_mess.Text)
                pLogStream.Close()
                Exit Sub
            End Try

            Try

                typeTog = ""
                Dim controlCtr As Integer = 0
                For Each c In SplitContainer1.Panel1.Controls
                    controlCtr += 1
                Next

                ' layCheck and layName get one slot per checkbox, checked or not, so their indexes
                ' match control positions in both panels.
                ReDim layCheck(0 To (controlCtr - 1))
                ReDim layName(0 To (controlCtr - 1))

                controlCtr = 0
                typeCtr = 0
                For Each chk As Object In SplitContainer1.Panel1.Controls
                    'Set each chk to TRUE if it was checked on the form. 
                    If chk.Checked = True Then
                        layCheck(controlCtr) = True
                        layName(controlCtr) = chk.Text
                        typeCtr += 1
                    Else
                        layCheck(controlCtr) = False
                    End If
                    controlCtr += 1

                Next
                ' strType below is sized to the checked count; validation required at least one
                ' checked layer, so typeCtr is at least 1 here.
                ProgressBar1.Value += 1

                '' ''Set up the environmental layers
                ReDim strType(0 To (typeCtr - 1))
                ' Every combo set to Categorical is listed, checked or not, e.g.
                ' "togglelayertype=landcover togglelayertype=soils " with a trailing blank.
                For Each cb As ComboBox In SplitContainer1.Panel2.Controls
                    If cb.Text = "Categorical" Then
                        typeTog = typeTog & "togglelayertype=" & cb.Name & " "
                    End If
                Next
                ProgressBar1.Value += 1

            Catch objDIsp As System.ObjectDisposedException
                MsgBox("Cancelled")
                Exit Sub
            Catch ex As Exception
                m_application.Visible = True
                MsgBox("Error looping through environmental layers " & ex.Message)
                LogFS = New System.IO.FileStream(logFile & Format(Now(), "yyyyMMddHHmm") & ".log", IO.FileMode.Create, IO.FileAccess.Write)
                pLogStream = New IO.StreamWriter(LogFS)
                pLogStream.WriteLine(tb_mess.Text)
                pLogStream.Close()
                Exit Sub
            End Try

            Try


                Dim bilNearNeigh As String = Nothing
                Dim ctr As Integer = 0
                Dim strTypeCtr As Integer = 0
                ProgressBar1.Value += 1
                ' Combo i in Panel2 is paired with layCheck(i) from Panel1 by position. This holds
                ' only because ASDForm_Load adds one checkbox and one combo per raster in the same
                ' order; any other control added to either panel would shift the pairing.
                For Each cb As ComboBox In SplitContainer1.Panel2.Controls
                    If layCheck(ctr) = True Then
                        strType(strTypeCtr) = cb.Name & ":" & cb.Text


                        ' Categorical layers are resampled with NEAREST so class codes are carried
                        ' over, not blended into values between classes; continuous layers use
                        ' BILINEAR.
                        If cb.Text = "Categorical" Then
                            bilNearNeigh = "NEAREST"
                        Else
                            bilNearNeigh = "BILINEAR"
                        End If
                        ' Each checked raster is clipped to Study_Area_Final, resampled to outCell
                        ' and written as <name>.asc in Maxent_Data\Environmental, so all grids
                        ' share cell size and extent.
                        mess = support.extractByMask(cb.Name, scratchGDB & "\" & cb.Name & "_extract", HomeDir & resultsGDB & "\Study_Area_Final")
                        tb_mess.AppendText(mess & vbNewLine & vbNewLine)
                        If mess.IndexOf("Failed") > 0 Then
                            Throw New Exception("Processing failed... " & vbNewLine & " See log file in " & logDir & " for more information")
                        End If

                        ''Resample layers so that pixel extents are the same across all layers
                        mess = support.resampleDS(scratchGDB & "\" & cb.Name & "_extract", scratchGDB & "\" & cb.Name, outCell, bilNearNeigh, HomeDir & resultsGDB & "\Study_Area_Final")
                        tb_mess.AppendText(mess & vbNewLine & vbNewLine)
                        If mess.IndexOf("Failed") > 0 Then
                            Throw New Exception("Processing failed... " & vbNewLine & " See log file in " & logDir & " for more information")
                        End If

                        ProgressBar1.Value += 1
                        ''Create ASCII file name based on layer name in Maxent_data folder
                        mess = support.rasToASCII(scratchGDB & "\" & cb.Name, maxentData & "\Environmental\" & cb.Name & ".asc", HomeDir & resultsGDB & "\Study_Area_Final")
                        tb_mess.AppendText(mess & vbNewLine & vbNewLine)
                        If mess.IndexOf("Failed") > 0 Then
                            Throw New Exception("Processing failed... " & vbNewLine & " See log file in " & logDir & " for more information")
                        End If
                        strTypeCtr += 1
                        ProgressBar1.Value += 1
                    End If
                    ctr += 1
                Next

                'Catch cancelled exception
            Catch objDIsp As System.ObjectDisposedException
                MsgBox("Cancelled")
                Exit Sub
            Catch ex As Exception
                m_application.Visible = True
                MsgBox("Error resampling rasters " & ex.Message)
                LogFS = New System.IO.FileStream(logFile & Format(Now(), "yyyyMMddHHmm") & ".log", IO.FileMode.Create, IO.FileAccess.Write)
                pLogStream = New IO.StreamWriter(LogFS)
                pLogStream.WriteLine(tb_mess.Text)
                pLogStream.Close()
                Exit Sub
            End Try




            ' calcStats reports its own errors and returns normally, so the completion log and
            ' frmAnalyzeData2 follow even when statistics fail.
            calcStats()

            mess = "PROCESSING COMPLETE " & Now()
            tb_mess.AppendText(mess & vbNewLine & vbNewLine)
            ''Write a log file if the task is completed sucessfully with no errors, and write it to a log folder located within the results location.
            LogFS = New System.IO.FileStream(logFile & Format(Now(), "yyyyMMddHHmm") & ".log", IO.FileMode.Create, IO.FileAccess.Write)
            pLogStream = New IO.StreamWriter(LogFS)
            pLogStream.WriteLine(tb_mess.Text)
            pLogStream.Close()
            ProgressBar1.Value = ProgressBar1.Maximum
            'And close the window
            Me.Close()
            Me.Dispose()
            Dim dialogue As New frmAnalyzeData2
            dialogue.Show()

        End If
    End Sub
    Private Sub calcStats()

        Dim lNames As String() = {"NAME", "N_COUNT", "R_RATIO", "Z_SCORE"}
        ' lNames, fldTypes, len and fldNullable are parallel: entry i of each describes the same
        ' AVG_NN field, e.g. NAME is TEXT of length 255 and the other three take length 0.
        Dim fldTypes As String() = {"TEXT", "LONG", "DOUBLE", "DOUBLE"}
        Dim len() As Integer = {255, 0, 0, 0}
        Dim fldNullable() As Boolean = {True, True, True, True}

        Dim support As New support
        mess = "Calculating statistics ... "
        tb_mess.AppendText(mess & vbNewLine & vbNewLine)


        'If a Within Survey Subgroup then attribute is the value type name and study area feature is the name of the row
        Dim valTpFld As String = Nothing
        Dim valTpName As String = Nothing
        ' These strings must match exactly the ones set in rb_WSSub_CheckedChanged.
        If valCompTp = "Within Survey Subgroup" Then
            valTpFld = "Survey_Points_Clip_VALUE_ID"
            valTpName = "VALUE_TYPES_VALUE_NAME"
        ElseIf valCompTp = "Across Survey Subgroups" Then
            valTpFld = "SUBGROUP_ID"
            If useVATable Then
                valTpName = "valAllSel_VALUE_ALLOCATION_SUM_UseAttSel_USE_ATTITUDE_SUBGROUP"
            Else
                valTpName = "valAllSel_SUBGROUP_FREQ_USE_ATTITUDE_SUBGROUP"
            End If

        End If
        ''Calculate the average nearest neighbor for the entire study area and for each zone
        support.crtTbl(resultsGDB, "AVG_NN", lNames, fldTypes, len, fldNullable)

        Try

            Dim maxVT As Integer = support.getMax("SURVEY_POINTS_SELECT", resultsGDB, valTpFld)
            Dim vTypeName As String = Nothing
            Dim vTypeCtr As Integer = 1
            Dim PntSelCount As Long = 0
            Dim curRowCtr As Integer = 0
            ''Create an object to access the zone attributes
            Dim DisArea As IArea
            ' Only the first Study_Area_Final feature is read. IArea.Area is in the units of the
            ' feature class's coordinate system and is passed on with no conversion. An empty
            ' feature class leaves pFeature as Nothing, and the catch reports the error.
            Dim StudAreaFinalLayer As IFeatureClass = support.openLayer("Study_Area_Final", resultsGDB)
            Dim getStudAreaFin As IFeatureCursor = StudAreaFinalLayer.Search(Nothing, False)
            Dim pFeature As IFeature = getStudAreaFin.NextFeature
            Dim pArea As IGeometry = pFeature.Shape
            DisArea = pArea
            Dim StudAreaSqKm As Double = DisArea.Area
            Dim filQueryValTp As String

            Do While vTypeCtr <= maxVT

                filQueryValTp = valTpFld & " = " & vTypeCtr
                ' Every ID writes to the same SurvPntSelect, replacing the previous selection,
                ' unlike the numbered names used in bt_OK_Click.
                mess = support.selSurvPnts(resultsGDB & "\SURVEY_POINTS_SELECT", scratchGDB & "\SurvPntSelect", filQueryValTp, HomeDir & resultsGDB & "\Study_Area_Final")
                tb_mess.AppendText(mess & vbNewLine & vbNewLine)
                If mess.IndexOf("Failed") > 0 Then
                    Throw New Exception("Processing failed... " & vbNewLine & " See log file in " & logDir & " for more information")
                End If
                PntSelCount = support.getCnt(scratchGDB & "\SurvPntSelect")

                'Make certain there are at least two points of a particular survey combination
                'Otherwise, there is not enough information to calculate the nearest neighbor statistics
                If PntSelCount < 2 Then
                    ' IDs with fewer than two points are skipped, as in the kernel density loop.
                    vTypeCtr += 1
                Else

                    mess = support.avNearNeigh(scratchGDB & "\SurvPntSelect", "Euclidean Distance", "false", StudAreaSqKm, HomeDir & resultsGDB & "\Study_Area_Final", PntSelCount, valTpName)
                    tb_mess.AppendText(mess & vbNewLine & vbNewLine)
                    If mess.IndexOf("Failed") > 0 Then
                        Throw New Exception("Processing failed... " & vbNewLine & " See log file in " & logDir & " for more information")
                    End If
                    vTypeCtr += 1
                    curRowCtr += 1
                    If vTypeCtr = maxVT \ 2 Then
                        ProgressBar1.Value += 1
                    End If
                End If

            Loop
            mess = "Done calculating statistics"
            tb_mess.AppendText(mess & vbNewLine & vbNewLine)

        Catch objDIsp As System.ObjectDisposedException

            MsgBox("Cancelled")
            Exit Sub
        Catch ex As Exception
            MsgBox("Error calculating statistics " & ex.ToString)
            tb_mess.AppendText(ex.Message & vbNewLine & vbNewLine)
            LogFS = New System.IO.FileStream(logFile & Format(Now(), "yyyyMMddHHmm") & ".log", IO.FileMode.Create, IO.FileAccess.Write)
            pLogStream = New IO.StreamWriter(LogFS)
            pLogStream.WriteLine(tb_mess.Text)
            pLogStream.Close()
        End Try

    End Sub
    ''' <summary>
    ''' The first checkbox alone decides: if it is checked every box is cleared, otherwise every box
    ''' is checked. With no checkboxes nothing changes.
    ''' </summary>
    Private Sub bt_select_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bt_select.Click
        Dim uncheck As Boolean = False
        For Each chk As System.Windows.Forms.CheckBox In SplitContainer1.Panel1.Controls
            If chk.Checked = True Then
                uncheck = False
                Exit For
            Else
                uncheck = True
                Exit For
            End If

        Next

        For Each chk As System.Windows.Forms.CheckBox In SplitContainer1.Panel1.Controls
            chk.Checked = uncheck
        Next
    End Sub
    Private Sub tb_outCellSz_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tb_outCellSz.TextChanged
        Try
            tb_radius.Enabled = True
            ' Fills the search radius with ten times the cell size, e.g. 30 gives 300 and 2.5
            ' gives 25. Text that CDbl cannot read throws and is ignored, leaving the radius as it
            ' was. The radius box is enabled from the first edit of the cell size on.
            tb_radius.Text = CDbl(tb_outCellSz.Text) * 10
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Only rb_weightNo is wired; both buttons share pnl_weighted, so checking Yes clears No and
    ''' this handler still runs.
    ''' </summary>
    Private Sub rb_weightNo_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rb_weightNo.CheckedChanged
        If rb_weightNo.Checked Then
            useVATable = False
        ElseIf rb_weightYes.Checked Then
            useVATable = True
        End If
    End Sub

    ''' <summary>
    ''' Same pattern as weighting, for the buttons in pnl_threshold.
    ''' </summary>
    Private Sub rb_threshNo_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rb_threshNo.CheckedChanged
        If rb_threshNo.Checked Then
            threshFeat = False
        ElseIf rb_threshYes.Checked Then
            threshFeat = True
        End If
    End Sub
End Class
