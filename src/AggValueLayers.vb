Imports System.Windows.Forms
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Framework


''' <summary>
''' ArcMap add-in button that opens the frmAVL form when clicked.
''' </summary>
Public Class AggValueLayers
    Inherits ESRI.ArcGIS.Desktop.AddIns.Button

    Private pDoc As IMxDocument

    Public Sub New()
    End Sub

    Protected Overrides Sub OnUpdate()
    End Sub
    Protected Overrides Sub OnClick()
        ' Stores the running ArcMap application in m_application before the form opens.
        m_application = My.ArcMap.Application
        Dim form As New frmAVL
        ' Show opens the form modeless, so ArcMap stays usable and each click opens another
        ' instance.
        form.Show()
    End Sub
End Class
