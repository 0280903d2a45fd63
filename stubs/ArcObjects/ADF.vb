' Stand-in for ArcObjects ESRI.ArcGIS.ADF.CATIDs: the component category classes that COM
' registration uses. Nothing is registered here; the namespace exists for the files that import it.
' And for ESRI.ArcGIS.ADF.ComReleaser (ESRI.ArcGIS.ADF.Connection.Local.dll), which releases a COM
' object, such as a cursor, at once.

Namespace ESRI.ArcGIS.ADF.CATIDs

    ''' <summary>The ArcMap commands category. Registration is a no-op without COM.</summary>
    Public NotInheritable Class MxCommands
        Private Sub New()
        End Sub

        Public Shared Sub Register(ByVal regKey As String)
        End Sub

        Public Shared Sub Unregister(ByVal regKey As String)
        End Sub
    End Class

End Namespace

Namespace ESRI.ArcGIS.ADF

    Public NotInheritable Class ComReleaser
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Releases the object's COM wrapper, so the object goes at once and not at a later garbage
        ''' collection. The stand-in's own objects are plain .NET objects that hold no COM reference
        ''' and no lock: for them there is nothing to release.
        ''' </summary>
        Public Shared Sub ReleaseCOMObject(ByVal o As Object)
            If o IsNot Nothing AndAlso Runtime.InteropServices.Marshal.IsComObject(o) Then Runtime.InteropServices.Marshal.FinalReleaseComObject(o)
        End Sub
    End Class

End Namespace
