' Stand-in for Excel's window, which cannot be had here. It loads the add-in as Excel does (the
' stand-in Application, ThisAddIn with it, the add-in's ribbons, then their Load event) and shows
' the ribbon's groups and buttons, the active sheet as a grid of values and cell colours, and the
' status bar. Usage: Host.exe [workbook path]; the workbook is Book1.xlsx in the current folder
' when no path is given.
Imports System.Drawing
Imports System.Windows.Forms
Imports Microsoft.Office.Tools.Ribbon
Imports Excel = Microsoft.Office.Interop.Excel

Public Module Host
    ''' <summary>Starts the add-in as Excel does and returns its ribbons, loaded.</summary>
    Public Function Start_add_in(Application As Excel.Application) As RibbonBase()
        Dim Ribbons As RibbonBase() = New Excel_addIns.ThisAddIn(Application).CreateRibbonObjects()
        For Each Ribbon In Ribbons
            Ribbon.PerformLoad()
        Next
        Return Ribbons
    End Function

    <STAThread>
    Public Sub Main(Arguments As String())
        System.Windows.Forms.Application.Run(New Host_window(New Excel.Application(If(Arguments.Length > 0, IO.Path.GetFullPath(Arguments(0)), ""))))
    End Sub
End Module

Public Class Host_window
    Inherits Form
    ''' <summary>The colour of each palette index of Couleur (Divers.vb).</summary>
    Private Shared ReadOnly Palette As New Dictionary(Of Integer, Color) From {
        {1, Color.Black}, {2, Color.White}, {3, Color.Red}, {4, Color.Lime}, {6, Color.Yellow}, {7, Color.Magenta},
        {9, Color.DarkRed}, {15, Color.LightGray}, {19, Color.Ivory}, {25, Color.DarkBlue}, {29, Color.Purple},
        {32, Color.Blue}, {34, Color.LightCyan}, {35, Color.LightGreen}, {36, Color.LightYellow}, {38, Color.MistyRose},
        {40, Color.PeachPuff}, {46, Color.Orange}, {48, Color.DarkGray}}
    Private ReadOnly Application As Excel.Application
    Private ReadOnly Grid As New DataGridView With {.Dock = DockStyle.Fill, .VirtualMode = True, .AllowUserToAddRows = False, .AllowUserToDeleteRows = False}
    Private ReadOnly Status As New Label With {.Dock = DockStyle.Bottom, .Height = 22}
    Private ReadOnly Refresh_timer As New Timer With {.Interval = 250}
    Private Shown_selection As Object
    Private Selecting As Boolean

    Public Sub New(Application As Excel.Application)
        Me.Application = Application
        Text = Application.ActiveWorkbook.FullName & " - Excel"
        Size = New Size(1200, 760)
        Dim Tab As New FlowLayoutPanel With {.Dock = DockStyle.Top, .Height = 150}
        For Each Ribbon In Start_add_in(Application)
            For Each Ribbon_tab In Ribbon.Tabs
                Tab.Controls.Add(New Label With {.Text = Ribbon_tab.Label, .AutoSize = True, .Font = New Font(Font, FontStyle.Bold)})
                For Each Group In Ribbon_tab.Groups
                    Dim Box As New GroupBox With {.Text = Group.Label, .AutoSize = True}
                    Dim Buttons As New FlowLayoutPanel With {.AutoSize = True, .Dock = DockStyle.Fill, .MaximumSize = New Size(420, 0)}
                    For Each Item In Group.Items
                        Dim Button As New Button With {.Text = Item.Label, .AutoSize = True, .Tag = Item}
                        AddHandler Button.Click, AddressOf Ribbon_button_Click
                        Buttons.Controls.Add(Button)
                    Next
                    Box.Controls.Add(Buttons)
                    Tab.Controls.Add(Box)
                Next
            Next
        Next
        For c As Integer = 1 To 26
            Grid.Columns.Add(ChrW(64 + c), ChrW(64 + c))
        Next
        Grid.RowCount = 200
        For r As Integer = 0 To Grid.RowCount - 1
            Grid.Rows(r).HeaderCell.Value = CStr(r + 1)
        Next
        Grid.RowHeadersWidth = 60
        AddHandler Grid.CellValueNeeded, Sub(sender, e) e.Value = Cell(e.RowIndex, e.ColumnIndex).Value
        AddHandler Grid.CellValuePushed, Sub(sender, e) Cell(e.RowIndex, e.ColumnIndex).Value = e.Value
        AddHandler Grid.CellFormatting, AddressOf Grid_CellFormatting
        AddHandler Grid.SelectionChanged, AddressOf Grid_SelectionChanged
        AddHandler Refresh_timer.Tick, AddressOf Refresh_view
        Controls.Add(Grid)
        Controls.Add(Tab)
        Controls.Add(Status)
        Refresh_timer.Start()
    End Sub

    Private Function Sheet() As Excel.Worksheet
        Return Application.ActiveSheet
    End Function

    Private Function Cell(Row_index As Integer, Column_index As Integer) As Excel.Range
        Return Sheet().Cells(Row_index + 1, Column_index + 1)
    End Function

    ''' <summary>What a handler throws is shown, as Excel does for an add-in.</summary>
    Private Sub Ribbon_button_Click(sender As Object, e As EventArgs)
        Try
            CType(CType(sender, Button).Tag, RibbonButton).PerformClick()
        Catch ex As Exception
            MessageBox.Show(ex.ToString(), "Add-in error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Refresh_view(Nothing, Nothing)
    End Sub

    Private Sub Grid_CellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs)
        Dim Colour As Color
        If Palette.TryGetValue(CInt(Cell(e.RowIndex, e.ColumnIndex).Interior.ColorIndex), Colour) Then e.CellStyle.BackColor = Colour
    End Sub

    ''' <summary>The cells selected in the grid become the Application's selection: the box that holds them.</summary>
    Private Sub Grid_SelectionChanged(sender As Object, e As EventArgs)
        If Selecting OrElse Grid.SelectedCells.Count = 0 Then Return
        Dim Selected = Grid.SelectedCells.Cast(Of DataGridViewCell)()
        Application.Selection = Sheet().Range(Cell(Selected.Min(Function(c) c.RowIndex), Selected.Min(Function(c) c.ColumnIndex)),
                                              Cell(Selected.Max(Function(c) c.RowIndex), Selected.Max(Function(c) c.ColumnIndex)))
        Shown_selection = Application.Selection
    End Sub

    ''' <summary>Shows what the add-in wrote, selected and put in the status bar.</summary>
    Private Sub Refresh_view(sender As Object, e As EventArgs)
        Status.Text = CStr(Application.StatusBar)
        If Application.Selection IsNot Shown_selection AndAlso TypeOf Application.Selection Is Excel.Range Then
            Shown_selection = Application.Selection
            Dim Selection As Excel.Range = Shown_selection
            Selecting = True
            Grid.ClearSelection()
            For r As Integer = Selection.Row To Math.Min(Selection.Row + Selection.Rows.Count - 1, Grid.RowCount)
                For c As Integer = Selection.Column To Math.Min(Selection.Column + Selection.Columns.Count - 1, Grid.ColumnCount)
                    Grid.Rows(r - 1).Cells(c - 1).Selected = True
                Next
            Next
            Selecting = False
        End If
        Grid.Invalidate()
    End Sub
End Class
