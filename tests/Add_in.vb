Imports System.Reflection
Imports System.Windows.Forms
Imports Microsoft.Office.Tools.Ribbon
Imports Excel = Microsoft.Office.Interop.Excel

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The add-in started as the host starts it, in a new workbook in a folder of its own. Its
''' buttons are clicked as a user does, and the dialogs they open are answered.
''' </summary>
Public Class Add_in
    Public ReadOnly Folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "add-in tests", Guid.NewGuid().ToString())
    Public ReadOnly Application As Excel.Application
    Public ReadOnly Ribbons As RibbonBase()
    ''' <summary>The text of each message box, and the filter of each file dialog, that came up.</summary>
    Public ReadOnly Dialogs As New List(Of String)

    Public Sub New()
        IO.Directory.CreateDirectory(Folder)
        Application = New Excel.Application(IO.Path.Combine(Folder, "Book1.xlsx"))
        Ribbons = Host.Host.Start_add_in(Application)
    End Sub

    Public ReadOnly Property Sheet As Excel.Worksheet
        Get
            Return Application.ActiveSheet
        End Get
    End Property

    Public Function Button(Name As String) As RibbonButton
        Return Ribbons.SelectMany(Function(r) r.Tabs).SelectMany(Function(t) t.Groups).SelectMany(Function(g) g.Items).Single(Function(b) b.Name = Name)
    End Function

    ''' <summary>
    ''' Clicks the button. Each dialog it opens takes the next answer: the text of a message box's
    ''' button, or a path (else "Cancel") for a file dialog.
    ''' </summary>
    Public Sub Click(Name As String, ParamArray Answers As String())
        Dim Pending As New Queue(Of String)(Answers)
        Dim Timer As New Timer With {.Interval = 100}
        AddHandler Timer.Tick, Sub() Answer(Pending)
        Timer.Start()
        Try
            Button(Name).PerformClick()
        Finally
            Timer.Dispose()
        End Try
        Assert.Empty(Pending)
    End Sub

    Private Sub Answer(Pending As Queue(Of String))
        For Each Dialog As Form In System.Windows.Forms.Application.OpenForms.Cast(Of Form)().ToList()
            Dim Children = Dialog.Controls.Cast(Of Control)()
            Dim Reply As String = If(Pending.Count > 0, Pending.Dequeue(), "")
            If Dialog.GetType().Name = "MessageBoxForm" Then
                Dialogs.Add(CStr(Dialog.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Dialog)))
                If Reply = "" Then Reply = Children.OfType(Of Button)().First().Text
            ElseIf Dialog.GetType().Name = "DialogForm" Then
                Dim Boxes = Children.OfType(Of ComboBox)()
                Dialogs.Add(String.Join("|", Boxes.First(Function(b) b.DropDownStyle = ComboBoxStyle.DropDownList).Items.Cast(Of Object)()))
                If Reply <> "" AndAlso Reply <> "Cancel" Then
                    Boxes.First(Function(b) b.DropDownStyle <> ComboBoxStyle.DropDownList).Text = Reply
                    Reply = "Open"
                Else
                    Reply = "Cancel"
                End If
            Else
                Continue For
            End If
            Children.OfType(Of Button)().First(Function(b) b.Text = Reply).PerformClick()
        Next
    End Sub
End Class
