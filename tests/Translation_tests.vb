Imports Excel = Microsoft.Office.Interop.Excel

''' <summary>
''' The Text translations group, against the stand-in translation page, which marks a text with
''' its target language: Translate selected cells, Translate all lines, Translate all blank lines.
''' </summary>
Public Class Translation_tests
    Implements IDisposable
    ''' <summary>
    ''' Excel ColorIndex values that the tests compare directly against a cell's Interior.ColorIndex
    ''' after a run.
    ''' </summary>
    Private Const Jaune_leger As Integer = 36, Rouge_leger As Integer = 38
    Private ReadOnly Add_in As New Add_in()
    Private ReadOnly Server As Net.HttpListener

    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets its own server, port and sheet.
    ''' E2 holds the source language and row 5 holds the headers, with target languages in F5:G5.
    ''' Rows 6 to 8 hold English texts in column E. Row 7's "123" has no letter, and row 8 already
    ''' has a French text in F8.
    ''' </summary>
    Public Sub New()
        Dim Port As Integer = Free_port()
        Server = Translation_server.Translation_server.Start(Port)
        ' Points the add-in's requests at the local listener under the path /m.
        Environment.SetEnvironmentVariable("TRANSLATE_URL", "http://127.0.0.1:" & Port & "/m")
        With Add_in.Sheet
            .Range("E2").Value = "en-US"
            .Range("A5").Value = "ID"
            .Range("E5").Value = "en"
            .Range("F5").Value = "fr"
            .Range("G5").Value = "de"
            .Range("A6").Value = "Sales - Measure - Total"
            .Range("E6").Value = "Total sales"
            .Range("A7").Value = "Sales - Measure - Count"
            .Range("E7").Value = "123"
            .Range("A8").Value = "Sales - Measure - Margin"
            .Range("E8").Value = "Margin"
            .Range("F8").Value = "Marge"
        End With
    End Sub

    ''' <summary>
    ''' Runs after every test, so the next test never sees this test's listener or URL.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Server.Close()
        Environment.SetEnvironmentVariable("TRANSLATE_URL", Nothing)
    End Sub

    ''' <summary>
    ''' Binding port 0 makes the system choose an unused loopback port. The port is read and then
    ''' released so that the translation server can listen on it.
    ''' </summary>
    Private Shared Function Free_port() As Integer
        Dim Listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        Listener.Start()
        Free_port = CType(Listener.LocalEndpoint, Net.IPEndPoint).Port
        Listener.Stop()
    End Function

    Private Function Cell(Address As String) As Excel.Range
        Return Add_in.Sheet.Range(Address)
    End Function

    <Fact>
    Public Sub Translate_selected_cells_translates_the_selected_rows_into_each_selected_column()
        ' Only rows 6 and 7 and columns F and G are selected. F8 keeps "Marge" and G8 stays empty.
        Cell("F6:G7").Select()

        Add_in.Click("B_Translate_selected_cells")

        ' Each result is the source text prefixed with the target column's row-5 code. For
        ' example, "Total sales" in column F, whose header is "fr", becomes "[fr] Total sales".
        ' "123" is copied unchanged into both columns.
        Assert.Equal({"[fr] Total sales", "[de] Total sales", "123", "123", "Marge", Nothing},
                     {Cell("F6").Value, Cell("G6").Value, Cell("F7").Value, Cell("G7").Value, Cell("F8").Value, Cell("G8").Value})
        Assert.Equal(Jaune_leger, Cell("G6").Interior.ColorIndex)
        Assert.Equal("", Add_in.Application.StatusBar)
        Assert.Empty(Add_in.Dialogs)
    End Sub

    <Fact>
    Public Sub Translate_all_lines_translates_every_row_of_the_selected_columns_overwriting()
        ' Selecting any cell of column F picks that column, and every row from 6 to 8 is
        ' translated. F8's "Marge" is overwritten, and column G is untouched.
        Cell("F3").Select()

        Add_in.Click("B_Translate_all_lines")

        Assert.Equal({"[fr] Total sales", "123", "[fr] Margin", Nothing}, {Cell("F6").Value, Cell("F7").Value, Cell("F8").Value, Cell("G6").Value})
    End Sub

    <Fact>
    Public Sub Translate_all_blank_lines_fills_only_the_empty_targets()
        ' Only empty targets are written, so F8 keeps "Marge" and its fill is left as it was.
        Cell("F3").Select()

        Add_in.Click("B_Translate_all_blank_lines")

        Assert.Equal({"[fr] Total sales", "Marge"}, {Cell("F6").Value, Cell("F8").Value})
        Assert.Equal(-4142, Cell("F8").Interior.ColorIndex)
    End Sub

    <Fact>
    Public Sub No_result_marks_the_cell_light_red_and_keeps_its_text()
        ' A header the server cannot use gives no result. The cell keeps its old text and gets
        ' Rouge_leger.
        Cell("G5").Value = "not a language"
        Cell("G6").Value = "kept"
        Cell("G6").Select()

        Add_in.Click("B_Translate_selected_cells")

        Assert.Equal("kept", Cell("G6").Value)
        Assert.Equal(Rouge_leger, Cell("G6").Interior.ColorIndex)
    End Sub

    <Fact>
    Public Sub A_text_with_no_letter_is_copied_without_a_request()
        ' With the server closed, any request would fail. The test therefore passes only because a
        ' text without letters needs no request.
        Server.Close()
        Cell("F7").Select()

        Add_in.Click("B_Translate_selected_cells")

        Assert.Equal("123", Cell("F7").Value)
        Assert.Empty(Add_in.Dialogs)
    End Sub

    <Fact>
    Public Sub A_connection_failure_aborts_and_stops_the_other_columns()
        ' The first request fails on the closed server. The single dialog gets the answer "OK", no
        ' cell is written, and the status bar is still reset.
        Server.Close()
        Cell("F6:G8").Select()

        Add_in.Click("B_Translate_selected_cells", "OK")

        Assert.StartsWith("Aborted after Internet connexion failure", Add_in.Dialogs.Single())
        Assert.Null(Cell("F6").Value)
        Assert.Equal("", Add_in.Application.StatusBar)
    End Sub
End Class
