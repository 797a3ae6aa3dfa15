' Lets the user create or pick a survey project made of a GeoPackage and a matching .qgz file, and
' passes the chosen paths to EcrireOption. prj_new copies both templates into a chosen folder.
' prj_select accepts an existing GeoPackage only when it opens with a Detector layer, and
' prj_exists checks for that table.
Imports System.IO
Module t_prj
    Function prj_new() As String
        Dim cheminDuProjet As String
        Using folderDialog As New FolderBrowserDialog()
            folderDialog.Description = "Choisissez un dossier"
            folderDialog.ShowNewFolderButton = True ' Permet de créer un nouveau dossier
            If folderDialog.ShowDialog() = DialogResult.OK Then
                Debug.Print(folderDialog.SelectedPath)
                cheminDuProjet = folderDialog.SelectedPath & Path.DirectorySeparatorChar
            Else
                ' Cancelled: nothing is copied and the saved project stays.
                Return ""
            End If
        End Using

        Dim qgis = cheminDuProjet & "Surveyor.qgz"
        Dim gpkg = cheminDuProjet & "Surveyor.gpkg"
        ' Files of the same names already in the chosen folder are overwritten.
        File.Copy("C:\Wellevio\_detc\_res\Surveyor.qgz", qgis, True)
        File.Copy("C:\Wellevio\_detc\_res\Surveyor.gpkg", gpkg, True)

        BaseDeRegistreCommun.EcrireOption("prj_surveyor_qgz", qgis)
        BaseDeRegistreCommun.EcrireOption("prj_surveyor_gpkg", gpkg)

        Return gpkg

    End Function
    Function prj_select() As Boolean
        Dim openFileDialog As New OpenFileDialog()
        Try
            openFileDialog.Filter = "Fichiers GeoPackage (*.gpkg)|*.gpkg|Tous les fichiers (*.*)|*.*"
            If openFileDialog.ShowDialog() = DialogResult.OK Then
                Debug.Print(openFileDialog.FileName)
                Dim gpkg = openFileDialog.FileName
                Dim datasource As OSGeo.OGR.DataSource = Nothing
                ' The data source is closed at once, and only whether the layer was found is used
                ' afterwards.
                Dim layer = OSGeo_Open_Layer(gpkg, "Detector", datasource)
                datasource?.Dispose()
                If Not IsNothing(layer) Then
                    BaseDeRegistreCommun.EcrireOption("prj_surveyor_gpkg", gpkg)
                    ' A .qgz with the same base name is copied from the template only when none
                    ' exists.
                    If Not File.Exists(Path.ChangeExtension(gpkg, "qgz")) Then File.Copy("C:\Wellevio\_detc\_res\Surveyor.qgz", Path.ChangeExtension(gpkg, "qgz"), True)
                    Return True
                Else
                    Return False
                End If
            End If
        Finally
            openFileDialog?.Dispose()
        End Try
        ' Reached when the dialog is cancelled, where Nothing converts to False.
        Return Nothing
    End Function
    Function prj_exists(cheminGpkg) As Boolean
        If Sqlite_IsTable_Exists(cheminGpkg, "Detector") Then Return True
        Return False
    End Function

End Module
