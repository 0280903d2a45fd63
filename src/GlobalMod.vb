' Holds program-wide state shared through Friend fields. The new-project form sets HomeDir,
' ProjName, locBnd and valMapBack, while map elements, group layers, geodatabase paths and
' null-model results are also kept here.
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Module GlobalMod

    'Workspace objects to be used anywhere

    Friend HomeDir As String = Nothing
    ''' <summary>
    ''' Set by the new-project form only after both of its text boxes are filled; the form then
    ''' creates Results and Scratch folders named by it under HomeDir.
    ''' </summary>
    Friend ProjName As String
    Friend threshFeat As Boolean = True
    Friend subGrp As String = Nothing
    Friend socValType As String = Nothing
    Friend SAName As String = Nothing
    Friend SAFCName As String = Nothing
    Friend m_application As IApplication
    Friend pSVMap As IMap
    Friend pGDBWorkspace, pResWorkspace As IFeatureWorkspace
    Friend valCompTp As String = Nothing
    Friend typeTog As String = Nothing
    Friend vtText As String
    Friend pTVTElement As IElement
    Friend pTSGElement As IElement
    Friend pLegendElement As IElement
    Friend pDGElement As IDataGraphTElement
    Friend layCheck() As Boolean = Nothing
    Friend layName() As String = Nothing
    Friend strType() As String = Nothing
    ''' <summary>
    ''' Each group layer is created once, when the module is first used.
    ''' </summary>
    Friend boundGrp As IGroupLayer = New GroupLayer
    Friend pointGrp As IGroupLayer = New GroupLayer
    Friend valSurfGrp As IGroupLayer = New GroupLayer
    Friend environGrp As IGroupLayer = New GroupLayer
    Friend backGrp As IGroupLayer = New GroupLayer
    ''' <summary>
    ''' Taken from the form's combo box text, so it can be the empty string from the blank entry
    ''' added to the list.
    ''' </summary>
    Friend locBnd As String = Nothing
    Friend valMapBack As String
    Friend resGDBName As String
    Friend resultsGDB As String
    Friend scratchGDB As String
    Friend solvesGDB As String
    Friend logFile As String = Nothing
    Friend logDir As String = Nothing
    Friend maxentData As String

    'Array of strings that store the null model results
    Friend NNRatio() As String = Nothing
    Friend NNCnt() As String = Nothing
    Friend NNName() As String = Nothing
    Friend NNZScore() As String = Nothing

    'Map scale
    Friend SvmapScale As Double = 3000000

End Module
