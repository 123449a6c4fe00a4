Imports Excel_addIns

''' <summary>The routines of Piles.vb, Divers.vb and Fichiers.vb that hand their results back to the caller.</summary>
Public Class Helpers_tests
    ''' <summary>
    ''' Each test builds its own Add_in, so it gets a fresh workbook and temporary folder; the range
    ''' test needs its sheet, and the file test writes under its folder.
    ''' </summary>
    Private ReadOnly Add_in As New Add_in()

    <Fact>
    Public Sub Piles_push_pop_remove_and_clear_change_the_callers_pile()
        ' A pile is one string with each item followed by "~". The routines change the caller's
        ' variable, so Pile here shows every push and pop.
        Dim Pile As String = ""
        Piles.Empiler(Pile, "a")
        Piles.Empiler(Pile, "bc")
        Piles.Empiler(Pile, "d")
        Piles.Empiler(Pile, "e")
        Assert.Equal("a~bc~d~e~", Pile)

        ' LIFO takes "e" off the end and FIFO takes "a" off the front, leaving "bc~d~". Removing
        ' "bc" returns True and leaves "d~".
        Assert.Equal("e", Piles.Dépiler_LIFO(Pile))
        Assert.Equal("a", Piles.Dépiler_FIFO(Pile))
        Assert.True(Piles.Enlever_dans_pile(Pile, "bc"))
        Assert.Equal("d~", Pile)
        Assert.Equal("d", Piles.Dépiler_LIFO(Pile))
        ' Popping an empty pile returns "" and does not throw.
        Assert.Equal("", Piles.Dépiler_LIFO(Pile))

        Pile = "x~"
        Piles.Vider_pile(Pile)
        Assert.Equal("", Pile)
    End Sub

    <Fact>
    Public Sub A_table_grows_from_empty_and_sorts_whole_rows()
        ' The array starts at 1-by-1. The first index is the field and the second is the row. The
        ' first add fills row 0 and "a" appends row 1. The second "b" is not added and does not
        ' overwrite row 0, so the upper bounds end at 2 and 1.
        Dim Tableau As Object = New Object(0, 0) {}
        Divers.Ajouter_au_tableau(Tableau, "UNIQUE", "b", 2, "x")
        Divers.Ajouter_au_tableau(Tableau, "UNIQUE", "a", 1, "y")
        Divers.Ajouter_au_tableau(Tableau, "UNIQUE", "b", 3, "z")
        Assert.Equal({2, 1}, {UBound(Tableau, 1), UBound(Tableau, 2)})

        ' The sort moves each row's three values together, so a,1,y comes before b,2,x.
        Divers.Trier_tableau(Tableau, 1)

        Assert.Equal({"a", 1, "y", "b", 2, "x"}, {Tableau(0, 0), Tableau(1, 0), Tableau(2, 0), Tableau(0, 1), Tableau(1, 1), Tableau(2, 1)})
    End Sub

    <Fact>
    Public Sub Définition_colonne_counts_the_columns_from_the_first_title_column()
        ' Titres starts as "old~" so the assertion shows that it is reset rather than appended to.
        Dim Formats As String = "", Titre As String = "Sales", Titres As String = "old~"

        ' The first call, with an empty type and the address "C3", sets the starting column; its
        ' return value is not used.
        Divers.Définition_colonne("", Formats, Titre, Titres, "C3")

        Assert.Equal("C", Divers.Définition_colonne(Divers.C_Champ_texte, Formats, Titre, Titres))
        Assert.Equal({"2;", "Sales~"}, {Formats, Titres})
    End Sub

    <Fact>
    Public Sub Horodatage_is_a_sortable_stamp()
        ' The fields run from year down to second at fixed widths, so sorting the strings as text
        ' sorts them by time.
        Assert.Matches("^\d{4}-\d{2}-\d{2}-\d{2}-\d{2}-\d{2}$", Divers.Horodatage())
    End Sub

    <Fact>
    Public Sub Type_objet_tells_a_cell_range_from_another_object()
        ' A cell range gives Zone; any other object, even a bare Object, gives Objet_graphique.
        Assert.Equal(Divers.Code_objet.Zone, Divers.Type_objet(Add_in.Sheet.Range("A1:B2")))
        Assert.Equal(Divers.Code_objet.Objet_graphique, Divers.Type_objet(New Object()))
    End Sub

    <Fact>
    Public Sub File_routines_hand_back_what_they_read()
        ' The trailing "/" is needed because the paths below are built by plain concatenation. The
        ' two files and the subfolder make three entries.
        Dim Folder As String = IO.Path.Combine(Add_in.Folder, "files") & "/"
        IO.Directory.CreateDirectory(Folder & "sub")
        IO.File.WriteAllText(Folder & "a.txt", "one,two" & vbCrLf & "three")
        ' A fixed write time lets the listed day and hour be checked exactly.
        IO.File.SetLastWriteTime(Folder & "a.txt", New Date(2026, 3, 5, 15, 4, 0))
        IO.File.WriteAllText(Folder & "b.txt", "")

        Dim Fichier As String = "", Taille As String = "", Heure As String = "", Jour As String = "", Type_fichier As String = ""
        Dim Found As New List(Of String)
        ' Each call hands back one entry through its arguments and sets Fichier to "" when none
        ' are left. The bound of 10 cuts the loop short if that never happens.
        For i As Integer = 1 To 10
            Fichiers.Chercher_fichier(Fichier, Taille, Heure, Jour, Folder, Type_fichier)
            If Fichier = "" Then Exit For
            Found.Add(Fichiers.Extraire_masque(Fichier) & " " & Trim(Taille) & " " & Type_fichier & " " & Jour & " " & Heure)
        Next
        ' The test sorts the results, so it does not depend on the listing order.
        Found.Sort()
        Assert.Equal(3, Found.Count)
        ' The size 14 is 7 bytes for "one,two", 2 for CRLF and 5 for "three". Files are typed F
        ' and folders R; the day and hour come from the write time.
        Assert.Equal("a.txt 14 F 05/03/2026 15:04", Found(0))
        Assert.StartsWith("b.txt 0 F", Found(1))
        Assert.StartsWith("sub 0 R", Found(2))

        Dim Texte As String = ""
        Fichiers.Fichier_vers_chaine(Folder & "a.txt", Texte)
        Assert.Equal("one,two" & vbCrLf & "three", Texte)
        ' Date_fichier gives the day without the time, while Heure_fichier keeps the hour.
        Assert.Equal(New Date(2026, 3, 5), Fichiers.Date_fichier(Folder & "a.txt"))
        Assert.Equal(15, Fichiers.Heure_fichier(Folder & "a.txt").Hour)

        Dim Chemin As String = "C:\a\*.xls", Masque As String = ""
        ' The split happens in place: Chemin keeps the folder with its trailing backslash and
        ' Masque takes the wildcard part.
        Fichiers.Sépare_chemin_masque(Chemin, Masque)
        Assert.Equal({"C:\a\", "*.xls"}, {Chemin, Masque})
    End Sub
End Class
