' Lets the user pick a results subfolder of the current project, lists the raster datasets of the
' results file geodatabase as checkboxes, and combines the checked rasters into an Aggregate
' raster. Loading fills the combo box from the project's Results folders, and choosing an entry
' rebuilds the checkbox panel. OK validates the choices, chains support.totGrid calls through
' numbered scratch grids, then calls support.divGrid. Progress goes to the message box and a
' timestamped log file. The shared started flag tells Cancel whether processing has begun, and the
' main application window stays hidden while processing runs.
Imports Microsoft.VisualBasic
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.DataSourcesGDB
Imports System.IO
Imports System.Drawing

Public Class frmAVL

    ''' <summary>
    ''' Built once when the form is created, so it uses the GlobalMod values of that moment.
    ''' </summary>
    Dim database As String = GlobalMod.HomeDir & GlobalMod.resultsGDB
    Dim propertySet As IPropertySet
    Dim pWorkspaceFactory As IWorkspaceFactory
    Dim support As New support
    Dim pLogStream As StreamWriter
    Dim LogFS As FileStream
    ''' <summary>
    ''' Set only after OK passes validation; Cancel reads it to choose between disposing the form
    ''' and returning a Cancel result.
    ''' </summary>
    Dim started As Boolean

    Private Sub AVLForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load


        Dim resultsAllSVTs As DirectoryInfo = Nothing

        ' Without a project name there is no Results folder to list, so the form closes at once.
        If ProjName Is Nothing Then
            MsgBox("A project has not been set up.  Please set up a project and run Transfer Values.")
            Me.Close()
        Else
            ' Each subdirectory becomes a choice; the chosen name later places the log file in
            ' that folder.
            resultsAllSVTs = New DirectoryInfo(GlobalMod.HomeDir & "\Results\" & ProjName)
            For Each di As DirectoryInfo In resultsAllSVTs.GetDirectories
                cb_svtSS.Items.Add(di.Name)
            Next
        End If

    End Sub

    Private Sub cb_svtSS_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cb_svtSS.SelectedIndexChanged


        Dim i As Integer = 0
        Dim CheckBox As CheckBox
        Dim boxfont As Font = New Font("Microsoft Sans Serif", 10, FontStyle.Bold)

        ' The panel holds only the layers listed for this choice.
        pnl_valLay.Controls.Clear()
        ' The geodatabase opened does not depend on which entry was chosen; the selection only
        ' triggers the rebuild.
        propertySet = New PropertySet
        propertySet.SetProperty("DATABASE", database)
        pWorkspaceFactory = New FileGDBWorkspaceFactory

        pGDBWorkspace = pWorkspaceFactory.Open(propertySet, 0)

        Dim pDataset As IDataset = pGDBWorkspace
        Dim enumDataset As IEnumDataset = pDataset.Subsets
        Dim element As IDataset
        element = enumDataset.Next

        While Not element Is Nothing
            ' Only file geodatabase rasters get a checkbox; other dataset categories are skipped.
            If element.Category = "Fgdb Raster Dataset" Then
                CheckBox = New CheckBox
                CheckBox.Name = "cbx_" & element.Name
                CheckBox.Text = element.Name
                ' Boxes stack 20 pixels apart, so the third raster found sits at y = 40.
                CheckBox.Location = New Point(10, i * 20)
                CheckBox.Width = 360
                CheckBox.Font = boxfont
                CheckBox.Checked = False
                pnl_valLay.Controls.Add(CheckBox)
                i = i + 1
            End If

            element = enumDataset.Next

        End While

    End Sub


    Private Sub bt_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bt_OK.Click

        Dim ok As Boolean = True
        Dim count As Integer = 0
        Dim item As Integer = 0
        Dim mes As String
        Dim CheckBox As CheckBox
        Dim newCount As Integer

        ' Both checks run before stopping, so the user can see every problem; ok = False blocks
        ' processing.
        If cb_svtSS.Text = "" Then
            MsgBox("Social Value Type or Survey Subgroup is required")
            ok = False
        End If

        'First count the selected value layers
        For Each CheckBox In Me.pnl_valLay.Controls
            If CheckBox.Checked = True Then
                count = count + 1
            End If
        Next

        If count < 2 Then
            MsgBox("At least two Value Layers are required.")
            ok = False
        End If

        'global variable for log file
        logFile = GlobalMod.HomeDir & "\Results\" & ProjName & "\" & cb_svtSS.Text & "\" & ProjName & "_"
        mes = Nothing
        item = 0

        If ok = True Then
            ' One step at start, one per layer and one after divGrid; the bar is then forced to
            ' its maximum.
            ProgressBar1.Maximum = ProgressBar1.Maximum + count
            started = True
            mes = Nothing
            GlobalMod.m_application.Visible = False

            mes = "PROCESSING STARTED " & Now
            'write to the message box on the interface
            tb_mess5.AppendText(mes & vbNewLine & vbNewLine)
            ProgressBar1.Value = ProgressBar1.Value + 1

            Try
                'This is where the work is actually done
                For Each CheckBox In Me.pnl_valLay.Controls
                    ' The first checked layer seeds totalGrid0. With layers A, B and C checked, A
                    ' gives totalGrid0, B plus totalGrid0 gives totalGrid1, and C plus totalGrid1
                    ' gives totalGrid2.
                    If CheckBox.Checked = True And item = 0 Then
                        'Adding the first layer
                        mes = support.totGrid(0, resultsGDB & "\" & CheckBox.Text, scratchGDB & "\totalGrid0", "Study_Area_Final")
                        tb_mess5.AppendText(mes & vbNewLine & vbNewLine)
                        ' If Failed appears after the message's first character, an exception is
                        ' thrown so the Catch writes the log.
                        If mes.IndexOf("Failed") > 0 Then
                            Throw New Exception("Processing failed... " & vbNewLine & " See log file in " & HomeDir & "\Logs\ for more information")
                        End If
                        item = item + 1
                        ProgressBar1.Value = ProgressBar1.Value + 1
                    ElseIf CheckBox.Checked = True And item > 0 Then
                        newCount = item - 1
                        'Adding additional layers
                        mes = support.totGrid(HomeDir & scratchGDB & "\totalGrid" & newCount, resultsGDB & "\" & CheckBox.Text, scratchGDB & "\totalGrid" & item, "Study_Area_Final")
                        tb_mess5.AppendText(mes & vbNewLine & vbNewLine)
                        If mes.IndexOf("Failed") > 0 Then
                            Throw New Exception("Processing failed... " & vbNewLine & " See log file in " & HomeDir & "\Logs\ for more information")
                        End If
                        item = item + 1
                        ProgressBar1.Value = ProgressBar1.Value + 1
                    End If
                Next

                'Now to compute the aggregate layer 
                newCount = item - 1
                ' item now equals the number of layers added, so three layers pass totalGrid2 and
                ' 3.
                mes = support.divGrid(scratchGDB & "\totalGrid" & newCount, item, resultsGDB & "\Aggregate", "Study_Area_Final")
                'write to the message box on the interface     
                tb_mess5.AppendText(mes & vbNewLine & vbNewLine)
                ProgressBar1.Value = ProgressBar1.Value + 1

                If mes.IndexOf("Failed") > 0 Then
                    Throw New Exception("Processing failed... " & vbNewLine & " See log file in " & HomeDir & "\Logs\ for more information")
                End If

                'Done processing
                ProgressBar1.Value = ProgressBar1.Maximum

            Catch os As ObjectDisposedException
                ' Cancel disposes the form, which surfaces here; no log is written in this case.
                MsgBox("Cancelled")
                Return
            Catch ex As Exception
                GlobalMod.m_application.Visible = True
                MsgBox("Error processing: " & ex.Message)
                ' The error log is named from the project prefix plus a minute-resolution
                ' timestamp and holds the full message box text.
                LogFS = New FileStream(logFile & Format(Now, "yyyyMMddHHmm") & ".log", FileMode.Create, FileAccess.Write)
                pLogStream = New StreamWriter(LogFS)
                pLogStream.WriteLine(tb_mess5.Text)
                pLogStream.Close()
                Return
            End Try

            'write to the message box on the interface
            mes = "PROCESSING ENDED " & Now
            tb_mess5.AppendText(mes & vbNewLine & vbNewLine)
            ' The success log adds Aggregate_ before the timestamp, which sets it apart from error
            ' logs.
            LogFS = New FileStream(logFile & "Aggregate_" & Format(Now, "yyyyMMddHHmm") & ".log", FileMode.Create, FileAccess.Write)
            pLogStream = New StreamWriter(LogFS)
            pLogStream.WriteLine(tb_mess5.Text)
            pLogStream.Close()

            GlobalMod.m_application.Visible = True
            Me.Close()
            
        End If
    End Sub

    Private Sub bt_cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bt_cancel.Click
        Try
            GlobalMod.m_application.Visible = True
            ' Exceptions raised while closing are swallowed, so Cancel never reports an error.
            If started Then
                MsgBox("Process is being cancelled - please wait")
                Me.Close()
                Me.Dispose()
            Else
                Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
                Me.Close()
            End If
        Catch ex As Exception
        End Try
    End Sub

End Class
