Imports ESRI.ArcGIS.Framework

Namespace My.Internal
''' <summary>
''' An object used to retrieve the instance of the add-in on startup. It is also responsible for registering add-in automation objects.
''' </summary>
  <ESRI.ArcGIS.Desktop.AddIns.StartupObjectAttribute()> _
  <System.Diagnostics.DebuggerNonUserCode()> _
Public Class AddInStartupObject
  Inherits ESRI.ArcGIS.Desktop.AddIns.AddInEntryPoint

#Region "Add-in registration"
  Private m_addinHooks As System.Collections.Generic.List(Of Object)
  
  ''' <summary>
  ''' Registers this instance to receive callbacks.
  ''' </summary>
  ''' <param name="hook">The hook object that references the ArcGIS framework</param>
  ''' <returns>True if this instance was successfully initialized</returns>
  ''' <remarks>If you need to handle other callbacks, you can add your own listener methods to receive them.</remarks>
  <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> Protected Overrides Function Initialize(ByVal hook As Object) As Boolean
    ' The first instance to initialize becomes the shared manager and returns True. Later
    ' instances add their hook to the manager's list and return False.
    If _sAddInHostManager Is Nothing Then
      _sAddInHostManager = Me
      m_addinHooks = New System.Collections.Generic.List(Of Object)

      Me.m_addinHooks.Add(hook)
      Return True
    Else
      ' A hook that is already listed is not added a second time.
      If Not _sAddInHostManager.m_addinHooks.Contains(hook) Then
        _sAddInHostManager.m_addinHooks.Add(hook)
      End If
      Return False
    End If
  End Function

  ''' <summary>
  ''' Shuts down the instance of this add-in. 
  ''' </summary>
  ''' <remarks>You can use this method to deallocate this instance of the add-in to release any resources. You could also listen to other callbacks and deallocate resources specific to each callback as needed.</remarks>
  <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> Protected Overrides Sub Shutdown()
    ' After shutdown GetHook returns Nothing until another instance initializes.
    _sAddInHostManager = Nothing

    m_addinHooks = Nothing
  End Sub
#End Region

  ''' <summary>
  ''' Shared, so every lookup goes through the one instance that initialized first.
  ''' </summary>
  Private Shared _sAddInHostManager As AddInStartupObject

  ''' <summary>
  ''' A method for retrieving a reference to a requested hook object (such as ArcMap, ArcCatalog, ArcFlashCatalog, ArcGlobe or ArcScene).
  ''' </summary>
  ''' <typeparam name="T">The type of application to retrieve. For example, ESRI.ArcGIS.ArcMapUI.IMxApplication</typeparam>
  ''' <returns>The application if it is found</returns>
  <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> Friend Shared Function GetHook(Of T As Class)() As T
    ' Returns the first registered hook of type T, in the order hooks were added. Returns Nothing
    ' before Initialize, after Shutdown, or when no hook matches.
    If _sAddInHostManager IsNot Nothing Then
      For Each o As Object In _sAddInHostManager.m_addinHooks
        If TypeOf o Is T Then
          Return CType(o, T)
        End If
      Next
    End If
    Return Nothing
  End Function

  ''' <summary>
  ''' You can retrieve the add-in object in your code with this instance.
  ''' </summary>
  Public Shared Function GetThis() As AddInStartupObject
    Return _sAddInHostManager
  End Function
End Class
End Namespace
