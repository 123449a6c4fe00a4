Imports System.IO
Imports Microsoft.AnalysisServices.Tabular
Imports Excel_addIns.Fichiers

Module SSAS

    Public Power_BI_file As String
    ''' <summary>
    ''' The setting PROJECT_FOLDER, when given, replaces the developer's folder below.
    ''' </summary>
    Public Project_folder = If(Environ("PROJECT_FOLDER") <> "", Environ("PROJECT_FOLDER"), "C:\Users\cytezo.velrenia\Documents\Disk-F\_DIM\Sujets divers\Power BI editor\")
    Public Tables_folder As String = Project_folder + "Tables ==========================\"
    ''' <summary>
    ''' Prefixes end with two spaces. Files_to_DAX strips them by length, so any change must match
    ''' the existing folder and file names.
    ''' </summary>
    Public Table_prefix As String = "T_  "
    Public Display_folder_prefix As String = "DF_  "
    Public Measure_prefix As String = "M_  "
    Public Calculated_column_prefix As String = "C_  "
    Public SSAS_model As Model
    ''' <summary>
    ''' Port of the local Analysis Services instance. Init connects to "localhost:" followed by it.
    ''' </summary>
    Public Port As String = "50895"
    ''' <summary>
    ''' The connection opened by the last Init; the next Init closes it first.
    ''' </summary>
    Private SSAS_server As Server

    ' accès au modèle BI
    Public Sub Test_SSAS()

        ' Init must run first, because Files_to_DAX and Update_measure use SSAS_model.
        Call Init()
        Call Files_to_DAX()

    End Sub

    Public Sub Init()
        If SSAS_server IsNot Nothing Then SSAS_server.Disconnect()

        SSAS_server = New Server
        SSAS_server.Connect("localhost:" + Port)

        ' Only the first database on the instance is used.
        SSAS_model = SSAS_server.Databases(0).Model
    End Sub

    ' initialisation des fichiers
    Public Sub Init_folders()

        ' supprime le dossier s'il existe déjà
        If Directory.Exists(Tables_folder) Then Directory.Delete(Tables_folder, True)

        ' recrée le dossier des tables
        Directory.CreateDirectory(Tables_folder)

    End Sub

    ' crée le dossier des tables et extrait les measures du modèle
    Public Sub DAX_to_files()
        ' Init_folders deletes the whole tables folder first, so edits not yet read back by
        ' Files_to_DAX are lost.
        Dim Filename_measure As String
        Dim Filename_column As String
        Dim Directory_name As String

        ' initialise le dossier des fichiers
        Call Init_folders()

        ' si le dossier existe
        If Directory.Exists(Tables_folder) Then
            For Each t As Microsoft.AnalysisServices.Tabular.Table In SSAS_model.Tables

                ' crée un dossier pour la table
                Directory_name = Tables_folder + Table_prefix + t.Name
                If Not Directory.Exists(Directory_name) Then Directory.CreateDirectory(Directory_name)

                ' pour chaque mesure de la table
                For Each m In t.Measures

                    ' crée un fichier-mesure selon qu'il y a ou non un dossier d'affichage
                    If m.DisplayFolder = "" Then
                        Filename_measure = Directory_name & "\" & Measure_prefix & Nom_de_fichier(m.Name) & ".dax"
                    Else
                        ' A display folder containing a backslash creates nested folders.
                        ' Files_to_DAX reads only one level below the table folder.
                        Directory.CreateDirectory(Directory_name + "\" + Display_folder_prefix + m.DisplayFolder)
                        ' Example: table "Sales", measure "Total" in display folder "KPI" gives T_
                        ' Sales\DF_  KPI\M_  Total.dax under Tables_folder.
                        Filename_measure = Directory_name & "\" & Display_folder_prefix & m.DisplayFolder & "\" & Measure_prefix & Nom_de_fichier(m.Name) & ".dax"
                    End If

                    ' écrit le contenu de la mesure dans le fichier
                    File.WriteAllText(Filename_measure, m.Expression)

                Next

                ' pour chaque colonne calculée de la table
                For Each c In t.Columns
                    ' Only calculated columns are written, and the cast on the next line relies on
                    ' this check.
                    If c.Type.ToString = "Calculated" Then

                        Dim cm As CalculatedColumn = c

                        ' crée un fichier-mesure selon qu'il y a ou non un dossier d'affichage
                        If cm.DisplayFolder = "" Then
                            Filename_column = Directory_name & "\" & Calculated_column_prefix & Nom_de_fichier(c.Name) & ".dax"
                        Else
                            Directory.CreateDirectory(Directory_name + "\" + Display_folder_prefix + cm.DisplayFolder)
                            Filename_column = Directory_name & "\" & Display_folder_prefix & cm.DisplayFolder & "\" & Calculated_column_prefix & Nom_de_fichier(c.Name) & ".dax"
                        End If

                        ' écrit le contenu de la mesure dans le fichier
                        File.WriteAllText(Filename_column, cm.Expression)

                    End If

                Next

            Next

        End If

    End Sub

    ' un nom de mesure ou de colonne peut contenir des caractères interdits dans un nom de fichier (/ ? :)
    Private Function Nom_de_fichier(Nom As String) As String
        Return String.Join("_", Nom.Split(Path.GetInvalidFileNameChars()))
    End Function

    Private Sub Update_measure(Table_name As String, Display_folder_name As String, Measure_name As String, Measure_expression As String)
        Dim Query_result As Boolean = False

        ' si la measure existe déjà dans une autre table, on la met à jour
        For Each t In SSAS_model.Tables
            ' Every table is searched, so a measure name keeps one definition in the model. A file
            ' placed under another table's folder moves the measure there.
            If t.Measures.ContainsName(Measure_name) Then

                Query_result = True

                ' si c'est la même table, mise à jour de l'expression et du dossier d'affichage
                If t.Name = Table_name Then
                    With t.Measures(Measure_name)
                        .Expression = Measure_expression
                        .DisplayFolder = Display_folder_name
                    End With
                Else
                    ' si c'est une  autre table, déplace ma measure dans la nouvelle table
                    Dim S As Measure = t.Measures(Measure_name)
                    ' The clone keeps the old measure's other properties. It is added to the
                    ' target table before the old one is removed. Table_name must name an existing
                    ' table.
                    Dim T_clone As Measure
                    T_clone = S.Clone

                    ' met à jour les nouvelles informations
                    T_clone.Expression = Measure_expression
                    T_clone.DisplayFolder = Display_folder_name

                    ' déplace la measure dans la nouvelle table
                    SSAS_model.Tables(Table_name).Measures.Add(T_clone)

                    ' supprime la measure de l'ancienne table
                    t.Measures.Remove(S.Name)

                End If

            End If

        Next

        ' si la measure n'existe dans aucune autre table, on la crée
        If Not Query_result Then
            ' Reached only when no table holds a measure with this name.
            Dim M As New Measure
            M.Name = Measure_name
            M.Expression = Measure_expression
            M.DisplayFolder = Display_folder_name

            SSAS_model.Tables(Table_name).Measures.Add(M)
        End If

    End Sub

    ' convertit les fichiers en DAX
    Public Sub Files_to_DAX()
        Dim Table_name As String
        Dim Display_folder_name As String
        Dim Measure_name As String
        Dim Calculated_column_name As String

        ' si le dossier des tables existe, lecture de chacun de ces dossiers
        If Directory.Exists(Tables_folder) Then
            Dim Folder_tables As New DirectoryInfo(Tables_folder)
            For Each Folder_table In Folder_tables.GetDirectories

                ' si le dossier commence par 'Table ', recherche des DAX dans ce dossier
                If Folder_table.Name.StartsWith(Table_prefix) Then
                    ' Example: folder "T_  Sales" gives table "Sales".
                    Table_name = Folder_table.Name.Substring(Table_prefix.Length)

                    For Each Fichier In Folder_table.GetFiles
                        If Fichier.Name.StartsWith(Measure_prefix) Then
                            ' Dropping 4 characters removes ".dax": "M_  Total.dax" gives "Total".
                            ' A file with another extension loses its last four characters
                            ' instead.
                            Measure_name = Fichier.Name.Substring(0, Fichier.Name.Length - 4).Substring(Measure_prefix.Length)
                            ' Files directly in the table folder get an empty display folder,
                            ' which clears any previous one.
                            Call Update_measure(Table_name, "", Measure_name, Lire_fichier_texte(Fichier.FullName))
                        End If

                        If Fichier.Name.StartsWith(Calculated_column_prefix) Then
                            Calculated_column_name = Fichier.Name.Substring(0, Fichier.Name.Length - 4).Substring(Calculated_column_prefix.Length)
                        End If
                    Next

                    ' reboucle sur un dossier d'affichage éventuel
                    For Each Display_folder In Folder_table.GetDirectories

                        ' si le dossier commence par 'Display_folder ', recherche des DAX dans ce dossier
                        If Display_folder.Name.StartsWith(Display_folder_prefix) Then
                            ' Example: "DF_  KPI" gives display folder "KPI".
                            Display_folder_name = Display_folder.Name.Substring(Display_folder_prefix.Length)

                            For Each Fichier In Display_folder.GetFiles
                                If Fichier.Name.StartsWith(Measure_prefix) Then
                                    Measure_name = Fichier.Name.Substring(0, Fichier.Name.Length - 4).Substring(Measure_prefix.Length)
                                    Call Update_measure(Table_name, Display_folder_name, Measure_name, Lire_fichier_texte(Fichier.FullName))
                                End If
                                If Fichier.Name.StartsWith(Calculated_column_prefix) Then
                                    Calculated_column_name = Fichier.Name.Substring(0, Fichier.Name.Length - 4).Substring(Calculated_column_prefix.Length)
                                End If

                            Next
                        End If

                    Next

                End If

            Next

            ' sauvegarde de la transaction (si toutes les requêtes ont fonctionné sans erreur)
            SSAS_model.SaveChanges()

        End If

    End Sub
End Module
