Imports System.Windows.Forms
Imports ArcMap

''' <summary>Copies of the sample home folder, and the project setup a person does first.</summary>
Public Module Home
    Public ReadOnly Property Repo As String = Path.GetDirectoryName(Path.GetDirectoryName(Host.DefaultManifest()))

    ''' <summary>
    ''' A fresh copy of stubs/home (with its built maxent.jar and executable maxent.bat), run outputs left
    ''' out, in a folder whose name has a space, as home folders often do.
    ''' </summary>
    Public Function Copy() As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), "solves home-" & Guid.NewGuid().ToString("N").Substring(0, 8))
        Dim p As Process = Process.Start(New ProcessStartInfo("cp", "-a """ & Path.Combine(Repo, "stubs", "home") & """ """ & dir & """") With {.UseShellExecute = False})
        p.WaitForExit()
        For Each d As String In {"Results", "Scratch"}
            If Directory.Exists(Path.Combine(dir, d)) Then Directory.Delete(Path.Combine(dir, d), True)
        Next
        Return dir
    End Function

    Public Function Load() As Host
        Return Host.Load(Path.Combine(Repo, "src", "Config.esaddinx"))
    End Function

    ''' <summary>Project Setup from its button: types the home folder, leaves the box, types the project name and clicks OK.</summary>
    Public Sub Setup(ByVal h As Host, ByVal homeDir As String, ByVal project As String)
        Ui.OnForm(Of SolVES_v3.frmNewProject)(Sub(f)
                                                  Ui.Ctl(Of TextBox)(f, "tb_HomeDir").Text = homeDir
                                                  f.ValidateChildren()
                                                  Ui.Ctl(Of TextBox)(f, "tb_project_Nm").Text = project
                                                  Ui.Ctl(Of Button)(f, "OK_Button").PerformClick()
                                              End Sub)
        h.Click("VELVATEC_SolVES_v3_SolvesProject")
    End Sub
End Module
