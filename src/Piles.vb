Module Piles
    Public Pile As String
    ''' <summary>
    ''' Chr(126) is the tilde. Stored items must not contain it, or they are read back as several
    ''' items.
    ''' </summary>
    Public Const Code_séparateur = 126

    ' rajoute ET enlève sur la droite de la pile (LIFO = Last In First Out)
    Public Function Dépiler_LIFO(ByRef Pile As String) As String

        ' commence par enlever le séparateur de fin ; une pile vide rend ""
        If Pile <> "" Then Pile = Left(Pile, Len(Pile) - 1)

        Dépiler_LIFO = ""

        ' Pile must end with a separator, which the line above drops. Example: "a~bc~" returns
        ' "bc", built right to left until the previous separator or the start.
        While True

            ' la limite de la pile est vide ou bien un séparateur
            If Pile = "" Then Exit While
            If Right(Pile, 1) = Chr(Code_séparateur) Then Exit While

            ' on enlève le dernier caractère
            Dépiler_LIFO = Right(Pile, 1) + Dépiler_LIFO
            Pile = Left(Pile, Len(Pile) - 1)

        End While

    End Function

    ' ajoute Chaine et un séparateur dans Pile
    Public Sub Empiler(ByRef Pile As String, Chaine As String)
        Pile = Pile + Chaine + Chr(Code_séparateur)
    End Sub

    ' rajoute ET enlève sur la gauche de la pile (FIFO = First In First Out)
    Public Function Dépiler_FIFO(ByRef Pile As String) As String
        Dim Index As Long

        ' InStr is 1-based and returns 0 when absent. Example: "ab~cd~" returns "ab" and leaves
        ' "cd~".
        Index = InStr(Pile, Chr(Code_séparateur))
        Select Case Index
            Case 0
                ' pas de séparatuer trouvé : toute la pile compte pour un seul paramètre
                Dépiler_FIFO = Pile
                Pile = ""
            ' A leading separator is an empty item: "~x~" returns "" and leaves "x~".
            Case 1
                ' séparateur en première position
                Dépiler_FIFO = ""
                Pile = Mid(Pile, Index + 1)
            Case Else
                ' séparateur trouvé ailleurs qu'en première position
                Dépiler_FIFO = Left(Pile, Index - 1)
                Pile = Mid(Pile, Index + 1)
            End Select

    End Function

    ' efface de la pile Chaine (sans les séparateurs)
    ' se termine normalement si Chaine est trouvé dans Pile, sinon en retournant Faux
    Public Function Enlever_dans_pile(ByRef Pile As String, Chaine As String) As Boolean
        Dim Pos_début, Pos_fin As Long

        Enlever_dans_pile = True

        ' début du paramètre à effacer
        Pos_début = InStr(Pile, Chaine)
        ' InStr matches any substring, so "b" also matches inside "ab~". Only the first occurrence
        ' is removed.
        If Pos_début = 0 Then
            Enlever_dans_pile = False
            Exit Function
        End If

        ' repérage du séparateur suivant
        Pos_fin = InStr(Pos_début, Pile, Chr(Code_séparateur))

        Select Case Pos_fin
            Case 0
                ' c'est la fin de la pile ; plus de séparateur
                If Pos_début = 1 Then
                    ' c'est le premier paramètre : on efface tout
                    Pile = ""
                Else
                    ' ce n'est pas le premier paramètre : seulement le séparateur avec l'élément
                    Pile = Left(Pile, Pos_début - 1)
                End If
            Case Else
                ' Example: removing "b" from "a~b~c~" gives Pos_début 3, keeps "a~" and the text
                ' from position 5, giving "a~c~".
                If Pos_début = 1 Then
                    ' cas où c'est le premier paramètre
                    Pile = Mid(Pile, Pos_fin + 1)
                Else
                    ' cas général, avec un séparateur avant et après
                    Pile = Left(Pile, Pos_début - 1) + Mid(Pile, Pos_fin + 1)
                End If
            End Select

    End Function

    Public Function Pile_vide(Pile As String) As Boolean
        ' A pile of only spaces counts as empty.
        If Trim(Pile) = "" Then
            Pile_vide = True
        Else
            Pile_vide = False
        End If
    End Function

    ' retourne la position de 'Chaine' dans 'Pile'
    Public Function Position_dans_pile(Pile As String, Chaine As String) As Long
        ' Returns the 1-based position of the first match, or 0. A match may fall inside a longer
        ' item.
        Position_dans_pile = InStr(Pile, Chaine)
    End Function

    ' vide Pile
    Public Sub Vider_pile(ByRef Pile As String)
        Pile = ""
    End Sub

End Module
