' Stand-in for GDAL's .NET bindings (OSGeo.GDAL): the raster drivers' registration, through
' Debian's libgdal.
Namespace OSGeo.GDAL

    Public Class Gdal
        <DllImport(OGR.Capi.GdalLib)> Private Shared Sub GDALAllRegister()
        End Sub

        Public Shared Sub AllRegister()
            GDALAllRegister()
        End Sub
    End Class

End Namespace
