Imports System.Data.SQLite
''' <summary>
''' Copies of the shipped project template for the tests, and what GDAL wrote in them read back.
''' </summary>
Module Modele
    Function CopieModele() As String
        Dim gpkg = Path.Combine(NouveauDossier(), "Surveyor.gpkg")
        File.Copy("C:\Wellevio\_detc\_res\Surveyor.gpkg", gpkg)
        Return gpkg
    End Function

    ''' <summary>
    ''' Answers the next dialog that opens (a folder or file dialog of Mono's) as a person would.
    ''' </summary>
    Sub RepondreAuDialogue(reponse As Action(Of Form))
        Dim minuterie As New Timer With {.Interval = 300}
        AddHandler minuterie.Tick, Sub()
                                       Dim dialogue = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(f) f.Modal)
                                       If dialogue Is Nothing Then Return
                                       minuterie.Dispose()
                                       reponse(dialogue)
                                   End Sub
        minuterie.Start()
    End Sub

    Sub ChoisirDossier(dossier As String)
        RepondreAuDialogue(Sub(dialogue)
                               Dim arbre = dialogue.Controls.OfType(Of TreeView).Single()
                               Dim champ = arbre.GetType().GetField("parentDialog", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                               CType(champ.GetValue(arbre), FolderBrowserDialog).SelectedPath = dossier
                               Cliquer(dialogue, "OK")
                           End Sub)
    End Sub

    ''' <summary>
    ''' Gives each file in turn to the file dialogs that open one after the other.
    ''' </summary>
    Sub ChoisirFichiers(ParamArray fichiers As String())
        RepondreAuDialogue(Sub(dialogue)
                               dialogue.Controls.OfType(Of ComboBox).Single(Function(c) c.Text = "").Text = fichiers(0)
                               Cliquer(dialogue, "Open")
                               If fichiers.Length > 1 Then ChoisirFichiers(fichiers.Skip(1).ToArray())
                           End Sub)
    End Sub

    Sub Cliquer(dialogue As Form, texte As String)
        dialogue.Controls.OfType(Of Button).Single(Function(b) b.Text = texte).PerformClick()
    End Sub

    Function NouveauDossier() As String
        Return Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
    End Function

    Function LireDetections(gpkg As String) As List(Of Dictionary(Of String, Object))
        Dim lignes As New List(Of Dictionary(Of String, Object))
        Using connexion As New SQLiteConnection("DataSource=" & gpkg & ";")
            connexion.Open()
            Using commande As New SQLiteCommand("SELECT * FROM Detector ORDER BY fid", connexion)
                Using lecteur = commande.ExecuteReader()
                    While lecteur.Read()
                        lignes.Add(Enumerable.Range(0, lecteur.FieldCount).ToDictionary(Function(i) lecteur.GetName(i), Function(i) lecteur.GetValue(i)))
                    End While
                End Using
            End Using
        End Using
        Return lignes
    End Function

    ''' <summary>
    ''' A GeoPackage geometry: "GP", version, flags, srs_id, an envelope whose size the flags give,
    ''' then the point's WKB (byte order, type, X, Y).
    ''' </summary>
    Function LirePoint(blob As Byte()) As Double()
        Dim wkb = 8 + {0, 32, 48, 48, 64}((blob(3) >> 1) And 7)
        Return {BitConverter.ToInt32(blob, 4), BitConverter.ToDouble(blob, wkb + 5), BitConverter.ToDouble(blob, wkb + 13)}
    End Function
End Module
