Imports System.Data.SQLite
Public Class MesSqliteTests

    <Fact>
    Sub LaLectureDUneTableSauteGeomEtSuitLesConditions()
        Dim base = NouvelleBase("CREATE TABLE t (id INTEGER, geom BLOB, nom TEXT, date_mes TEXT)",
                                "INSERT INTO t VALUES (1, x'00', 'a', '2026-01-02'), (2, x'00', 'b', '2026-03-04')")
        ' The geom column is left out, and every value comes back as text, integers included.
        Assert.Equal(Of IEnumerable(Of String))({({"1", "a", "2026-01-02"}), ({"2", "b", "2026-03-04"})}, MesSqlite.TableToListOfList(base, "t", 0))

        ' Both rows hold geom x'00', yet row 2 comes back, so the geom condition with an empty
        ' value does not filter; nom = 'b' keeps only row 2, and the first row of the result is
        ' the names of the selected columns.
        Dim lignes = MesSqlite.Slite_GetRecord_LLString(base, "t", 1, New List(Of String) From {"id", "nom"},
                                                        New List(Of String) From {"geom", "nom"}, New List(Of String) From {"", "b"}, New List(Of String) From {"=", "="})
        Assert.Equal(Of IEnumerable(Of String))({({"id", "nom"}), ({"2", "b"})}, lignes)
    End Sub

    <Fact>
    Sub LInsertionGardeNombresEtTextesEtRendVrai()
        Dim base = NouvelleBase("CREATE TABLE t (n INTEGER, b BIGINT, v VARCHAR, s VARCHAR(3))")
        ' 5000000000 is beyond Int32's range, and "abcdef" is longer than s's declared VARCHAR(3).
        Dim ligne As New List(Of Object) From {5, "5000000000", "texte", "abcdef"}
        Assert.True(MesSqlite.Slite_Insert_FromLList_P(base, "t", New List(Of String) From {"n", "b", "v", "s"},
                                                       New List(Of List(Of Object)) From {ligne}, False, "INSERT", 0, Nothing, Nothing))
        ' SQLite does not enforce a VARCHAR length, so cutting s to "abc" is done by the insert;
        ' the BIGINT text comes back whole.
        Assert.Equal(Of IEnumerable(Of String))({({"5", "5000000000", "texte", "abc"})}, MesSqlite.TableToListOfList(base, "t", 0))
    End Sub

    ''' <summary>
    ''' Each call makes a new file in its own temporary folder, so no two tests share a database.
    ''' </summary>
    Private Function NouvelleBase(ParamArray requetes As String()) As String
        Dim base = Path.Combine(NouveauDossier(), "base.sqlite")
        Using connexion As New SQLiteConnection("DataSource=" & base & ";")
            connexion.Open()
            For Each requete In requetes
                Using commande As New SQLiteCommand(requete, connexion)
                    commande.ExecuteNonQuery()
                End Using
            Next
        End Using
        Return base
    End Function
End Class
