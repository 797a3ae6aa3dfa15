Imports System.Data.SQLite
Public Class ProjetTests

    <Fact>
    Sub SansProjetLeDemarrageEnCreeUnQueLeDemarrageSuivantReconnait()
        ' With the option empty, the start finds no project and opens a folder dialog; the answer
        ' is queued first because that dialog is modal and opens during Show.
        BaseDeRegistreCommun.EcrireOption("prj_surveyor_gpkg", "")
        Dim dossier = NouveauDossier()
        ChoisirDossier(dossier)
        Using fenetre As New Vivaxer
            fenetre.Show()
        End Using
        Dim gpkg = Path.Combine(dossier, "Surveyor.gpkg")
        Assert.True(File.Exists(Path.Combine(dossier, "Surveyor.qgz")))

        Using fenetre As New Vivaxer
            fenetre.Show()
            ' The second start reads the stored path back and finds the project, so it opens no
            ' dialog.
            Assert.Equal("Présence gpkg", fenetre.LB_BDD.Text)
            Assert.Equal("Projet en cours : " & gpkg & Environment.NewLine, fenetre.TB_Log.Text)

            Dim autre = NouveauDossier()
            ChoisirDossier(autre)
            fenetre.BT_new.PerformClick()
            gpkg = Path.Combine(autre, "Surveyor.gpkg")
            ' BT_new with another folder logs the new gpkg path last and stores it in the option,
            ' and prj_exists accepts the stored path.
            Assert.EndsWith(gpkg & Environment.NewLine, fenetre.TB_Log.Text)
            Assert.True(t_prj.prj_exists(BaseDeRegistreCommun.LireOption("prj_surveyor_gpkg")))

            ' Cancelling the folder dialog leaves the option on the current project.
            RepondreAuDialogue(Sub(dialogue) Cliquer(dialogue, "Cancel"))
            fenetre.BT_new.PerformClick()
            Assert.Equal(gpkg, BaseDeRegistreCommun.LireOption("prj_surveyor_gpkg"))
        End Using
    End Sub

    <Fact>
    Sub OuvrirNAccepteQuUnGpkgAvecDetectorEtYMetUnQgz()
        ' A valid project is stored so that the start opens no dialog; the open dialog is then
        ' given a text file first and the template copy second, and only the copy is kept.
        BaseDeRegistreCommun.EcrireOption("prj_surveyor_gpkg", CopieModele())
        Dim gpkg = CopieModele()
        Dim texte = Path.Combine(NouveauDossier(), "notes.gpkg")
        File.WriteAllText(texte, "pas une base")
        Using fenetre As New Vivaxer
            fenetre.Show()
            ChoisirFichiers(texte, gpkg)
            fenetre.BT_open.PerformClick()
        End Using
        Assert.Equal(gpkg, BaseDeRegistreCommun.LireOption("prj_surveyor_gpkg"))
        Assert.True(File.Exists(Path.ChangeExtension(gpkg, "qgz")))
        ' The rejected file gets no .qgz beside it.
        Assert.False(File.Exists(Path.ChangeExtension(texte, "qgz")))
    End Sub

    <Fact>
    Sub prj_exists_DemandeUneTableDetector()
        Dim gpkg = CopieModele()
        Assert.True(t_prj.prj_exists(gpkg))

        Dim autre = Path.Combine(Path.GetDirectoryName(gpkg), "autre.gpkg")
        Using connexion As New SQLiteConnection("DataSource=" & autre & ";")
            connexion.Open()
            Using commande As New SQLiteCommand("CREATE TABLE Autre (id INTEGER)", connexion)
                commande.ExecuteNonQuery()
            End Using
        End Using
        ' A valid SQLite file without a Detector table is refused, just as a text file and an
        ' empty path are.
        Assert.False(t_prj.prj_exists(autre))

        Dim texte = Path.Combine(Path.GetDirectoryName(gpkg), "notes.txt")
        File.WriteAllText(texte, "pas une base")
        Assert.False(t_prj.prj_exists(texte))
        Assert.False(t_prj.prj_exists(""))
    End Sub

    <Fact>
    Sub OSGeo_Open_Layer_RendLaCoucheDetectorDuModele()
        Dim couche = t_osgeo.OSGeo_Open_Layer(CopieModele(), "Detector")
        ' The layer's field names, in order, must equal gpkg_list_creator's list, because the OGR
        ' insert matches values to fields by index.
        Assert.Equal(t_gpkg_det_insert.gpkg_list_creator(), t_osgeo.osgeo_get_col_type(couche).Select(Function(c) c(0)))

        Dim texte = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() & ".gpkg")
        File.WriteAllText(texte, "pas une base")
        ' A file that is not a database gives Nothing rather than an exception.
        Assert.Null(t_osgeo.OSGeo_Open_Layer(texte, "Detector"))
    End Sub
End Class
