' Stand-in for GDAL's .NET bindings (OSGeo.OSR): the spatial reference that Jalmerel tags its
' points with, made by Debian's libgdal through GDAL's C API.
Namespace OSGeo.OSR

    Public Class SpatialReference
        Friend ReadOnly Handle As IntPtr

        <DllImport(OGR.Capi.GdalLib)> Private Shared Function OSRNewSpatialReference(wkt As String) As IntPtr
        End Function
        <DllImport(OGR.Capi.GdalLib)> Private Shared Function OSRImportFromEPSG(srs As IntPtr, code As Integer) As Integer
        End Function
        <DllImport(OGR.Capi.GdalLib)> Private Shared Sub OSRRelease(srs As IntPtr)
        End Sub

        Public Sub New(wkt As String)
            Handle = OSRNewSpatialReference(wkt)
        End Sub

        Public Function ImportFromEPSG(code As Integer) As Integer
            Return OSRImportFromEPSG(Handle, code)
        End Function

        Protected Overrides Sub Finalize()
            OSRRelease(Handle)
        End Sub
    End Class

End Namespace
