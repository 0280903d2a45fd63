' ArcMap add-in button that stores the ArcMap application in the shared m_application and then
' shows frmCDVL without blocking, with no HomeDir check.
Imports System.Windows.Forms
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Framework


Public Class CalcDollarValueLayers
    Inherits ESRI.ArcGIS.Desktop.AddIns.Button

    Private pDoc As IMxDocument

    Public Sub New()
    End Sub

    Protected Overrides Sub OnUpdate()
    End Sub
    Protected Overrides Sub OnClick()
        m_application = My.ArcMap.Application
        Dim form As New frmCDVL
        form.Show()
    End Sub
End Class
