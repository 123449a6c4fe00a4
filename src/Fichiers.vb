' Path, file and directory helpers for the workbook-based program, built on classic Visual Basic
' file routines, the Windows API, the Scripting and ADODB COM objects and .NET IO. Path strings
' are split by scanning from the right for a "\", ":" or "/" separator, and those splitting
' helpers feed most other routines. The wrappers for copy, move, rename, delete, directory
' creation and file reading route through Action_fichier, which picks the operation from a command
' string and answers errors with a dialog that can retry. Several routines use Dir, whose listing
' state is global, so Chercher_fichier keeps the last directory in a module field to know whether
' to continue a listing or start one.
Imports Microsoft.Office.Core

Module Fichiers
    ''' <summary>
    ''' Directory of the listing Chercher_fichier is walking; when the next call passes the same
    ''' value, Dir() without arguments continues that listing instead of restarting it.
    ''' </summary>
    Private rep_precedent As String

    ''' <summary>
    ''' ANSI API: the caller passes a preallocated String buffer and its size, the path is written
    ''' into it, and the return value is the path length, or 0 on failure.
    ''' </summary>
    Public Declare Function GetSystemDirectory Lib "kernel32" Alias "GetSystemDirectoryA" (ByVal lpBuffer As String, ByVal nSize As Integer) As Integer

    Public Function Répertoire_système_windows() As String
        Dim répertoire As String
        Répertoire_système_windows = ""
        ' The buffer must exist before the call because the API writes into it rather than
        ' returning a new string.
        répertoire = Space(255)
        If GetSystemDirectory(répertoire, 255) > 0 Then
            Dim position As Integer

            ' The API ends the path with a null character, so everything from the first Chr(0) on
            ' is leftover padding and is cut off.
            position = InStr(répertoire, Chr(0))
            If position > 0 Then répertoire = Left(répertoire, position - 1)
            répertoire = Trim(répertoire)
            ' A trailing backslash is ensured so callers can append a file name directly, e.g.
            ' "C:\X" becomes "C:\X\".
            If Right(répertoire, 1) <> "\" Then répertoire = répertoire & "\"
            Répertoire_système_windows = répertoire
        End If
    End Function



    ''' <summary>
    ''' Returns -1 on success and 0 after an error box. Fichier goes through CStr, so any value with
    ''' a string form is accepted, and Output mode creates the file or replaces its contents.
    ''' </summary>
    Public Function Chaine_vers_fichier(Fichier As Object, Chaine As String) As Integer
        On Error GoTo L1
        Dim n_fichier As Integer
        n_fichier = FreeFile()
        FileOpen(n_fichier, CStr(Fichier), OpenMode.Output)
        Print(n_fichier, Chaine)
        FileClose(n_fichier)
        Chaine_vers_fichier = -1

L0:     Exit Function
' The error box shows the file name in upper case plus the error text, then Resume L0 leaves
' through the normal exit so the error state is cleared.
L1:     MsgBox("Erreur en ouvrant le fichier : " + Chr(13) + UCase(Fichier) + Chr(13) + Err.Description,
                vbExclamation, Active_workbook.Name)
        Chaine_vers_fichier = 0
        Resume L0
    End Function

    ''' <summary>
    ''' Chooses a case from whether the second character is ":" and whether the first or third is
    ''' "\", then prefixes the matching current directory; e.g. "\temp\x" keeps only the drive
    ''' letter and colon of the current directory and becomes "C:\temp\x" when the current drive is
    ''' C.
    ''' </summary>
    Public Function Chemin_complet(Chemin As String) As String
        If Mid(Chemin, 2, 1) = ":" And Mid(Chemin, 3, 1) = "\" Then
            'chemin total avec unité de lecteur
            Chemin_complet = Chemin
        ElseIf Mid(Chemin, 2, 1) = ":" And Mid(Chemin, 3, 1) <> "\" Then
            'chemin relatif avec unité de lecteur
            Chemin_complet = Répertoire_courant(Mid(Chemin, 1, 1)) + Mid(Chemin, 3)
        ElseIf Mid(Chemin, 2, 1) <> ":" And Mid(Chemin, 1, 1) = "\" Then
            'chemin total sans unité de lecteur
            Chemin_complet = Left(Répertoire_courant(""), 2) & Chemin
        ElseIf Mid(Chemin, 2, 1) <> ":" And Mid(Chemin, 1, 1) <> "\" Then
            'chemin relatif sans unité de lecteur
            Chemin_complet = Répertoire_courant("") + Chemin
        Else
            Chemin_complet = ""
        End If
    End Function

    ''' <summary>
    ''' Pushes each file name of the folder, without its path, onto the stack named by Pile_fichiers
    ''' through Piles.Empiler, in the order the Scripting Files collection yields them.
    ''' </summary>
    Public Sub Empiler_fichiers(Pile_fichiers As String, Répertoire As String, Masque As String)
        Dim fld As Scripting.Folder, fi As Scripting.File
        Dim fls As Scripting.Files

        Call Formater_chemin(Répertoire)
        ' GetFolder raises an error for a missing directory; nothing here handles it, so the error
        ' reaches the caller.
        fld = CType(CreateObject("Scripting.FileSystemObject"), Scripting.FileSystemObject).GetFolder(Répertoire)
        fls = fld.Files
        For Each fi In fls
            Piles.Empiler(Pile_fichiers, fi.Name)
        Next
    End Sub

    ''' <summary>
    ''' Same pattern as Empiler_fichiers but pushes the names of the immediate subfolders only;
    ''' deeper levels are not visited.
    ''' </summary>
    Public Sub Empiler_répertoires(Pile_répertoires As String, Répertoire As String, Masque As String)
        Dim fld As Scripting.Folder, sf As Scripting.Folder
        Dim fls As Scripting.Folders

        fld = CType(CreateObject("Scripting.FileSystemObject"), Scripting.FileSystemObject).GetFolder(Répertoire)
        fls = fld.SubFolders
        For Each sf In fls
            Piles.Empiler(Pile_répertoires, sf.Name)
        Next
    End Sub

    'parcours d'un répertoire et retourne les informations sur les fichiers
    Public Sub Chercher_fichier(ByRef Fichier As String, ByRef Taille_du_fichier As String, ByRef Heure_du_fichier As String,
                                ByRef Date_du_fichier As String, Répertoire As String, ByRef Type_du_fichier As String)
        ' Each call yields one entry of Répertoire through the ByRef parameters, so callers loop
        ' until Fichier comes back empty; Répertoire may be a directory or a Dir pattern.
        Dim nom_complet As String
        Dim temp As Date

        ' An empty directory clears the remembered one, so the next call starts a fresh Dir
        ' listing even for the same directory as before.
        If Répertoire = "" Then
            rep_precedent = ""
            Exit Sub
        End If
' Loop target: ".", ".." and entries that are neither file nor directory jump back here to fetch
' the next one, so one call can consume several Dir results.
L1:
        If rep_precedent = Répertoire Then
            nom_complet = Dir()
        Else
            rep_precedent = Répertoire
            ' The attribute flags make Dir also return hidden, system and directory entries, not
            ' only normal files.
            nom_complet = Dir(Répertoire, vbHidden Or vbSystem Or vbDirectory)
        End If

        ' Dir returns an empty string when the listing is exhausted; Fichier is cleared as the end
        ' signal and the other outputs keep their previous values.
        If nom_complet = "" Then
            Fichier = ""
            Exit Sub
        End If

        If nom_complet <> "." And nom_complet <> ".." Then
            ' Extraire_chemin drops any mask from Répertoire, so for "C:\data\*.txt" the entry
            ' path becomes "C:\data\" plus the name Dir returned.
            Fichier = Extraire_chemin(Répertoire) + nom_complet
            ' IO.File.Exists is used rather than File_exist because a Dir call here would replace
            ' the listing that the next Dir() continues; it returns False for directories, which
            ' go to the next branch.
            If IO.File.Exists(Fichier) Then
                temp = FileDateTime(Fichier)
                Date_du_fichier = Format(temp, "dd/MM/yyyy")
                Heure_du_fichier = Format(temp, "HH:mm")
                ' Str puts a leading space before a non-negative number, so a 1024-byte file gives
                ' " 1024".
                Taille_du_fichier = Str(FileLen(Fichier))
                ' Type is "R" for a directory and "F" for a file. The date is dd/MM/yyyy and the
                ' time HH:mm.
                If (GetAttr(Fichier) And vbDirectory) = vbDirectory Then
                    Type_du_fichier = "R"
                Else
                    Type_du_fichier = "F"
                End If
            ElseIf Dir_exist(Fichier) Then
                ' FileDateTime and FileLen take files only.
                temp = IO.Directory.GetLastWriteTime(Fichier)
                Date_du_fichier = Format(temp, "dd/MM/yyyy")
                Heure_du_fichier = Format(temp, "HH:mm")
                ' Directories get size 0 in the same Str form, " 0".
                Taille_du_fichier = Str(0)
                Type_du_fichier = "R"
            Else
                ' The entry is reported and then skipped by fetching the next one.
                MsgBox("La fonction 'GetAttr' ne fonctionne pas avec le fichier" & Chr(10) & Fichier, vbExclamation, Active_workbook.Name)
                GoTo L1
            End If
        Else
            GoTo L1
        End If
    End Sub

    ' le paramètre masque est de la forme nom de répertoire 
    ' suivi éventuellement d'un masque de fichier
    ' le résultat vaut 2 si des répertoires sont présents, plus 1 si des fichiers sont présents
    Public Function Contenu_répertoire(Masque As String)
        ' i and j are flags, not counts, so the result lies between 0 and 3: one subfolder and two
        ' files give 2*1 + 1 = 3, and an empty or missing directory gives 0.
        Dim Répertoire As String, fichier As String
        Dim i As Integer, j As Integer
        Répertoire = Extraire_chemin(Masque)
        ' With vbDirectory, Dir lists subdirectories together with normal files; hidden and system
        ' entries are not included.
        fichier = Dir(Masque, vbDirectory)
        Do While fichier <> ""
            If fichier <> "." And fichier <> ".." Then
                ' Dir returns bare names, so the directory part of the mask is put back in front
                ' for GetAttr.
                If (GetAttr(Répertoire + fichier) And vbDirectory) = vbDirectory Then
                    i = 1
                Else
                    j = 1
                End If
            End If
            fichier = Dir()
        Loop
        Return i * 2 + j
    End Function

    'création d'un répertoire
    Public Function Créer_répertoire(Répertoire As String)
        ' An existing directory counts as success because Action_fichier skips the creation step
        ' then.
        Return Action_fichier("CREER REPERTOIRE", Répertoire, "")
    End Function

    'création d'une arborescence de répertoires
    Public Function Créer_arborescence(Répertoire As String)
        ' Returns an empty string for a blank argument; otherwise it returns Action_fichier's -1
        ' or 0 for the last level.
        Créer_arborescence = ""
        Répertoire = Trim(Répertoire)
        If Répertoire <> "" Then
            If Right(Répertoire, 1) = "\" Then Répertoire = Left(Répertoire, Len(Répertoire) - 1)
            ' Missing parents are created first by recursion: for "C:\a\b\c\" the trailing slash
            ' is dropped, "C:\a\b\" is created if absent (which in turn checks "C:\a\"), then
            ' "C:\a\b\c" itself.
            If Not Dir_exist(Extraire_chemin(Répertoire)) Then Créer_arborescence(Extraire_chemin(Répertoire))
            Return Action_fichier("CREER REPERTOIRE", Répertoire, "")
        End If
    End Function

    'copie d'un fichier
    Public Function Copier_fichier(Fichier As String, Fichier_destination As String, Optional Options As String = "") As Integer
        ' Options is passed on: "SANS_COPIE_DOUBLON" skips a destination whose timestamp matches
        ' the source, and "SANS_ERREUR" returns 0 without a dialog on failure.
        Return Action_fichier("COPIER FICHIER", Fichier, Fichier_destination, Options)
    End Function


    'déplacement d'un fichier
    Public Function Déplacer_fichier(Fichier As String, Fichier_destination As String) As Integer
        ' Performed as a copy followed by a delete in Action_fichier, so an existing destination
        ' makes the copy fail.
        Return Action_fichier("DEPLACER FICHIER", Fichier, Fichier_destination)
    End Function

    ' teste l'existence d'un répertoire
    Public Function Dir_exist(Répertoire As String)
        ' Any GetAttr error, such as a missing path, becomes False, and a path to a file gives
        ' False because the directory bit is clear.
        On Error GoTo L1

        If (GetAttr(Répertoire) And vbDirectory) = vbDirectory Then
            Return True
        Else
            Return False
        End If

L0:     Exit Function
L1:
        Dir_exist = False
        Resume L0
    End Function

    ' gestion des fichiers au niveau système
    Public Function Action_fichier(Action As String, Chaine1 As String, ByRef Chaine2 As String, Optional Options As String = "") As Integer
        ' Returns -1 when the selected action completes, including an action name that matches no
        ' Case, and 0 when the error dialog is cancelled or SANS_ERREUR is set. Chaine2 is ByRef:
        ' it is trimmed in place and, for "FICHIER VERS CHAINE", receives the file contents.
        Dim Chaine_erreur As String, reponse As Integer
        Dim Chaine_temp As String
        Dim n_fichier As Integer

        Chaine_temp = Trim(Chaine1)
        Chaine2 = Trim(Chaine2)
        ' Error handling starts after the trims, and each Case sets Chaine_erreur before its file
        ' calls so the dialog names the operation that failed.
        On Error GoTo L16

        Select Case UCase(Action)
            Case "RENOMMER FICHIER"
                Chaine_erreur = "du changement de nom du fichier " + Chr(10) + "    " +
                    UCase(Chaine_temp) + Chr(10) + "en " + Chr(10) + "    " + UCase(Chaine2)
                My.Computer.FileSystem.RenameFile(Chaine_temp, Chaine2)

            Case "EFFACER FICHIER"
                Chaine_erreur = "de la suppression du fichier " + Chr(10) + "    " +
                    UCase(Chaine_temp)
                ' Deleting a missing file is not treated as an error; the check turns it into a
                ' silent success.
                If File_exist(Chaine_temp) Then
                    My.Computer.FileSystem.DeleteFile(Chaine_temp)
                End If

            Case "DEPLACER FICHIER"
                Chaine_erreur = "du déplacement du fichier " + Chr(10) + "    " +
                    UCase(Chaine_temp) + Chr(10) + "vers le fichier " + Chr(10) +
                    "    " + UCase(Chaine2)
                ' The source is deleted only after the copy succeeded; if the copy fails, the
                ' source stays where it was.
                My.Computer.FileSystem.CopyFile(Chaine_temp, Chaine2)
                My.Computer.FileSystem.DeleteFile(Chaine_temp)

            Case "COPIER FICHIER"
                Chaine_erreur = "de la copie du fichier " + Chr(10) + "    " +
                    UCase(Chaine_temp) + Chr(10) + "vers le fichier " + Chr(10) +
                    "    " + UCase(Chaine2)
                ' Without the option, CopyFile fails on an existing destination. With it, a
                ' missing destination is copied, and an existing one is overwritten only when its
                ' last-write time differs from the source's, earlier or later.
                If InStr(Options, "SANS_COPIE_DOUBLON") <= 0 Then
                    My.Computer.FileSystem.CopyFile(Chaine_temp, Chaine2)
                Else
                    If Not File_exist(Chaine2) Then
                        My.Computer.FileSystem.CopyFile(Chaine_temp, Chaine2)
                    Else
                        If FileDateTime(Chaine_temp) <> FileDateTime(Chaine2) Then
                            'modification
                            My.Computer.FileSystem.CopyFile(Chaine_temp, Chaine2, True)
                        End If
                    End If
                End If

            Case "CREER REPERTOIRE"
                Chaine_erreur = "de la création du répertoire " + Chr(10) +
                    "    " + UCase(Chaine_temp)
                If Not Dir_exist(Chaine_temp) Then
                    My.Computer.FileSystem.CreateDirectory(Chaine_temp)
                End If

            Case "EFFACER REPERTOIRE"
                Chaine_erreur = "de la suppression du répertoire " + Chr(10) +
                    "    " + UCase(Chaine_temp)
                ' The trailing backslash is removed so the path can equal CurDir, which has none
                ' except at a drive root.
                If Right(Chaine_temp, 1) = "\" Then
                    Chaine_temp = Left(Chaine_temp, Len(Chaine_temp) - 1)
                End If
                If CurDir() = Chaine_temp Then
                    MsgBox("Suppression du répertoire " + Chr(10) + "    " +
                           UCase(Chaine_temp) + Chr(10) + Chr(10) +
                           "Impossible de supprimer le répertoire courant !",
                           vbExclamation, Active_workbook.Name)
                    Action_fichier = 0
                    Exit Function
                End If
                If Dir_exist(Chaine_temp) Then
                    ' RmDir removes only an empty directory, so a non-empty one raises an error
                    ' and goes to the handler; Effacer_arborescence is the routine that empties a
                    ' tree.
                    RmDir(Chaine_temp)
                End If

            Case "FICHIER VERS CHAINE"
                Chaine_erreur = "de la lecture du fichier " + Chr(10) + "    " +
                    UCase(Chaine_temp)
                If File_exist(Chaine_temp) Then
                    n_fichier = FreeFile()
                    ' Binary mode with LOF reads the whole file in one InputString call without
                    ' line-end handling; a missing file leaves Chaine2 unchanged and the function
                    ' still returns -1.
                    FileOpen(n_fichier, Chaine_temp, OpenMode.Binary)
                    Chaine2 = InputString(n_fichier, LOF(n_fichier))
                    FileClose(n_fichier)
                End If
        End Select
        Action_fichier = -1

L15:    Exit Function

L16:
        ' n_fichier is set only in the file-reading case, so only that handle is closed before
        ' returning 0.
        If InStr(Options, "SANS_ERREUR") > 0 Then
            If n_fichier <> 0 Then FileClose(n_fichier)
            Action_fichier = 0
            Resume L15
        End If

        ' Only a Cancel answer ends the operation with 0; any other answer reaches Resume, which
        ' runs the failing statement again, so a lasting error keeps prompting.
        reponse = MsgBox("Une erreur s'est produite lors " + Chaine_erreur + Chr(10) + Chr(10) + Err.Description,
                         vbExclamation + vbOKCancel + vbYesNo, Active_workbook.Name)
        If reponse = vbCancel Then
            If n_fichier <> 0 Then FileClose(n_fichier)
            Action_fichier = 0
            Resume L15
        End If

        Resume
    End Function

    'effacement d'un fichier
    Public Function Effacer_fichier(Fichier As String) As Integer
        ' A missing file returns -1 with no dialog.
        Return Action_fichier("EFFACER FICHIER", Fichier, "")
    End Function

    ' effacement d'un répertoire
    Public Function Effacer_répertoire(Répertoire As String)
        ' The current directory is refused with a message and 0, and the directory must already be
        ' empty.
        Return Action_fichier("EFFACER REPERTOIRE", Répertoire, "")
    End Function

    ' extrait le chemin d'un fichier complet
    Public Function Extraire_chemin(Fichier As String) As String
        Dim nom_fichier As String
        nom_fichier = Fichier
        ' Keeps everything up to and including the last "\", "/" or ":". "C:\a\b.txt" gives "C:\a\",
        ' "D:f.txt" gives "D:", and a bare name gives "".
        While nom_fichier <> "" And Right(nom_fichier, 1) <> "\" And Right(nom_fichier, 1) <> ":" And Right(nom_fichier, 1) <> "/"
            nom_fichier = Left(nom_fichier, Len(nom_fichier) - 1)
        End While

        Return nom_fichier
    End Function

    ' extrait l'extension d'un fichier complet
    Public Function Extraire_extension(Fichier As String) As String
        Dim nom_temp As String, temp As String

        temp = ""
        ' InStr returns a position, and any nonzero position counts as True here.
        If InStr(1, Fichier, ".") Then
            nom_temp = Fichier
            ' Collects the characters after the last dot, and only the first three are kept:
            ' "a.b.html" gives "htm" and "x.txt" gives "txt".
            While nom_temp <> "" And Right(nom_temp, 1) <> "."
                temp = Right(nom_temp, 1) + temp
                nom_temp = Left(nom_temp, Len(nom_temp) - 1)
            End While
            Return Left(temp, 3)
        End If
        Return ""
    End Function

    ' extrait le nom du fichier sans son extension
    Public Function Extraire_fichier(Nom As String) As String
        Dim temp As String, mask As String

        temp = ""
        ' Works on the name after the last separator and keeps the characters before its first
        ' dot: "C:\d\a.b.txt" gives "a", and a name starting with a dot gives "".
        mask = Extraire_masque(Nom)
        While mask <> "" And Left(mask, 1) <> "."
            temp = temp + Left(mask, 1)
            mask = Mid(mask, 2)
        End While
        Return temp
    End Function

    ' extrait l'unité de lecteur du nom de fichier, si elle est absente le lecteur courant est retourné
    Public Function Extraire_lecteur(Fichier As String) As String
        Dim lec As String
        lec = Left(Fichier, 2)
        ' "D:\x" gives "D:"; a path without a drive, such as "\\srv\x" or "x.txt", takes the first
        ' two characters of the current directory.
        If Right(lec, 1) <> ":" Then lec = Left(CurDir(), 2)
        Return lec
    End Function

    ' extrait le masque d'un chemin
    Public Function Extraire_masque(Fichier As String) As String
        Dim nom_fichier As String
        Dim temp As String
        nom_fichier = Fichier
        temp = ""
        ' Counterpart of Extraire_chemin: "C:\a\*.txt" gives "*.txt", and the two results joined
        ' rebuild the input.
        While nom_fichier <> "" And Right(nom_fichier, 1) <> "\" And Right(nom_fichier, 1) <> ":" And Right(nom_fichier, 1) <> "/"
            temp = Right(nom_fichier, 1) + temp
            nom_fichier = Left(nom_fichier, Len(nom_fichier) - 1)
        End While
        Return temp
    End Function

    'retourne le nom de la copie d'un fichier
    Public Function Fichier_Bak(Fichier As String) As String
        Dim n_point As Integer
        ' InStr finds the first dot in the whole string and everything from it is replaced, so
        ' "C:\d\a.tar.gz" gives "C:\d\a.BAK".
        n_point = InStr(Fichier, ".")
        If n_point = 0 Then
            Fichier_Bak = Fichier + ".BAK"
        Else
            Fichier_Bak = Mid(Fichier, 1, n_point - 1) + ".BAK"
        End If
    End Function

    ' affecte un fichier texte à une variable, un textbox ou un rchtextbox
    Public Function Fichier_vers_chaine(Fichier As String, ByRef Texte As Object,
                                        Optional ByVal Sans_erreur As Boolean = False) As Integer
        Dim Chaine As String
        Chaine = ""
        On Error GoTo L3

        Fichier_vers_chaine = Action_fichier("FICHIER VERS CHAINE", Fichier, Chaine)

        ' The reading step handles its own errors, so the handler below catches failures while
        ' filling the target; the target is chosen by its runtime type name, and any other type is
        ' left as it was.
        Select Case TypeName(Texte)
            Case "TextBox"
                Texte.Text = Chaine
            Case "RichTextBox"
                Texte.Text = Chaine
            Case "String"
                ' Texte is ByRef, so this replaces the caller's String variable itself.
                Texte = Chaine
        End Select

L2:     Exit Function

L3:     If Sans_erreur = False Then
            MsgBox("Erreur en ouvrant le fichier : " & Chr(13) & UCase(Fichier) & Chr(13) & Err.Description,
                   vbExclamation, Active_workbook.Name)
        End If

        Resume L2
    End Function

    ' teste l 'existence d'un fichier
    Public Function File_exist(Fichier As String)
        ' Dir with vbNormal matches plain files, so a directory is not reported; a wildcard
        ' argument gives True when any file matches.
        If Trim(Fichier) = "" Then
            File_exist = False
        Else
            File_exist = (Dir(Fichier, vbNormal) <> "")
        End If
    End Function

    ' formate un chemin en ajoutant le caractère "\" si il est absent
    Public Function Formater_chemin(Chemin As String) As String
        ' Adds "\" unless the trimmed path is blank or already ends in "\" or ":": "C:\a" gives
        ' "C:\a\", and "C:" stays as it is so it still refers to the drive's current directory.
        Chemin = Trim(Chemin)
        If Right(Chemin, 1) <> "\" And Right(Chemin, 1) <> ":" And Chemin <> "" Then
            Formater_chemin = Chemin + "\"
        Else : Formater_chemin = Chemin
        End If
    End Function

    ' renomme un fichier
    Public Function Renomme_fichier(Fichier As String, Nouveau_nom As String) As Integer
        ' Nouveau_nom goes straight to RenameFile, which takes a bare new name, not a path.
        Return Action_fichier("RENOMMER FICHIER", Fichier, Nouveau_nom)
    End Function

    ' retourne le répertoire courant d'une unité de lecteur
    Public Function Répertoire_courant(Unité As String) As String
        ' CurDir with an empty string gives the current directory of the current drive; with a
        ' drive letter it gives that drive's.
        Répertoire_courant = CurDir(Unité)
    End Function

    ' sépare le chemin et le masque d'un fichier complet
    Public Sub Sépare_chemin_masque(ByRef Chemin As String, ByRef Masque As String)
        ' Splits in place: Chemin "C:\a\*.txt" becomes "C:\a\" and Masque becomes "*.txt". Unlike
        ' Extraire_chemin, "/" does not count as a separator here.
        Masque = ""
        While Chemin <> "" And Right(Chemin, 1) <> "\" And Right(Chemin, 1) <> ":"
            Masque = Right(Chemin, 1) + Masque
            Chemin = Left(Chemin, Len(Chemin) - 1)
        End While
    End Sub

    ' teste le type d'une unité de lecteur reseau
    Public Function Type_Lecteur(drvpath)
        Dim fso As Object
        Dim drv As Object
        Dim strDrvType As String
        strDrvType = ""
        On Error GoTo erreurType
        fso = CreateObject("Scripting.FileSystemObject")
        ' GetAbsolutePathName resolves relative input against the current directory before
        ' GetDriveName takes the drive, so a bare file name reports the current drive's type.
        drv = fso.GetDrive(fso.GetDriveName(fso.GetAbsolutePathName(drvpath)))

        Select Case drv.DriveType
            Case 0
                strDrvType = "Inconnu"
            Case 1
                strDrvType = "Amovible"
            Case 2
                strDrvType = "Fixe"
            Case 3
                strDrvType = "Réseau"
            Case 4
                strDrvType = "CD-ROM"
            Case 5
                strDrvType = "Disque RAM"
        End Select

        Type_Lecteur = strDrvType
        fso = Nothing
        Exit Function

' Any error, such as a drive that is missing or not ready, gives "Inconnu".
erreurType:

        strDrvType = "Inconnu"
        Type_Lecteur = strDrvType
    End Function

    ' retourne le numéro de série d'un lecteur
    Public Function SN_lecteur(drvpath)
        ' Resolves the drive the same way as Type_Lecteur, but has no error handler, so a missing
        ' or not-ready drive raises to the caller.
        Dim fso As Object
        Dim d As Object
        fso = CreateObject("Scripting.FileSystemObject")
        d = fso.GetDrive(fso.GetDriveName(fso.GetAbsolutePathName(drvpath)))

        SN_lecteur = d.SerialNumber
        fso = Nothing
    End Function

    ' sélection d'un fichier
    Public Function Sélection_fichier(Titre As String, Filtre As String, Fichier_par_défaut As String,
       Vue As MsoFileDialogView, Optional Options As String = "") As String
        Dim resultat As String

        resultat = ""
        ' Options is compared in upper case, so "save" and "SAVE" both select the save dialog;
        ' otherwise an open dialog with a single selection is shown.
        Dim chaine As String = UCase(Options)

        Dim objDialog As Object
        If InStr(chaine, "SAVE") >= 1 Then
            objDialog = New System.Windows.Forms.SaveFileDialog()
        Else
            objDialog = New System.Windows.Forms.OpenFileDialog()
        End If


        ' The dialog is late-bound through Object, so MultiSelect and Filter, which are set only
        ' for the open dialog, resolve at run time on whichever class was created.
        With objDialog
            If InStr(chaine, "SAVE") < 1 Then
                .MultiSelect = False
            End If
            .Title = Titre
            If InStr(chaine, "SAVE") < 1 Then
                .Filter = Filtre
            End If
            .FileName = Fichier_par_défaut
        End With

        If objDialog.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            ' With single selection FileNames holds one path, which the loop leaves in resultat; a
            ' cancelled dialog returns "".
            For Each ligne In objDialog.FileNames
                resultat = ligne
            Next
        Else
            resultat = ""
        End If

        objDialog = Nothing
        Return resultat
    End Function

    ' efface l'arborescence et les fichiers d'un chemin
    ' chemin = "d:\r1\"
    Public Function Effacer_arborescence(Chemin As String,
                                         Optional ByVal FichiersVidesSeulement As Boolean = False) As Boolean
        ' Works depth-first: all entries of the directory are collected before anything is
        ' deleted, because the recursive calls run Dir themselves and would replace this listing.
        ' Files are then deleted, subdirectories recursed into, and the directory removed; the
        ' result is True, or False when an error reaches L0.
        Dim ChDir As String = Formater_chemin(Chemin)
        Dim I As Long, dirnum As Long
        Dim fname As String
        ' Starts empty and grows one slot per entry with ReDim Preserve; dirnum counts the filled
        ' slots.
        Dim Rép() As String = {}
        Dim fichier_rep As String

        On Error GoTo L0

        fichier_rep = Dir(ChDir, _
         vbHidden Or vbSystem Or vbDirectory Or vbArchive)

        Do
            If (fichier_rep <> "") Then

                If (fichier_rep <> ".") And (fichier_rep <> "..") Then

                    ReDim Preserve Rép(dirnum)
                    If (GetAttr(ChDir & fichier_rep) And vbDirectory) = vbDirectory Then
                        ' A trailing "\" marks subdirectories so the second pass knows to recurse
                        ' into them.
                        Rép(dirnum) = ChDir & fichier_rep & "\"
                    Else
                        Rép(dirnum) = ChDir & fichier_rep
                    End If
                    dirnum = dirnum + 1

                End If

            Else : Exit Do
            End If
            fichier_rep = Dir()
        Loop


        ' effacement des fichiers ; un nom terminé par "\" indique un répertoire
        For I = 0 To dirnum - 1
            If Right(Rép(I), 1) = "\" Then
                ' The recursive result is ignored, so a failure inside a subdirectory does not
                ' stop this level.
                Effacer_arborescence(Rép(I), FichiersVidesSeulement)
            Else
                ' Errors on single files are skipped so one file that cannot be deleted does not
                ' stop the others; handling returns to L0 afterwards.
                On Error Resume Next
                fname = Rép(I)
                If Not FichiersVidesSeulement Then
                    ' Attributes are reset first so read-only files can be deleted too.
                    SetAttr(fname, vbNormal)
                    Kill(fname)
                Else
                    ' With FichiersVidesSeulement only zero-length files go; a directory that
                    ' still holds files then fails at RmDir, which makes the result False.
                    If FileLen(fname) = 0 Then
                        SetAttr(fname, vbNormal)
                        Kill(fname)
                    End If
                End If
                On Error GoTo L0
            End If
        Next I

        ' A drive root such as "D:\" is emptied but never removed; for other directories the
        ' trailing "\" is dropped before SetAttr and RmDir.
        If Right(ChDir, 2) <> ":\" Then
            SetAttr(Left(ChDir, Len(ChDir) - 1), vbNormal)
            RmDir(Left(ChDir, Len(ChDir) - 1))
        End If
        Return True

L0:
        Return False
    End Function

    ''' <summary>
    ''' Rebuilds the path one component at a time: each prefix ending before a "\" is looked up with
    ''' Dir, which returns the long name of that component, and the names are joined after the
    ''' drive. For example "C:\LONGNA~1\a.txt" gives "C:\Long name\a.txt", and any component that
    ''' does not exist makes the result "".
    ''' </summary>
    Public Function Nom_fichier_long(sShortName As String) As String
        Dim Fichier As String, Pointeur As Integer, Répertoire As String = ""

        ' The added "\" makes the last component end with a separator too, so it is looked up as
        ' well.
        sShortName = sShortName + "\"
        ' The search starts at the fourth character to skip the "C:\" root, so the input must
        ' begin with a drive letter, colon and backslash.
        Pointeur = InStr(4, sShortName, "\", CompareMethod.Binary)

        Do While Pointeur <> 0
            Fichier = Dir(Left(sShortName, Pointeur - 1), FileAttribute.Hidden Or FileAttribute.System Or FileAttribute.Directory)
            If Fichier = "" Then Return ""
            Répertoire = Répertoire + "\" + Fichier
            Pointeur = InStr(Pointeur + 1, sShortName, "\", CompareMethod.Binary)
        Loop

        Return Left(sShortName, 2) + Répertoire

    End Function

    ' retourne la date de last_modified_date d'un fichier
    Public Function Date_fichier(Fichier As String) As Date
        ' If FileDateTime fails, Resume Next skips the Return and the function gives Date's
        ' default value.
        On Error Resume Next
        Return FileDateTime(Fichier).Date
    End Function

    ' retourne l'heure de last_modified_date d'un fichier
    Public Function Heure_fichier(Fichier As String) As Date
        On Error Resume Next
        If File_exist(Fichier) Then
            ' Formatting to "HH:mm:ss" and parsing back with CDate keeps only the time of day;
            ' CDate("") raises an error that Resume Next swallows, so a missing file also gives
            ' the default Date.
            Return CDate(Format(FileDateTime(Fichier), "HH:mm:ss"))
        Else
            Return CDate("")
        End If
    End Function

    ' retourne la date et l'heure de last_modified_date d'un fichier
    Public Function Date_heure_fichier(Fichier As String) As Date
        On Error Resume Next
        If File_exist(Fichier) Then
            ' The date and time are joined as text and parsed again with CDate under the same
            ' culture that formatted them.
            Return CDate(Date_fichier(Fichier) & " " & Heure_fichier(Fichier))
        Else

            Return CDate("")
        End If

    End Function

    ' retourne la taille d'un fichier
    Public Function Taille_fichier(Fichier As String) As String
        On Error Resume Next
        If File_exist(Fichier) Then
            ' Size in units of 1024 bytes with three decimals: 1536 bytes gives 1.5, shown as
            ' "1.500 Ko" under an English culture.
            Return Format(FileLen(Fichier) / 1024, "###,###0.000") & " Ko"
        Else
            Return "0 Ko"
        End If

    End Function

    ' retourne le répertoire parent d'un répertoire
    Public Function Répertoire_parent(Répertoire As String) As String
        ' "C:\a\b\" gives "C:\a\", and "C:\" gives "C:" because the colon then stops the scan.
        Répertoire = Trim(Répertoire)
        If Right(Répertoire, 1) = "\" Then
            Répertoire = Left(Répertoire, Len(Répertoire) - 1)
        End If
        Return Extraire_chemin(Répertoire)
    End Function

    Public Function Lire_fichier_texte(MonFichier As String) As String
        On Error GoTo L0
        Dim n_fichier As Integer

        n_fichier = FreeFile()
        FileOpen(n_fichier, MonFichier, OpenMode.Binary, OpenAccess.Read)
        ' The string is pre-sized to the file length so FileGet fills it with the whole file in
        ' one call; any error closes the handle and returns "".
        Lire_fichier_texte = Space(LOF(n_fichier))
        FileGet(n_fichier, Lire_fichier_texte)
        FileClose(n_fichier)

        Exit Function

L0:
        FileClose(n_fichier)
        Lire_fichier_texte = ""

    End Function

    ' écriture d'un fichier texte
    Public Function Ecrire_fichier_texte(Fichier As String, Chaine As String)
        On Error GoTo L0
        Dim n_fichier As Integer

        n_fichier = FreeFile()
        ' Output mode replaces any existing file; an error only closes the handle, with no message
        ' and no return value.
        FileOpen(n_fichier, Fichier, OpenMode.Output)
        Print(n_fichier, Chaine)
        FileClose(n_fichier)

        Exit Function
L0:
        FileClose(n_fichier)
        Exit Function
    End Function

    ' cette fonction pourrait ne pas fonctionner si une dll de type COM n'est pas installée
    Public Function Lire_fichier_UTF8(Fichier As String) As String
        On Error GoTo L0

        ' The Charset must be set before loading so ReadText decodes the bytes as UTF-8; any
        ' failure, including the COM class not being available, returns "".
        Dim stm As Object = CreateObject("ADODB.Stream")
        stm.Charset = "utf-8"
        stm.Open()
        stm.LoadFromFile(Fichier)
        Return stm.ReadText 'convert all to UTF8
L0:
        Return ""
    End Function

    ' cette fonction pourrait ne pas fonctionner si une dll de type COM n'est pas installée
    Public Function Ecrire_fichier_UTF8(Fichier As String, Chaine As String)
        On Error GoTo L0


        ' Scripting's text files are ANSI or UTF-16 only, so the UTF-8 text goes through a stream.
        Dim a As Object = CreateObject("ADODB.Stream")
        a.Charset = "utf-8"
        a.Open()
        a.WriteText(Chaine)
        a.SaveToFile(Fichier, 2) ' 2 : remplace le fichier existant
        a.Close()
        Exit Function
L0:
        ' The stream is closed only if it was created before the failure, then the user is told
        ' the file could not be saved.
        If a IsNot Nothing Then a.Close()

        MsgBox("Impossible to save file :" & vbCrLf & vbCrLf & Fichier)
    End Function

    ' lecture d'un fichier texte avec l'encodage par défaut du flux ADODB
    Public Function Lire_fichier_UTF16(Fichier As String) As String
        On Error GoTo L0

        ' No Charset is set, so ReadText decodes with the stream's default character set rather
        ' than UTF-8.
        Dim stm As Object = CreateObject("ADODB.Stream")
        stm.Open()
        stm.LoadFromFile(Fichier)
        Return stm.ReadText 'convert all to UTF16
L0:
        Return ""

    End Function


    ' utilisation de la procédure CreateTextFile du système d'exploitation pour
    ' ouvrir le fichier en mode écriture associé à l'encodage utf-16
    Public Function Ecrire_fichier_UTF16(Fichier As String, Chaine As String)
        On Error GoTo L0

        Dim fso
        fso = CreateObject("Scripting.FileSystemObject")
        ' CreateTextFile's second argument True overwrites an existing file, and the third True
        ' writes Unicode (UTF-16) instead of ANSI.
        Dim a As Object = fso.CreateTextFile(Fichier, True, True)
        a.Write(Chaine)
        a.Close()
        Exit Function
L0:
        If a IsNot Nothing Then a.Close()

        MsgBox("Impossible to save file :" & vbCrLf & vbCrLf & Fichier)
    End Function

    Public Sub Test()
        Dim file As String = "C:\Users\user.example\Desktop\PBI translations\PBI translations.pbix"

    End Sub

    Public Sub Unzip_all_files()

        System.Diagnostics.Debugger.Break()

    End Sub

    Public Sub Unzip_one_file(Zip_file As String, File_to_unzip As String, Destination_file As String)
        ' Zip entry names use "/" as separator, so "word\document.xml" becomes "word/document.xml"
        ' before GetEntry. The destination is deleted first because ExtractToFile without
        ' overwrite fails when the file exists; if the entry is absent, the destination is still
        ' deleted and nothing is written.
        Dim File_to_unzip_dot As String = Replace(File_to_unzip, "\", "/")

        Try
            ' Using closes the archive on every exit, and any failure, including a missing or
            ' invalid zip, shows a message instead of raising.
            Using archive As IO.Compression.ZipArchive = IO.Compression.ZipFile.Open(Zip_file, IO.Compression.ZipArchiveMode.Read)
                Dim entry As IO.Compression.ZipArchiveEntry = archive.GetEntry(File_to_unzip_dot)
                Effacer_fichier(Destination_file)
                If entry IsNot Nothing Then
                    entry.ExtractToFile(Destination_file)
                End If
            End Using
        Catch
            MsgBox("Impossible to unzip file :" & vbCrLf & vbCrLf & Zip_file)
        End Try

    End Sub


End Module
