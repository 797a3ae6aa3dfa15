' Builds one row for the Detector layer of a GeoPackage from a detector locator frame, a GGA
' sentence and a height value. Both frames become fixed-length string lists, and the GGA latitude
' and longitude are converted to decimal degrees. The values are then appended in the order of the
' gpkg_list_creator column names, which are passed alongside them. gpkg_insert_row_gdal writes
' through the OGR helpers with a Point2d geometry, while gpkg_insert_row_sqlite puts a hand-built
' WKB blob first and calls an SQLite insert helper.
Imports System.IO
Module t_gpkg_det_insert

    Public Sub gpkg_insert_row_sqlite(CheminGpkg As String, trameCom As String, trameGps As String, HCanne As String)

        Dim LsCol As List(Of String) = gpkg_list_creator()

        Dim LsValGetSet As New List(Of List(Of Object))

        Dim LsVal As New List(Of Object)
        Dim x_geoj As String
        Dim y_geoj As String
        Dim geojStr As String
        Dim ptWkb As Byte()

        Dim LsTrameCom As List(Of String) = gps_process_loc_to_list(trameCom)
        Dim LsTrameGps As List(Of String) = gps_process_nmea_to_list(trameGps)

        ' LsTrameGps has no $GPGGA tag, so entries 1 and 2 are latitude and its hemisphere and 3
        ' and 4 are longitude and its hemisphere. Assigning the Double to a String formats it in
        ' the current culture, e.g. with a comma under French settings, which is why geojStr swaps
        ' commas for points.
        x_geoj = Process_exemple.ConvertNMEAToDecimal(LsTrameGps(3), LsTrameGps(4))
        y_geoj = Process_exemple.ConvertNMEAToDecimal(LsTrameGps(1), LsTrameGps(2))
        geojStr = Replace("POINT( " & x_geoj & " " & y_geoj & " )", ",", ".")

        ' The String arguments are converted back to Double in the same culture they were written
        ' in.
        ptWkb = CreateGpkgPointWkb(x_geoj, y_geoj)

        LsVal.Add(ptWkb)
        LsVal.AddRange(LsTrameCom)
        LsVal.AddRange(LsTrameGps)
        LsVal.Add(y_geoj)
        LsVal.Add(x_geoj)
        LsVal.Add(HCanne)
        LsVal.Add(Date.Now.ToString("yyyy-MM-dd HH:mm:ss.fff"))
        LsValGetSet.Add(LsVal)

        Slite_Insert_FromLList_P(CheminGpkg, "Detector", LsCol, LsValGetSet, False, "INSERT", 0, Nothing, Nothing)

        Debug.Print("")

    End Sub

    ''' <summary>
    ''' Runs the OGR insert with sample frames and a height of "200".
    ''' </summary>
    Sub gpkg_test(cheminGpkg)
        Dim trameCom = "LOG, LOC, 1000, 640, 19244, 3, 2, 4, 104, 0"
        Dim TrameGps = "$GPGGA,165749,4808.250,N,00156.316,W,1,04,1.0,91.1,M,,*32"
        gpkg_insert_row_gdal(cheminGpkg, trameCom, TrameGps, "200")
    End Sub
    ''' <param name="trameCom">
    ''' @LOG, LOC, 1000, 640, 19244, 3, 2, 4, 104, 0*XX@
    ''' XX = Checksum LRC (NMEA 4.10) : Checksum Calculator for NMEA 0183 or 4.x Sentence 
    ''' '1000','640','19244','3','2','4','104','0',
    ''' </param>
    Public Sub gpkg_insert_row_gdal(cheminGpkg As String, trameCom As String, trameGps As String, HCanne As String)
        ' Values must follow gpkg_list_creator order exactly: 12 locator fields, 14 GGA fields,
        ' decimal lat, decimal long, height, timestamp, 30 in all.
        Dim LsCol As List(Of String) = gpkg_list_creator()
        Dim LsVal As New List(Of Object)
        Dim x_geoj As String
        Dim y_geoj As String
        Dim LsTrameCom As List(Of String) = gps_process_loc_to_list(trameCom)
        Dim LsTrameGps As List(Of String) = gps_process_nmea_to_list(trameGps)
        ' x is the longitude and y the latitude, about -1.9386 and 48.1375 for the sample
        ' sentence. CDbl below reads them back in the culture that formatted them.
        x_geoj = Process_exemple.ConvertNMEAToDecimal(LsTrameGps(3), LsTrameGps(4))
        y_geoj = Process_exemple.ConvertNMEAToDecimal(LsTrameGps(1), LsTrameGps(2))
        Dim Point As New Point2d With {
            .X = CDbl(x_geoj),       ' valeur X
            .Y = CDbl(y_geoj)        ' valeur Y
        }
        LsVal.AddRange(LsTrameCom)
        LsVal.AddRange(LsTrameGps)
        LsVal.Add(y_geoj)
        LsVal.Add(x_geoj)
        LsVal.Add(HCanne) ' gps_height_canne
        LsVal.Add(Date.Now.ToString("yyyy-MM-dd HH:mm:ss.fff")) ' gps_timestamp_local
        OSGeo_add_point_feature_fromList(cheminGpkg, "Detector", LsCol, LsVal, Point)

        Debug.Print(Point.X)
        Debug.Print(Point.Y)
    End Sub

    ''' <summary>
    ''' The first element ($GPGGA) and the last one, which carries the '*' checksum, are dropped,
    ''' and the list is padded up to 14 entries. The sample splits into 13 pieces, keeps 11 and
    ''' gains 3. Longer lists are not cut, so extra fields would shift every later value off its
    ''' column.
    ''' </summary>
    Public Function gps_process_nmea_to_list(GpsTrame As String) As List(Of String)
        Dim LsGpsTrame As List(Of String) = GpsTrame.Split(",").ToList
        LsGpsTrame.RemoveAt(0)                  '   supp: get NMEA 
        LsGpsTrame.RemoveAt(LsGpsTrame.Count - 1) '   supp: *32 -> dernier element
        For i As Integer = LsGpsTrame.Count To 13
            LsGpsTrame.Add("")
        Next
        Return LsGpsTrame
    End Function

    ''' <summary>
    ''' The list is padded to 12 entries, and pieces keep their leading spaces. The 10-field sample
    ''' gets empty strings for det_var_5 and det_var_6.
    ''' </summary>
    Public Function gps_process_loc_to_list(ComTrame As String) As List(Of String)
        Dim LscomTrame As List(Of String) = ComTrame.Split(",").ToList
        For i As Integer = LscomTrame.Count To 11
            LscomTrame.Add("")
        Next
        Return LscomTrame
    End Function


    ''' <summary>
    ''' This order is the contract: value lists built here must match these 30 names index for
    ''' index. OsGeo_Serialize_List_of_val also expects the layer's fields in this same order.
    ''' </summary>
    Function gpkg_list_creator() As List(Of String)
        Dim LsCol As New List(Of String)
        LsCol.Add("det_type")
        LsCol.Add("det_name_of_device")
        LsCol.Add("det_gain")
        LsCol.Add("det_frequency")
        LsCol.Add("det_depth")
        LsCol.Add("det_inc_distance")
        LsCol.Add("det_var_1")
        LsCol.Add("det_var_2")
        LsCol.Add("det_var_3")
        LsCol.Add("det_var_4")
        LsCol.Add("det_var_5")
        LsCol.Add("det_var_6")
        LsCol.Add("gps_utc")
        LsCol.Add("gps_lat")
        LsCol.Add("gps_lat_dir")
        LsCol.Add("gps_long")
        LsCol.Add("gps_long_dir")
        LsCol.Add("gps_qality")
        LsCol.Add("gps_number_sat")
        LsCol.Add("gps_hdop")
        LsCol.Add("gps_alt_geoide")
        LsCol.Add("gps_alt_unit")
        LsCol.Add("gps_alt_sep_geoide")
        LsCol.Add("gps_alt_sep_geoide_unit")
        LsCol.Add("gps_age")
        LsCol.Add("gps_dgps_id")
        LsCol.Add("gps_lat_dec")
        LsCol.Add("gps_long_dec")
        LsCol.Add("gps_height_canne")
        LsCol.Add("gps_timestamp_local")
        Return LsCol
    End Function
    ''' <summary>
    ''' Writes 21 bytes of WKB: a byte-order flag of 1 for little-endian, which is what BinaryWriter
    ''' produces, the point type as a 32-bit unsigned integer, then X and Y as 8-byte doubles.
    ''' ToArray still works after the writer has closed the stream.
    ''' </summary>
    Public Function CreateGpkgPointWkb(lon As Double, lat As Double) As Byte()
        Using ms As New MemoryStream()
            Using bw As New BinaryWriter(ms)
                bw.Write(CByte(1))
                bw.Write(CUInt(OSGeo.OGR.wkbGeometryType.wkbPoint))
                bw.Write(lon)              ' X = longitude
                bw.Write(lat)              ' Y = latitude
            End Using
            Return ms.ToArray()
        End Using
    End Function
    Public Structure Point2d
        Public X As Double
        Public Y As Double
    End Structure

End Module
