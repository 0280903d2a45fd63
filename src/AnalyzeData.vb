' ArcMap add-in button that shows frmAnalyzeData without blocking, but only once HomeDir is set.
Imports System.Windows.Forms
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Framework


Public Class AnalyzeData
    Inherits ESRI.ArcGIS.Desktop.AddIns.Button

    Private pDoc As IMxDocument

    Public Sub New()
    End Sub

    Protected Overrides Sub OnUpdate()
    End Sub
    Protected Overrides Sub OnClick()
        ' An empty HomeDir means no project exists, so the click only shows a message.
        If HomeDir = "" Then
            MsgBox("A project was not set up, set up a project through the main menu")
            Exit Sub
        End If
        ' Stored in the shared m_application before the form is created and shown.
        m_application = My.ArcMap.Application
        Dim form As New frmAnalyzeData
        form.Show()
    End Sub
End Class
