' Stand-in for Analysis Services, the model engine inside Power BI Desktop, and its client library
' Microsoft.AnalysisServices.Tabular, neither of which can be had here. The instance's databases
' are model files in the .bim format (TMSL JSON) in the folder that the setting SSAS_MODEL_FOLDER
' names; SaveChanges writes the model back to its file. Only the members the add-in calls.
Imports Newtonsoft.Json.Linq

Namespace Microsoft.AnalysisServices.Tabular
    Public Class Server
        Public ReadOnly Property Databases As New List(Of Database)

        ''' <summary>Refused, as by a closed port, when the setting names no folder with a model file.</summary>
        Public Sub Connect(connectionString As String)
            ' The connection string is ignored here, unlike the Tabular library, where it names
            ' the instance to reach; each .bim file becomes one database, in file-name order.
            Dim Folder As String = Environ("SSAS_MODEL_FOLDER")
            If Folder = "" OrElse Not IO.Directory.Exists(Folder) OrElse IO.Directory.GetFiles(Folder, "*.bim").Length = 0 Then
                Throw New Net.Sockets.SocketException(10061)
            End If
            Databases.AddRange(IO.Directory.GetFiles(Folder, "*.bim").OrderBy(Function(f) f).Select(Function(f) New Database(f)))
        End Sub

        Public Sub Disconnect()
            Databases.Clear()
        End Sub
    End Class

    Public Class Database
        Public ReadOnly Property Model As Model

        Friend Sub New(File As String)
            Model = New Model(File)
        End Sub
    End Class

    Public Class Model
        Private ReadOnly File As String
        Private ReadOnly Root As JObject

        Public Sub New()
            Root = New JObject(New JProperty("model", New JObject()))
        End Sub

        Friend Sub New(File As String)
            Me.File = File
            Root = JObject.Parse(IO.File.ReadAllText(File))
        End Sub

        Public ReadOnly Property Tables As TableCollection
            Get
                Return New TableCollection(Part_list(Root("model"), "tables"))
            End Get
        End Property

        Public Sub SaveChanges()
            IO.File.WriteAllText(File, Root.ToString())
        End Sub

        ''' <summary>The array under Name, made empty when the file has none.</summary>
        Friend Shared Function Part_list(Parent As JToken, Name As String) As JArray
            If Parent(Name) Is Nothing Then Parent(Name) = New JArray()
            Return Parent(Name)
        End Function
    End Class

    Public Class TableCollection
        Inherits List(Of Table)

        Friend Sub New(Items As JArray)
            AddRange(Items.Select(Function(t) New Table(t)))
        End Sub

        Default Public Overloads ReadOnly Property Item(Name As String) As Table
            Get
                Return First(Function(t) t.Name = Name)
            End Get
        End Property
    End Class

    Public Class Table
        Private ReadOnly Json As JToken

        Friend Sub New(Json As JToken)
            Me.Json = Json
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return Json.Value(Of String)("name")
            End Get
        End Property

        Public ReadOnly Property Measures As MeasureCollection
            Get
                ' Merely reading Measures, or Columns below, adds an empty array to a table that
                ' has none, which a later SaveChanges writes to the file; reading the Tabular
                ' library's collections leaves the model unchanged.
                Return New MeasureCollection(Model.Part_list(Json, "measures"))
            End Get
        End Property

        Public ReadOnly Property Columns As List(Of Column)
            Get
                Return Model.Part_list(Json, "columns").Select(Function(c) If(c.Value(Of String)("type") = "calculated", New CalculatedColumn(c), New Column(c))).ToList()
            End Get
        End Property
    End Class

    Public Class MeasureCollection
        Implements IEnumerable(Of Measure)
        Private ReadOnly Items As JArray

        Friend Sub New(Items As JArray)
            Me.Items = Items
        End Sub

        Public Function ContainsName(Name As String) As Boolean
            Return Items.Any(Function(m) m.Value(Of String)("name") = Name)
        End Function

        Default Public ReadOnly Property Item(Name As String) As Measure
            Get
                Return New Measure(Enumerable.First(Items, Function(m) m.Value(Of String)("name") = Name))
            End Get
        End Property

        Public Sub Add(Measure As Measure)
            Items.Add(Measure.Json)
        End Sub

        Public Sub Remove(Name As String)
            Enumerable.First(Items, Function(m) m.Value(Of String)("name") = Name).Remove()
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of Measure) Implements IEnumerable(Of Measure).GetEnumerator
            Return Items.Select(Function(m) New Measure(m)).GetEnumerator()
        End Function

        Private Function GetEnumerator_() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    ''' <summary>A named part of a table, over its JSON object in the model file.</summary>
    Public Class Model_object
        Friend ReadOnly Json As JToken

        Friend Sub New(Json As JToken)
            Me.Json = Json
        End Sub

        Public Property Name As String
            Get
                Return Json.Value(Of String)("name")
            End Get
            Set(value As String)
                Json("name") = value
            End Set
        End Property

        ''' <summary>The file may hold an expression as an array of lines.</summary>
        Public Property Expression As String
            Get
                If TypeOf Json("expression") Is JArray Then Return String.Join(vbLf, Json("expression"))
                Return Json.Value(Of String)("expression")
            End Get
            Set(value As String)
                Json("expression") = value
            End Set
        End Property

        Public Property DisplayFolder As String
            Get
                Return If(Json.Value(Of String)("displayFolder"), "")
            End Get
            Set(value As String)
                Json("displayFolder") = value
            End Set
        End Property
    End Class

    Public Class Measure
        Inherits Model_object

        Public Sub New()
            MyBase.New(New JObject())
        End Sub

        Friend Sub New(Json As JToken)
            MyBase.New(Json)
        End Sub

        ''' <summary>A copy with all the measure's properties.</summary>
        Public Function Clone() As Measure
            Return New Measure(Json.DeepClone())
        End Function
    End Class

    Public Enum ColumnType
        Data
        Calculated
    End Enum

    Public Class Column
        Inherits Model_object

        Friend Sub New(Json As JToken)
            MyBase.New(Json)
        End Sub

        Public ReadOnly Property Type As ColumnType
            Get
                ' Any type other than calculated reads as Data here, while the Tabular library
                ' also has RowNumber and CalculatedTableColumn.
                Return If(Json.Value(Of String)("type") = "calculated", ColumnType.Calculated, ColumnType.Data)
            End Get
        End Property
    End Class

    Public Class CalculatedColumn
        Inherits Column

        Friend Sub New(Json As JToken)
            MyBase.New(Json)
        End Sub
    End Class
End Namespace
