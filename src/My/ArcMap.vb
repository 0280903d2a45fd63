Option Strict On
Option Explicit On
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI

Namespace My
''' <summary>
''' Exposes the members that can be accessed off My.ArcMap. 
''' </summary>
Friend Module ArcMap

  ''' <summary>
  ''' Caches the host application after the first successful lookup.
  ''' </summary>
  Private s_app As IApplication
  ''' <summary>
  ''' Returns the ArcMap Application object. 
  ''' </summary>
  Public ReadOnly Property Application() As IApplication
    Get
      ' A lookup that finds no hook leaves the field Nothing, so later calls try again.
      If s_app Is Nothing Then
        ' TryCast returns Nothing when the registered hook does not implement IApplication.
        s_app = TryCast(My.Internal.AddInStartupObject.GetHook(Of IMxApplication)(), IApplication)
      End If
      Return s_app
    End Get
  End Property

  ''' <summary>
  ''' Returns the ArcMap mxdocument, shortcut to Application.Document. Will return nothing if ArcMap is still starting up or has no document loaded. 
  ''' </summary>
  Public ReadOnly Property Document() As IMxDocument
    Get
      Return If(Application IsNot Nothing, TryCast(Application.Document, IMxDocument), Nothing)
    End Get
  End Property

  ''' <summary>
  ''' Returns the ArcMap Application object. This is the same as the Application property but returns an IMxApplication which can be useful in some cases. 
  ''' </summary>
  Public ReadOnly Property ThisApplication() As IMxApplication
    Get
      ' Same object as Application, cast to another interface. Nothing if Application is Nothing.
      Return TryCast(Application, IMxApplication)
    End Get
  End Property

  ''' <summary>
  ''' Returns the ArcMap Dockable Window Manager. 
  ''' </summary>
  Public ReadOnly Property DockableWindowManager() As IDockableWindowManager
    Get
      Return TryCast(Application, IDockableWindowManager)
    End Get
  End Property

  Private s_docEvent As ESRI.ArcGIS.ArcMapUI.IDocumentEvents_Event
  ''' <summary>
  ''' Returns events that are raised by the ArcMap Document. Will return nothing if ArcMap is shutting down. 
  ''' </summary>
  Public ReadOnly Property Events() As ESRI.ArcGIS.ArcMapUI.IDocumentEvents_Event
    Get
      ' Read again on every access rather than cached, so it follows whichever document is open.
      ' The field keeps only the last value returned.
      s_docEvent = If(Document IsNot Nothing, TryCast(Document, ESRI.ArcGIS.ArcMapUI.IDocumentEvents_Event), Nothing)
      Return s_docEvent
    End Get
  End Property

End Module
End Namespace
