' Wraps the GDAL/OGR bindings to add one point feature to a named layer of a GeoPackage.
' OSGeo_Open_Layer registers the drivers and opens the file for update.
' OSGeo_add_point_feature_fromList converts each value to its field's type via
' OsGeo_Serialize_List_of_val, sets the fields by name, attaches a WGS 84 point and creates the
' feature.
Imports OSGeo.OGR
Imports OSGeo.OSR
Module t_osgeo

    Sub InitOgr()
        Jalmerel.GdalConfiguration.ConfigureGdal()
        Jalmerel.GdalConfiguration.ConfigureOgr()
        Ogr.RegisterAll()
    End Sub

    ''' <summary>
    ''' The data source is handed back through datasource, for the caller to dispose when done.
    ''' </summary>
    Function OSGeo_Open_Layer(gpkgPath As String, GpkgTable As String, Optional ByRef datasource As DataSource = Nothing) As Layer
        InitOgr()
        ' Update mode is needed because callers create features on the returned layer. When the
        ' file opens but the layer is missing, Nothing is returned while datasource stays open.
        datasource = Ogr.Open(gpkgPath, 1)
        '1 = Readwrite
        ' Vérification si le DataSource est null (le fichier n'existe pas)
        If datasource Is Nothing Then Return Nothing

        Dim layer As Layer = datasource.GetLayerByName(GpkgTable)
        ' Vérification si la couche existe
        If layer Is Nothing Then Return Nothing Else Return layer
    End Function

    Public Sub OSGeo_add_point_feature_fromList(GpkgFichier As String, GpkgTable As String, LsCol As List(Of String), lsVal As List(Of Object), pnt As Point2d)
        Dim datasource As DataSource = Nothing
        Dim layer As Layer = OSGeo_Open_Layer(GpkgFichier, GpkgTable, datasource)
        If layer Is Nothing Then Throw New Exception("Couche " & GpkgTable & " absente de " & GpkgFichier)
        Dim layerDefn = layer.GetLayerDefn() ' Définition des attributs de la couche
        Dim feature As New Feature(layerDefn) ' Créer une nouvelle feature en utilisant la définition
        ' Values are set by column name, but their conversion type is picked by position, so LsCol
        ' must follow the layer's field order.
        Dim lsColVal As List(Of List(Of Object)) = OsGeo_Serialize_List_of_val(LsCol, lsVal, layer)

        For Each ls As List(Of Object) In lsColVal
            feature.SetField(ls(0).ToString, ls(1))
        Next

        Dim geometry As New Geometry(wkbGeometryType.wkbPoint)
        Dim spatialRef As New SpatialReference("")
        ' EPSG 4326 is WGS 84, with X taken as longitude and Y as latitude.
        spatialRef.ImportFromEPSG(4326)
        geometry.AssignSpatialReference(spatialRef)
        geometry.AddPoint_2D(pnt.X, pnt.Y)
        feature.SetGeometry(geometry)
        ' CreateFeature returns 0 on success. The data source is closed before the result is
        ' checked, so a failure is reported only after the file is released.
        Dim res As Integer = layer.CreateFeature(feature)
        ' Closing the data source writes the changes and releases the file.
        datasource.Dispose()
        If res <> 0 Then
            Throw New Exception("Erreur insertion feature Detector")
        End If
        feature.Dispose()
    End Sub

    Function osgeo_get_col_type(gpkglayer As Layer) As List(Of List(Of String))
        Dim LscoTypCol As New List(Of List(Of String))

        Dim layerDefn As FeatureDefn = gpkglayer.GetLayerDefn()
        For i = 0 To layerDefn.GetFieldCount - 1
            Dim Ls As New List(Of String)
            Dim field As FieldDefn = layerDefn.GetFieldDefn(i)
            Ls.Add(field.GetName)
            Ls.Add(field.GetFieldType.ToString)
            LscoTypCol.Add(Ls)
        Next
        Return LscoTypCol
    End Function

    ''' <summary>
    ''' listVal is read at each column's index, so it needs at least as many entries as listcol.
    ''' </summary>
    Function OsGeo_Serialize_List_of_val(listcol As List(Of String), listVal As List(Of Object), gpkgLayer As Layer) As List(Of List(Of Object))

        Dim LscoTypCol As List(Of List(Of String)) = osgeo_get_col_type(gpkgLayer)
        Dim LstLsColValSerialyz As New List(Of List(Of Object))

        Dim iter = 0
        For Each colname As String In listcol
            Dim lsColVal As New List(Of Object)
            lsColVal.Add(colname)
            lsColVal.Add(Osgeo_Serialize_val(LscoTypCol(iter)(1), listVal(iter)))
            LstLsColValSerialyz.Add(lsColVal)
            iter += 1
        Next
        Return LstLsColValSerialyz
    End Function
    ''' <summary>
    ''' The match is on the lower-cased OGR type name, so OFTInteger64 also counts as integer and
    ''' date-time fields as date. Empty integers become 0. A conversion error returns "" for strings
    ''' and Nothing otherwise, as does any unmatched type; a real field given "" is one such error.
    ''' </summary>
    Function Osgeo_Serialize_val(Coltype As String, Val As Object) As Object
        Try
            If Coltype.ToLower.Contains("string") Then Return Val.ToString
            If Coltype.ToLower.Contains("integer") Then If Not Val = "" Then Return CInt(Val) Else Return 0
            ' CDbl uses the current culture, so "." is turned into its decimal separator first, e.g.
            ' "91.1" becomes "91,1" in French.
            If Coltype.ToLower.Contains("real") Then Return CDbl(Replace(Val, ".", Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator))
            If Coltype.ToLower.Contains("date") Then Return Val.ToString
        Catch ex As Exception
            If Coltype.ToLower.Contains("string") Then Return ""
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Returns Nothing when the layer has no field of that name.
    ''' </summary>
    Function GetFieldTypeByName(layer As Layer, fieldName As String) As String
        Dim layerDefn As FeatureDefn = layer.GetLayerDefn()
        Dim fieldIndex As Integer = layerDefn.GetFieldIndex(fieldName)
        If fieldIndex < 0 Then Return Nothing

        Dim field As FieldDefn = layerDefn.GetFieldDefn(fieldIndex)
        Return field.GetFieldType.ToString
    End Function

    Function osgeo_serialyse_values(lslistCOl As List(Of String), lsistVal As List(Of Object))

    End Function


End Module
