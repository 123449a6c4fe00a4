Imports Newtonsoft.Json
Imports Excel = Microsoft.Office.Interop.Excel

''' <summary>The Power BI visuals translations group: Power BI desktop file, Load visuals, Save labels, Clear visuals.</summary>
Public Class Visuals_tests
    Private ReadOnly Add_in As New Add_in()
    ''' <summary>
    ''' The report path lives in the add-in's folder. The constructor stores it in E1, where the
    ''' visuals buttons read it.
    ''' </summary>
    Private ReadOnly Report_file As String = IO.Path.Combine(Add_in.Folder, "report.pbit")

    ''' <summary>
    ''' Row 5 is the header row and loaded labels start at row 6. E2 becomes the header of the label
    ''' column.
    ''' </summary>
    Public Sub New()
        Add_in.Sheet.Range("E2").Value = "en-US"
        Add_in.Sheet.Range("A5").Value = "ID"
        Add_in.Sheet.Range("E1").Value = Report_file
    End Sub

    Private Function Cell(Address As String) As Excel.Range
        Return Add_in.Sheet.Range(Address)
    End Function

    ''' <summary>A visual whose title entries hold these texts; Nothing is an entry with no text literal.</summary>
    Private Shared Function Visual(Name As String, Optional Mode As String = "", Optional Titles As String() = Nothing) As Object
        ' Each title becomes a properties.text.expr entry. A text becomes a Literal whose Value is
        ' wrapped in single quotes, so "Costs" becomes "'Costs'". Nothing becomes a Measure
        ' expression, which yields no row.
        Dim Entries = Titles?.Select(Function(t) New With {.properties = New With {.text = New With {
            .expr = If(t Is Nothing, CObj(New With {.Measure = "Title"}), New With {.Literal = New With {.Value = "'" & t & "'"}})}}})
        ' Without titles the visual is a card with no vcObjects. With titles it is a barChart, and
        ' that visualType reappears as "barChart Title" in column C.
        Dim Single_visual As Object = If(Titles Is Nothing, CObj(New With {.visualType = "card", .display = New With {.mode = Mode}}),
            New With {.visualType = "barChart", .display = New With {.mode = Mode}, .vcObjects = New With {.title = Entries}})
        ' config is serialised separately, so the layout carries it as an escaped JSON string
        ' inside the outer JSON.
        Return New With {.config = JsonConvert.SerializeObject(New With {.name = Name, .singleVisual = Single_visual})}
    End Function

    ''' <summary>A report template holding Report/Layout as UTF-16 LE JSON: two pages, four visuals.</summary>
    Private Sub Write_report(First_page As String, First_title As String)
        ' Only two rows result: v1 and v4 are shown and have text titles. v2 has display mode
        ' "hidden", and v3 is a card without titles. The internal section names start the IDs, and
        ' the display names go to column B.
        Dim Layout = New With {.sections = {
            New With {.name = "ReportSection1", .displayName = First_page, .visualContainers = {
                Visual("v1", Titles:={First_title}), Visual("v2", "hidden", {"Hidden title"}), Visual("v3")}},
            New With {.name = "ReportSection2", .displayName = "Costs", .visualContainers = {Visual("v4", Titles:={"Costs", Nothing})}}}}
        ' UnicodeEncoding(False, False) writes little-endian text without a byte order mark. The
        ' Using block disposes the writer before the archive, so the text is flushed into the
        ' entry before the zip is finished.
        Using Zip As New IO.Compression.ZipArchive(IO.File.Create(Report_file), IO.Compression.ZipArchiveMode.Create),
              Writer As New IO.StreamWriter(Zip.CreateEntry("Report/Layout").Open(), New Text.UnicodeEncoding(False, False))
            Writer.Write(JsonConvert.SerializeObject(Layout))
        End Using
    End Sub

    <Fact>
    Public Sub Power_BI_desktop_file_puts_the_chosen_report_in_E1()
        Write_report("Sales", "Sales by month")
        ' E1 is cleared first so the assertion proves the click wrote the chosen path. The first
        ' recorded dialog's text must name both file extensions.
        Cell("E1").Value = ""

        Add_in.Click("B_Select_Power_BI_desktop_file", Report_file)

        Assert.Equal(Report_file, Cell("E1").Value)
        Assert.Contains("*.pbix", Add_in.Dialogs(0))
        Assert.Contains("*.pbit", Add_in.Dialogs(0))
    End Sub

    <Fact>
    Public Sub Load_visuals_adds_a_row_per_title_of_each_shown_visual()
        Write_report("Sales", "Sales by month")

        ' Columns are A for the ID, given as "page internal name - Title - visual name", B for the
        ' page display name, C for the label type, D for the visual name and E for the text.
        Add_in.Click("B_Load_visuals")

        Assert.Equal({"ReportSection1 - Title - v1", "Sales", "barChart Title", "v1", "Sales by month"},
                     {Cell("A6").Value, Cell("B6").Value, Cell("C6").Value, Cell("D6").Value, Cell("E6").Value})
        Assert.Equal({"ReportSection2 - Title - v4", "Costs", "Costs"}, {Cell("A7").Value, Cell("B7").Value, Cell("E7").Value})
        Assert.Null(Cell("A8").Value)
        Assert.True(IO.File.Exists(IO.Path.Combine(Add_in.Folder, "Unzipped files", "Layout.json")))
        Assert.True(IO.File.Exists(IO.Path.Combine(Add_in.Folder, "Unzipped files", "Config.json")))
    End Sub

    <Fact>
    Public Sub Load_visuals_again_updates_the_same_rows_by_the_page_internal_name()
        Write_report("Sales", "Sales by month")
        Add_in.Click("B_Load_visuals")
        ' The page keeps its internal name ReportSection1, so the reload finds row 6 by its ID and
        ' rewrites B6 and E6 instead of adding a row. The changed text gets ColorIndex 36.
        Write_report("Sales overview", "Sales by week")

        Add_in.Click("B_Load_visuals")

        Assert.Equal({"ReportSection1 - Title - v1", "Sales overview", "Sales by week"}, {Cell("A6").Value, Cell("B6").Value, Cell("E6").Value})
        Assert.Equal(36, Cell("E6").Interior.ColorIndex)
        Assert.Null(Cell("A8").Value)
    End Sub

    <Fact>
    Public Sub Load_visuals_of_a_file_with_no_layout_reports_an_error_and_adds_no_row()
        ' The archive has no Report/Layout entry, so loading fails with one dialog answered "OK"
        ' and no row is written.
        Using Zip As New IO.Compression.ZipArchive(IO.File.Create(Report_file), IO.Compression.ZipArchiveMode.Create)
            Zip.CreateEntry("DataModelSchema")
        End Using

        Add_in.Click("B_Load_visuals", "OK")

        Assert.StartsWith("An error occured", Add_in.Dialogs.Single())
        Assert.Null(Cell("A6").Value)
    End Sub

    <Fact>
    Public Sub Save_labels_writes_the_labels_beside_the_report()
        Write_report("Sales", "Sales by month")
        Add_in.Click("B_Load_visuals")

        Add_in.Click("B_Save_labels")

        ' The file is split on CRLF. The header mirrors row 5, with E2's language in fifth place,
        ' and every line ends with a tab. The four pieces are the header, the two label rows and
        ' whatever follows the last line break.
        Dim Lines As String() = IO.File.ReadAllText(IO.Path.Combine(Add_in.Folder, "TE visuals labels.tsv"), Text.Encoding.UTF8).Split({vbCrLf}, StringSplitOptions.None)
        Assert.Equal("ID" & vbTab & "Page" & vbTab & "Label type" & vbTab & "Visual name" & vbTab & "en-US" & vbTab, Lines(0))
        Assert.Equal("ReportSection1 - Title - v1" & vbTab & "Sales" & vbTab & "barChart Title" & vbTab & "v1" & vbTab & "Sales by month" & vbTab, Lines(1))
        Assert.Equal(4, Lines.Length)
    End Sub

    <Fact>
    Public Sub Clear_visuals_deletes_the_rows_on_Yes()
        Write_report("Sales", "Sales by month")
        Add_in.Click("B_Load_visuals")

        ' "Yes" answers the confirmation. The loaded rows from 6 down are deleted, while the
        ' header in A5 stays.
        Add_in.Click("B_Clear_visuals", "Yes")

        Assert.Null(Cell("A6").Value)
        Assert.Equal("ID", Cell("A5").Value)
    End Sub
End Class
