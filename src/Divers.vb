Imports Microsoft.Office.Interop.Excel
Imports Excel = Microsoft.Office.Interop.Excel

Module Divers
    ''' <summary>
    ''' Each field code ends with ";" so that codes can be concatenated into a format string read by
    ''' Chargement_format_fichier_de_données.
    ''' </summary>
    Public Const C_Champ_standard = "1;"       ' Type de champ entré dans le tableau des formats standard
    Public Const C_Champ_texte = "2;"          ' Type de champ entré dans le tableau des formats de textes stockés localement
    Public Const C_Champ_date_JMA = "4;"       ' Type de champ contenant des dates, selon le format Jour/Mois/Année
    Public Declare Function ShellExecute Lib "shell32.dll" Alias "ShellExecuteA" _
                                                                  (ByVal hWnd As Long, _
                                                                   ByVal lpOperation As String, _
                                                                   ByVal lpFile As String, _
                                                                   ByVal lpParameters As String, _
                                                                   ByVal lpDirectory As String, _
                                                                   ByVal nShowCmd As Long) As Long
    Enum Couleur
        Gris_leger = 15
        gris = 48
        Noir = 1
        Bleu_leger = 34
        Bleu = 32
        Bleu_foncé = 25
        Orange_leger = 40
        Orange_vif = 46
        Rouge_leger = 38
        Rouge_vif = 3
        Rouge_foncé = 9
        Vert_léger = 35
        Vert_vif = 4
        Violet_vif = 7
        Violet_foncé = 29
        Jaune_vif = 6
        Jaune_leger = 36
        blanc = 2
        Ivoire = 19
        sans = -4142
    End Enum
    ''' <summary>
    ''' This differs from Couleur in Rouge_foncé and adds Orange_foncé and Vert_foncé.
    ''' </summary>
    Enum Colorindex_2010
        Gris_leger = 15
        gris = 48
        Noir = 1
        Bleu_leger = 34
        Bleu = 32
        Bleu_foncé = 25
        Orange_leger = 40
        Orange_vif = 46
        Orange_foncé = 53
        Rouge_leger = 38
        Rouge_vif = 3
        Rouge_foncé = 30
        Vert_léger = 35
        Vert_vif = 4
        Vert_foncé = 10
        Violet_vif = 7
        Violet_foncé = 29
        Jaune_vif = 6
        Jaune_leger = 36
        blanc = 2
        Ivoire = 19
        sans = -4142
    End Enum

    Public Sub Chargement_liste(ByVal Liste As Object, ByVal Contenu As String)

        ' Objet : Charger dans une liste déroulante la suite de valeurs contenue dans la chaine.
        '         Les valeurs sont séparées par le point-virgule.

        ' Alimentation du champ
        Dim Valeur As String

        ' Initialisation
        Liste.Clear()

        ' Contrôle
        '   Les données sont contenues dans le fichier sous la forme suivante :
        '   RAL5486;RAL5487;RAL5488;RAL5489
        Do
            ' Contenu is ByVal, so only the local copy is consumed and the caller's string stays
            ' intact.
            Valeur = Extrait_chaine(Contenu, ";")
            ' An empty value ends loading. "A;;B" therefore loads only "A".
            If Valeur = "" Then Exit Do
            Liste.AddItem(Valeur)
        Loop

    End Sub

    Public Function Extrait_chaine(ByRef Chaine As String, ByVal Séparateur As String)

        ' Objet : Extraire d'une chaine la sous-chaine située en début de chaine et limitée en droite par un séparateur
        '         La sous-chaine, extraite de la chaine est enlevée de la chaine initiale
        ' Chaine : Chaine source
        ' Séparateur : Chaine de caractères déterminant la fin de la sous-chaine

        ' Entrées :
        Dim Position As Long
        Dim Valeur_extraite As String

        ' Initialisations
        Position = InStr(Chaine, Séparateur)

        ' Calculs
        If Position > 0 Then
            Valeur_extraite = Left(Chaine, Position - 1)             ' Extraction / chaine
            ' Only one character after the match is dropped, so the separator must be a single
            ' character.
            Chaine = Mid(Chaine, Position + 1)                       ' Elimination / sous-chaine  
        Else
            ' With no separator left, the whole rest is returned and Chaine becomes empty, so the
            ' next call returns "".
            Valeur_extraite = Chaine
            Chaine = ""
        End If

        ' Sortie
        Extrait_chaine = Valeur_extraite

    End Function

    Public Function Comptage_caractère(ByVal Chaine As String, ByVal Caractère As String)

        ' Objet : Compter le nombre de caractères contenus dans la chaine spécifiée
        ' Chaine : Chaine de caractères source
        ' Caractère : Caractère recherché

        ' Entrées :
        Dim Position As Integer

        ' Initialisations
        Position = 0
        Comptage_caractère = 0

        ' Calculs
        Do
            ' The search restarts one character past the last match, so overlapping matches count.
            ' Example: "aaa" holds "aa" twice.
            Position = InStr(Position + 1, Chaine, Caractère)
            If Position <= 0 Then Exit Do
            Comptage_caractère = Comptage_caractère + 1
        Loop

    End Function

    Public Function Horodatage() As String

        ' Objet : Produire une étampe de date/heure pour nommer les répertoires, par exemple, au format :
        '          2008-06-28-15-36-09

        ' Sortie
        Horodatage = Format(Now(), "yyyy/MM/dd HH:mm:ss")

        ' Elimination des séparateurs
        Mid(Horodatage, 5, 1) = "-"
        Mid(Horodatage, 8, 1) = "-"
        Mid(Horodatage, 11, 1) = "-"
        Mid(Horodatage, 14, 1) = "-"
        Mid(Horodatage, 17, 1) = "-"

    End Function

    Public Function Chaine_date() As String


        ' Objet : Produire une étampe de date au format numérique (AAAA-MM-JJ), compatible avec les tris

        Chaine_date = Format(Now(), "yyyy-MM-dd")

    End Function

    Public Function Semaine(ByVal strDate As Object)

        ' Objet : Définir le numéro de la semaine à partir d'une date donnée
        ' Entrée :
        ' strDate : Date à examiner
        ' Sortie :
        ' Semaine : Numéro de la semaine, de 1 à 53


        If strDate = "00:00:00" Or strDate = "" Then
            ' Empty input or "00:00:00" returns a single space, a String, instead of a number.
            Semaine = " "

        Else
            ' Weeks start on Sunday, and week 1 is the week holding 1 January. When 1 January is a
            ' Saturday, week 2 begins the next day.
            Semaine = DatePart("ww", strDate, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)

        End If

    End Function

    Public Function Jour_de_la_semaine(ByVal strDate As Object)

        ' Objet : Définir le numéro du jour de la semaine à partir d'une date donnée
        ' Entrée :
        ' strDate : Date à examiner
        ' Sortie :
        ' Jour_de_la_semaine : Numéro du jour, du dimanche (1) au samedi (7)


        If strDate = "00:00:00" Or strDate = "" Then
            Jour_de_la_semaine = " "

        Else
            Jour_de_la_semaine = DatePart("w", strDate, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)

        End If

    End Function

    Public Function Elimination_accents(ByVal Chaine As String) As String

        ' Objet : Eliminer les accents sur les voyelles accentuées de la chaine fournie
        ' Chaine : La chaine de caractères comportant des voyelles accentuées

        Dim Chaine_contrôle As String       ' Chaine nettoyée des accentuations

        ' Elimination
        Chaine_contrôle = Replace(Chaine, "é", "e")
        ' Only lower-case é, è, ê and à are replaced; capitals and other accents stay.
        Chaine_contrôle = Replace(Chaine_contrôle, "è", "e")
        Chaine_contrôle = Replace(Chaine_contrôle, "ê", "e")
        Chaine_contrôle = Replace(Chaine_contrôle, "à", "a")

        ' Sortie
        Elimination_accents = Chaine_contrôle

    End Function

    Public Function Chargement_format_fichier_de_données(ByVal Chaine_format As String)

        ' Objet : Charger les formats des champs de données à partir de la chaine de paramètres
        ' Chaine_format : Chaine contenant la suite des formats
        ' Tableau_formats : Tableau contenant, pour chaque colonne, le numéro du champ et le format

        ' Entrées :
        Dim Format As String                   ' Format de champ à extraire
        Dim Numéro_champ As Integer            ' Numéro du champ à alimenter

        ' Tableau des formats
        Dim Tableau_formats(0 To Comptage_caractère(Chaine_format, ";") - 1, 1) As Integer

        ' Lecture de chaque format
        Numéro_champ = 0
        Do

            ' Extraction d'un format dans la chaine
            Format = Extrait_chaine(Chaine_format, ";")
            If Format = "" Then Exit Do
            ' Column 0 holds the 1-based field number, and column 1 holds the numeric format code
            ' read by Val.
            Tableau_formats(Numéro_champ, 0) = Numéro_champ + 1
            Tableau_formats(Numéro_champ, 1) = Val(Format)
            Numéro_champ = Numéro_champ + 1

        Loop

        ' Retour du tableau des formats
        Chargement_format_fichier_de_données = Tableau_formats

    End Function

    Public Function Enregistrement_classeur(ByVal Fichier As String, ByVal Options As String) As Boolean

        ' Objet : Enregistrer le classeur sous le nom spécifié
        ' Options : Options gérant le déroulement de l'enregistrement ;
        '   - CONFIRMATION, les alertes d'Excel sont affichées
        '   - TEMP, le fichier est enregistré dans le répertoire TEMP de Windows
        '   - COPIE, la feuille active est copiée avant l'enregistrement
        '   - FIN_SI_ERREUR, arrêt du programme en cas d'erreur

        ' Entrées :
        Dim Options_contrôle As String       ' Argument Options mis en majuscules
        Dim Fichier_contrôle As String       ' Argument Fichier recopié
        Dim Comportement_temporaire_utilisateur As Boolean     ' Conserve le comportement de l'application

        ' Initialisations
        Options_contrôle = UCase(Options)
        Fichier_contrôle = Fichier
        ' The user's DisplayAlerts value is kept so that the SaveAs branch can put it back.
        Comportement_temporaire_utilisateur = Active_workbook.Application.DisplayAlerts

        ' Maintenance erreurs
        On Error GoTo L1

        ' Affichage ou non des alertes
        If InStr(Options_contrôle, "CONFIRMATION") > 0 Then
            Active_workbook.Application.DisplayAlerts = True
        Else
            Active_workbook.Application.DisplayAlerts = False
        End If

        ' Calculs
        If Trim(Fichier) = "" Then
            ' An empty file name saves under the workbook's current name and location.
            Active_workbook.Save()
        Else

            ' Retour au répertoire Temp
            If InStr(Options_contrôle, "TEMP") > 0 Then Fichier_contrôle = Environ("TEMP") & "\" & Extraire_masque(Fichier_contrôle)

            ' Enregistrement sous une autre feuille
            If InStr(Options_contrôle, "COPIE") > 0 Then
                System.Diagnostics.Debugger.Break()
                Active_worksheet.Copy()   ' Ne marche pas
            End If

            ' Enregistrement
            Active_workbook.SaveAs(Fichier_contrôle)

            ' Libérer les contraintes
            Active_workbook.Application.DisplayAlerts = Comportement_temporaire_utilisateur

        End If

        ' Rendre compte
        Enregistrement_classeur = True

        ' Libération de la variable de retour
L0:     Fichier = Fichier_contrôle
        Active_workbook.Application.DisplayAlerts = Comportement_temporaire_utilisateur

        Exit Function

' Any error after On Error lands here. After the message, the function returns False through L0.
L1:
        ' En cas d'erreur, avertir l'utilisateur
        MsgBox("Erreur lors de l'enregistrement du classeur" & vbCrLf & Fichier_contrôle, vbExclamation)

        ' Arrêt du programme si demandé
        If InStr(Options_contrôle, "FIN_SI_ERREUR") > 0 Then MsgBox("Fin du programme. Contacter son auteur.", vbExclamation) : System.Diagnostics.Debugger.Break()
        Enregistrement_classeur = False
        GoTo L0

    End Function

    Public Sub Formatage_mise_en_forme(ByVal Fichier As String, ByVal Feuille As String, ByVal Chaine_format_fichier As String)

        ' Objet : Mettre en forme la feuille spécifiée

        System.Diagnostics.Debugger.Break()

    End Sub

    Public Function Nom_colonne(ByVal Numero_colonne As Long) As String


        ' Objet : Retourner le nom de la colonne dont le numéro est passé en argument
        ' Args  : Numero_colonne : le numéro de la colonne. Commence à 0 : 0 --> A, 1 --> B, etc.
        ' Calculs : 
        '   Si le nom doit comporter 2 lettres -->
        '       1ère lettre : sera déterminée par la valeur entière de Numéro_colonne / 26 + 65 - 1. Le 65 donne le code ASCII de A
        '       2ème lettre : sera déterminée par le modulo du numéro de colonne sur 26
        '   Sinon :
        '       1ère lettre : 65 + modulo du numéro de colonne, sur 26
        ' Robustesse
        '   Limité aux noms de colonnes de 2 lettres

        ' Initialisation
        Nom_colonne = ""

        If Numero_colonne > 25 Then
            ' Numero_colonne is 0-based. Example: 27 gives Int(27 / 26) = 1, so the first letter
            ' is Chr(65 + 1 - 1) = "A", and 27 Mod 26 = 1 gives "B", making "AB". This is valid
            ' from 0 ("A") to 701 ("ZZ") only.
            Nom_colonne = Chr(65 + Int((Numero_colonne / 26)) - 1)
        End If
        Nom_colonne = Nom_colonne & Chr(65 + Numero_colonne Mod 26)

    End Function

    Public Sub Rompre_liaisons()

        ' Objet : Rompre les liaisons existantes dans le fichier

        System.Diagnostics.Debugger.Break()

    End Sub

    Public Sub Ajustage_automatique()

        ' Objet : Ajuster la largeur des colonnes à leur contenu

        System.Diagnostics.Debugger.Break()

    End Sub

    Public Sub Ajouter_feuille(ByVal Fichier As String, ByVal Feuille As String)


        ' Objet : Ajouter à la fin une feuille comportant le nom spécifié
        ' Fichier : Le fichier au sein duquel est ajoutée la feuille
        ' Feuille : Le nom de la feuille ajoutée au classeur

        System.Diagnostics.Debugger.Break()

    End Sub

    Public Sub Supprimer_feuille(ByVal Feuille As String)

        ' Objet : supprimer une feuille du fichier en cours
        ' Erreurs fréquentes : 
        '   Masquer une feuille avant de la supprimer ! A l'utilisateur de masquer toutes les feuilles pour ne laisser que la dernière feuille. TROP DE RISQUES DE SE PLANTER SI ON LAISSE LE PROGRAMME LA MASQUER.
        '   Retirer les filtres de la feuille, sinon on obtient une erreur de masquage

        Active_workbook.Application.DisplayAlerts = False
        ' Any error, such as an unknown sheet or the last visible sheet, jumps to L0. Alerts
        ' therefore come back on and the error is dropped. Alerts are forced to True, not to their
        ' previous value.
        On Error GoTo L0
        Active_workbook.Sheets(Feuille).Delete()
L0:
        Active_workbook.Application.DisplayAlerts = True

    End Sub

    ''' <summary>
    ''' An empty Fichier keeps the active workbook, and an empty Feuille keeps the active sheet. A
    ''' name that is not found raises an error, since nothing here handles it. Alerts are set back
    ''' to True on exit, whatever they were before.
    ''' </summary>
    Public Sub Activer_feuille(ByVal Fichier As String, ByVal Feuille As String)

        ' Objet : Activer un fichier et une feuille
        ' Fichier : Le fichier à activer. Peut être laissé vide, auquel cas le fichier actif est employé.
        ' Feuille : Le nom de la feuille à activer

        ' Initialisations
        Active_workbook.Application.DisplayAlerts = False

        ' Activer le fichier éventuellement
        If Trim(Fichier) <> "" Then Workbooks(Extraire_masque(Fichier)).Activate()

        ' Activer la feuille éventuellement
        If Feuille <> "" Then Active_workbook.Sheets(Feuille).Activate()
        Active_workbook.Application.DisplayAlerts = True

    End Sub

    Public Sub Sélectionner_et_afficher(ByVal Fichier As String, ByVal Cellule_de_départ As String)

        ' Objet : Sélectionner une cellule à partir du fichier et du nom de la feuille
        ' Fichier : Le fichier actif. Peut être laissé vide si une feuille doit être spécifiée, auquel cas le fichier actif est employé.

        System.Diagnostics.Debugger.Break()

    End Sub

    Public Sub Sélectionner_cellules_non_vides(ByVal Fichier As String, ByVal Cellule_de_départ As String)

        ' Objet : Sélectionner les cellules non vides d'une feuille de calcul
        ' En entrée : 
        '   Fichier : Le fichier actif. Peut être laissé vide si une feuille doit être spécifiée, auquel cas le fichier actif est employé.
        '   Cellule_de_départ : Cellule de départ, pouvant être sous la forme : A1, Feuil1!Zone_de_données
        ' En sortie : Sélection de toute la zone de données
        ' Algorithme :
        '   Activer la feuille sollicitée
        '   Sélectionner la cellule de départ
        '   Etendre la sélection jusqu'à la dernière cellule utilisée

        ' Recueil du nom de la feuille
        Dim Feuille As String
        Dim Cellule As String
        Dim Nombre_lignes As Long
        Dim Nombre_colonnes As Long

        Extrait_feuille_cellule(Cellule_de_départ, Feuille, Cellule)
        Activer_feuille(Fichier, Feuille)

        ' Controles défensifs
        Nombre_lignes = Active_worksheet.usedrange.rows.Count
        Nombre_colonnes = Active_worksheet.usedrange.columns.Count

        Active_worksheet.Range(Cellule_de_départ).Select()
        ' xlCellTypeLastCell is the bottom-right corner of the used range. The selection therefore
        ' reaches the last row and column ever used, which can lie beyond the current data.
        Active_worksheet.Range(Active_selection, Active_worksheet.Cells.SpecialCells(XlCellType.xlCellTypeLastCell)).Select()

    End Sub

    Public Function Cellules_non_vides(ByVal Fichier As String, ByVal Cellule_de_départ As String) As Microsoft.Office.Interop.Excel.Range

        ' Objet : Renvoyer la plage des cellules non vides d'une feuille de calcul
        ' Voir Sélectionner_cellules_non_vides pour les algorithmes et explications

        ' En entrée : 
        '   Fichier : Le fichier actif. Peut être laissé vide si une feuille doit être spécifiée, auquel cas le fichier actif est employé.
        '   Cellule_de_départ : Cellule de départ, pouvant être sous la forme : A1, Feuil1!Zone_de_données
        ' En sortie : La plage de toute la zone de données

        ' Recueil du nom de la feuille
        Dim Feuille As String
        Dim Cellule As String
        Dim Nombre_lignes As Long
        Dim Nombre_colonnes As Long

        Extrait_feuille_cellule(Cellule_de_départ, Feuille, Cellule)
        Activer_feuille(Fichier, Feuille)

        ' Controles défensifs
        Nombre_lignes = Active_worksheet.usedrange.rows.Count
        Nombre_colonnes = Active_worksheet.usedrange.columns.Count

        ' This is the same rectangle as Sélectionner_cellules_non_vides, from the start cell to
        ' the last used cell, but it is returned without being selected.
        Cellules_non_vides = Active_worksheet.Range(Cellule_de_départ & ":" & Active_worksheet.Range(Cellule_de_départ, Active_worksheet.Cells.SpecialCells(XlCellType.xlCellTypeLastCell)).Address)

    End Function

    Public Sub Sélectionner_lignes_non_vides(ByVal Fichier As String, ByVal Cellule_de_départ As String)

        ' Objet : Sélectionner les lignes non vides d'une feuille de calcul

        ' En entrée : 
        '   Fichier : Le fichier actif. Peut être laissé vide si une feuille doit être spécifiée, auquel cas le fichier actif est employé.
        '   Cellule_de_départ : Cellule de départ, pouvant être sous la forme : A1, Feuil1!Zone_de_données

        System.Diagnostics.Debugger.Break()

    End Sub

    Public Sub Supprimer_lignes(ByVal Fichier As String, ByVal Cellule_de_départ As String)

        ' Objet : Supprimer les lignes comportant la cellule de départ jusqu'à la fin de la feuille

        ' Recueil du nom de la feuille
        Dim Feuille As String
        Dim Cellule As String

        ' Extrait_ligne reads the active sheet, so the sheet must be activated before the row is
        ' computed.
        Extrait_feuille_cellule(Cellule_de_départ, Feuille, Cellule)
        Activer_feuille(Fichier, Feuille)
        Active_workbook.Application.DisplayAlerts = False
        Active_worksheet.Rows(Extrait_ligne(Cellule) & ":" & Active_worksheet.Rows.Count).Delete()
        Active_workbook.Application.DisplayAlerts = True

    End Sub

    Public Sub Vider_cellules_non_vides(ByVal Fichier As String, ByVal Cellule_de_départ As String)

        ' Objet : Supprimer le contenu des cellules non vides d'une feuille depuis la cellule spécifiée

        Sélectionner_cellules_non_vides(Fichier, Cellule_de_départ)
        ' Only contents are cleared; formats and the cell layout stay.
        Active_selection.ClearContents()

    End Sub

    Public Sub Vider_lignes_non_vides(ByVal Fichier As String, ByVal Cellule_de_départ As String)

        ' Objet : Supprimer le contenu des lignes non vides d'une feuille depuis la cellule spécifiée

        Sélectionner_lignes_non_vides(Fichier, Cellule_de_départ)
        Active_selection.ClearContents()

    End Sub

    Public Sub Supprimer_cellules_non_vides(ByVal Fichier As String, ByVal Cellule_de_départ As String)

        ' Objet : Supprimer les cellules non vides d'une feuille depuis la cellule spécifiée

        Sélectionner_cellules_non_vides(Fichier, Cellule_de_départ)
        Active_workbook.Application.DisplayAlerts = False
        ' Rows.Delete removes the entire rows crossing the selection, not only the selected cells.
        Active_selection.Rows.Delete()
        Active_workbook.Application.DisplayAlerts = True

    End Sub

    Public Function Première_cellule_vide(ByVal Fichier As String, ByVal Cellule_de_départ As String) As Microsoft.Office.Interop.Excel.Range

        ' Objet : Renvoyer la première cellule vide sous la dernière cellule remplie de la colonne A
        ' Fichier : Le fichier actif. Peut être laissé vide si une feuille doit être spécifiée, auquel cas le fichier actif est employé.
        ' Cellule_de_départ : Cellule de référence, pouvant être sous la forme : A1, Feuil1!Zone_de_données
        ' Entrées :
        Dim Feuille As String
        Dim Cellule As String
        Dim Nombre_lignes As Long
        Dim Nombre_colonnes As Long

        ' Recueil du nom de la feuille
        Extrait_feuille_cellule(Cellule_de_départ, Feuille, Cellule)

        Activer_feuille(Fichier, Feuille)

        ' Controles défensifs
        Nombre_lignes = Active_worksheet.usedrange.rows.Count
        Nombre_colonnes = Active_worksheet.usedrange.columns.Count

        ' This starts from the last row of column A and moves up to the last filled cell, then (2)
        ' takes the cell just below it. Column A is always used, whatever cell Cellule_de_départ
        ' names. If column A is empty, End stops on A1 and the result is A2.
        Première_cellule_vide = Active_worksheet.Cells(Active_worksheet.Rows.Count, "A").End(Excel.XlDirection.xlUp)(2)

    End Function


    Public Sub Extrait_feuille_cellule(ByVal Zone As String, ByRef Feuille As String, ByRef cellule As String)

        ' Objet : Extraire la feuille et la cellule d'une chaîne
        ' En entrée : Zone : Chaine de caractères contenant les deux parties
        ' En sortie :
        '   Feuille : Le nom de la feuille trouvée
        '   cellule : Le nom de la cellule correspondante

        ' Entrées :
        Dim Position_point_exclamation As String   ' Séparateur feuille / cellule, exemple : Cahier_de_charges!A46

        ' Elimination des éventuels guillemets de délimitation des noms de feuille
        Zone = Replace(Zone, "'", "")

        ' Le point d'exclamation sépare la feuille de la cellule
        Position_point_exclamation = InStr(Zone, "!")

        ' Actions
        If Position_point_exclamation <= 1 Then
            Feuille = ""
            cellule = Zone
        Else
            Feuille = Left(Zone, Position_point_exclamation - 1)
            cellule = Mid(Zone, Position_point_exclamation + 1)
        End If

    End Sub


    Public Sub Extrait_fichier_feuille_cellule(ByVal Zone As String, ByRef Fichier As String, ByRef Feuille As String, ByRef cellule As String)

        ' Objet : Extraire le fichier, la feuille et la cellule d'une chaîne
        ' En entrée : Zone : Chaine de caractères contenant les trois parties
        ' En sortie :
        '   Fichier : Le nom du fichier trouvé
        '   Feuille : Le nom de la feuille trouvée
        '   cellule : Le nom de la cellule correspondante

        ' Entrées :
        Dim Position_point_exclamation As String

        ' Elimination des éventuels guillemets de délimitation des noms de feuille
        Zone = Replace(Zone, "'", "")
        ' Example: "[Classeur.xlsx]Feuil1!A1" becomes "Classeur.xlsx]Feuil1!A1". The "]" then
        ' splits it into the file "Classeur.xlsx" and "Feuil1!A1".
        Zone = Replace(Zone, "[", "")

        ' Le crochet fermant sépare le fichier du reste de la zone spécifiée
        Position_point_exclamation = InStr(Zone, "]")

        ' Extrait le fichier
        If Position_point_exclamation <= 1 Then
            Fichier = ""
        Else
            Fichier = Trim(Left(Zone, Position_point_exclamation - 1))
            Zone = Mid(Zone, Position_point_exclamation + 1)
        End If
        ' This removes any "]" left over when no file part was found.
        Zone = Replace(Zone, "]", "")

        ' Extrait la feuille et la cellule
        Extrait_feuille_cellule(Zone, Feuille, cellule)

    End Sub

    Public Sub Filtrer_feuille(ByVal Fichier As String, ByVal Feuille As String, ByVal Zone_de_critères As String)

        ' Objet : Filtrer la feuille passée en argument à l'aide du critère d'une cellule de la feuille "Critères"
        ' Préalable : le filtre automatique sur les titres doit avoir été créé

        System.Diagnostics.Debugger.Break()

    End Sub

    Public Sub Filtrer_feuille_complexe(ByVal Fichier As String, ByVal Feuille_filtrée As String, ByVal Zone_de_critères As String, ByVal Colonnes_filtrées As String)

        ' Objet : Filtrer la feuille passée en argument à l'aide des critères de toutes les colonnes

        System.Diagnostics.Debugger.Break()

    End Sub

    Public Sub Supprimer_filtre(ByVal Fichier As String, ByVal Feuille As String)
        Activer_feuille(Fichier, Feuille)
        ' There is no handler here, and ShowAllData raises an error when the sheet has no filter
        ' applied. Retirer_filtre is the variant that swallows this case.
        Active_worksheet.ShowAllData()
    End Sub


    Public Sub Cacher_feuille(ByVal Feuille As String)
        Active_workbook.Application.DisplayAlerts = False
        ' If hiding fails, for example on an unknown sheet or the last visible sheet, the error is
        ' dropped and the sheet stays as it was.
        On Error GoTo L0
        Active_workbook.Sheets(Feuille).Visible = False
L0:
        Active_workbook.Application.DisplayAlerts = True
    End Sub

    Public Sub Renommer_feuille(ByVal Feuille As String, ByVal Nom_feuille As String)

        ' An empty name means the active sheet.
        If Trim(Feuille) = "" Then Feuille = Active_worksheet.Name
        Active_workbook.Application.DisplayAlerts = False
        ' An invalid or already used name raises an error. It is dropped here, so the sheet keeps
        ' its old name.
        On Error GoTo L0
        Active_workbook.Sheets(Feuille).Name = Nom_feuille
L0:
        Active_workbook.Application.DisplayAlerts = True
    End Sub

    Public Sub Créer_liste(ByVal Fichier As String, ByVal Zone_de_données As String, ByVal Zone_de_critères As String, ByVal Cellule_de_destination As String, Optional ByVal Options As String = "")
        System.Diagnostics.Debugger.Break()
    End Sub

    Public Sub Retirer_filtre(ByVal Fichier As String, ByVal Feuille As String)
        Dim DisplayAlerts As Boolean   ' Sauvegarde de la propriété Displayalerts
        ' The previous DisplayAlerts value is kept and restored at L0, rather than being forced to
        ' True.
        DisplayAlerts = Active_workbook.Application.DisplayAlerts
        ' An empty Fichier only shows the message; execution continues, and the lookup below then
        ' fails into L0.
        If Trim(Fichier) = "" Then MsgBox("Le fichier ne peut être vide", vbOKOnly, "Retirer filtre")
        Active_workbook.Application.DisplayAlerts = False
        ' Any failure, whether an unknown workbook or sheet or no active filter, skips to the
        ' restore, so nothing is reported.
        On Error GoTo L0
        Workbooks(Extraire_masque(Fichier)).Sheets(Feuille).ShowAllData()
L0:
        Active_workbook.Application.DisplayAlerts = DisplayAlerts
    End Sub

    Public Sub Afficher_toutes_colonnes(ByVal Fichier As String, ByVal Feuille As String)
        ' An empty name stands for the active workbook. Its full path goes through Extraire_masque
        ' like any other name.
        If Fichier = "" Then Fichier = Active_workbook.FullName
        Workbooks(Extraire_masque(Fichier)).Sheets(Feuille).Cells.EntireColumn.Hidden = False
    End Sub

    Public Sub Afficher_tout(ByVal Fichier As String, ByVal Feuille As String)
        ' Afficher toutes les colonnes et les lignes cachées

        If Fichier = "" Then Fichier = Active_workbook.FullName

        ' Retirer les filtres
        Retirer_filtre(Fichier, Feuille)

        ' Afficher toutes les lignes et les colonnes
        Workbooks(Extraire_masque(Fichier)).Sheets(Feuille).Rows.Hidden = False
        Workbooks(Extraire_masque(Fichier)).Sheets(Feuille).Columns.Hidden = False

    End Sub

    Public Sub Cacher_colonnes(ByVal Colonnes_cachées As String)

        System.Diagnostics.Debugger.Break()

    End Sub

    Public Sub MAJ_TCDS(ByVal Fichier As String, ByVal Feuille_TCDS As String, ByVal Zone_de_données As String, Optional ByVal Filtres As String = "")

        System.Diagnostics.Debugger.Break()

    End Sub

    Public Sub Raffraichir_TCD(ByVal Feuille_TCDS As String, ByVal TCD As Excel.PivotTable, ByVal Source_de_données As String)

        ' Objet : Raffraichir un TCD et gérer les erreurs potentielles


        Dim Nouvel_essai As Boolean
        On Error GoTo L0
        ' The source is set before the cache refresh so that the refresh reads the new range.
        TCD.SourceData = Source_de_données
        TCD.PivotCache.Refresh()
        Exit Sub

L0:
        ' Only this error code gets a second attempt, and only one. RefreshTable runs, then
        ' Resume re-executes the statement that failed.
        If Err.Number = -2147024809 And Not Nouvel_essai Then
            Nouvel_essai = True
            TCD.RefreshTable()
            Resume
        End If
        Rem 1 : l'erreur vient - presque toujours - de ce que la source de données ne comporte qu'un titre
        Rem 2 : autre erreur potentielle -> les colonnes de la source de données ne sont pas titrées
        Rem 3 : communiquer le fichier problématique
        MsgBox("Erreur dans la mise à jour des tableaux croisés dynamiques (MAJ_TCDS)" & vbCrLf & _
        "Feuille : " & Feuille_TCDS & vbCrLf & _
        "Tableau en cause : " & TCD.Name & vbCrLf & _
        "Contrôler que :" & vbCrLf & _
        "- chaque colonne de " & "'" & Feuille_TCDS & "'" & " a un titre." & vbCrLf & _
        "- les données source de " & "'" & Feuille_TCDS & "'" & " comportent au moins deux lignes." & vbCrLf & _
        vbCrLf & _
        "Source de données : " & Source_de_données & vbCrLf & _
        "Fin prématurée du programme !", vbCritical, "Erreur")
        ' Any other error ends in the message and a debugger break, and then the sub exits without
        ' a refresh.
        System.Diagnostics.Debugger.Break()

    End Sub

    Public Sub Réduire_sélection_aux_titres_renseignés()

        ' Objet : Réduire la plage de cellules sélectionnées, au cas par cas,
        '         aux colonnes dont les cellules d'en-tête comportent un titre.
        '         Ceci est nécessaire pour limiter les données exportées lorsque l'utilisateur, dans Excel,
        '         fait une sélection aveugle car il n'a pas vu les colonnes masquées.

        ' Ajout le 18/11/08
        System.Diagnostics.Debugger.Break()

    End Sub

    Public Function Numéro_colonne(ByVal cellule As String) As Long

        ' Objet : Renvoyer le numéro de colonne d'une cellule passée sous forme d'adresse
        ' En entrée : cellule : Chaine de caractères (par exemple, AB)
        ' En sortie : Numéro_colonne : Numéro de colonne considéré à partir de A (exemple : 28 pour AB)

        ' Solution retenue : passer par la cellule de la ligne 1 de cette colonne
        Numéro_colonne = Active_worksheet.Range(cellule & "1").Column

    End Function

    Public Sub Numéro_ligne_colonne(ByVal cellule As String, ByRef Numero_ligne As Long, ByRef Numero_colonne As Long)

        ' Objet : Renvoyer le numéro de ligne et la colonne d'une cellule passée sous forme d'adresse
        ' En entrée : cellule : Chaine de caractères (par exemple, AB2)
        ' En sortie : Numero_colonne : Numéro de colonne considéré à partir de A ; Numero_ligne : Numéro de ligne

        Dim Classeur_temporaire As Excel.Workbook
        Dim Feuille_temporaire As Excel.Worksheet     ' Pour contenir temporairement la plage à analyser

        ' Classeur temporaire
        Classeur_temporaire = Workbooks.Add()
        Feuille_temporaire = Classeur_temporaire.Worksheets.Add()

        ' Calculs
        Try
            cellule = Trim(UCase(cellule))
            Numero_colonne = Feuille_temporaire.Range(cellule).Column
            Numero_ligne = Feuille_temporaire.Range(cellule).Row
        Finally
            Classeur_temporaire.Close(False)
        End Try

    End Sub

    Public Function Rechercher_texte(ByVal Texte_recherché As String, ByVal Zone_scrutée As String, ByVal Options As String) As Microsoft.Office.Interop.Excel.Range

        ' Objet : Identifier la cellule contenant un texte donné
        ' En entrée : 
        '   Texte_recherché : le texte à rechercher
        '   Zone_scrutée : la zone au sein de laquelle s'opère l'identification, Feuille!Zone
        '   Options : CONTENU_EXACT : le contenu de la cellule doit être exactement celui du texte recherché
        ' En sortie :
        '   Rechercher_texte : la cellule où figure le texte recherché

        Dim Option_lookat As XlLookAt           ' xlWhole / xlPart       
        Dim Feuille As String
        Dim cellule As String

        ' Recueil du nom de la feuille
        Extrait_feuille_cellule(Zone_scrutée, Feuille, cellule)
        If cellule = "" Then cellule = Active_worksheet.Cells.Address ' Sans cellule spécifiée, toute la feuille est scrutée

        ' Aucun nom de feuille n'est renseigné : la feuille active est employée
        Activer_feuille("", Feuille)
        If Feuille = "" Then
            Feuille = Active_worksheet.Name
            Zone_scrutée = "'" & Feuille & "'!" & Zone_scrutée
        End If

        ' Initialisations
        If InStr(Options, "CONTENU_EXACT") > 0 Then Option_lookat = XlLookAt.xlWhole Else Option_lookat = XlLookAt.xlPart

        ' Calculs
        Rechercher_texte = Active_workbook.Sheets(Feuille).Range(cellule).Find(What:=Texte_recherché, LookIn:=XlFindLookIn.xlFormulas, LookAt:=Option_lookat, SearchOrder:=XlSearchOrder.xlByColumns, SearchDirection:=XlSearchDirection.xlNext, MatchCase:=False, SearchFormat:=False)

    End Function

    Public Function Rechercher_colonne(ByVal Feuille As String, ByVal Titre As String, Optional ByVal Options As String = "") As String


        ' Objet : Retourner le nom de la colonne dont le titre est spécifié
        ' En entrée :
        '   Feuille : Le nom de la feuille de calcul où se trouve le titre
        '   Titre : Le titre de la colonne recherchée
        '   Options : SANS_ERREUR : aucun message si le titre est introuvable
        ' En sortie : le nom de la colonne correspondant au titre, ou une chaine vide si le titre est introuvable
        ' Erreurs non traitées : problème en cas de rupture de liaisons vers le fichier - corrigé suite à la maj du 20/09/2010

        Dim Cellule_titre As String

        ' Initialisations
        Rechercher_colonne = ""

        ' Contrôle des erreurs
        If Titre = "" Then Exit Function

        ' Recherche de la cellule contenant le texte nécessaire
        If InStr(Options, "SANS_ERREUR") > 0 Then
            ' With SANS_ERREUR, a missing title returns "" with no message.
            Cellule_titre = Cellule_contenant(Feuille, Titre, "")
            If Cellule_titre = "" Then Exit Function
        Else
            Cellule_titre = Cellule_contenant(Feuille, Titre, "Colonne '" & Titre & "' introuvable. Veuillez contacter Ixravel.")
            If Cellule_titre = "" Then System.Diagnostics.Debugger.Break()
        End If

        ' Extraction de la colonne
        Return Extrait_colonne(Cellule_titre)

    End Function

    Public Sub Recopier_verticalement_formule(ByVal Zone_origine As String)

        ' Objet : Recopier la même formule dans la ligne sous la zone spécifiée

        System.Diagnostics.Debugger.Break()

    End Sub

    Public Sub Trier_feuille(ByVal Fichier As String, ByVal Cellule_départ As String, ByVal Critère_1 As String, ByVal Sens_1 As Microsoft.Office.Interop.Excel.XlSortOrder, ByVal Critère_2 As String, ByVal Sens_2 As Microsoft.Office.Interop.Excel.XlSortOrder, ByVal Critère_3 As String, ByVal Sens_3 As Microsoft.Office.Interop.Excel.XlSortOrder)
        System.Diagnostics.Debugger.Break()
    End Sub

    Public Sub Inventaire_fichiers_dans_feuille(ByVal Répertoire As String, ByVal Fichier As String, ByVal Cellule_de_départ As String)

        ' Objet : Inserer la liste des fichiers du répertoire dans la feuille de calcul.
        ' Entrées : 
        '   Répertoire : le nom du répertoire dont les fichiers seront listés
        '   Fichier : le nom complet du fichier où sont insérés les fichiers - laisser vide pour le fichier actif
        '   Cellule_de_départ : la cellule à partir de laquelle les noms de fichiers seront inscrits.

        System.Diagnostics.Debugger.Break()

    End Sub

    Public Function Cellule_contenant(ByVal Feuille As String, ByVal Texte_cellule As String, ByVal Texte_erreur As String) As String

        ' Objet : Retourner le nom de la cellule dont le texte est spécifié
        ' En entrée : 
        '   Feuille : le nom de la feuille de recherche
        '   Texte_cellule : le texte recherché dans la cellule
        '   Texte_erreur : message complémentaire affiché si la cellule est introuvable (aucun message si vide)
        ' En sortie : l'adresse de la cellule correspondant au texte, sans le nom de la feuille. Ex. : A4

        Dim Cellule_trouvée As Excel.Range

        ' Initialisations
        Cellule_trouvée = Rechercher_texte(Texte_cellule, "'" & Feuille & "'" & "!", "CONTENU_EXACT")

        ' A missing cell returns "", with a message only when Texte_erreur is not empty.
        If Cellule_trouvée Is Nothing Then
            If Texte_erreur <> "" Then MsgBox("La cellule '" & Texte_cellule & "' n'a pas été trouvée dans la feuille '" & Feuille & "'." & vbCrLf & Texte_erreur)
            Cellule_contenant = ""
        Else
            ' Column - 1 because Nom_colonne counts from 0. Str puts a leading space before
            ' positive numbers, so Trim is needed. Example: column 4, row 12 gives "D" & "12" =
            ' "D12".
            Cellule_contenant = Nom_colonne(Cellule_trouvée.Column - 1) & Trim(Str(Cellule_trouvée.Row))
        End If

    End Function

    Public Function Cellule_dessous(ByVal cellule As String) As String


        ' Ajout le 16/12/2020

        ' N.B. Ne pas passer par Activate et Select qui induisent un effet visuel non désiré
        Cellule_dessous = Extrait_colonne(cellule) & Trim(Str(Val(Extrait_ligne(cellule)) + 1))

    End Function

    Public Function Copier_zone_dans_feuille(ByVal Fichier As String, ByVal Zone As Microsoft.Office.Interop.Excel.Range, ByVal Feuille As String) As Microsoft.Office.Interop.Excel.Range

        ' Objet : Copier une zone dans la 1ère cellule vide sous la dernière ligne de données de la feuille indiquée
        ' Entrée : Zone : la zone à copier
        ' Entrée : Feuille : Le nom de la feuille où insérer la zone copiée
        ' Renvoie la zone de destination

        ' Copie
        Zone.Copy()
        ' The destination is the first empty cell below column A's last filled cell on the target
        ' sheet, which becomes active.
        Copier_zone_dans_feuille = Première_cellule_vide(Fichier, "'" & Feuille & "'" & "!A1")
        Copier_zone_dans_feuille.PasteSpecial()

    End Function

    Public Sub Sélectionner_colonne(ByVal Fichier As String, ByVal Cellule_de_départ As String)

        ' Objet : Sélectionner la colonne sur laquelle est placée la cellule de départ, 
        '         de la cellule de départ jusqu'en bas de la feuille
        ' Recueil du nom de la feuille
        Dim Feuille As String
        Dim Cellule As String

        Extrait_feuille_cellule(Cellule_de_départ, Feuille, Cellule)
        Activer_feuille(Fichier, Feuille)
        Active_worksheet.Range(Cellule_de_départ & ":" & Extrait_colonne(Cellule) & Active_worksheet.Rows.Count).Select()

    End Sub

    Public Function Extrait_colonne(ByVal cellule As String) As String
        ' Excel parses the address, so "ab12" gives column 28 and Nom_colonne(27) returns "AB".
        ' Only columns up to "ZZ" come back correctly.
        Extrait_colonne = Nom_colonne(Active_worksheet.Range(cellule).Column - 1)           ' Commence à 0
    End Function

    Public Function Extrait_ligne(ByVal Cellule As String) As String
        Extrait_ligne = Active_worksheet.Range(Cellule).Row
    End Function

    Public Sub Vider_colonne(ByVal Fichier As String, ByVal Cellule_de_départ As String)
        Sélectionner_colonne(Fichier, Cellule_de_départ)
        Active_selection.ClearContents()
    End Sub

    Public Function Nombre_pivotcaches()
        Nombre_pivotcaches = Active_workbook.PivotCaches.Count
    End Function

    Public Function Maximum(ByVal Valeur_1, ByVal Valeur_2)

        ' Objet : Déterminer la valeur maximale entre deux valeurs

        If Valeur_1 > Valeur_2 Then
            ' When the two values are equal, the second is returned.
            Maximum = Valeur_1
        Else
            Maximum = Valeur_2
        End If

    End Function

    Public Sub Emission_beep(ByVal Nombre_beep As Integer)

        ' Objet : Emettre un signal sonore
        '         Ce signal est répété le nombre de fois désiré
        ' Arguments : 
        '   Nombre des bips à répéter

        ' Variables locales
        Dim i As Integer       ' Boucle jusqu'au nombre de beeps
        Dim j As Integer       ' Boucle destinée à espacer les beeps

        ' Zero or a negative count gives no beep.
        For i = 1 To Nombre_beep
            Beep()
            ' The 4000 DoEvents calls are the pause between beeps. Pending window messages run
            ' during it, and the length depends on the machine.
            For j = 1 To 1000
                System.Windows.Forms.Application.DoEvents()
                System.Windows.Forms.Application.DoEvents()
                System.Windows.Forms.Application.DoEvents()
                System.Windows.Forms.Application.DoEvents()
            Next j
        Next i

    End Sub

    ''' <summary>
    ''' Options are matched as substrings of the upper-cased text. They apply in a fixed order:
    ''' filter, freeze, autofit, then going to the top. Going to the top comes last because it reads
    ''' the frozen split.
    ''' </summary>
    Public Sub Mise_en_forme_ligne_titre(ByVal Ligne_titre As String, Optional ByVal Couleur As Couleur = Couleur.Jaune_vif, Optional ByVal Options As String = "")

        ' Objet : Mettre en forme une ligne de titre
        ' Entrées :
        '   Ligne_titre : numéro de la ligne comportant le titre
        ' Options :
        '   FILTRE_AUTO : Insérer un filtre automatique
        '   FIGER_VOLETS : Figer les volets sous la ligne de titre
        '   AJUSTAGE_AUTO : Ajustage automatique de la largeur des colonnes
        '   ALLER_EN_HAUT : Déplacer le curseur en A1

        ' Variables locales
        Dim Options_contrôle As String     ' Options convertie en majuscules (pour comparaison)

        ' Initialisations
        Options_contrôle = UCase(Options)

        ' Sélection
        Active_worksheet.Rows(Ligne_titre & ":" & Ligne_titre).Select()

        ' Sélection : formatage
        With Active_selection
            ' Couleur values are palette indexes for ColorIndex, not RGB values.
            .Interior.ColorIndex = Couleur
            .HorizontalAlignment = XlHAlign.xlHAlignGeneral
            .VerticalAlignment = XlVAlign.xlVAlignTop
            .WrapText = True
            .Orientation = 0
            .AddIndent = False
            .IndentLevel = 0
            .ShrinkToFit = False
            .ReadingOrder = XlReadingOrder.xlContext
            ' Any merged cells in the title row are unmerged.
            .MergeCells = False
        End With

        ' Insertion des filtres automatique par défaut
        If InStr(Options_contrôle, "FILTRE_AUTO") > 0 Then Ajouter_filtre_automatique(Ligne_titre)

        ' Figer les volets
        If InStr(Options_contrôle, "FIGER_VOLETS") > 0 Then Figer_volets("A" & (Ligne_titre + 1))

        ' Ajustage automatique
        If InStr(Options_contrôle, "AJUSTAGE_AUTO") > 0 Then Ajustage_automatique()

        ' Aller en haut : dispositif utile pour aller en A1 quand des volets ont été figés
        If InStr(Options_contrôle, "ALLER_EN_HAUT") > 0 Then Aller_en_haut()

    End Sub


    Public Sub Figer_volets(ByVal Cellule_de_départ As String)

        ' Objet : figer les volets dans la cellule de départ

        ' Défiger, puis figer
        Excel_application.ActiveWindow.FreezePanes = False
        Active_worksheet.Range(Cellule_de_départ).Select()
        Excel_application.ActiveWindow.FreezePanes = True

    End Sub


    Public Sub Ajouter_filtre_automatique(ByVal Ligne As String)

        ' Objet : Créer un filtre automatique sur la ligne passée en argument

        ' Sélection
        Active_worksheet.Rows(Ligne & ":" & Ligne).Select()

        With Active_selection

            ' Le filtre n'est posé que si la première cellule de la sélection est renseignée
            If .Range("A1").Value <> "" Then
                .AutoFilter(, , XlAutoFilterOperator.xlAnd)
            End If

        End With

    End Sub

    Public Sub Supprimer_colonnes_avant(ByVal Titre_première_colonne As String)
        System.Diagnostics.Debugger.Break()
    End Sub

    Public Sub Cacher_colonnes_avant(ByVal Titre_première_colonne As String)
        System.Diagnostics.Debugger.Break()
    End Sub

    Public Function Colonne_offset(ByVal Colonne As String, ByVal Offset As Integer) As String

        ' Objet : Retourner la colonne adjacente à la spécifiée, de distance = Offset

        ' Calcul
        Colonne_offset = Nom_colonne(Active_worksheet.Range(Colonne).Column - 1 + Offset)

    End Function

    Public Function Définition_colonne(ByVal Format_colonne As String, ByRef Format_champs_de_données As String, ByRef Titre_colonne As String, ByRef Pile_titres As String, Optional ByVal Première_colonne As String = "") As String

        ' Objet : Retourner la colonne à imprimer 
        ' Entrée : 
        '   Format_colonne : le format de la colonne concernée, à alimenter dans le tableau des formats
        '   Première_colonne : la colonne de titre de départ ; si renseignée, réinitialise le calcul
        ' Entrées-sorties : 
        '   Format_champs_de_données : la chaine des formats alimentée au besoin
        '   Titre_colonne : titre de la colonne à empiler

        ' Entrées :
        Dim Numéro_colonne As Long
        ' Static keeps the counter between calls. A sequence must start with a call that passes
        ' Première_colonne, or the counting continues from the previous sequence.
        Static Numéro_colonne_de_titre As Long

        If Première_colonne <> "" Then
            Format_champs_de_données = ""
            Numéro_ligne_colonne(Première_colonne, Numéro_colonne, Numéro_colonne_de_titre)

            ' On commencera à incrémenter la colonne à chaque nouvelle colonne de titre
            Numéro_colonne_de_titre = Numéro_colonne_de_titre - 1

            Définition_colonne = ""
            Piles.Vider_pile(Pile_titres)
        Else

            ' Ajouter le format dans le champ de données
            Format_champs_de_données = Format_champs_de_données & Format_colonne

            ' Passer à la prochaine colonne
            Numéro_colonne_de_titre = Numéro_colonne_de_titre + 1

            ' Renvoyer la colonne correspondante
            Définition_colonne = Nom_colonne(Numéro_colonne_de_titre - 1)

            ' Ajouter le titre dans la pile
            Piles.Empiler(Pile_titres, Titre_colonne)

        End If

    End Function

    Public Function Jours_ouvrables(ByVal DateDebut As Date, ByVal DateFin As Date)

        ' Objet : Calculer la différence de jours ouvrés entre deux jours
        ' Arguments :
        '   DateDebut : la date de début
        '   DateFin : la date de fin
        ' Sortie :
        '   Jours_ouvrables : le nombre de jours ouvrables = entre hier et aujourd'hui, il y a un jour ouvré

        Dim W1 As Integer
        Dim DD1 As Integer
        Dim DD2 As Integer
        Dim DDT As Long


        If CStr(DateDebut) = "00/00/0000" Or CStr(DateFin) = "00/00/0000" Then
            Jours_ouvrables = ""
        End If

        DDT = DateDiff("d", DateDebut, DateFin)
        W1 = Int(DDT / 7)                 ' Nombre de semaines complètes
        DD1 = DDT - 7 * W1                ' Jours restants


        ' Jours de la semaine, du lundi (1) au dimanche (7)
        DD1 = Weekday(DateDebut, vbMonday)
        DD2 = Weekday(DateFin, vbMonday)
        If DD1 <= DD2 Then
            ' Example, Monday to Friday of the same week: W1 = 0, DD1 = 1, DD2 = 5, giving 4.
            ' Monday to the next Monday: W1 = 1 and DD1 = DD2, giving 5.
            Jours_ouvrables = (W1 * 5) + DD2 - DD1
        Else
            ' This branch is for when the end weekday comes before the start weekday in the week.
            ' Example, Friday to Monday: W1 = 0, (6 - 5) + 1 - 1 = 1.
            Jours_ouvrables = (W1 * 5) + (6 - DD1) + DD2 - 1
        End If
        ' A start on Sunday (7) adds one and an end on Sunday removes one, correcting the weekday
        ' arithmetic above.
        If DD1 = 7 Then Jours_ouvrables = Jours_ouvrables + 1
        If DD2 = 7 Then Jours_ouvrables = Jours_ouvrables - 1

    End Function

    Public Sub Déplacement_colonnes(ByVal Colonnes_déplacées As String, ByVal Colonne_destination As String)

        ' Objet : Déplacer des colonnes spécifiées pour les rétablir en ordre

        System.Diagnostics.Debugger.Break()

    End Sub

    Public Function Nom_utilisateur() As String

        ' Ajouté le 20/05/2015
        ' Objet : Retourner le nom de l'utilisateur de Windows
        Nom_utilisateur = Environ("username")

    End Function

    Public Function Utilisateur_développeur() As Boolean

        ' Ajouté le 20/05/2015
        ' Objet : Savoir si l'utilisateur est un développeur

        Select Case LCase(Nom_utilisateur())
            Case "jean.martin"
                Return True

            Case "jean martin"
                Return True

            Case "jm"
                Return True

            Case Else
                Return False

        End Select

    End Function

    Public Sub Décharger_macro(ByVal Macro)

        ' Objet : Fermer une macro passée en argument
        ' Entrée : 
        '   Macro : le nom de la macro (avec ou sans l'extension .xla)

        If Right(LCase(Trim(Macro)), 4) <> ".xla" Then Macro += ".xla"
        Workbooks(Macro).Close()

    End Sub

    Public Function Macro_ouverte(ByVal Macro As String) As Boolean


        ' Objet : Tester si une macro est ouverte ou non, 
        '         ce que l'API Excel ne sait pas nativement.
        ' Entrée
        '   Macro : une chaîne contenant le nom du fichier à contrôler. Ex. Tic-Tac.xla, ou tic-tac
        ' Sortie 
        '  Macro_ouverte : booléen contenant le résultat du contrôle

        ' Si on a oublié de mentionner l'extension xla, on l'ajoute
        If Right(LCase(Trim(Macro)), 4) <> ".xla" Then Macro += ".xla"

        ' Test à la source
        On Error GoTo L0
        Dim Nom_macro As String = Workbooks(Macro).Name
        Return True

        ' Si le test est infructueux on se déroute vers la fin du programme et renvoie false
L0:     Return False

    End Function

    Public Function Extrait_chiffres_et_caractères(ByVal Chaine As String)

        ' Objet : Ne renvoyer que les caractères numériques et alphabétiques
        ' Entrée : Chaine : chaine de l'ensemble de caractères
        ' Sortie : Chaine réduite

        Dim Caractère As String
        Extrait_chiffres_et_caractères = ""

        ' Calcul
        For i As Long = 1 To Len(Chaine)
            Caractère = UCase(Mid(Chaine, i, 1))
            ' The test runs on an upper-cased copy but the original character is kept, so case is
            ' preserved. Example: "Ab-12 c" gives "Ab12c".
            If ("A" <= Caractère And Caractère <= "Z") Or ("0" <= Caractère And Caractère <= "9") Then Extrait_chiffres_et_caractères += Mid(Chaine, i, 1)
        Next

    End Function

    Public Sub Aller_en_haut()

        ' Objet : Aller en A1, puis sur la première cellule sous les volets figés

        Active_worksheet.Range("A1").Select()
        Excel_application.ActiveWindow.ScrollRow = 1
        Excel_application.ActiveWindow.ScrollColumn = 1
        ' SplitRow and SplitColumn count the frozen rows and columns, and are 0 when nothing is
        ' frozen. Example: panes frozen at A4 give SplitRow 3, so A4 is selected.
        Active_worksheet.Cells(Excel_application.ActiveWindow.SplitRow + 1 _
                               , Excel_application.ActiveWindow.SplitColumn + 1).Select()

    End Sub


    Public Sub Supprimer_lignes_cachées(ByVal Feuille As String, ByVal Colonne_identifiant As String)

        ' Objet : Supprimer les lignes cachées
        ' Entrées :
        '   Feuille : la feuille contenant les lignes cachées à supprimer
        '   Colonne_identifiant : la lettre de la colonne contenant un champ toujours rempli, permettant d'identifier la fin des données : A ou B par exemple

        ' Arguments d'entrée
        Dim ecran As Boolean

        ' Arguments locaux
        Dim Ligne As Long
        Dim ligneActive As Object

        ' Comportement à l'écran
        ecran = Active_workbook.Application.ScreenUpdating

        ' Annulation à l'écran
        Active_workbook.Application.ScreenUpdating = False

        ' Activation de la feuille
        Active_workbook.Sheets(Feuille).Activate()

        ' Suppression des lignes cachées
        Ligne = 2
        Do
            ligneActive = Active_worksheet.Rows(Ligne)
            ' The loop stops at the first row whose identifier cell is empty. The data must
            ' therefore have no gaps in that column, or the rows after a gap are never checked.
            ' The range is relative to the row, so "A1" means column A of that row.
            If String.IsNullOrEmpty(ligneActive.Range(Colonne_identifiant & "1")) = True Then Exit Do
            If ligneActive.Hidden Then
                ' After a delete the rows below move up, so Ligne is not advanced. The new row at
                ' the same index is checked next.
                ligneActive.Delete()
            Else
                Ligne = Ligne + 1
            End If
        Loop

        ' A l'écran
        Active_workbook.Application.ScreenUpdating = ecran

    End Sub

    Public Function Type_exécution() As String

        ' Ajout le 25/05/2018

        ' Objet : identifier le type d'exécution : depuis le serveur web, le réseau ou une clé USB

        If LCase(Left(Active_workbook.Path, 14)) = "\\web1.example" Then
            Return "WEB"
        ElseIf Dir_exist("W:\DIM") Then
            Return "RESEAU"
        ElseIf Left(Active_workbook.Path, 7) = "F:\_DIM" Then
            Return "USB"
        Else
            Return "?"

        End If

    End Function

    Public Sub Listing_variables_environnement()

        ' Objet : Lister les variables d'environnement dans un nouvel onglet 


        ' Initialisations
        Active_workbook.Application.ScreenUpdating = False
        Active_workbook.Application.DisplayAlerts = False

        ' Classeur actif
        On Error Resume Next
        Dim Classeur As Microsoft.Office.Interop.Excel.Workbook
        Classeur = Active_workbook()
        On Error GoTo 0

        ' Insérer une feuille
        If Classeur Is Nothing Then
            Workbooks.Add()
        Else
            Classeur.Sheets.Add()
        End If

        ' Remplir les valeurs en colonne A
        Dim Ligne As Integer
        Ligne = 1
        ' Environ(n) returns "" past the last variable, which ends the loop.
        Do While Environ(Ligne) <> ""
            Active_worksheet.Cells(Ligne, 1) = Environ(Ligne)
            Ligne = Ligne + 1
        Loop

        ' Séparer les 2 colonnes
        Active_worksheet.Range("A1:A" & Ligne - 1).TextToColumns(Other:=True, OtherChar:="=")
        Active_worksheet.Columns.AutoFit()

        ' Restorer les préférences
        Active_workbook.Application.DisplayAlerts = True
        Active_workbook.Application.ScreenUpdating = True

    End Sub

    Public Sub Copier_feuille_dans_fichier(ByVal Fichier_origine As String, ByVal Feuille As String, ByVal Fichier_destination As String)

        ' Objet : Copier la feuille spécifiée du fichier origine dans le fichier destination, à la fin des autres feuilles

        Workbooks(Extraire_masque(Fichier_origine)).Sheets(Feuille).Copy(After:=Workbooks(Extraire_masque(Fichier_destination)).Sheets(Workbooks(Extraire_masque(Fichier_destination)).Sheets.Count))

    End Sub

    Public Sub Ajouter_au_tableau(ByRef Tableau As Object, ByVal Options As String, ParamArray Valeurs() As Object)

        ' Objet : Ajouter les valeurs à un tableau 2D (colonne, ligne)
        ' Entrée : 
        '   Tableau : tableau à compléter. S'il est vide, il est redimensionné au nombre de valeurs, à partir de la ligne 0.
        '   Options : "UNIQUE" - l'ajout des valeurs ne s'effectue que si la première valeur n'existe pas déjà en première colonne
        '   Valeurs : valeurs à ajouter, dans l'ordre désiré. 

        ' Entrées locales
        Dim Ligne As Long
        Dim Colonne As Long

        ' Rechercher l'unicité
        ' "UNIQUE" : Eliminer si la ligne existe déjà
        If InStr(Options, "UNIQUE") > 0 Then

            ' With UNIQUE, the first value is compared against column 0 of every row, and nothing
            ' is added when any row already holds it.
            For ColonneTableau As Long = 0 To UBound(Tableau, 2)
                If Tableau(0, ColonneTableau) = Valeurs(0) Then Exit Sub     ' Déjà présent : on quitte le sous-programme
            Next

        End If


        ' Ajouter
        ' Dimensionner le tableau s'il vient d'être initié, sinon ajouter une ligne
        If TypeName(Tableau(0, UBound(Tableau, 2))) = "Nothing" Then
            ' The array is laid out as (column, row) because ReDim Preserve can only grow the last
            ' dimension, so each new row adds to dimension 2. Values fill dimension 1 in the order
            ' given.
            ReDim Tableau(UBound(Valeurs), 0)             ' Une colonne par valeur
            Ligne = 0
        Else
            ReDim Preserve Tableau(UBound(Tableau, 1), UBound(Tableau, 2) + 1)
            Ligne = UBound(Tableau, 2)
        End If

        ' Ajouter les valeurs
        For Colonne = 0 To UBound(Valeurs)
            Tableau(Colonne, Ligne) = Valeurs(Colonne)
        Next

    End Sub

    Public Sub Trier_tableau(ByVal Tableau As Object, ByVal Colonne_triée As Integer)

        ' Objet : Trier un tableau de données à partir du contenu d'une colonne spécifiée
        ' Entrées : 
        '   Tableau : tableau de données ; il est modifié directement
        '   Colonne_triée : colonne à trier

        ' Tri par sélection
        Dim TempoRow As Object

        ' Début de Rows
        For Row0 As Integer = LBound(Tableau, 2) To UBound(Tableau, 2) - 1
            For Row As Integer = Row0 To UBound(Tableau, 2)
                ' The sort is ascending on the chosen column, and every column of the two rows is
                ' exchanged.
                If Tableau(Colonne_triée, Row) < Tableau(Colonne_triée, Row0) Then
                    For Colonne As Integer = LBound(Tableau, 1) To UBound(Tableau, 1)
                        TempoRow = Tableau(Colonne, Row0)
                        Tableau(Colonne, Row0) = Tableau(Colonne, Row)
                        Tableau(Colonne, Row) = TempoRow
                    Next
                End If
            Next Row
        Next Row0

    End Sub

    Public Sub Charger_liste_avec_tableau_2D(ByVal Liste As Object, ByVal Tableau As Object)

        ' Objet : Charger une liste multicolonne avec les valeurs d'un tableau 2D (colonne, ligne).
        ' N.B. : Le tri est accompli par la méthode « Trier_tableau ».
        ' Entrées : Liste : l'objet liste à charger
        ' Entrées : Tableau : le tableau contenant les colonnes à charger

        ' Variables entrées
        Dim Colonne As Long
        Dim Position As Long

        Liste.Clear()

        For Position = 0 To UBound(Tableau, 2)

            ' Première colonne
            Liste.AddItem(Tableau(0, Position))

            ' Lecture des autres colonnes de la ligne courante
            For Colonne = 1 To UBound(Tableau, 1)
                ' ListCount - 1 is the item just added by AddItem.
                Liste.List(Liste.ListCount - 1, Colonne) = Tableau(Colonne, Position)
            Next

        Next

    End Sub

    Public Sub Charger_tableau_2D_avec_liste(ByRef Tableau As Object, ByVal Liste As Object)

        ' Objet : Charger un tableau 2D (colonne, ligne) avec le contenu d'une liste multicolonne.
        ' Tableau : tableau de données

        ' Variables entrées
        Dim Colonne As Long
        Dim Position As Long

        ' Vérification si liste non vide
        If Liste.ListCount > 0 Then
            ' The array is shaped (column, row) like the other 2D tables in this module.
            ReDim Tableau(Liste.ColumnCount - 1, Liste.ListCount - 1)
        Else
            ' An empty list still yields a 1 by 1 array, so UBound calls on it do not fail.
            ReDim Tableau(0, 0)
        End If

        ' Despite its name, Colonne walks the list rows and Position walks the list columns.
        For Colonne = 0 To Liste.ListCount - 1
            For Position = 0 To Liste.ColumnCount - 1
                Tableau(Position, Colonne) = Liste.List(Colonne, Position)
            Next
        Next

    End Sub

    Public Function Chaine_correspondante_dans_tableau(ByVal Tableau As Object, ByVal Valeur_cherchée As String, ByVal Respect_casse As Boolean) As String

        ' Objet : Trouver la valeur 2 selon la valeur 1 dans un tableau 2D

        ' Respect_casse : la comparaison tient compte des majuscules et minuscules

        ' Recherche :
        Chaine_correspondante_dans_tableau = ""
        ' The first matching row wins, and "" is returned when nothing matches.
        For Ligne As Long = LBound(Tableau, 2) To UBound(Tableau, 2)
            If Respect_casse = True Then
                If Tableau(0, Ligne) = Valeur_cherchée Then
                    Chaine_correspondante_dans_tableau = Tableau(1, Ligne)
                    Exit For
                End If
            Else
                ' Both sides are upper-cased, so the comparison ignores case.
                If UCase(Tableau(0, Ligne)) = UCase(Valeur_cherchée) Then
                    Chaine_correspondante_dans_tableau = Tableau(1, Ligne)
                    Exit For
                End If
            End If
        Next

    End Function
    Public Function Chaine_existe_dans_tableau(ByVal Tableau As Object, ByVal Valeur_cherchée As String, ByVal Respect_casse As Boolean) As Boolean

        ' Objet : savoir si la valeur existe, selon la colonne 1 d'un tableau 2D

        ' Respect_casse : la comparaison tient compte des majuscules et minuscules

        ' Recherche :
        For Ligne As Long = LBound(Tableau, 2) To UBound(Tableau, 2)
            If Respect_casse = True Then
                If Tableau(0, Ligne) = Valeur_cherchée Then
                    Return True
                End If
            Else
                If UCase(Tableau(0, Ligne)) = UCase(Valeur_cherchée) Then
                    Return True
                End If
            End If
        Next

        ' Non trouvé ?
        Chaine_existe_dans_tableau = False

    End Function

    Public Sub Formatter_colonne_date(ByVal Colonne As String)

        ' Objet : Formatter une colonne au format date
        ' Entrée : Colonne : colonne concernée

        Active_worksheet.Columns(Colonne & ":" & Colonne).NumberFormat = "m/d/yyyy"
        Active_worksheet.Columns(Colonne & ":" & Colonne).HorizontalAlignment = XlHAlign.xlHAlignCenter

    End Sub

    Public Function Elimination_controles(ByVal Chaine As String)

        ' Objet : Eliminer les caractères non visibles de la chaine

        ' Initialisations
        Elimination_controles = ""

        For i As Long = 1 To Len(Chaine)
            ' Codes below 32, such as tab, CR and LF, are dropped. Every other character is kept.
            If Asc(Mid(Chaine, i, 1)) >= 32 Then
                Elimination_controles += Mid(Chaine, i, 1)
            End If
        Next

    End Function

    Public Function Max(ByVal x, ByVal y)

        ' Objet : Déterminer la valeur maximale entre deux variables
        If x > y Then
            Max = x
        Else
            Max = y
        End If

    End Function

    Public Function Min(ByVal x, ByVal y)

        ' Objet : Déterminer la valeur minimale entre deux variables
        If x < y Then
            Min = x
        Else
            Min = y
        End If

    End Function

    Public Function Entre(ByVal Valeur, ByVal Borne_inférieure, ByVal Borne_supérieure) As Boolean

        ' Both bounds are inclusive.
        If (Borne_inférieure <= Valeur And Valeur <= Borne_supérieure) Then
            Entre = True
        Else
            Entre = False
        End If

    End Function

    Public Function Type_objet(ByVal Objet As Object) As Code_objet

        ' Objet : Définir le type d'objet
        '   0 : Pas de sélection
        '   1 : Une zone
        '   2 : Un objet

        If Objet Is Nothing Then
            Return Code_objet.Rien
        ElseIf Not TypeOf Objet Is Excel.Range Then
            Return Code_objet.Objet_graphique
        ElseIf Objet.Cells Is Nothing = False Then
            Return Code_objet.Zone
        Else
            Return Code_objet.Rien
        End If

    End Function

    Public Enum Code_objet
        Rien = 0
        Zone = 1
        Objet_graphique = 2
    End Enum

    Public Sub Ouvrir_page_web(ByVal Page As String)
        ' Objet : ouvrir une page web
        ShellExecute(0, "", Page, "", "", 0)
    End Sub
    Public Sub Mettre_à_jour_statusbar(ByVal Texte As String)

        ' Objet : Mise à jour de la statusbar de façon homogène
        Active_workbook.Application.StatusBar = Left(Texte, 100) + IIf(Len(Texte) > 100, " ...", "")

    End Sub

    Public Function IsAlpha(ByVal x As String)

        ' Objet : Savoir si le caractère est une lettre
        Select Case UCase(x)
            ' The range test compares whole strings. Text longer than one character can still fall
            ' between "A" and "Z".
            Case "A" To "Z" : IsAlpha = 1
            Case Else : IsAlpha = 0
        End Select

    End Function

    Public Function IsAlphaNum(ByVal x As String)

        ' Objet : Savoir si le caractère est un chiffre ou une lettre
        If IsAlpha(x) = 1 Or IsNum(x) = 1 Then
            IsAlphaNum = 1
        Else
            IsAlphaNum = 0
        End If

    End Function

    Public Function IsDecim(ByVal x As String)

        ' Objet : Savoir si le caractère est un chiffre ou le signe moins
        If (Left(x, 1) >= "0" And Left(x, 1) <= "9" Or x = "-") Then
            IsDecim = 1
        Else
            IsDecim = 0
        End If

    End Function

    Public Function IsHexa(ByVal x As String)

        Dim Chiffres_hex As String       ' Chaine de comparaison
        Chiffres_hex = "0123456789ABCDEF"
        ' This returns the position in the digit string, 1 to 16, rather than 1 or 0; 0 means the
        ' character is not a hex digit. Example: "a" gives 11.
        IsHexa = InStr(1, Chiffres_hex, UCase(x))

    End Function

    Public Function IsLower(ByVal x As String)

        ' Objet : Savoir si le caractère est une lettre minuscule
        If Left(x, 1) >= "a" And Left(x, 1) <= "z" Then
            IsLower = 1
        Else
            IsLower = 0
        End If

    End Function

    Public Function IsNum(ByVal x As String)

        ' Objet : Savoir si le caractère est un chiffre
        Select Case UCase(x)
            Case "0" To "9" : IsNum = 1
            Case Else : IsNum = 0
        End Select

    End Function

    Public Function IsUpper(ByVal x As String)

        ' Objet : Savoir si le caractère est une lettre majuscule
        If Left(x, 1) >= "A" And Left(x, 1) <= "Z" Then
            IsUpper = 1
        Else
            IsUpper = 0
        End If

    End Function

    Public Function Active_worksheet() As Excel.Worksheet
        ' ActiveSheet is Nothing when no workbook is open.
        Return Globals.ThisAddIn.Application.ActiveSheet
        ' ajouté 12/10/2011
    End Function

    Public Function Excel_application() As Excel.Application
        Return Globals.ThisAddIn.Application
        ' ajouté 12/10/2011
    End Function

    Public Function Workbooks() As Excel.Workbooks
        Return Globals.ThisAddIn.Application.Workbooks
        ' ajouté 20/08/2021
    End Function

    Public Function Active_workbook() As Excel.Workbook
        ' ActiveWorkbook is Nothing when no workbook is open.
        Return Excel_application.ActiveWorkbook
    End Function

    Public Function Active_selection() As Excel.Range
        ' Objet : Retourner la sélection
        Return Globals.ThisAddIn.Application.Selection
    End Function


End Module
