Imports Newtonsoft.Json
Imports Microsoft.Office.Interop.Excel
Imports Microsoft.Office.Core

Module PBI_translator
Public Const C_Ligne_fichiers As Integer = 1
Public Const C_Ligne_localisations As Integer = 2
Public Const C_Ligne_langue As Integer = 3
''' <summary>
''' Row 5 holds the language of each column, read by the translation routines.
''' </summary>
Public Const C_Ligne_titre As Integer = 5
''' <summary>
''' First data row; rows above it are never translated or exported.
''' </summary>
Public Const C_Première_ligne As Integer = 6

Public Const Col_ID_objet As String = "A"
Public Const Col_Groupe = "B"
Public Const Col_Type_objet = "C"
Public Const Col_Nom_objet = "D"
Public Const Col_Texte_référence As String = "E"
Public Const C_Première_colonne_traduction As String = "F"


Public Sub Sélectionner_fichier_référence_modèle()
    Dim Chemin_fichier As String
    Const Titre As String = "Select a tsv translation file"
    Const Filtre As String = "(*.tsv)|*.tsv"

    Chemin_fichier = Sélection_fichier(Titre, Filtre, "", MsoFileDialogView.msoFileDialogViewDetails, "")
    If Trim(Chemin_fichier) <> "" Then
        Active_worksheet.Range(Col_Texte_référence & C_Ligne_fichiers).Value = Chemin_fichier
    End If
End Sub


Public Sub Nouveau_fichier_référence()

    If MsgBox("Are you sure you want to clear the reference text and its translations ?", vbYesNo, "New reference file confirmation") = MsgBoxResult.Yes Then
        Supprimer_lignes(Active_workbook.FullName, Col_ID_objet & C_Première_ligne)
    End If

End Sub

Public Sub Importer_TSV_vers_Excel()
    Dim Chemin_TSV As String
    Dim ID_objet_courant As String, Groupe_courant As String, Type_objet_courant As String, Nom_objet_courant As String
    Dim Nombre_langues As Integer
    Dim Ligne_décomposée() As String
    Dim ligne_TSV() As String
    Dim Ligne_TSV_courante As String

    Chemin_TSV = Active_worksheet.Range(Col_Texte_référence & C_Ligne_fichiers).Value
    If Not File_exist(Chemin_TSV) Then
        MsgBox("File doesn't exist :" + vbCrLf + vbCrLf + Chemin_TSV)
        Exit Sub
    End If

    Nombre_langues = Calcul_nombre_langues()
    Sélectionner_cellules_non_vides(Active_workbook.FullName, Col_Nom_objet & C_Première_ligne)
    ' Column D of existing rows goes grey; imported rows turn white or yellow again, so rows still
    ' grey afterwards were not in the file.
    Active_selection.Cells.Columns(1).Interior.ColorIndex = Couleur.gris

    'lecture de la première ligne (entête) du fichier TSV. Remplissage des premières lignes d'Excel
    ligne_TSV = Split(Lire_fichier_UTF8(Chemin_TSV), vbCrLf)
    For Each Ligne_TSV_courante In ligne_TSV
        If Ligne_TSV_courante <> ligne_TSV(0) AndAlso Trim(Ligne_TSV_courante) <> "" Then
            ' Each data line needs at least three tab-separated fields, or the indexing below
            ' throws.
            Ligne_décomposée = Split(Ligne_TSV_courante, vbTab)
            Type_objet_courant = Ligne_décomposée(0)
            Groupe_courant = Ligne_décomposée(1)
            Nom_objet_courant = Ligne_décomposée(2)
            ID_objet_courant = ID_objet_unique(Groupe_courant, Type_objet_courant, Nom_objet_courant)

            Importer_objet_vers_Excel(Ligne_décomposée, Nombre_langues, Groupe_courant, Type_objet_courant, Nom_objet_courant, ID_objet_courant)
        End If
    Next
End Sub


''' <summary>
''' Counts consecutive filled cells in row 2 from column E, e.g. E2 to G2 filled and H2 empty gives
''' 8 - 5 = 3; an empty E2 gives 0.
''' </summary>
Public Function Calcul_nombre_langues() As Integer
    Dim Cellule_linguistique As Range
    Dim Colonne_départ As Integer

    'cherche la première colonne de texte de référence et mémorise le n° de la colonne
    Cellule_linguistique = Active_worksheet.Range(Col_Texte_référence & C_Ligne_localisations)
    Colonne_départ = Cellule_linguistique.Column

    'parcourt les cellules à droite de la première colonne de texte jusqu'à atteindre une cellule vide
    Do While Trim(Cellule_linguistique.Value) <> ""
        Cellule_linguistique = Cellule_linguistique.Offset(0, 1)
    Loop

    'retourne le nombre de colonnes texte, soit le nombre de langues
    Calcul_nombre_langues = Cellule_linguistique.Column - Colonne_départ
End Function


Public Sub Importer_objet_vers_Excel(Ligne_décomposée() As String, Nombre_langues As Integer, Groupe As String, Type_objet As String, Objet As String, ID_objet As String)
    Dim ligne_active As Long
    Dim Contenu_ligne_décomposée As String
    Dim Cellule_traduction As Range
    Dim n As Long

    ligne_active = Cherche_ligne_objet(ID_objet)

    'création ou mise à jour du texte à traduire dans la colonne E. Les cellules dont le texte à traduire est modifiées apparaissent sur fond jaune
    'si l'ID n'existe pas, la ligne correspondant à l'objet est créée
    If ligne_active = 0 Then
        ' New objects go on the first empty row found from A5 and are marked light yellow;
        ' existing rows go back to white.
        ligne_active = Première_cellule_vide(Active_workbook.FullName, Col_ID_objet & C_Ligne_titre).Row
        Active_worksheet.Range(Col_Nom_objet & ligne_active).Interior.ColorIndex = Couleur.Jaune_leger
    Else
        Active_worksheet.Range(Col_Nom_objet & ligne_active).Interior.ColorIndex = Couleur.blanc
    End If
    Active_worksheet.Range(Col_ID_objet & ligne_active).Value = ID_objet
    Active_worksheet.Range(Col_Groupe & ligne_active).Value = Groupe
    Active_worksheet.Range(Col_Type_objet & ligne_active).Value = Type_objet
    Active_worksheet.Range(Col_Nom_objet & ligne_active).Value = Objet

    'met à jour les verbatims de référence dans les langues
    Cellule_traduction = Active_worksheet.Range(Col_Texte_référence & ligne_active)
    For n = 1 To Nombre_langues
        Contenu_ligne_décomposée = Ligne_décomposée(n + 2)
        ' CRLF becomes two LFs here, and vertical tabs become LF too.
        Contenu_ligne_décomposée = Replace(Contenu_ligne_décomposée, vbCr, vbLf)    'double sauvegarde en cas d'absence de vbCrLf ou de présence éparse de vbCr
        Contenu_ligne_décomposée = Replace(Contenu_ligne_décomposée, Chr(11), vbLf)
        ' An empty incoming text never clears an existing reference cell.
        If Trim(Contenu_ligne_décomposée) <> "" Then
            ' Trimmed comparison, so whitespace-only differences are not counted as a change.
            If Trim(Cellule_traduction.Value) <> Trim(Contenu_ligne_décomposée) Then
                Cellule_traduction.Value = Contenu_ligne_décomposée    'si le contenu du texte à traduire a été modifié, met à jour et le fait passer sur fond jaune
                Cellule_traduction.Interior.ColorIndex = Couleur.Jaune_leger
            End If
        End If
        ' Moves to the next language column even when the current one was left alone.
        Cellule_traduction = Cellule_traduction.Offset(0, 1)
    Next
End Sub


''' <summary>
''' Empty parts are dropped, e.g. ("Sales", "Table", "Amount") gives "Sales - Table - Amount" and
''' ("Sales", "", "Amount") gives "Sales - Amount".
''' </summary>
Public Function ID_objet_unique(Groupe As String, Type_objet As String, Nom_objet As String) As String
    Dim ID_objet As String

    ID_objet = Groupe

    'ajoute au type d'objet et à son nom
    If Trim(Type_objet) <> "" Then ID_objet += " - " & Type_objet
    If Trim(Nom_objet) <> "" Then ID_objet += " - " & Nom_objet
    ID_objet_unique = ID_objet
End Function

Public Function Cherche_ligne_objet(Object_ID As String) As Long
    Dim Plage As String
    Dim Cellule As Range

    'cherche l'ID dans les lignes du tableau de correspondance. Si trouvé, retourne la ligne. Si pas trouvé, retourne zéro.
    Plage = "'" & Active_worksheet.Name & "'!" & Col_ID_objet & C_Première_ligne & ":" & Col_ID_objet & 5006
    Cellule = Rechercher_texte(Object_ID, Plage, "CONTENU_EXACT")
    If Cellule Is Nothing Then
        Cherche_ligne_objet = 0
    Else
        Cherche_ligne_objet = Cellule.Row
    End If
End Function


Public Sub Traduire_cellules_sélectionnées(Options As String)
    Dim Colonne_cliquée As String
    Dim Langue_colonne As String

    For Each Colonne As Range In Active_selection.Columns
        Colonne_cliquée = Nom_colonne(Colonne.Column - 1)
        Langue_colonne = Active_worksheet.Range(Colonne_cliquée & C_Ligne_titre).Value

        'traduit la plage de cellule, colonne par colonne. Arrête la traduction en cas d'erreur de connexion
        If Not Traduire_colonnes_sélectionnées(Colonne_cliquée, Options) Then    'Options: VALEURS VIDES -> seules les cellules d'arrivée vides sont traduites
            ' Stops the remaining columns once one reports a failure.
            Exit For    'en cas d'erreur de traduction
        End If
    Next
End Sub


Public Sub Traduire_toutes_lignes_sélectionnées(Options As String)
    Dim Colonne_départ As String
    Dim Colonne_fin As String
    Dim Ligne_fin As Integer

    Colonne_départ = Nom_colonne(Active_selection.Column - 1)
    Colonne_fin = Nom_colonne(Active_selection.Column - 1 + Active_selection.Columns.Count - 1)
    ' The row count of this range is used as the last row number, which holds only if the range
    ' starts at row 1 with no gaps.
    Ligne_fin = Cellules_non_vides(Active_workbook.FullName, Col_ID_objet & 1).Rows.Count

    'traduit toutes les cellules à partir de la sélection jusqu'à la dernière ligne de l'audit
    Active_worksheet.Range(Colonne_départ & C_Première_ligne & ":" & Colonne_fin & Ligne_fin).Select()
    Traduire_cellules_sélectionnées(Options)
End Sub

Public Function Traduire_colonnes_sélectionnées(Colonne_cliquée As String, Options As String) As Boolean
    Dim Cellule_active As Range
    Dim Table_ligne_active As Long
    Dim Texte_traduit As Object
    Dim Langue_source As String
    Dim Langue_cible As String
    Dim Cellule_source As String, Cellule_cible As String
    Dim decomp_source() As String

    Traduire_colonnes_sélectionnées = True

    'lance la traduction
    Langue_source = Active_worksheet.Range(Col_Texte_référence & C_Ligne_titre).Value
    Langue_cible = Active_worksheet.Range(Colonne_cliquée & C_Ligne_titre).Value
    With Active_selection
        For Each Cellule_active In .Cells

            'ne traduit pas plusieurs fois la même ligne. Ne commence pas la traduction si la ligne source est avant la 6e
            If Table_ligne_active <> Cellule_active.Row Then
                Table_ligne_active = Cellule_active.Row

                If Table_ligne_active >= C_Première_ligne Then
                    Cellule_source = Active_worksheet.Range(Col_Texte_référence & Table_ligne_active).Value
                    Cellule_cible = Active_worksheet.Range(Colonne_cliquée & Table_ligne_active).Value

                    'teste si la cellule source contient un texte à traduire et que la cellule cible soit vide OU que l'option VALEURS VIDES soit absente
                    If Trim(Cellule_source) <> "" Then
                        ' Without "VALEURS VIDES", existing translations are overwritten; with it,
                        ' only empty target cells are filled.
                        If InStr(Options, "VALEURS VIDES") = 0 OrElse Trim(Cellule_cible) = "" Then

                            'contrôle que le texte source contienne du texte alphanumérique. Sinon, affecte directement la valeur dans la cellule cible
                            If IsNotAlpha(Cellule_source) Then
                                Texte_traduit = Cellule_source
                                Active_worksheet.Range(Colonne_cliquée & Table_ligne_active).Value = Texte_traduit
                            Else
                                decomp_source = Split(Cellule_source, vbLf)
                                Mettre_à_jour_statusbar("Translating " & Active_worksheet.Range(Col_Groupe & Table_ligne_active).Value & " : " & decomp_source(0))
                                Texte_traduit = Traduction_Google(Cellule_source, Langue_source, Langue_cible)
                                ' An Integer result is how a connection failure is signalled; Exit
                                ' For skips the remaining cells, but Reset_IE and the status bar
                                ' reset below still run, and False stops the remaining columns.
                                If VarType(Texte_traduit) = vbInteger Then
                                    'se produit en cas d'erreur internet
                                    MsgBox("Aborted after Internet connexion failure" & vbCrLf & "Please retry", vbCritical)
                                    Traduire_colonnes_sélectionnées = False
                                    Exit For
                                End If
                                ' An empty result leaves the cell value untouched and marks it
                                ' light red.
                                If Trim(Texte_traduit) = "" Then
                                    'n'a pas traduit la chaîne de caractères, auquel cas il y a une erreur. Colore donc la cellule en rouge
                                    Active_worksheet.Range(Colonne_cliquée & Table_ligne_active).Interior.ColorIndex = Couleur.Rouge_leger
                                Else
                                    ' Keeps only LF, the line break used inside the cells.
                                    Texte_traduit = Replace(Texte_traduit, vbCrLf, vbLf)    'ne conserve que les vbLf
                                    Active_worksheet.Range(Colonne_cliquée & Table_ligne_active).Value = Texte_traduit
                                    Active_worksheet.Range(Colonne_cliquée & Table_ligne_active).Interior.ColorIndex = Couleur.Jaune_leger
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Next
    End With

    'fin de la traduction
    Reset_IE()
    Mettre_à_jour_statusbar("")
End Function

''' <summary>
''' An empty string returns True; the caller only passes non-blank text.
''' </summary>
Public Function IsNotAlpha(ByVal x As String) As Boolean
    'détermine si la chaîne de caractère contient du texte alphanumérique. True -> ne contient pas de texte
    Dim c As Integer

    IsNotAlpha = True
    For c = 1 To Len(x)
        If IsAlpha(Mid(x, c, 1)) Then
            IsNotAlpha = False
            Exit Function
        End If
    Next c
End Function

''' <summary>
''' Writes "TE translations.tsv" in the folder of the path in E1. Header Type, Table, Name plus the
''' row-2 codes; each row gives columns C, B, D, then the language columns.
''' </summary>
Public Sub Créer_TSV_traduit()
    ' création du tableau TSV

    Dim TSV As String
    Dim Cellule_active As Range
    Dim Ligne_active As Range
    Dim P1 As Integer, P2 As Integer
    Dim c As Integer

    Sélectionner_cellules_non_vides(Active_workbook.FullName, Col_ID_objet & C_Première_ligne)
    TSV = "Type" & vbTab & "Table" & vbTab & "Name" & vbTab

    'copie la première ligne du tableau de traduction
    Cellule_active = Active_worksheet.Range(Col_Texte_référence & C_Ligne_localisations)
    P1 = Cellule_active.Column
    Do While Trim(Cellule_active.Value) <> ""
        TSV = TSV & Cellule_active.Value & vbTab
        Cellule_active = Cellule_active.Offset(0, 1)
    Loop
    P2 = Cellule_active.Column
    TSV = TSV & vbCrLf

    'copie tour à tour chaque ligne sélectionnée du tableau de traduction
    For Each Ligne_active In Active_selection.Rows
        TSV = TSV & Ligne_active.Range(Col_Type_objet & 1).Value & vbTab
        TSV = TSV & Ligne_active.Range(Col_Groupe & 1).Value & vbTab
        TSV = TSV & Ligne_active.Range(Col_Nom_objet & 1).Value & vbTab

        For c = P1 To P2 - 1
            ' Offset from column A of the row, so c is the absolute column number.
            TSV = TSV & Ligne_active.Range("A1").Offset(0, c - 1).Value & vbTab
        Next
        TSV = TSV & vbCrLf
    Next Ligne_active

    Ecrire_fichier_UTF8(Extraire_chemin(Active_worksheet.Range(Col_Texte_référence & C_Ligne_fichiers).Value) & "TE translations.tsv", TSV)

End Sub

Public Sub Test()

End Sub

Public Sub Sélectionner_fichier_référence_visuels()
    Dim Chemin_fichier As String
    Const Titre As String = "Select a Power BI desktop file"
    Const Filtre As String = "(*.pbix)|*.pbix|(*.pbit)|*.pbit"

    Chemin_fichier = Sélection_fichier(Titre, Filtre, "", MsoFileDialogView.msoFileDialogViewDetails, "")
    If Trim(Chemin_fichier) <> "" Then
        Active_worksheet.Range(Col_Texte_référence & C_Ligne_fichiers).Value = Chemin_fichier
    End If
End Sub

''' <summary>
''' Reads Report\Layout out of the pbix or pbit into "Unzipped files" next to the workbook, as
''' UTF-16. Only title texts of visuals not in "hidden" display mode are imported.
''' </summary>
Public Sub Importer_layout_vers_Excel()
    Dim Chemin_fichier_Power_BI As String
    Dim Chemin_répertoire_temporaire As String
    Dim content As String
    Dim Deserialized_content As Object
    Dim Configuration_objet As Object
    Dim Nom_section As String, Titre_section As String
    Dim Contenu_visuels As Object
    Dim Texte_configuration As String
    Dim Config_objet As Object
    Dim Config_visuel As Object
    Dim Nom_visuel As String
    Dim Type_visuel As String
    Dim Propriétés_visuels As Object
    Dim C_Visible As String
    Dim Visual_object As Object
    Dim Visual_property_title As Object
    Dim Visual_property_object As Object

    Try
        'récupère le fichier pbix, le zip et l'extrait
        Chemin_fichier_Power_BI = Active_worksheet.Range(Col_Texte_référence & C_Ligne_fichiers).Value
        If Not File_exist(Chemin_fichier_Power_BI) Then
            MsgBox("File doesn't exist :" + vbCrLf + vbCrLf + Chemin_fichier_Power_BI)
            Exit Sub
        End If

        Sélectionner_cellules_non_vides(Active_workbook.FullName, Col_Nom_objet & C_Première_ligne)
        Active_selection.Cells.Columns(1).Interior.ColorIndex = Couleur.gris

        Chemin_répertoire_temporaire = Extraire_chemin(Active_workbook.FullName) & "Unzipped files"
        Créer_répertoire(Chemin_répertoire_temporaire)
        Unzip_one_file(Chemin_fichier_Power_BI, "Report\Layout", Chemin_répertoire_temporaire & "\Layout")

        content = Lire_fichier_UTF16(Chemin_répertoire_temporaire & "\Layout")
        Ecrire_fichier_UTF16(Chemin_répertoire_temporaire & "\Layout.json", content)

        Deserialized_content = JsonConvert.DeserializeObject(content)
        Contenu_visuels = Deserialized_content("sections")

        For Each Configuration_objet In Contenu_visuels
            Nom_section = Configuration_objet("name")
            Titre_section = Configuration_objet("displayName")
            ' Reusing Contenu_visuels does not disturb the outer loop, because For Each evaluated
            ' the sections collection once before the first pass.
            Contenu_visuels = Configuration_objet("visualContainers")

            'parcourt chacun des visuels
            For Each Config_objet In Contenu_visuels
                Texte_configuration = Config_objet("config")
                Ecrire_fichier_UTF16(Chemin_répertoire_temporaire & "\Config.json", Texte_configuration)
                ' The "config" property is itself a JSON string, so it needs a second
                ' deserialisation.
                Config_visuel = JsonConvert.DeserializeObject(Texte_configuration)


                Nom_visuel = Config_visuel("name")

                'objet visual
                Config_objet = Config_visuel("singleVisual")
                If Not Config_objet Is Nothing Then
                    Type_visuel = Config_objet("visualType")
                    Propriétés_visuels = Config_objet("display")
                    If Propriétés_visuels Is Nothing Then
                        C_Visible = ""
                    Else
                        C_Visible = Propriétés_visuels("mode")
                    End If

                    If C_Visible <> "hidden" Then
                        Visual_object = Config_objet("vcObjects")
                        If Not Visual_object Is Nothing Then
                            Visual_property_title = Visual_object("title")
                            If Not Visual_property_title Is Nothing Then
                                For Each Visual_property_object In Visual_property_title
                                    ' Every entry in "title" adds or updates a row; entries
                                    ' without a text literal pass an empty string.
                                    Ajout_objet(Nom_section, Titre_section, Nom_visuel, Type_visuel, "Title", Get_properties(Visual_property_object, "text"))
                                Next
                            End If
                        End If
                    End If

                End If

            Next Config_objet
        Next Configuration_objet

    Catch ex As Exception
        MsgBox("An error occured in the Fabrikam Excel plugin. Please contact us at this adress : https://www.fabrikam.example/contact/ " & vbCrLf & vbCrLf & ex.ToString())
    End Try
End Sub

Private Function Get_properties(Properties_object As Object, Property_name As String) As String
    Dim Property_entry As Object
    Dim Expression As Object
    Dim Literal As Object
    Dim Label As String

    Property_entry = Properties_object("properties")(Property_name)
    If Property_entry Is Nothing Then
        Label = ""
    Else
        Expression = Property_entry("expr")
        Literal = Expression("Literal")
        If Literal Is Nothing Then
            Label = ""
        Else
            Label = Literal("Value")
            If Property_name = "text" Then
                ' The first and last characters of the literal are dropped, e.g. 'Sales' becomes
                ' Sales.
                Label = Mid(Label, 2, Len(Label) - 2)
            ElseIf Property_name = "show" Then
                Label = Mid(Label, 1, Len(Label))
            End If
        End If

    End If

    Get_properties = Label
End Function

Private Sub Ajout_objet(Section_name As String, Section_displayed_name As String, Config_name As String, Visual_type As String, Label_type As String, Value As String)
    ' Importer_objet_vers_Excel reads index n + 2, so with one language the value must sit at
    ' index 3; indexes 0 to 2 stay empty.
    Dim Ligne_décomposée(3) As String
    Dim ID_objet As String

    'construit un tableau afin d'appeler la sub d'ajout d'objet

    'ID des langues = valeur initiale - 2
    Ligne_décomposée(3) = Value
    ' The ID uses the internal section name, while the row shows the displayed name, so renaming a
    ' page keeps the same row.
    ID_objet = ID_objet_unique(Section_name, Label_type, Config_name)
    Importer_objet_vers_Excel(Ligne_décomposée, 1, Section_displayed_name, Visual_type & " " & Label_type, Config_name, ID_objet)
End Sub

''' <summary>
''' Writes "TE visuals labels.tsv" with columns A to D and only the column-E text, found at offset
''' P1 - 1 = 4 from column A.
''' </summary>
Public Sub Créer_TSV_labels_visuels()
    'création du tableau TSV

    Dim TSV As String
    Dim Cellule_active As Range
    Dim Ligne_active As Range
    Dim P1 As Integer, P2 As Integer

    Sélectionner_cellules_non_vides(Active_workbook.FullName, Col_ID_objet & C_Première_ligne)
    TSV = "ID" & vbTab & "Page" & vbTab & "Label type" & vbTab & "Visual name" & vbTab

    'copie la première ligne du tableau de localisation
    Cellule_active = Active_worksheet.Range(Col_Texte_référence & C_Ligne_localisations)
    P1 = Cellule_active.Column
    TSV = TSV & Cellule_active.Value & vbTab
    P2 = Cellule_active.Column
    TSV = TSV & vbCrLf

    'copie tour à tour chaque ligne sélectionnée du tableau de traduction
    For Each Ligne_active In Active_selection.Rows
        TSV = TSV & Ligne_active.Range(Col_ID_objet & 1).Value & vbTab
        TSV = TSV & Ligne_active.Range(Col_Groupe & 1).Value & vbTab
        TSV = TSV & Ligne_active.Range(Col_Type_objet & 1).Value & vbTab
        TSV = TSV & Ligne_active.Range(Col_Nom_objet & 1).Value & vbTab

        TSV = TSV & Ligne_active.Range("A1").Offset(0, P1 - 1).Value & vbTab
        TSV = TSV & vbCrLf
    Next Ligne_active

    Ecrire_fichier_UTF8(Extraire_chemin(Active_worksheet.Range(Col_Texte_référence & C_Ligne_fichiers).Value) & "TE visuals labels.tsv", TSV)

End Sub
End Module
