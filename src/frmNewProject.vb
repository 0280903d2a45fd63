Imports System.Windows.Forms
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.DataSourcesGDB
Imports ESRI.ArcGIS.esriSystem


''' <summary>
''' Project setup dialog. It fills its lists from Data\SolVES.gdb under the chosen home folder. It
''' sets DialogResult to OK only after every check passes.
''' </summary>
Public Class frmNewProject

    Private m_pApplication As IApplication
    Private pDoc As IMxDocument
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click

        Try

            'If no Home directory, exit
            If tb_HomeDir.Text = "" Then
                MsgBox("Please enter a home directory")
                Exit Sub
            End If

            'If no project name, exit
            If tb_project_Nm.Text = "" Then
                MsgBox("Please enter a project name")
                Exit Sub
            End If

            'Process the newProject data

            'Set the Home Directory for the project
            HomeDir = tb_HomeDir.Text

            'Set the Project Name
            ProjName = tb_project_Nm.Text

            ' The folders are created before the maxent.jar check, so they stay on disk even when
            ' that check fails and the dialog stays open.
            crtProjDir(HomeDir, ProjName)

            'Get the strings from the combo boxes
            locBnd = cb_locBnd.Text
            ' Both lists are drop-down only, so Text is the selected item, or "" when nothing or
            ' the blank entry is chosen.
            valMapBack = cb_ValMapBack.Text

            'Check that the Maxent.jar file exists in the home directory
            If Not IO.File.Exists(HomeDir & "\Maxent\maxent.jar") Then
                ' The catch below shows this message and the dialog stays open with no result set.
                Throw New Exception("Maxent\maxent.jar does not exist in Home Directory")
            End If

            Me.DialogResult = Windows.Forms.DialogResult.OK

            Me.Close()

        Catch ex As Exception
            MsgBox("Error: " & ex.Message)
        End Try

    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel

        Me.Close()
    End Sub

    ''' <summary>
    ''' Sets the tooltips here rather than in the constructor, so call this before showing the form.
    ''' </summary>
    Public Function Init(ByVal pApplication As IApplication) As Boolean

        m_pApplication = pApplication
        pDoc = CType(m_pApplication.Document, IMxDocument)

        ''''''''''''''''''''''''''''''''''''''''''''''''''
        ' tooltips for the textboxes and combo boxes
        ''''''''''''''''''''''''''''''''''''''''''''''''''
        ToolTip1 = New System.Windows.Forms.ToolTip
        ToolTip1.SetToolTip(tb_HomeDir, "Navigate to the SolVES directory location.")
        ToolTip1.SetToolTip(tb_project_Nm, "Enter the name of your study area or other unique project name.")
        ToolTip1.SetToolTip(cb_ValMapBack, "Navigate to the value map background image.")
        ToolTip1.SetToolTip(cb_locBnd, "Navigate to the polygon to be used for the locator map.")

        Return True
    End Function

    ''' <summary>
    ''' CreateDirectory also makes missing parent folders and does nothing when the folder exists,
    ''' so reusing a project name keeps its folders.
    ''' </summary>
    Public Sub crtProjDir(ByVal homeDir As String, ByVal proj As String)

            'Create the project directory in Results
            System.IO.Directory.CreateDirectory(homeDir & "\Results\" & proj)

            'Create the project directory in Scratch
            System.IO.Directory.CreateDirectory(homeDir & "\Scratch\" & proj)

    End Sub

    Private Sub pb_GeoDB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim dlgOpen As New OpenFileDialog
        Dim FolderBrowser As New FolderBrowserDialog

        FolderBrowser.SelectedPath = HomeDir

    End Sub

    Private Sub PictureBox1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox1.Click

        Dim FolderBrowser As New FolderBrowserDialog

        Try


            ' A chosen folder is a complete path, so both lists are reloaded from its geodatabase
            ' at once.
            If FolderBrowser.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                Me.tb_HomeDir.Text = FolderBrowser.SelectedPath
                tb_HomeDir_Validated(tb_HomeDir, EventArgs.Empty)


            End If


        Catch ex As System.Exception

        End Try

    End Sub

    ''' <summary>
    ''' This runs when the user leaves the box and after browsing, not on each keystroke, so only a
    ''' finished path reaches the existence check below.
    ''' </summary>
    Private Sub tb_HomeDir_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tb_HomeDir.Validated

        Dim pWorkspaceFact As IWorkspaceFactory
        Dim pPropSet As IPropertySet
        Dim pFeatWorkspace As IFeatureWorkspace
        Dim pEnumDataset As IEnumDataset
        Dim aDataset As IDataset
        Dim pFeatCls As IFeatureClass

        'This is the workspace name and path
        Dim sFileName As String = tb_HomeDir.Text & "\Data\SolVES.gdb"

        ' HomeDir follows the text even when the geodatabase check below fails. An empty box, as
        ' when the dialog is closed before a folder is entered, leaves HomeDir and the lists as
        ' they are.
        Try
            If tb_HomeDir.Text = "" Then Exit Sub

            'Get the homeDir
            HomeDir = tb_HomeDir.Text

            ' The lists hold only the datasets of this folder.
            cb_ValMapBack.Items.Clear()
            cb_locBnd.Items.Clear()

            'Now check to make sure SolVES.gdb exists
            If Not IO.Directory.Exists(HomeDir & "\Data\SolVES.gdb") Then
                MsgBox("\Data\SolVES.gdb must exist in the home directory " & HomeDir)
                Exit Sub

            End If

            'Set up the propertyset
            pPropSet = New PropertySet
            pPropSet.SetProperty("DATABASE", sFileName)

            'set the workspaceFactory and Workspace object
            pWorkspaceFact = New FileGDBWorkspaceFactory
            ' Open throws if the geodatabase cannot be opened, and the catch below reports it.
            pFeatWorkspace = pWorkspaceFact.Open(pPropSet, 0)

            'We have a workspace and a workspace factory, now get the datasets in the GDB

            'Get all of the datasets
            pEnumDataset = CType(pFeatWorkspace, IDataset).Subsets
            aDataset = pEnumDataset.Next


            Do Until aDataset Is Nothing

                'make sure Hillshade is the first entry in the list for resampling
                If aDataset.Category = "Fgdb Raster Dataset" Then

                    ' The name match ignores case. Inserting at index 0 puts Hillshade first and
                    ' selects it, whatever the enumeration order.
                    If aDataset.Name.ToUpper = "HILLSHADE" Then
                        'Insert the Hillshade dataset at top of ValMapBack
                        cb_ValMapBack.Items.Insert(0, aDataset.Name)
                        'Set the default to the Hillshade dataset
                        cb_ValMapBack.SelectedItem = aDataset.Name

                    Else
                        'Add the rest of the rasters
                        cb_ValMapBack.Items.Add(aDataset.Name)

                    End If

                ElseIf aDataset.Category = "File Geodatabase Feature Class" Then
                    pFeatCls = aDataset
                    ' Only polygon feature classes are offered as locator boundaries.
                    If pFeatCls.ShapeType = esriGeometryType.esriGeometryPolygon Then

                        'make sure states is used as the first entry in the list for locBnd
                        If aDataset.Name.ToUpper = "STATES" Then
                            'Insert the states dataset at top of locBnd
                            cb_locBnd.Items.Insert(0, aDataset.Name)
                            'Set the default to the states dataset
                            cb_locBnd.SelectedItem = aDataset.Name

                        Else
                            'Add the rest of the feature classes
                            cb_locBnd.Items.Add(aDataset.Name)

                        End If

                    End If
                End If

                aDataset = pEnumDataset.Next

            Loop

            'Add a blank entry to the combo boxes
            cb_ValMapBack.Items.Add("")
            ' The blank entry goes last and lets the user choose no background or boundary.
            cb_locBnd.Items.Add("")

        Catch ex As Exception
            MsgBox("Error opening \Data\SolVES.gdb in " & HomeDir)

        End Try

    End Sub

End Class
