Imports System.Windows.Forms
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Framework


''' <summary>
''' The form opens when the host constructs this button, not on a click.
''' </summary>
Public Class CalcDollarValueLayers
    Inherits ESRI.ArcGIS.Desktop.AddIns.Button

    Private pDoc As IMxDocument

    Public Sub New()
        ' Set before the form is created, so it is already assigned while the form loads.
        m_application = My.ArcMap.Application
        Dim form As New frmCDVL
        form.Show()
    End Sub

    Protected Overrides Sub OnUpdate()
    End Sub
End Class
