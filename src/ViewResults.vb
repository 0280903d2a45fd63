' ArcMap add-in button that stores the running application in the shared m_application and shows
' the results form, without checking for a project.
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.ADF.CATIDs

Public Class ViewResults
    Inherits ESRI.ArcGIS.Desktop.AddIns.Button
    Private pDoc As IMxDocument

    Public Sub New()
    End Sub

    Protected Overrides Sub OnClick()
        Try
            m_application = My.ArcMap.Application
            Dim fResults As New frm_viewResults
            fResults.Show()
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub
End Class
