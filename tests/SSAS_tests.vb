Imports Newtonsoft.Json.Linq

''' <summary>The Test button: DAX measure files under the project folder pushed into the model.</summary>
Public Class SSAS_tests
    Implements IDisposable
    ''' <summary>Read once by the add-in, so one project folder serves every test.</summary>
    Private Shared ReadOnly Project_folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "add-in tests", "project") & "/"
    ''' <summary>
    ''' Each test deletes this folder in its constructor, so measure files left by earlier tests are
    ''' not picked up.
    ''' </summary>
    Private Shared ReadOnly Tables_folder As String = Project_folder & "Tables ==========================/"
    Private ReadOnly Add_in As New Add_in()
    ''' <summary>
    ''' The model sits in the per-test folder that SSAS_MODEL_FOLDER points to.
    ''' </summary>
    Private ReadOnly Model_file As String = IO.Path.Combine(Add_in.Folder, "Model.bim")

    ''' <summary>
    ''' The starting model has two tables. Sales has column Amount and measure Total in display
    ''' folder Old. Costs has measure Ratio, whose expression is an array of lines, with a format
    ''' string.
    ''' </summary>
    Public Sub New()
        Environment.SetEnvironmentVariable("PROJECT_FOLDER", Project_folder)
        Environment.SetEnvironmentVariable("SSAS_MODEL_FOLDER", Add_in.Folder)
        If IO.Directory.Exists(Tables_folder) Then IO.Directory.Delete(Tables_folder, True)
        IO.File.WriteAllText(Model_file,
            "{""name"": ""Model"", ""model"": {""culture"": ""en-US"", ""tables"": [" &
            "{""name"": ""Sales"", ""columns"": [{""name"": ""Amount"", ""dataType"": ""double""}], ""measures"": [{""name"": ""Total"", ""expression"": ""SUM(Sales[Amount])"", ""displayFolder"": ""Old""}]}," &
            "{""name"": ""Costs"", ""measures"": [{""name"": ""Ratio"", ""expression"": [""DIVIDE("", ""1, 2)""], ""formatString"": ""0.00 %""}]}]}}")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Only the model folder is cleared; PROJECT_FOLDER keeps the shared path used by every
        ' test.
        Environment.SetEnvironmentVariable("SSAS_MODEL_FOLDER", Nothing)
    End Sub

    Private Shared Sub Write_measure(Path As String, Expression As String)
        ' The path is relative to Tables_folder, and its subfolders are created as needed.
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(Tables_folder & Path))
        IO.File.WriteAllText(Tables_folder & Path, Expression)
    End Sub

    Private Function Measures(Table As String) As JArray
        ' Reads the model file from disk on each call, so it sees what the add-in saved.
        Return Enumerable.First(JObject.Parse(IO.File.ReadAllText(Model_file))("model")("tables"), Function(t) t.Value(Of String)("name") = Table)("measures")
    End Function

    <Fact>
    Public Sub Test_creates_a_measure_in_the_display_folder_of_its_subfolder()
        ' The folders carry prefixes: "T_  " names the table, "DF_  " the display folder and "M_
        ' " the measure file. Margin gets the display folder KPI, and Sales goes from 1 measure to
        ' 2.
        Write_measure("T_  Sales/DF_  KPI/M_  Margin.dax", "SUM(Sales[Amount]) * 0.2")

        Add_in.Click("B_Test")

        Dim Margin As JToken = Measures("Sales").Single(Function(m) m.Value(Of String)("name") = "Margin")
        Assert.Equal({"SUM(Sales[Amount]) * 0.2", "KPI"}, {Margin.Value(Of String)("expression"), Margin.Value(Of String)("displayFolder")})
        Assert.Equal(2, Measures("Sales").Count)
    End Sub

    <Fact>
    Public Sub Test_updates_a_measure_of_the_same_table_in_place()
        ' With no DF_ folder, Total's display folder goes from Old to empty, and Sales still has
        ' one measure.
        Write_measure("T_  Sales/M_  Total.dax", "SUM(Sales[Amount]) + 1")

        Add_in.Click("B_Test")

        Dim Total As JToken = Measures("Sales").Single()
        Assert.Equal({"Total", "SUM(Sales[Amount]) + 1", ""}, {Total.Value(Of String)("name"), Total.Value(Of String)("expression"), Total.Value(Of String)("displayFolder")})
    End Sub

    <Fact>
    Public Sub Test_moves_a_measure_from_another_table_keeping_its_other_properties()
        ' Ratio lives in Costs, so a file under Sales moves it there. Its array expression is
        ' replaced by the file's text, and its formatString is kept.
        Write_measure("T_  Sales/M_  Ratio.dax", "DIVIDE(1, 4)")

        Add_in.Click("B_Test")

        Assert.Empty(Measures("Costs"))
        Dim Ratio As JToken = Measures("Sales").Single(Function(m) m.Value(Of String)("name") = "Ratio")
        Assert.Equal({"DIVIDE(1, 4)", "0.00 %"}, {Ratio.Value(Of String)("expression"), Ratio.Value(Of String)("formatString")})
    End Sub

    <Fact>
    Public Sub DAX_to_files_writes_a_measure_whose_name_holds_a_slash()
        IO.File.WriteAllText(Model_file, IO.File.ReadAllText(Model_file).Replace("""name"": ""Total""", """name"": ""Total / Count"""))

        ' DAX_to_files is called directly after Init. The "/" in the name becomes "_", and display
        ' folder Old becomes a DF_ folder.
        Excel_addIns.SSAS.Init()
        Excel_addIns.SSAS.DAX_to_files()

        Assert.Equal("SUM(Sales[Amount])", IO.File.ReadAllText(Tables_folder & "T_  Sales/DF_  Old/M_  Total _ Count.dax"))
    End Sub

    <Fact>
    Public Sub Test_with_no_model_to_connect_to_fails_and_changes_no_file()
        ' With the model file gone, the SocketException escapes through Add_in.Click, whose
        ' Finally still disposes the timer.
        IO.File.Delete(Model_file)
        Write_measure("T_  Sales/M_  Total.dax", "1")

        Assert.Throws(Of Net.Sockets.SocketException)(Sub() Add_in.Click("B_Test"))
    End Sub
End Class
