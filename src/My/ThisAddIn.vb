Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Framework

Namespace My
''' <summary>
''' Fixed add-in metadata. Every value is a hard-coded literal, so a value changes only when this
''' file is edited.
''' </summary>
Friend Module ThisAddIn

#Region "Add-in ID information"
  ''' <summary>
  ''' Name of this AddIn.
  ''' </summary>
  ''' <remarks>The AddIn's root namespace is defined in the Project Properties on the Application tab.</remarks>
  Friend ReadOnly Property Name() As String
    Get
      ' Matches the SolVES_v3 namespace used by the button classes.
      Return "SolVES_v3"
    End Get
  End Property

  ''' <summary>
  ''' Unique ID for this AddIn.
  ''' </summary>
  ''' <remarks>An ID is defined by joining the names of the AddInDesignerObjects with a period separator. This ID must match the ID of the associated .esriAddInDX file.</remarks>
  Friend ReadOnly Property AddInID() As String
    Get
      Return "{6aa68669-6817-4079-87cd-e3e8ec7ccda4}"
    End Get
  End Property

  ''' <summary>
  ''' Company that wrote this AddIn.
  ''' </summary>
  ''' <remarks>Company is specified on the Application tab in the Project Properties.</remarks>
  Friend ReadOnly Property Company() As String
    Get
      Return "VELVATEC/ALNOREN"
    End Get
  End Property

  ''' <summary>
  ''' The version of this AddIn.
  ''' </summary>
  ''' <remarks>The version is specified on the Application tab in the Project Properties.</remarks>
  Friend ReadOnly Property Version() As String
    Get
      Return "3.0"
    End Get
  End Property

  ''' <summary>
  ''' Description this AddIn.
  ''' </summary>
  ''' <remarks>The Description is specified on the Description tab in the Project Properties.</remarks>
  Friend ReadOnly Property Description() As String
    Get
      Return "Type in a description for this Add-in."
    End Get
  End Property

  ''' <summary>
  ''' Author of this AddIn.
  ''' </summary>
  ''' <remarks>Author is specified on the Application tab in the Project Properties.</remarks>
  Friend ReadOnly Property Author() As String
    Get
      Return "addin-author"
    End Get
  End Property

  ''' <summary>
  ''' Date this AddIn was last saved.
  ''' </summary>
  ''' <remarks>The Date is specified on the Description tab in the Project Properties.</remarks>
  Friend ReadOnly Property [Date]() As String
    Get
      Return "7/11/2014"
    End Get
  End Property

  ''' <summary>
  ''' Fixed ID strings for the toolbar buttons, written with underscores. Renaming a button class
  ''' leaves these strings unchanged, so a rename needs a matching edit here.
  ''' </summary>
  Friend Class IDs

    ''' <summary>
    ''' ID of SolVES_v3.SolvesProject button.
    ''' </summary>
    ''' <remarks>A ID is defined by joining the names of the class with a period separator.</remarks>
    Friend Shared ReadOnly Property SolvesProject() As String
      Get
        ' Each ID is the add-in prefix, then the namespace, then the class name, joined by
        ' underscores.
        Return "VELVATEC_SolVES_v3_SolvesProject"
      End Get
    End Property

    ''' <summary>
    ''' ID of SolVES_v3.AnalyzeData button.
    ''' </summary>
    ''' <remarks>A ID is defined by joining the names of the class with a period separator.</remarks>
    Friend Shared ReadOnly Property AnalyzeData() As String
      Get
        Return "VELVATEC_SolVES_v3_AnalyzeData"
      End Get
    End Property

    ''' <summary>
    ''' ID of SolVES_v3.TransferValues button.
    ''' </summary>
    ''' <remarks>A ID is defined by joining the names of the class with a period separator.</remarks>
    Friend Shared ReadOnly Property TransferValues() As String
      Get
        Return "VELVATEC_SolVES_v3_TransferValues"
      End Get
    End Property

    ''' <summary>
    ''' ID of SolVES_v3.ViewResults button.
    ''' </summary>
    ''' <remarks>A ID is defined by joining the names of the class with a period separator.</remarks>
    Friend Shared ReadOnly Property ViewResults() As String
      Get
        Return "VELVATEC_SolVES_v3_ViewResults"
      End Get
    End Property

  End Class
#End Region

End Module
End Namespace
