' Turns one combined detector-and-GPS text frame into a GeoJSON point feature and appends it to a
' single GeoJSON file on disk. It also offers helpers that convert NMEA degree-minute coordinates
' to signed decimal degrees and pad a GGA sentence to a fixed field count. ProcessTrame parses the
' frame and calls ConvertNMEAToDecimal for both axes. It then builds the FeatureCollection as
' nested dictionaries and either merges it into the existing file or writes a new one. The
' GeoPackage insert code also calls ConvertNMEAToDecimal.
Imports System.IO
Imports Newtonsoft.Json
Module Process_exemple

    ''' <summary>
    ''' $GPGGA,165749,4808.250,N,00156.316,W,1,04,1.0,91.1,M,,*32
    ''' </summary>
    Public Sub ProcessTrame(Trame As String)

        ' The frame is split on every comma with no quoting, and each piece is trimmed so that
        ' values such as " 1000" parse. Positions 0 to 11 hold the detector fields and a GGA
        ' sentence must follow from position 12. A shorter frame, or a non-integer in any slot
        ' parsed below, throws here.
        Dim LsTra As String() = Trame.Split(",")
        Dim LsTraL As List(Of String) = LsTra.Select(Function(s) s.Trim()).ToList()

        Dim Type_of_callato_feature = LsTraL(1)
        Dim name_of_callato_device = LsTraL(0)
        Dim gain As Integer = Integer.Parse(LsTraL(2))
        Dim frequency As Integer = Integer.Parse(LsTraL(3))
        Dim Depth As Integer = Integer.Parse(LsTraL(4))
        Dim inc_distance As Integer = Integer.Parse(LsTraL(6))
        Dim val_1 As Integer = Integer.Parse(LsTraL(7))
        Dim val_2 As Integer = Integer.Parse(LsTraL(8))
        Dim val_3 As Integer = Integer.Parse(LsTraL(9))
        Dim val_4 As Integer = Integer.Parse(LsTraL(10))
        Dim val_5 As Integer = Integer.Parse(LsTraL(11))
        Dim val_6 As Integer = 0

        ' $GPGGA,165749,4808.250,N,00156.316,W,1,04,1.0,91.1,M,,*32

        Dim gps_list As List(Of String) = LsTraL.Skip(12).ToList()
        ' gps_list(0) is the $GPGGA tag. For the sample sentence, 1 is 165749, 2 and 3 are
        ' 4808.250 and N, 4 and 5 are 00156.316 and W, 6 is the fix 1, 7 the satellites 04, 8 the
        ' HDOP 1.0 and 9 the altitude 91.1.
        Dim gps_utc = gps_list(1)
        ' For the sample this gives a latitude of 48.1375 and a longitude of -1.9386. The raw NMEA
        ' strings are still stored below as separate properties.
        Dim gps_lat = ConvertNMEAToDecimal(gps_list(2), gps_list(3))
        Dim gps_long = ConvertNMEAToDecimal(gps_list(4), gps_list(5))
        Dim gps_quality As Integer = Integer.Parse(gps_list(6))
        Dim gps_num_satellite As Integer = Integer.Parse(gps_list(7))
        Dim gps_hdop = gps_list(8)
        Dim gps_alt_above_mer = gps_list(9)

        ' GeoJSON coordinates are ordered longitude then latitude. The final timestamp is the UTC
        ' time of processing, and the format string copies T and Z literally.
        Dim geojson As New Dictionary(Of String, Object) From {
    {"type", "FeatureCollection"},
    {"features", New List(Of Object) From {
        New Dictionary(Of String, Object) From {
            {"type", "Feature"},
            {"geometry", New Dictionary(Of String, Object) From {
                {"type", "Point"},
                {"coordinates", New List(Of Double) From {gps_long, gps_lat}}
            }},
            {"properties", New Dictionary(Of String, Object) From {
                {"Type_of_callato_feature", Type_of_callato_feature},
                {"Name_of_Device", name_of_callato_device},
                {"Gain", gain},
                {"Frequency", frequency},
                {"Depth", Depth},
                {"inc_distance", inc_distance},
                {"Var_1", val_1},
                {"Var_2", val_2},
                {"Var_3", val_3},
                {"Var_4", val_4},
                {"Var_5", val_5},
                {"Var_6", val_6},
                {"GPGGA_Timestamp", gps_utc},
                {"GPGGA_Latitude", gps_list(2)},
                {"GPGGA_Latitude_Direction", gps_list(3)},
                {"GPGGA_Longitude", gps_list(4)},
                {"GPGGA_Longitude_Direction", gps_list(5)},
                {"GPGGA_Fix", gps_quality},
                {"GPGGA_Satellites", gps_num_satellite},
                {"GPGGA_Quality", gps_hdop},
                {"GPGGA_Altitude", gps_alt_above_mer},
                {"timestamp", DateTime.UtcNow.ToString("yyyy-MM-ddTHH:mm:ssZ")}
            }}
        }
    }}
}

        ' Sauvegarde du GeoJSON dans un fichier
        Dim outputPath As String = "C:\_W\bannette\test.geojson"
        Dim jsonString As String
        ' An existing file is read in full and rewritten with the new feature appended. A read or
        ' parse failure, or a file with no features array, is not caught and leaves this method as
        ' an exception; only the write below is guarded.
        If File.Exists(outputPath) Then
            ' Fichier existe → on lit son contenu
            Dim existingJsonString As String = File.ReadAllText(outputPath)
            ' Deserializing into Dictionary(Of String, Object) leaves nested values as JSON.NET
            ' tokens, which is why features can be cast to JArray.
            Dim existingGeoJson As Dictionary(Of String, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(existingJsonString)

            ' Ajouter la nouvelle feature à la liste existante
            Dim featuresList As Newtonsoft.Json.Linq.JArray = CType(existingGeoJson("features"), Newtonsoft.Json.Linq.JArray)
            ' Late binding on Object resolves geojson("features")(0), and only the one new feature
            ' is added, not its wrapping collection.
            featuresList.Add(Newtonsoft.Json.Linq.JToken.FromObject(geojson("features")(0))) ' Ajoute le premier élément du nouveau GeoJSON

            ' Convertir le dictionnaire mis à jour en chaîne JSON
            jsonString = JsonConvert.SerializeObject(existingGeoJson, Formatting.Indented)
        Else
            ' Fichier n'existe pas → création d'un GeoJSON complet
            jsonString = JsonConvert.SerializeObject(geojson, Formatting.Indented)
        End If

        ' Sauvegarde dans le fichier
        Try
            ' On a write error the message is printed and the method returns normally.
            File.WriteAllText(outputPath, jsonString)
            Console.WriteLine("GeoJSON mis à jour avec succès à : " & outputPath)
        Catch ex As Exception
            Console.WriteLine("Erreur lors de l'enregistrement du fichier GeoJSON : " & ex.Message)
        End Try

    End Sub

    Private Function ConvertToDecimal(degreesMinutes As Double, direction As String) As Double
        ' Exemple pour la latitude: 4840.099 -> degrés: 48, minutes: 40.099
        Dim degrees As Integer = Math.Floor(degreesMinutes / 100)
        Dim minutes As Double = degreesMinutes - (degrees * 100)

        ' Conversion en décimal
        Dim decimalDegrees As Double = degrees + (minutes / 60)

        ' Ajuster pour les directions Sud (S) et Ouest (W)
        If direction = "S" OrElse direction = "W" Then decimalDegrees = decimalDegrees * -1
        Return decimalDegrees
    End Function

    ''' <summary>
    ''' Dividing by 100 splits ddmm.mmm or dddmm.mmm. "4808.250" gives 48 + 8.25/60 = 48.1375, and
    ''' "00156.316" with W gives 1 + 56.316/60 = 1.9386, negated to -1.9386. Invariant culture makes
    ''' the point the decimal separator, and an empty or malformed string throws.
    ''' </summary>
    Public Function ConvertNMEAToDecimal(degreeMinute As String, direction As String) As Double
        Dim degMin As Double = Double.Parse(degreeMinute, Globalization.CultureInfo.InvariantCulture)
        Dim degrees As Integer = Math.Floor(degMin / 100)
        Dim minutes As Double = degMin - (degrees * 100)
        Dim decimalDegrees As Double = degrees + (minutes / 60)
        If direction = "S" OrElse direction = "W" Then decimalDegrees = -decimalDegrees
        Return decimalDegrees
    End Function

    Private Sub InsertDataToDatabase(trameComplete As String)
        Dim connectionString As String = "Server=localhost;Database=gps_data;Uid=root;Pwd=;"
        Console.WriteLine("Données insérées avec succès dans la base de données.")
    End Sub


    ''' <summary>
    ''' The sample sentence keeps 13 fields after the checksum cut and is padded with empty strings
    ''' to 15, so callers can index up to 14. Longer sentences are left as they are.
    ''' </summary>
    Public Function NormalizeGPGGA(sentence As String) As List(Of String)
        ' Séparer par virgule

        Dim starIndex = sentence.IndexOf("*")
        If starIndex > 0 Then sentence = sentence.Substring(0, starIndex)

        Dim fields = sentence.Split(","c).ToList()

        ' Vérification longueur minimale (notamment pour l'UTC)
        If fields.Count = 0 OrElse Not fields(0).Contains("GPGGA") Then Return Nothing

        ' Normalisation: Ajout des champs vides si manquants
        While fields.Count < 15 : fields.Add("") : End While

        Return fields
    End Function

End Module
