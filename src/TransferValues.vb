' ArcMap add-in button that opens the value-transfer form, but only once a project home directory
' has been set.
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.ADF.CATIDs

Public Class TransferValues
    Inherits ESRI.ArcGIS.Desktop.AddIns.Button
    Private pDoc As IMxDocument

    Public Sub New()
    End Sub

    Protected Overrides Sub OnUpdate()

    End Sub

    Protected Overrides Sub OnClick()
        ' An empty HomeDir means no project exists, so the click stops with a message and no form
        ' opens.
        If HomeDir = "" Then
            MsgBox("A project was not set up, set up a project through the main menu")
            Exit Sub
        End If
        m_application = My.ArcMap.Application
        Dim fTransferValues As New frm_transferValues
        fTransferValues.Show()
    End Sub

End Class
