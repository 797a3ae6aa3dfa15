Imports System.Data
Imports System.Data.SQLite

Module MesSqlite
    Public Structure FieldCar
        Public Name, Type As String
        Public Size As String
    End Structure

    ''' <summary>
    '''  ajout du Path a l'environnement pour charger a la lumiere spatialite
    ''' </summary>
    Public Sub AjoutPath()
        Dim variableEnvironnement As String = Environment.GetEnvironmentVariable("PATH", EnvironmentVariableTarget.Process)
        ' Any PATH entry containing "spatialite" skips the append, so repeated calls add the
        ' folder only once. The change applies to this process only.
        If Not variableEnvironnement.Contains("spatialite") Then
            ' This must run before mod_spatialite is loaded so the loader can find the library in
            ' this folder.
            Dim nouvelleValeur As String = variableEnvironnement & ";C:\Wellevio\_detc\_spatialite"
            Environment.SetEnvironmentVariable("PATH", nouvelleValeur, EnvironmentVariableTarget.Process)
        End If
    End Sub

    ''' <summary>
    '''  fonction de test de connection a la base 
    ''' </summary>
    ''' <param name="Mabase"></param>
    ''' <returns></returns>
    Public Function Sqlite_test_connection(Mabase As String) As Boolean
        Try
            Using Connection As New SQLite.SQLiteConnection()
                Connection.ConnectionString = "DataSource=" & Mabase & ";"
                ' With System.Data.SQLite, Open creates an empty database when the file does not
                ' exist, so True only means the file could be opened or created.
                Connection.Open()
            End Using
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    '''  function de verification si la table existe 
    ''' </summary>
    ''' <param name="Mabase"></param>
    ''' <param name="Matable"></param>
    ''' <returns></returns>
    Public Function Sqlite_IsTable_Exists(Mabase As String, Matable As String) As Boolean
        Dim tableExists As Boolean = False
        Try
            Using connection As New SQLite.SQLiteConnection()
                connection.ConnectionString = "DataSource=" & Mabase & ";"
                connection.Open()
                ' Only entries of type 'table' are counted; views and indexes are not. The name
                ' comparison is case-sensitive.
                Dim query As String = "SELECT COUNT(*) FROM sqlite_master WHERE type='table' AND name=@name;"
                Using command As New SQLite.SQLiteCommand(query, connection)
                    command.Parameters.AddWithValue("@name", Matable)
                    Using reader As SQLite.SQLiteDataReader = command.ExecuteReader()
                        If reader.Read() Then
                            tableExists = CLng(reader(0)) > 0
                        Else
                            tableExists = False
                        End If
                    End Using
                End Using
            End Using
            Return tableExists
        Catch Ex As Exception
            ' Any error, an unreadable file included, is reported the same way as a missing table.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' 
    '''  recupere une table sur la base en un tableau 
    ''' 
    ''' </summary>
    ''' <param name="Base"></param>
    ''' <param name="Table"></param>
    ''' <returns></returns>
    Function SqliteTableToTableau(ByVal Base, Table)
        Dim MaConnection As New SQLiteConnection
        Dim Tableau(,) 'As Object
        Try
            'creer un commands
            MaConnection.ConnectionString = "DataSource=" & Base & ";"
            MaConnection.Open()
            'récupérer les données dans une table
            Dim Madt As New DataTable
            Dim Monrequete As String

            ' The table name is concatenated into the SQL because identifiers cannot be bound as
            ' parameters.
            Monrequete = "SELECT * FROM " & Table
            Dim MaDataAdapter As New SQLiteDataAdapter(Monrequete, MaConnection)

            'remplir le table avec  les enregistrements
            MaDataAdapter.Fill(Madt)
            'transfert du contenu d la table dans le tableau
            ReDim Preserve Tableau(Madt.Columns.Count - 1, Madt.Rows.Count)

            For J = 0 To Madt.Columns.Count - 1
                Tableau(J, 0) = Madt.Columns(J).ColumnName
            Next
            Dim N As Integer = 1
            For Each LigneMadt As DataRow In Madt.Rows
                ' UBound without a dimension gives the upper bound of the first dimension, which
                ' is the last column index.
                For J As Integer = 0 To UBound(Tableau)
                    Tableau(J, N) = LigneMadt.ItemArray(J)
                Next
                N += 1
            Next
        Catch ex As Exception
            Debug.Print(ex.ToString)
        End Try
        ' On an error the array is returned as filled so far, or Nothing if the error came before
        ' the ReDim.
        SqliteTableToTableau = Tableau
        'fermer la table 
        MaConnection.Close()
    End Function

    ''' <summary>
    ''' recuperation d'une liste de records d'une table
    ''' </summary>
    ''' <param name="Base"></param>
    ''' <param name="table"></param>
    ''' <returns>liste de  liste de informations</returns>
    Function Slite_GetRecord_LLString(Base As String, table As String, OptionCOl As Integer, ListFieldSelect As List(Of String), ListCondFIeld As List(Of String), ListCondValues As List(Of String), listOperateur As List(Of String)) As List(Of List(Of String))
        Dim BaseConn As New SQLiteConnection
        Dim sqlcmd As New SQLiteCommand
        Dim geoOpt As Boolean = False
        Dim ListOfValues As New List(Of List(Of String))

        Try

            BaseConn.ConnectionString = "DataSource=" & Base & ";"
            BaseConn.Open()
            Dim Madt As New DataTable
            Dim madt2 As New DataTable
            'Creation de  la requete
            Dim sql As String = Slite_QueryString_Builder(table, ListFieldSelect, ListCondFIeld, ListCondValues, listOperateur)
            Dim MaDataAdapter As New SQLiteDataAdapter(sql, BaseConn)
            'remplir le table avec  les enregistrements
            MaDataAdapter.Fill(Madt)

            ' 10000 matches no column index, so no column is replaced by WKT unless geom is found.
            Dim geoind As Integer = 10000
            If OptionCOl = 1 Then

                ' recherche ici 
                Dim ListOfname As New List(Of String)
                Dim ind As Integer = 0
                ' geoind is the position of "geom" in ListFieldSelect, which equals its column
                ' index in Madt because the builder emits the fields in that order.
                For Each item In ListFieldSelect
                    ListOfname.Add(item)
                    If item = "geom" Then
                        geoind = ind
                        geoOpt = True
                    End If
                    ind += 1
                Next

                ListOfValues.Add(ListOfname)
            End If
            ' pour creer la requete qui extrait la geometrie du point 
            Dim ListOfGeom As New List(Of String)
            If geoOpt Then
                ' The WKT values are paired with Madt rows by position N, so they are read with the
                ' same conditions.
                Dim sqlgeo As String = Slite_QueryString_Builder(table, New List(Of String) From {"geom"}, ListCondFIeld, ListCondValues, listOperateur)
                Dim MaDataAdapter2 As New SQLiteDataAdapter(sqlgeo, BaseConn)
                'remplir le table avec  les enregistrements
                MaDataAdapter2.Fill(madt2)
                Debug.Print("")
                For Each Row As DataRow In madt2.Rows
                    ListOfGeom.Add(Row.ItemArray(0))
                Next
                Debug.Print("")
            End If

            Dim N As Integer = 0
            For Each Row As DataRow In Madt.Rows
                Dim ListOfValue As New List(Of String)
                For K As Integer = 0 To Madt.Columns.Count - 1
                    If K = geoind Then
                        ListOfValue.Add(ListOfGeom(N))
                    Else
                        ListOfValue.Add(Row.ItemArray(K).ToString)
                    End If

                Next
                ListOfValues.Add(ListOfValue)
                N = N + 1
            Next
            Debug.Print("")
        Catch ex As Exception
            ' On an error, the rows collected so far are returned.
            BaseConn.Close()
        End Try

        BaseConn.Close()
        Return ListOfValues

    End Function

    ' cherche si la table existe 
    '   si table existe recuperer les noms de colonnes 
    '   creer la requete
    '
    Function TableToListOfList(Base As String, Table As String, OptionCOl As Integer) As List(Of List(Of String))
        Dim BaseConn As New SQLiteConnection
        Dim sqlcmd As New SQLiteCommand
        Dim geoOpt As Boolean = False

        Dim ListOfname As List(Of String) = Slite_GetColName(Base, Table)
        Dim ListOfValues As New List(Of List(Of String))
        Try

            BaseConn.ConnectionString = "DataSource=" & Base & ";"
            BaseConn.Open()
            Dim Madt As New DataTable
            Dim madt2 As New DataTable
            'Creation de  la requete
            Dim sql As String = Slite_Query_Selectall_builder2(Table, ListOfname)
            Dim MaDataAdapter As New SQLiteDataAdapter(sql, BaseConn)
            'remplir le table avec  les enregistrements
            MaDataAdapter.Fill(Madt)

            Dim geoind As Integer = 10000
            ' geoOpt is only set in this branch, so with any OptionCOl other than 1 no WKT is
            ' read.
            If OptionCOl = 1 Then

                ' recherche ici 
                Dim ListOfnamewithtype As New List(Of String)
                Dim ind As Integer = 0
                For Each item In ListOfname
                    ListOfnamewithtype.Add(item)
                    If item = "geom" Then
                        geoind = ind
                        geoOpt = True
                    End If
                    ind += 1
                Next

                ListOfValues.Add(ListOfnamewithtype)
            End If
            ' pour creer la requete qui extrait la geometrie du point 
            Dim ListOfGeom As New List(Of String)
            If geoOpt Then
                Dim sqlgeo As String = "SELECT  AsText(geom)  FROM " & Table
                Dim MaDataAdapter2 As New SQLiteDataAdapter(sqlgeo, BaseConn)
                'remplir le table avec  les enregistrements
                MaDataAdapter2.Fill(madt2)
                Debug.Print("")
                For Each Row As DataRow In madt2.Rows
                    ListOfGeom.Add(Row.ItemArray(0))
                Next
                Debug.Print("")
            End If

            Dim N As Integer = 0
            For Each Row As DataRow In Madt.Rows
                Dim ListOfValue As New List(Of String)
                For K As Integer = 0 To ListOfname.Count - 1
                    ' The select leaves geom out, so the other columns are read by name.
                    If K = geoind Then
                        ListOfValue.Add(ListOfGeom(N))
                    ElseIf ListOfname(K) <> "geom" Then
                        ListOfValue.Add(Row(ListOfname(K)).ToString)
                    End If

                Next
                ListOfValues.Add(ListOfValue)
                N = N + 1
            Next
            Debug.Print("")
        Catch ex As Exception
            Debug.Print("erreur ici")
            BaseConn.Close()
        End Try

        BaseConn.Close()
        Return ListOfValues

    End Function

    Function TestToListOfList(Base As String, TblStr As String)
        Dim BaseConn As New SQLiteConnection
        Dim sqlcmd As New SQLiteCommand
        Dim geoOpt As Boolean = False
        Dim ListOfValues As New List(Of List(Of String))

        Try

            BaseConn.ConnectionString = "DataSource=" & Base & ";"
            BaseConn.Open()
            BaseConn.EnableExtensions(True)
            BaseConn.LoadExtension("mod_spatialite")
            Dim Madt As New DataTable
            Dim madt2 As New DataTable
            Dim sql As String = "SELECT pt_creadat,pt_majdate,pt_majsrc,pt_datemes,pt_dateins  FROM " & TblStr
            Dim MaDataAdapter As New SQLiteDataAdapter(sql, BaseConn)
            'remplir le table avec  les enregistrements
            MaDataAdapter.Fill(Madt)
        Catch ex As Exception
            BaseConn.Close()
        End Try
        BaseConn.Close()
        Return ListOfValues
    End Function

    Function TableListToLList(Base As String) As List(Of String)
        Dim BaseConn As New SQLiteConnection
        Dim listtable As New List(Of String)
        Try
            BaseConn.ConnectionString = "DataSource=" & Base & ";"
            BaseConn.Open()
            Dim Madt As New DataTable
            ' Lists every table, SQLite and SpatiaLite internal ones included when present, sorted
            ' by name.
            Dim sql As String = "Select name From sqlite_master where type='table' order by name;"

            Dim MaDataAdapter As New SQLiteDataAdapter(sql, BaseConn)
            'remplir le table avec  les enregistrements
            MaDataAdapter.Fill(Madt)
            For Each Row As DataRow In Madt.Rows
                listtable.Add(Row.ItemArray(0).ToString)
            Next
            BaseConn.Close()
        Catch ex As Exception
            BaseConn.Close()
            BaseConn.Dispose()

        End Try
        ' On an error, the names read so far are returned.
        Return listtable
    End Function

    ''' <summary>
    '''  fonction d'ajout des enregistrement provenant d'une liste de tag et d'une liste de valeur
    '''  
    ''' </summary>
    ''' <param name="BaseStr"></param>
    ''' <param name="TblStr"></param>
    ''' <param name="ListOfTags"></param>
    ''' <param name="ListOfValues"></param>
    ''' <returns></returns>
    Function Slite_AddRecordFromlistsTypes(BaseStr As String, TblStr As String, ListOfTags As List(Of String), ListOfValues As List(Of List(Of String))) As Boolean

        Dim BaseConn As New SQLiteConnection
        Dim sqlcmd As New SQLiteCommand
        Dim geoOpt As Boolean = False

        ' lancer la crearion de la commande d'intertion ici 
        Dim TotalOpt As String = Slite_LListToQuery(TblStr, ListOfTags, ListOfValues)
        Debug.Print(TotalOpt)
        Try
            BaseConn.ConnectionString = "DataSource=" & BaseStr & ";"
            BaseConn.Open()
            ' Extensions must be enabled before LoadExtension. mod_spatialite supplies the
            ' GeomFromText function used in the INSERT text.
            BaseConn.EnableExtensions(True)
            BaseConn.LoadExtension("mod_spatialite")
            Using command As New SQLiteCommand(TotalOpt, BaseConn)
                ' The whole multi-row INSERT is a single statement, so SQLite applies either all
                ' of its rows or none.
                command.ExecuteNonQuery()
            End Using
        Catch ex As Exception
            BaseConn.Close()
            BaseConn.Dispose()
            Return False
        End Try

        BaseConn.Close()
        BaseConn.Dispose()
        Return True

    End Function

    ''' <summary>
    ''' construit son cvorrespondant en sql a partir  des
    ''' </summary>
    ''' <param name="TblStr"></param>
    ''' <param name="ListOfTags"></param>
    ''' <param name="ListOfValues"></param>
    ''' <returns></returns>
    Function Slite_LListToQuery(ByVal TblStr As String, ByVal ListOfTags As List(Of String), ByVal ListOfValues As List(Of List(Of String))) As String
        Dim lig1 As String = "("
        Dim lig2 As String = vbNewLine & " VALUES " & vbNewLine
        Dim mainline As String = "INSERT INTO " & TblStr
        Dim query As String
        Dim geoOpt As Boolean = False
        Dim geoind As Integer = 100000

        ' constrction de la ligne avec les tags 
        Dim Ind As Integer = 0
        For Each item In ListOfTags
            lig1 = lig1 & item & ","
            If item = "geom" Then
                geoind = Ind
                geoOpt = True
            End If
            Ind += 1
        Next
        lig1 = lig1 & ")"
        lig1 = Replace(lig1, ",)", ")")
        ' construction des lignes avec les valeurs 
        ListOfValues.RemoveRange(0, 1)
        For Each item In ListOfValues
            query += Slite_ListToLineQuery(item, geoind)
        Next
        ' Every row ends with ")," plus a newline. Appending ";" and replacing ",newline;" with
        ' ";" turns the last separator into the statement end, so "(1,'a'),\r\n(2,'b'),\r\n;"
        ' becomes "(1,'a'),\r\n(2,'b');".
        query = Replace(query & ";", "," & vbNewLine & ";", ";")
        Debug.Print(mainline & lig1 + lig2 + query)

        Debug.Print(mainline & lig1 + lig2 + query)

        Return mainline & lig1 + lig2 + query

    End Function

    ''' <summary>
    '''  function d'insertion de donnee dans une table 
    ''' </summary>
    ''' <param name="BaseStr"></param>
    ''' <param name="TblStr"></param>
    ''' <param name="ListOfTags"></param>
    ''' <param name="ListOfValues"></param>
    ''' <param name="FlushOption"></param>
    ''' <param name="Operation"></param>
    ''' <param name="LineStart"></param>
    ''' <param name="ListCondFIels"></param>
    ''' <param name="ListCondVal"></param>
    ''' <returns></returns>
    Function Slite_Insert_FromLList_P(ByVal BaseStr As String, ByVal TblStr As String, ByVal ListOfTags As List(Of String), ByVal ListOfValues As List(Of List(Of Object)), ByVal FlushOption As Boolean, ByVal Operation As String, ByVal LineStart As Integer, ByVal ListCondFIels As List(Of String), ByVal ListCondVal As List(Of String)) As Boolean

        ' Deleteion eventuel du contenu de la table
        If FlushOption Then
            ' The deletion is committed on its own connection before any command is built, so a
            ' later failure leaves the table emptied.
            Slite_DeleteAllRecords(BaseStr, TblStr)
        End If

        'recuperer le type des champs de la table 
        Dim ListOfDefaultCar As List(Of List(Of String)) = Slite_GetColType(BaseStr, TblStr)
        ' preparation de la strctures des datasets 
        Dim ConnString As String = "DataSource=" & BaseStr & ";"
        Dim connection = New SQLiteConnection(ConnString)
        connection.Open()
        Dim ListOfCommand As New List(Of SQLiteCommand)
        ' Only the exact string "INSERT" selects the insert path; any other value builds UPDATE
        ' statements.
        If Operation = "INSERT" Then
            Dim Query As String = Slite_ListTag_To_QueryString(TblStr, ListOfTags)
            ' Constructiuon de la liste de Command sansparametres
            ListOfCommand = SLite_Create_Param_Command(Query, ListOfTags, ListOfValues, ListOfDefaultCar, LineStart)
        Else ' cas de la creatiion des appel de update 
            Dim Query As String = Slite_ListTag_To_QueryWhere(TblStr, ListOfTags, ListCondFIels, ListCondVal)
            ' Constructiuon de la liste de Command sansparametres
            ListOfCommand = SLite_Create_Param_CommandU(Query, ListOfTags, ListOfValues, ListOfDefaultCar, LineStart, ListCondFIels, ListCondVal)
        End If

        'creation des valeurs dans le data set
        Slite_Insert_FromLList_P = True
        For Each cmd As SQLiteCommand In ListOfCommand
            ' Each command runs in its own transaction. On the first failure that command is
            ' rolled back and the loop stops, while rows committed before it stay in the table.
            Dim transaction = connection.BeginTransaction()
            Try
                cmd.Connection = connection
                cmd.ExecuteNonQuery()
            Catch ex As Exception
                Console.WriteLine(ex.Message)
                transaction.Rollback()
                Slite_Insert_FromLList_P = False
                Exit For
            End Try
            transaction.Commit()
        Next
        connection.Close()

    End Function

    Function Slite_Insert_Row_FromLList_P(ByVal BaseStr As String, ByVal TblStr As String, ByVal ListOfTags As List(Of String), ByVal ListOfValues As List(Of Object), ByVal FlushOption As Boolean, ByVal Operation As String, ByVal LineStart As Integer, ByVal ListCondFIels As List(Of String), ByVal ListCondVal As List(Of String)) As Boolean
        ' Deleteion eventuel du contenu de la table
        If FlushOption Then
            Slite_DeleteAllRecords(BaseStr, TblStr)
        End If

        'recuperer le type des champs de la table 
        Dim ListOfDefaultCar As List(Of List(Of String)) = Slite_GetColType(BaseStr, TblStr)
        ' preparation de la strctures des datasets 
        Dim ConnString As String = "DataSource=" & BaseStr & ";"
        Dim connection = New SQLiteConnection(ConnString)
        connection.Open()
        Dim ListOfCommand As New List(Of SQLiteCommand)
        Dim ListOfValues2 As New List(Of List(Of Object))
        ' The single row is wrapped as a one-row list, so LineStart must be 0 or no command is
        ' built.
        ListOfValues2.Add(ListOfValues)
        If Operation = "INSERT" Then
            Dim Query As String = Slite_ListTag_To_QueryString(TblStr, ListOfTags)
            ' Constructiuon de la liste de Command sansparametres
            ListOfCommand = SLite_Create_Param_Command(Query, ListOfTags, ListOfValues2, ListOfDefaultCar, LineStart)
        Else ' cas de la creatiion des appel de update 
            Dim Query As String = Slite_ListTag_To_QueryWhere(TblStr, ListOfTags, ListCondFIels, ListCondVal)
            ' Constructiuon de la liste de Command sansparametres
            ListOfCommand = SLite_Create_Param_CommandU(Query, ListOfTags, ListOfValues2, ListOfDefaultCar, LineStart, ListCondFIels, ListCondVal)

        End If

        'creation des valeurs dans le data set
        Slite_Insert_Row_FromLList_P = True
        For Each cmd As SQLiteCommand In ListOfCommand
            Dim transaction = connection.BeginTransaction()
            Try
                cmd.Connection = connection
                cmd.ExecuteNonQuery()
            Catch ex As Exception
                Console.WriteLine(ex.Message)
                transaction.Rollback()
                Slite_Insert_Row_FromLList_P = False
                Exit For
            End Try
            transaction.Commit()
        Next
        connection.Close()

    End Function

    Function Slite_UpdateRecordFromLists(BaseStr As String, TblStr As String, ListOfTags As List(Of String), ListOfValues As List(Of List(Of String))) As Boolean

    End Function


    Function Slite_DeleteAllRecords(Basestr As String, TableStr As String) As Boolean
        Dim ConnString As String = "DataSource=" & Basestr & ";"
        Dim connection = New SQLiteConnection(ConnString)
        connection.Open()
        Dim Query As String
        ' Suppression de tous les records d'une table 
        Query = "PRAGMA foreign_keys = OFF"
        Dim cmd As New SQLiteCommand(Query, connection)
        cmd.ExecuteNonQuery()
        Query = "DELETE FROM " & TableStr
        Dim cmd2 As New SQLiteCommand(Query, connection)
        cmd2.ExecuteNonQuery()
        connection.Close()
        Return True
    End Function

    ''' <summary>
    ''' Fonction de creation  des parametres d'execution  des commandes
    ''' </summary>
    ''' <param name="sql"></param>
    ''' <param name="ListOfTag"></param>
    ''' <param name="ListOfValues"></param>
    ''' <param name="ListOfCar"></param>
    ''' <param name="LineStart"></param>
    ''' <returns></returns>
    Function SLite_Create_Param_Command(ByVal sql As String, ByVal ListOfTag As List(Of String), ByVal ListOfValues As List(Of List(Of Object)), ByVal ListOfCar As List(Of List(Of String)), LineStart As Integer) As List(Of SQLiteCommand)
        Dim Micar As New FieldCar
        Dim listOfCommand As New List(Of SQLiteCommand)
        ' boulcue sur les lines de valeurs  
        Try
            Dim I As Integer = 0
            For Each ListValue As List(Of Object) In ListOfValues
                ' passe les premiere lignes au loin 
                ' pour eviter les entets 
                If I >= LineStart Then

                    Dim cmd As New SQLiteCommand(sql)
                    Dim k As Integer = 0
                    For Each item In ListValue
                        Micar = SQlite_TrouverCar(ListOfTag(k), ListOfCar)
                        ' The "@" & tag name must match the placeholder written by
                        ' Slite_ListTag_To_QueryString. The command has no connection yet; it is
                        ' set just before execution.
                        cmd.Parameters.AddWithValue("@" & ListOfTag(k), SQlite_Serialize_Value(item, Micar))
                        k += 1
                    Next
                    listOfCommand.Add(cmd)
                End If
                I += 1
            Next

        Catch ex As Exception
            ' Any error stops the building and the commands created so far are returned. A row
            ' longer than ListOfTag raises here.
            Debug.Print("")
        End Try
        Return listOfCommand
    End Function

    ''' <summary>
    ''' Fonction de creation  des parametres d'execution  des commandes Update
    ''' </summary>
    ''' <param name="ListConValues"></param>
    ''' <param name="ListCondFields"></param>
    ''' <param name="sql"></param>
    ''' <param name="ListOfTag"></param>
    ''' <param name="ListOfValues"></param>
    ''' <param name="ListOfCar"></param>
    ''' <param name="LineStart"></param>
    ''' <returns></returns>
    Function SLite_Create_Param_CommandU(ByVal sql As String, ByVal ListOfTag As List(Of String),
                                         ByVal ListOfValues As List(Of List(Of Object)), ByVal ListOfCar As List(Of List(Of String)),
                                         LineStart As Integer, ListCondFields As List(Of String), ListConValues As List(Of String)) As List(Of SQLiteCommand)
        Dim Micar As New FieldCar
        Dim listOfCommand As New List(Of SQLiteCommand)
        ' boulcue sur les lines de valeurs  
        Try
            Dim I As Integer = 0
            For Each ListValue As List(Of Object) In ListOfValues
                ' passe les premiere lignes au loin 
                ' pour eviter les entets 
                If I >= LineStart Then
                    Dim cmd As New SQLiteCommand(sql)
                    Dim k As Integer = 0
                    ' Each value is cast to String here, so only string values can be passed. The
                    ' insert path accepts any Object, byte arrays included.
                    For Each item As String In ListValue
                        Micar = SQlite_TrouverCar(ListOfTag(k), ListOfCar)
                        cmd.Parameters.AddWithValue("@" & ListOfTag(k), SQlite_Serialize_Value(item, Micar))
                        k += 1
                    Next
                    k = 0
                    For Each itemCD As String In ListCondFields
                        Micar = SQlite_TrouverCar(itemCD, ListOfCar)
                        ' Condition parameters carry the "@cd" prefix so one column can appear in
                        ' both SET and WHERE without a name clash, e.g. @id for the new value and
                        ' @cdid for the match. Every row gets the same condition values, so all
                        ' commands target the same records.
                        cmd.Parameters.AddWithValue("@cd" & itemCD, SQlite_Serialize_Value(ListConValues(k), Micar))
                        k += 1
                    Next
                    listOfCommand.Add(cmd)
                End If
                I += 1
            Next

        Catch ex As Exception
            Debug.Print("")
        End Try
        Return listOfCommand
    End Function

    Private Sub UpdateRecordsWithParameters(ByVal tableName As String, ByVal updateFields As Dictionary(Of String, String), ByVal conditions As Dictionary(Of String, String))
        Dim connectionString As String = "Data Source=your_database.db;Version=3;"

        Dim connection As New SQLiteConnection(connectionString)
        connection.Open()

        ' Construction de la requête SQL
        Dim sql As String = String.Format("UPDATE {0} SET ", tableName)
        ' Parameters are named by position rather than by field name, so any column name can be
        ' used and a column can appear in both SET and WHERE.
        Dim updateIndex As Integer = 0
        Dim command As New SQLiteCommand(connection)

        For Each updateField In updateFields
            If updateIndex > 0 Then
                sql &= ", "
            End If
            sql &= $"{updateField.Key} = @UpdateValue{updateIndex} "
            command.Parameters.AddWithValue($"@UpdateValue{updateIndex}", updateField.Value) ' Utilisez AddWithValue pour éviter les problèmes d'échappement SQL
            updateIndex += 1
        Next

        sql &= "WHERE "

        Dim conditionIndex As Integer = 0

        For Each condition In conditions
            If conditionIndex > 0 Then
                sql &= "AND "
            End If
            sql &= $"{condition.Key} = @ConditionValue{conditionIndex} "
            command.Parameters.AddWithValue($"@ConditionValue{conditionIndex}", condition.Value) ' Utilisez AddWithValue pour les valeurs de condition
            conditionIndex += 1
        Next

        command.CommandText = sql
        command.ExecuteNonQuery()

        connection.Close()
    End Sub

    ''' <summary>
    '''  cherche dans la tableau de carcteristiques un champ particulier 
    ''' </summary>
    ''' <param name="FieldName"></param>
    ''' <param name="ListOfCar"></param>
    ''' <returns></returns>
    Function SQlite_TrouverCar(FieldName As String, ListOfCar As List(Of List(Of String))) As FieldCar
        Dim Micar As New FieldCar
        For Each ligne In ListOfCar
            ' Names are compared exactly and the loop does not stop at a match, so a later
            ' duplicate name wins. With no match, Name, Type and Size stay Nothing.
            If ligne(0) = FieldName Then
                Micar.Name = ligne(0)
                ' The declared type is split at "(", so "VARCHAR(50)" gives Type "VARCHAR" and
                ' Size "50". A type without parentheses makes partie(1) fail and leaves Size
                ' Nothing.
                Dim partie() As String = Split(ligne(1), "(")
                Micar.Type = partie(0)
                Try
                    Micar.Size = CDbl(Replace(partie(1), ")", ""))
                Catch ex As Exception
                    Debug.Print("")
                End Try


            End If
        Next
        Return Micar
    End Function

    Function SQlite_Serialize_Value(Val As Object, MaCar As FieldCar) As Object
        Dim ResVal As Object

        ' teste que la valeur en cours n'est pas un tableau de byte 
        If TypeOf Val Is Byte() Then
            Return Val
        End If
        ' si la valeur n'est pas nulle 
        ' CStr lets numbers and booleans be compared with the empty string.
        If Not CStr(Val) = "" Then
            ' si le champ est de type date 
            If MaCar.Type = "DATE" Then
                Try
                    ' CDate parses with the current culture. Text it cannot read returns Nothing
                    ' instead of raising.
                    ResVal = CDate(Val)
                Catch ex As Exception
                    Return Nothing
                End Try
                ' si le champ est de type timestamp 
            ElseIf MaCar.Type = "TIMESTAMP" Then
                Try
                    ResVal = CDate(Val)
                Catch ex As Exception
                    Return Nothing
                End Try
                ' si le champ est de type numirc 
            ElseIf MaCar.Type = "NUMERIC" Then
                Try
                    ' boucle ici 

                    If IsNothing(MaCar.Size) Then
                        ResVal = Math.Round(CDbl(Val), 2)
                    Else
                        Dim val1() As String = Split(MaCar.Size, ".")
                        Dim Val2 As Integer = CInt(val1(1))
                        ResVal = Math.Round(CDbl(Val), Val2)
                    End If

                Catch ex As Exception
                    ResVal = Math.Round(CDbl(Val), 2)
                End Try
                ' si le champ est de type double 
            ElseIf MaCar.Type = "DOUBLE" Then
                Try
                    ResVal = CDbl(Val)
                Catch ex As Exception
                    Return Nothing
                End Try
                ' si le champ est de type bool 
            ElseIf MaCar.Type = "BOOL" Then
                Try
                    ' BOOL values are stored as numbers; non-numeric text returns Nothing.
                    ResVal = CDbl(Val)
                Catch ex As Exception
                    Return Nothing
                End Try
                ' si le champ est de type bigint
            ElseIf MaCar.Type = "BIGINT" Then
                Try
                    ' CLng takes the whole 64-bit range. Fractions are rounded to even, so "2.5"
                    ' gives 2.
                    ResVal = CLng(Val)
                Catch ex As Exception
                    Return Nothing
                End Try
                ' si le champ est de type integer 
            ElseIf MaCar.Type = "INTEGER" Then
                Try
                    ResVal = CLng(Val)
                Catch ex As Exception
                    Return Nothing
                End Try
                ' si le champ est de type varchar
            ElseIf MaCar.Type = "VARCHAR" Then
                Try
                    If CStr(Val) = "" Then
                        ResVal = Nothing
                    ElseIf IsNothing(MaCar.Size) Then
                        ' With no declared length, the text is kept whole.
                        ResVal = Val
                    Else
                        ' Text is cut to Size characters, so VARCHAR(5) turns "abcdefg" into
                        ' "abcde".
                        ResVal = Left(Val, CInt(MaCar.Size))
                    End If
                Catch ex As Exception
                    Return Nothing
                End Try
            Else
                ResVal = Val
            End If
            Return ResVal
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' fonction de recuperation des types de collones 
    ''' </summary>
    ''' <param name="BaseStr"></param>
    ''' <param name="TablStr"></param>
    ''' <returns name,type></returns>
    Function Slite_GetColType(BaseStr As String, TablStr As String) As List(Of List(Of String))
        ' lecture de la table via infomration schema 
        Dim Fichier As String = "DataSource=" & BaseStr & ";"
        Dim Table As String = TablStr
        Dim ListOfColName As New List(Of List(Of String))
        ' Créer une requête
        Dim sql As String = "PRAGMA table_info(" & Table & ")"
        ' Créer une connexion à la base de données
        Dim connection As New SQLiteConnection(Fichier)
        ' Créer une commande SQL
        Dim command As New SQLiteCommand(sql, connection)
        Try

            ' Ouvrir la connexion
            connection.Open()
            ' Exécuter la commande et lire les résultats
            Dim reader As SQLiteDataReader = command.ExecuteReader()
            Dim Btable As String

            ' Lire les résultats
            While reader.Read()
                Dim ligneOfColName As New List(Of String)
                ' Afficher le nom de la colonne
                ligneOfColName.Add(reader("name").ToString)
                ' Afficher le type de la colonne

                Btable = reader("type").ToString
                ' Commas in sizes become dots, so NUMERIC(10,2) becomes NUMERIC(10.2) and the
                ' decimal count can later be read after the dot.
                Btable = Replace(Btable, ",", ".")
                ligneOfColName.Add(Btable)

                ListOfColName.Add(ligneOfColName)
            End While
            reader.Close()
            connection.Close()
            Return ListOfColName

        Catch ex As Exception
            ' Afficher une erreur si la connexion échoue
            connection.Close()
            Debug.Print(ex.ToString)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    '''  fonction de recuperation des noms de collones 
    ''' </summary>
    ''' <param name="BaseStr"></param>
    ''' <param name="TablStr"></param>
    ''' <returns>name</returns>
    Function Slite_GetColName(BaseStr As String, TablStr As String) As List(Of String)
        ' lecture de la table via infomration schema 
        Dim Fichier As String = "DataSource=" & BaseStr & ";"
        Dim Table As String = TablStr

        ' Créer une requête
        Dim sql As String = "PRAGMA table_info(" & Table & ")"
        ' Créer une connexion à la base de données
        Dim connection As New SQLiteConnection(Fichier)
        ' Créer une commande SQL
        Dim command As New SQLiteCommand(sql, connection)
        Try
            ' Ouvrir la connexion
            connection.Open()
            Dim ListOfColName As New List(Of String)
            ' Exécuter la commande et lire les résultats
            Dim reader As SQLiteDataReader = command.ExecuteReader()
            ' Lire les résultats
            While reader.Read()
                ' Afficher le nom de la colonne
                ListOfColName.Add(reader("name").ToString)
            End While
            reader.Close()
            connection.Close()
            Return ListOfColName
        Catch ex As Exception
            ' Afficher une erreur si la connexion échoue
            connection.Close()
            Debug.Print(ex.ToString)
            ' Returns Nothing on failure. A table that does not exist gives an empty list.
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' creer une ligne de requete correspondant aux defintions des tags 
    ''' </summary>
    ''' <param name="TablStr"></param>
    ''' <param name="ListOfTag"></param>
    ''' <returns></returns>
    Function Slite_ListTag_To_QueryString(ByVal TablStr As String, ByVal ListOfTag As List(Of String)) As String
        Dim lig1 As String = "INSERT INTO " & TablStr & "("
        Dim lig2 As String = " VALUES ("
        For Each tag In ListOfTag
            If tag = "geom" Then
                lig1 += tag & ","
                ' geom is bound as WKT text and turned into a geometry with SRID 4326. Tags serve
                ' as both column names and parameter names, so id and geom give "INSERT INTO
                ' t(id,geom) VALUES (@id,GeomFromText(@geom,4326))".
                lig2 += "GeomFromText(@" & tag & ",4326),"
            Else
                lig1 += tag & ","
                lig2 += "@" & tag & ","
            End If
        Next
        lig1 += ")"
        ' Replacing ",)" removes the trailing comma left by the loop.
        lig1 = Replace(lig1, ",)", ")")
        lig2 += ")"
        lig2 = Replace(lig2, ",)", ")")
        Return lig1 & lig2
    End Function

    ''' <summary>
    ''' creer une ligne de requete correspondant aux defintions des tags 
    ''' </summary>
    ''' <param name="TablStr"></param>
    ''' <param name="ListOfTag"></param>
    ''' <returns></returns>
    Function Slite_ListTag_To_QueryWhere(ByVal TablStr As String, ByVal ListOfTag As List(Of String), ByVal ListOfCondFields As List(Of String), ByVal ListOfCondValues As List(Of String)) As String
        Dim lig1 As String = "UPDATE " & TablStr & " SET "
        Dim lig2 As String = " WHERE "
        ' partie ou on met les valeurs
        Dim ind As Integer = 0
        For Each tag In ListOfTag
            If ind > 0 Then
                lig1 += ", "
            End If
            If tag = "geom" Then
                lig1 += tag & "=GeomFromText(@" & tag & ",4326)"
            Else
                lig1 += tag & "=" & "@" & tag
            End If
            ind += 1
        Next
        ' partie ou on met les condtions
        ind = 0
        For Each champCond In ListOfCondFields
            If ind > 0 Then
                lig2 += " AND "
            End If
            ' For example, tag name with condition id gives "UPDATE t SET name=@name WHERE
            ' id=@cdid".
            lig2 += champCond & "=" & "@cd" & champCond
            ind += 1
        Next

        Return lig1 & lig2
    End Function

    ''' <summary>
    ''' fonction de creation d'une requette de selection
    ''' ou la string contient la build
    ''' </summary>
    ''' <param name="table"></param>
    ''' <param name="ListFieldSelect"></param>
    ''' <param name="ListCondFIeld"></param>
    ''' <param name="ListCondValues"></param>
    ''' <param name="listOperateur"></param>
    ''' <returns></returns>
    Function Slite_QueryString_Builder(table As String, ListFieldSelect As List(Of String), ListCondFIeld As List(Of String), ListCondValues As List(Of String), listOperateur As List(Of String)) As String

        Dim ssql = "SELECT "
        ' partie ou on met les valeurs
        Dim ind As Integer = 0
        For Each tag In ListFieldSelect
            If ind > 0 Then
                ssql += ", "
            End If
            If tag = "geom" Then
                ' geom is returned as WKT text through AsText.
                ssql += "AsText(" & tag & ")"
            Else
                ssql += tag
            End If
            ind += 1
        Next
        ssql += " FROM " & table
        ' partie ou on met les condtions
        If Not IsNothing(ListCondFIeld) Then
            ssql += " WHERE "
            Dim I As Integer = 0
            ' listOperateur and ListCondValues are read with the same index as ListCondFIeld, so
            ' each needs at least as many entries.
            ' ind now counts the conditions written, so a skipped geom condition adds no AND.
            ind = 0
            For Each FieldCond In ListCondFIeld
                If FieldCond <> "geom" Then
                    If ind > 0 Then
                        ssql += "AND "
                    End If
                    If listOperateur(I) = "LIKE" Then
                        ' LIKE conditions get a trailing % and so match by prefix, e.g. value
                        ' "Ab'c" gives name LIKE 'Ab''c%'. Values are inlined as quoted literals
                        ' with single quotes doubled, not bound as parameters.
                        ssql += FieldCond & " " & listOperateur(I) & " '" & Replace(ListCondValues(I), "'", "''") & "%'"
                    Else
                        ssql += FieldCond & " " & listOperateur(I) & " '" & Replace(ListCondValues(I), "'", "''") & "'"
                    End If
                    ind += 1
                End If
                I += 1
            Next
        End If


        Return ssql
    End Function

    ''' <summary>
    ''' fonction de creation d'une ligne dans le fichier sql
    ''' </summary>
    ''' <param name="Lists"></param>
    ''' <returns></returns>
    Function Slite_ListToLineQuery(ByVal Lists As List(Of String), indgeo As Integer) As String
        Dim line As String = "("
        Dim I As Integer = 0
        Debug.Print(line)
        For Each item In Lists
            If I = indgeo Then
                ' This text-built INSERT tags the geometry with SRID 2154, whereas the
                ' parameterised INSERT and UPDATE builders use 4326.
                line += "GeomFromText('" & Replace(item, "'", "''") & "',2154),"
            Else
                ' Empty strings become SQL NULL. Every other value, numbers included, is sent as a
                ' quoted text literal with its single quotes doubled.
                If Not item = "" Then
                    line += "'" & Replace(item, "'", "''") & "',"
                Else
                    line += "NULL,"
                End If
            End If
            I += 1
        Next
        line += ")"
        ' Replacing the trailing ",)" closes the tuple and adds the row separator, so "('a','b',)"
        ' becomes "('a','b'),"+newline.
        line = Replace(line, ",)", ")," & vbNewLine)
        Debug.Print(line)

        Return line
    End Function

    '''Fonction de creation d'une requete sql de selectioin des elemets de la requete 
    Function Slite_Query_Selectall_builder(ByVal TblStr As String, ByVal Listcol As List(Of String))
        Dim ind As Integer = 0
        Dim lig1 As String = "SELECT "
        For Each item In Listcol
            If ind > 0 Then
                If item <> "geom" Then lig1 += ","
            End If
            ' The geom column is left out of the select list.
            If item <> "geom" Then
                lig1 += item
            End If

            ind += 1
        Next
        lig1 += " FROM " & TblStr

        Return lig1
    End Function
    '''Fonction de creation d'une requete sql de selectioin des elemets de la requete 
    Function Slite_Query_Selectall_builder2(ByVal TblStr As String, ByVal Listcol As List(Of String)) As String
        Dim ind As Integer = 0
        Dim lig1 As String = "SELECT "
        For Each item In Listcol
            ' The geom column is left out. ind counts only emitted columns, so a leading geom
            ' does not produce a stray comma.
            If item <> "geom" Then
                If ind > 0 Then
                    lig1 += ","
                End If
                Dim Bitem = item.ToLower
                ' on extrait d'une facon specifique les dates et timstamps 
                If Bitem.Contains("date") Or Bitem.Contains("dat") Then
                    lig1 += "CAST(" & item & " AS TEXT) AS [" & item & "]"
                Else
                    lig1 += item
                End If
                ind += 1
            End If

        Next
        lig1 += " FROM " & TblStr
        Return lig1
    End Function

End Module
