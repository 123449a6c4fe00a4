Imports Excel = Microsoft.Office.Interop.Excel

''' <summary>The Power BI model translations group: Objects file, Load objects, Save objects, Clear objects.</summary>
Public Class Model_tests
    ''' <summary>
    ''' These are Interior.ColorIndex values. Light yellow marks new or changed cells, white is the
    ''' reset state, and grey marks rows whose object is gone from the file.
    ''' </summary>
    Private Const Jaune_leger As Integer = 36, Blanc As Integer = 2, Gris As Integer = 48
    Private ReadOnly Add_in As New Add_in()
    Private ReadOnly Objects_file As String = IO.Path.Combine(Add_in.Folder, "objects.tsv")

    ''' <summary>
    ''' The sheet layout the add-in reads: cultures from E2 rightward, short headers in row 5 with
    ''' ID in A5, and the objects file path in E1. Object rows start at row 6.
    ''' </summary>
    Public Sub New()
        With Add_in.Sheet
            .Range("E2").Value = "en-US"
            .Range("F2").Value = "fr-FR"
            .Range("A5").Value = "ID"
            .Range("E5").Value = "en"
            .Range("F5").Value = "fr"
            .Range("E1").Value = Objects_file
        End With
    End Sub

    Private Sub Write_objects(ParamArray Lines As String())
        ' The header has Type, Table, Name and one column per culture matching E2:F2. With no
        ' lines passed, the file holds only the header.
        IO.File.WriteAllText(Objects_file, "Type" & vbTab & "Table" & vbTab & "Name" & vbTab & "en-US" & vbTab & "fr-FR" & vbCrLf & String.Join(vbCrLf, Lines), Text.Encoding.UTF8)
    End Sub

    Private Function Cell(Address As String) As Excel.Range
        Return Add_in.Sheet.Range(Address)
    End Function

    Private Sub Load_first_file()
        ' The three objects are the table Sales, whose name is empty, and two of its measures.
        Write_objects("Table" & vbTab & "Sales" & vbTab & "" & vbTab & "Sales" & vbTab & "Ventes",
                      "Measure" & vbTab & "Sales" & vbTab & "Total" & vbTab & "Total sales" & vbTab & "Ventes totales",
                      "Measure" & vbTab & "Sales" & vbTab & "Margin" & vbTab & "Margin" & vbTab & "Marge")
        Add_in.Click("B_Load_objects")
    End Sub

    <Fact>
    Public Sub Objects_file_puts_the_chosen_tsv_in_E1_and_Cancel_leaves_it()
        ' The file is created first so the dialog has a real file to open.
        Write_objects()
        Cell("E1").Value = "before"

        ' The path is typed into the dialog and confirmed with Open. Dialogs(0) records the
        ' dialog's filter list, which must offer *.tsv.
        Add_in.Click("B_Objects_file", Objects_file)
        Assert.Equal(Objects_file, Cell("E1").Value)
        Assert.Contains("*.tsv", Add_in.Dialogs(0))

        ' Cancel must leave E1 unchanged.
        Add_in.Click("B_Objects_file", "Cancel")
        Assert.Equal(Objects_file, Cell("E1").Value)
    End Sub

    <Fact>
    Public Sub Load_objects_adds_one_row_per_object_with_its_texts()
        Load_first_file()

        ' The ID joins table, type and name with " - ", and the name is left out when it is empty.
        ' A9 staying empty shows that exactly three rows were added.
        Assert.Equal({"Sales - Table", "Sales - Measure - Total", "Sales - Measure - Margin", Nothing},
                     {Cell("A6").Value, Cell("A7").Value, Cell("A8").Value, Cell("A9").Value})
        Assert.Equal({"Sales", "Measure", "Total", "Total sales", "Ventes totales"},
                     {Cell("B7").Value, Cell("C7").Value, Cell("D7").Value, Cell("E7").Value, Cell("F7").Value})
        ' New rows get light yellow on their name and text cells.
        Assert.Equal(Jaune_leger, Cell("D7").Interior.ColorIndex)
        Assert.Equal(Jaune_leger, Cell("F7").Interior.ColorIndex)
    End Sub

    <Fact>
    Public Sub Load_objects_again_updates_rows_in_place_appends_new_ones_and_greys_the_missing()
        Load_first_file()
        ' Whitening the texts first shows which cells the second load recolors.
        Cell("E6:F8").Interior.ColorIndex = Blanc
        ' The new file reorders the objects, changes the French text of Total, drops Margin and
        ' adds Count.
        Write_objects("Measure" & vbTab & "Sales" & vbTab & "Total" & vbTab & "Total sales" & vbTab & "Ventes totales HT",
                      "Table" & vbTab & "Sales" & vbTab & "" & vbTab & "Sales" & vbTab & "Ventes",
                      "Measure" & vbTab & "Sales" & vbTab & "Count" & vbTab & "Count" & vbTab & "Nombre")

        Add_in.Click("B_Load_objects")

        ' Rows are matched by ID, not by position, so the reordering moves nothing. Count is
        ' appended at row 9 and Margin stays in place.
        Assert.Equal({"Sales - Table", "Sales - Measure - Total", "Sales - Measure - Margin", "Sales - Measure - Count"},
                     {Cell("A6").Value, Cell("A7").Value, Cell("A8").Value, Cell("A9").Value})
        ' Name cells of rows still present become white, the missing Margin row turns grey, and
        ' the new row is yellow.
        Assert.Equal({Blanc, Blanc, Gris, Jaune_leger},
                     {Cell("D6").Interior.ColorIndex, Cell("D7").Interior.ColorIndex, Cell("D8").Interior.ColorIndex, Cell("D9").Interior.ColorIndex})
        ' Only the changed text turns yellow; the unchanged E7 stays white.
        Assert.Equal("Ventes totales HT", Cell("F7").Value)
        Assert.Equal(Jaune_leger, Cell("F7").Interior.ColorIndex)
        Assert.Equal(Blanc, Cell("E7").Interior.ColorIndex)
    End Sub

    <Fact>
    Public Sub Load_objects_with_a_missing_file_says_so_and_changes_nothing()
        ' E1 points to a file that is never created.
        Cell("E1").Value = IO.Path.Combine(Add_in.Folder, "missing.tsv")

        Add_in.Click("B_Load_objects", "OK")

        Assert.StartsWith("File doesn't exist", Add_in.Dialogs.Single())
        Assert.Null(Cell("A6").Value)
        ' D5 keeps no fill: -4142 is Excel's xlColorIndexNone.
        Assert.Equal(-4142, Cell("D5").Interior.ColorIndex)
    End Sub

    <Fact>
    Public Sub Save_objects_writes_the_translations_beside_the_objects_file()
        Load_first_file()

        Add_in.Click("B_Save_objects")

        Dim Lines As String()
        Using Reader As New IO.StreamReader(IO.Path.Combine(Add_in.Folder, "TE translations.tsv"), Text.Encoding.UTF8, False)
            Lines = Reader.ReadToEnd().Split({vbCrLf}, StringSplitOptions.None)
        End Using
        ' The saved file is "TE translations.tsv" beside the objects file. Each line ends with a
        ' tab after the last culture. Lines(1) is the table row, so Total is Lines(2).
        Assert.Equal("Type" & vbTab & "Table" & vbTab & "Name" & vbTab & "en-US" & vbTab & "fr-FR" & vbTab, Lines(0))
        Assert.StartsWith("Measure" & vbTab & "Sales" & vbTab & "Total" & vbTab & "Total sales" & vbTab & "Ventes totales" & vbTab, Lines(2))
    End Sub

    <Fact>
    Public Sub Clear_objects_deletes_the_rows_on_Yes_only()
        Load_first_file()

        ' "No" keeps every row. "Yes" empties the object rows from row 6 down, while header row 5
        ' stays.
        Add_in.Click("B_Clear_objects", "No")
        Assert.Equal("Sales - Table", Cell("A6").Value)

        Add_in.Click("B_Clear_objects", "Yes")
        Assert.Null(Cell("A6").Value)
        Assert.Null(Cell("A8").Value)
        Assert.Equal("ID", Cell("A5").Value)
    End Sub
End Class
