''' <summary>
''' Checks the Detector insert end to end on a copy of the project template. The sample locator
''' frame and GGA sentence, written through OGR, must come back as typed columns and as a point with
''' srs_id 4326, and again under an English culture. Smaller tests check the WKB point bytes, the
''' degree-minute conversion and its signs, the splitting and padding of both frames, and how a text
''' value is turned into a value of an OGR field type.
''' </summary>
Public Class DetectionTests

    <Fact>
    Sub UneTrameCallatoEtUneGgaDeviennentUnPointDuDetector()
        Dim gpkg = CopieModele()
        t_gpkg_det_insert.gpkg_test(gpkg)

        Dim detection = Assert.Single(LireDetections(gpkg))
        Assert.Equal("LOG", detection("det_type"))
        ' The gain arrives as " 1000", leading space included, and reads back as a 64-bit integer,
        ' so the text was converted to the column's integer type before writing.
        Assert.Equal(1000L, detection("det_gain"))
        Assert.Equal("165749", detection("gps_utc"))
        Assert.Equal(48.1375, CDbl(detection("gps_lat_dec")), 4)
        Assert.Equal(-1.9386, CDbl(detection("gps_long_dec")), 4)
        Assert.Equal(200L, detection("gps_height_canne"))
        ' gps_timestamp_local is the local clock at insert time, so it must fall within the last
        ' minute.
        Assert.InRange(CDate(detection("gps_timestamp_local")), Now.AddMinutes(-1), Now)
        Dim point = LirePoint(detection("geom"))
        ' LirePoint gives srs_id, X, then Y; X must be the longitude, -1.9386, which shows the
        ' axes were not swapped.
        Assert.Equal({4326, -1.9386, 48.1375}, point.Select(Function(v) Math.Round(v, 4)))

        ' Where the decimal separator is a dot, as in English.
        Dim culture = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
        Try
            t_gpkg_det_insert.gpkg_test(gpkg)
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
        ' The second insert adds a second row, which is read at index 1.
        detection = LireDetections(gpkg)(1)
        Assert.Equal({91.1, 48.1375, -1.9386}, {"gps_alt_geoide", "gps_lat_dec", "gps_long_dec"}.Select(Function(c) Math.Round(CDbl(detection(c)), 4)))
    End Sub

    <Fact>
    Sub CreateGpkgPointWkb_EcritUnPointWkb()
        Dim wkb = t_gpkg_det_insert.CreateGpkgPointWkb(-1.9386, 48.1375)
        Assert.Equal(21, wkb.Length)
        ' The byte and the uint are widened to Double so that all four values fit in one array; X
        ' starts at offset 5 and Y at offset 13.
        Assert.Equal({1.0, 1.0, -1.9386, 48.1375}, {wkb(0), BitConverter.ToUInt32(wkb, 1), BitConverter.ToDouble(wkb, 5), BitConverter.ToDouble(wkb, 13)})
    End Sub

    <Fact>
    Sub ConvertNMEAToDecimal_LeSudEtLOuestSontNegatifs()
        ' 4808.250 is 48 + 8.250/60 = 48.1375, and 00156.316 is 1 + 56.316/60 = 1.9386 to four
        ' places.
        Assert.Equal(48.1375, Process_exemple.ConvertNMEAToDecimal("4808.250", "N"), 4)
        Assert.Equal(-48.1375, Process_exemple.ConvertNMEAToDecimal("4808.250", "S"), 4)
        Assert.Equal(1.9386, Process_exemple.ConvertNMEAToDecimal("00156.316", "E"), 4)
        Assert.Equal(-1.9386, Process_exemple.ConvertNMEAToDecimal("00156.316", "W"), 4)
    End Sub

    <Fact>
    Sub LesTramesSontDecoupeesEtCompletees()
        Dim gga = t_gpkg_det_insert.gps_process_nmea_to_list("$GPGGA,165749,4808.250,N,00156.316,W,1,04,1.0,91.1,M,,*32")
        ' The blank just after "M" comes from the ",," in the sentence; the other three blanks are
        ' padding.
        Assert.Equal({"165749", "4808.250", "N", "00156.316", "W", "1", "04", "1.0", "91.1", "M", "", "", "", ""}, gga)

        Dim loc = t_gpkg_det_insert.gps_process_loc_to_list("LOG, LOC, 1000")
        Assert.Equal({"LOG", " LOC", " 1000", "", "", "", "", "", "", "", "", ""}, loc)
    End Sub

    <Fact>
    Sub Osgeo_Serialize_val_SuitLeTypeDuChamp()
        Assert.Equal("LOG", t_osgeo.Osgeo_Serialize_val("OFTString", "LOG"))
        ' An integer field takes " 1000" despite its space, an empty integer gives 0, and text
        ' that is not a number, or a field type with no case, gives Nothing.
        Assert.Equal(1000, t_osgeo.Osgeo_Serialize_val("OFTInteger", " 1000"))
        Assert.Equal(0, t_osgeo.Osgeo_Serialize_val("OFTInteger64", ""))
        Assert.Equal(91.1, t_osgeo.Osgeo_Serialize_val("OFTReal", "91.1"))
        Assert.Null(t_osgeo.Osgeo_Serialize_val("OFTReal", "M"))
        Assert.Null(t_osgeo.Osgeo_Serialize_val("OFTBinary", "LOG"))
    End Sub
End Class
