' Translates the text in the selected Excel cells by fetching a translation web page over HTTP and
' reading the translated text from the page's result block. The entry routine walks the active
' selection one cell at a time. It sends each non-blank cell to the fetch function, then either
' writes back the result or colours the cell on failure. An Internet Explorer instance is kept in
' a module field, created before the loop and quit in a Finally block. The fetch function does not
' use that instance: it uses ServerXMLHTTP and an htmlfile document. Get_translated_text reads
' from that instance's document instead.
Imports Excel = Microsoft.Office.Interop.Excel
Imports MSXML

Module Google_translator
    Private Const C_Attente_IE As Integer = 3 'Temps d'attente max (en secondes)
    Private Const Timeout_IE As Integer = 40000 'Millisecondes à attendre avant de générer un timeout
    Private Const IE_visible As Boolean = False 'visibilité ou non IE
    Private IE As Object 'Instance d'internet explorer

    '==================================================================================================
    'Test si un internet est présent
    '==================================================================================================
    Public Function Internet_connected() As Boolean
        Try
            ' An exception from the ping, for example when no network is available, is caught and
            ' reported as not connected.
            If My.Computer.Network.Ping("www.google.com") Then Return True Else Return False
        Catch ex As Exception
            Return False
        End Try
    End Function

    '==================================================================================================
    'Initialisation d'internet explorer
    '==================================================================================================
    Public Sub Init_IE()
        ' A new instance is only created when none is held, so repeated calls reuse the same one.
        If IsNothing(IE) Then
            IE = CreateObject("InternetExplorer.application")
        End If
    End Sub

    '==================================================================================================
    'Reset d'internet explorer
    '==================================================================================================
    Public Sub Reset_IE()
        If Not IsNothing(IE) Then
            ' Clearing the field after Quit lets the next Init_IE create a fresh instance.
            IE.Quit()
            IE = Nothing
        End If
    End Sub

    '==================================================================================================
    'Traduction des cellules sélectionnées
    '==================================================================================================
    Public Sub Traduction_cellules_sélectionnées(Langue_origine As String, Langue_destination As String)
        'Initialisation d'Internet explorer
        Init_IE()

        ' The Finally block quits the browser even if reading or writing a cell throws partway
        ' through the selection.
        Try
            'Traduction ligne_par_ligne
            Dim Cell As Excel.Range, C_s As String, Res As Object
            For Each Cell In Active_selection.Cells
                'Lecture du texte à traduire
                C_s = Cell.Value()
                ' Blank or whitespace-only cells are skipped and send no request.
                If Trim(C_s) <> "" Then
                    'Traduction google
                    Res = Traduction_Google(C_s, LCase(Langue_origine), LCase(Langue_destination))
                    'Analyse résultat
                    If VarType(Res) = vbInteger OrElse Trim(Res) = "" Then
                        ' No result, or -1 after a connection failure: the original text is kept and
                        ' only marked.
                        Cell.Interior.ColorIndex = Couleur.Rouge_leger
                    Else
                        ' The original text is overwritten by the translation.
                        Cell.Value() = Res
                    End If
                End If
            Next Cell
        Finally
            'Reset d'Internet explorer
            Reset_IE()
        End Try
    End Sub

    '==================================================================================================
    'Traduction d'un texte avec Google
    '==================================================================================================
    Public Function Traduction_Google(strInput As String, strFromSourceLanguage As String, strToTargetLanguage As String)
        Try
            Traduction_Google = ""
            ' Encoding keeps spaces, ampersands and non-ASCII characters intact inside the q
            ' parameter, e.g. "a b&c" becomes "a+b%26c".
            strInput = System.Web.HttpUtility.UrlEncode(strInput)

            ' The setting TRANSLATE_URL, when given, is the page's address in place of Google's.
            Dim url As String = If(Environ("TRANSLATE_URL") <> "", Environ("TRANSLATE_URL"), "https://translate.google.com/m") + "?hl=" + strFromSourceLanguage + "&sl=" _
        + strFromSourceLanguage + "&tl=" + strToTargetLanguage + "&ie=UTF-8&prev=_m&q=" + strInput

            Dim XmlHttp As XMLHTTPRequest = CreateObject("MSXML2.ServerXMLHTTP")
            ' The third argument False makes the request synchronous, so send blocks until the
            ' response text is available.
            XmlHttp.open("GET", url, False)
            XmlHttp.setRequestHeader("User-Agent", "Mozilla/4.0 (compatible; MSIE 6.0; Windows NT 5.0)")
            XmlHttp.send("")
            ' The htmlfile object parses the raw response into a document so its div elements can
            ' be searched.
            Dim obj As Object = CreateObject("htmlfile")
            With obj
                .Open()
                .Write(XmlHttp.responseText)
                .Close()
            End With
            Dim res_obj As Object = obj.getElementsByTagName("div")
            Dim res_objmember As Object
            For Each res_objmember In res_obj
                ' Each matching div overwrites the result, so the last one wins; if none matches,
                ' "" is returned and the caller marks the cell.
                If res_objmember.className = "result-container" Then
                    Traduction_Google = CStr(res_objmember.innerText)
                End If
            Next

        Catch ex As Exception
            ' On any exception the function returns the integer -1 instead of a string, which the
            ' caller detects with VarType.
            Traduction_Google = -1
        Finally
            ' DoEvents lets the application process pending messages between the blocking
            ' requests.
            System.Windows.Forms.Application.DoEvents()
        End Try
    End Function

    Private Function Get_translated_text(Class_name As String, Text_before As String) As String
        Get_translated_text = ""
        ' Any error, such as no element with that class or Text_before not being found, is
        ' swallowed and the text built so far is returned.
        Try
            ' This step takes the first element with the given class, turns &nbsp; into spaces,
            ' and keeps what lies before the first </span> and after Text_before. It then splits
            ' on "<", e.g. "Hi<br><b>there</b>" gives "Hi", "br>", "b>there", "/b>".
            Dim Plaintext() As String = Split(Split(Split(Replace(IE.Document.getElementsByClassName(Class_name)(0).innerHTML, "&nbsp;", " "), "</span>")(0), Text_before)(1), "<")

            For i = LBound(Plaintext) To UBound(Plaintext)
                If Plaintext(i) = "br>" Then
                    Get_translated_text = Get_translated_text & Chr(10)
                Else
                    ' This drops each piece's tag remainder up to the first ">". The first piece
                    ' has no ">", so InStr returns 0 and it is kept whole. The example above
                    ' therefore yields "Hi", a line feed, then "there".
                    Get_translated_text = Get_translated_text & Right(Plaintext(i), Len(Plaintext(i)) - InStr(Plaintext(i), ">"))
                End If
            Next i
        Catch
        End Try
    End Function
End Module
