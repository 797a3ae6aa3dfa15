Imports OSGeo.GDAL
Imports OSGeo.OGR
''' <summary>
''' GDAL set-up: registers GDAL's raster drivers and OGR's vector drivers.
''' </summary>
Public Class GdalConfiguration
    Public Shared Sub ConfigureGdal()
        Gdal.AllRegister()
    End Sub

    Public Shared Sub ConfigureOgr()
        Ogr.RegisterAll()
    End Sub
End Class
