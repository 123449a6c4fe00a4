Imports Microsoft.Office.Tools.Ribbon

Partial Class Ribbon
    Inherits Microsoft.Office.Tools.Ribbon.RibbonBase

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New(ByVal container As System.ComponentModel.IContainer)
        MyClass.New()

        'Requis pour la prise en charge du concepteur de composants Windows Forms
        If (container IsNot Nothing) Then
            container.Add(Me)
        End If

    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New()
        MyBase.New(Globals.Factory.GetRibbonFactory())

        'Cet appel est requis par le concepteur.
        InitializeComponent()

    End Sub

    'Component overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.TBIP = Me.Factory.CreateRibbonTab
        Me.The_BI_Power = Me.Factory.CreateRibbonGroup
        Me.B_The_BI_Power = Me.Factory.CreateRibbonButton
        Me.Model = Me.Factory.CreateRibbonGroup
        Me.B_Objects_file = Me.Factory.CreateRibbonButton
        Me.B_Load_objects = Me.Factory.CreateRibbonButton
        Me.B_Save_objects = Me.Factory.CreateRibbonButton
        Me.B_Clear_objects = Me.Factory.CreateRibbonButton
        Me.B_Help_model = Me.Factory.CreateRibbonButton
        Me.Visuals = Me.Factory.CreateRibbonGroup
        Me.B_Select_Power_BI_desktop_file = Me.Factory.CreateRibbonButton
        Me.B_Load_visuals = Me.Factory.CreateRibbonButton
        Me.B_Save_labels = Me.Factory.CreateRibbonButton
        Me.B_Clear_visuals = Me.Factory.CreateRibbonButton
        Me.B_Help_visuals = Me.Factory.CreateRibbonButton
        Me.Translations = Me.Factory.CreateRibbonGroup
        Me.B_Translate_selected_cells = Me.Factory.CreateRibbonButton
        Me.B_Translate_all_lines = Me.Factory.CreateRibbonButton
        Me.B_Translate_all_blank_lines = Me.Factory.CreateRibbonButton
        Me.B_Test = Me.Factory.CreateRibbonButton
        Me.TBIP.SuspendLayout()
        Me.The_BI_Power.SuspendLayout()
        Me.Model.SuspendLayout()
        Me.Visuals.SuspendLayout()
        Me.Translations.SuspendLayout()
        Me.SuspendLayout()
        '
        'TBIP
        '
        Me.TBIP.Groups.Add(Me.The_BI_Power)
        Me.TBIP.Groups.Add(Me.Model)
        Me.TBIP.Groups.Add(Me.Visuals)
        Me.TBIP.Groups.Add(Me.Translations)
        Me.TBIP.Label = "T-BI-P"
        Me.TBIP.Name = "TBIP"
        '
        'The_BI_Power
        '
        Me.The_BI_Power.Items.Add(Me.B_The_BI_Power)
        Me.The_BI_Power.Label = "The BI Power"
        Me.The_BI_Power.Name = "The_BI_Power"
        '
        'B_The_BI_Power
        '
        Me.B_The_BI_Power.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.B_The_BI_Power.Image = My.Resources.Resources.Very_small_logo
        Me.B_The_BI_Power.Label = "Plugin version"
        Me.B_The_BI_Power.Name = "B_The_BI_Power"
        Me.B_The_BI_Power.ScreenTip = "Plugin version"
        Me.B_The_BI_Power.ShowImage = True
        Me.B_The_BI_Power.SuperTip = "Click on this button to get the latest version of the plugin"
        '
        'Model
        '
        Me.Model.Items.Add(Me.B_Objects_file)
        Me.Model.Items.Add(Me.B_Load_objects)
        Me.Model.Items.Add(Me.B_Save_objects)
        Me.Model.Items.Add(Me.B_Clear_objects)
        Me.Model.Items.Add(Me.B_Help_model)
        Me.Model.Label = "Power BI model translations"
        Me.Model.Name = "Model"
        '
        'B_Objects_file
        '
        Me.B_Objects_file.Label = "Objects file"
        Me.B_Objects_file.Name = "B_Objects_file"
        Me.B_Objects_file.OfficeImageId = "ZoomPrintPreviewExcel"
        Me.B_Objects_file.ScreenTip = "Select objects file created in Tabular Editor"
        Me.B_Objects_file.ShowImage = True
        '
        'B_Load_objects
        '
        Me.B_Load_objects.Label = "Load objects"
        Me.B_Load_objects.Name = "B_Load_objects"
        Me.B_Load_objects.OfficeImageId = "ImportTextFile"
        Me.B_Load_objects.ScreenTip = "Load objects from file created in Tabular Editor"
        Me.B_Load_objects.ShowImage = True
        '
        'B_Save_objects
        '
        Me.B_Save_objects.Label = "Save objects"
        Me.B_Save_objects.Name = "B_Save_objects"
        Me.B_Save_objects.OfficeImageId = "ExportTextFile"
        Me.B_Save_objects.ScreenTip = "Save objects to file used in Tabular Editor"
        Me.B_Save_objects.ShowImage = True
        '
        'B_Clear_objects
        '
        Me.B_Clear_objects.Label = "Clear objects"
        Me.B_Clear_objects.Name = "B_Clear_objects"
        Me.B_Clear_objects.OfficeImageId = "ClearMenu"
        Me.B_Clear_objects.ScreenTip = "Clear objects in this sheet"
        Me.B_Clear_objects.ShowImage = True
        '
        'B_Help_model
        '
        Me.B_Help_model.Label = "Help"
        Me.B_Help_model.Name = "B_Help_model"
        Me.B_Help_model.OfficeImageId = "Help"
        Me.B_Help_model.ShowImage = True
        '
        'Visuals
        '
        Me.Visuals.Items.Add(Me.B_Select_Power_BI_desktop_file)
        Me.Visuals.Items.Add(Me.B_Load_visuals)
        Me.Visuals.Items.Add(Me.B_Save_labels)
        Me.Visuals.Items.Add(Me.B_Clear_visuals)
        Me.Visuals.Items.Add(Me.B_Help_visuals)
        Me.Visuals.Label = "Power BI visuals translations"
        Me.Visuals.Name = "Visuals"
        '
        'B_Select_Power_BI_desktop_file
        '
        Me.B_Select_Power_BI_desktop_file.Label = "Power BI desktop file "
        Me.B_Select_Power_BI_desktop_file.Name = "B_Select_Power_BI_desktop_file"
        Me.B_Select_Power_BI_desktop_file.OfficeImageId = "ZoomPrintPreviewExcel"
        Me.B_Select_Power_BI_desktop_file.ScreenTip = "Select Power BI desktop file"
        Me.B_Select_Power_BI_desktop_file.ShowImage = True
        '
        'B_Load_visuals
        '
        Me.B_Load_visuals.Label = "Load visuals"
        Me.B_Load_visuals.Name = "B_Load_visuals"
        Me.B_Load_visuals.OfficeImageId = "ImportTextFile"
        Me.B_Load_visuals.ScreenTip = "Load visuals labels from Power BI desktop file"
        Me.B_Load_visuals.ShowImage = True
        '
        'B_Save_labels
        '
        Me.B_Save_labels.Label = "Save labels"
        Me.B_Save_labels.Name = "B_Save_labels"
        Me.B_Save_labels.OfficeImageId = "ExportTextFile"
        Me.B_Save_labels.ScreenTip = "Save visuals labels to be created as measures in Tabular Editor"
        Me.B_Save_labels.ShowImage = True
        '
        'B_Clear_visuals
        '
        Me.B_Clear_visuals.Label = "Clear visuals"
        Me.B_Clear_visuals.Name = "B_Clear_visuals"
        Me.B_Clear_visuals.OfficeImageId = "ClearMenu"
        Me.B_Clear_visuals.ScreenTip = "Clear visuals in this sheet"
        Me.B_Clear_visuals.ShowImage = True
        '
        'B_Help_visuals
        '
        Me.B_Help_visuals.Label = "Help"
        Me.B_Help_visuals.Name = "B_Help_visuals"
        Me.B_Help_visuals.OfficeImageId = "Help"
        Me.B_Help_visuals.ShowImage = True
        '
        'Translations
        '
        Me.Translations.Items.Add(Me.B_Translate_selected_cells)
        Me.Translations.Items.Add(Me.B_Translate_all_lines)
        Me.Translations.Items.Add(Me.B_Translate_all_blank_lines)
        Me.Translations.Items.Add(Me.B_Test)
        Me.Translations.Label = "Text translations"
        Me.Translations.Name = "Translations"
        '
        'B_Translate_selected_cells
        '
        Me.B_Translate_selected_cells.Label = "Translate selected cells"
        Me.B_Translate_selected_cells.Name = "B_Translate_selected_cells"
        Me.B_Translate_selected_cells.ScreenTip = "Translate selected cells only"
        '
        'B_Translate_all_lines
        '
        Me.B_Translate_all_lines.Label = "Translate all lines"
        Me.B_Translate_all_lines.Name = "B_Translate_all_lines"
        Me.B_Translate_all_lines.ScreenTip = "Translate all lines "
        Me.B_Translate_all_lines.SuperTip = "Even if they are not selected, all the lines will be translated"
        '
        'B_Translate_all_blank_lines
        '
        Me.B_Translate_all_blank_lines.Label = "Translate all blank lines"
        Me.B_Translate_all_blank_lines.Name = "B_Translate_all_blank_lines"
        Me.B_Translate_all_blank_lines.ScreenTip = "Translate all lines which have not been translated"
        Me.B_Translate_all_blank_lines.SuperTip = "Even if they are not selected, all the blank lines will be translated"
        '
        'B_Test
        '
        Me.B_Test.Label = "Test"
        Me.B_Test.Name = "B_Test"
        '
        'Ribbon
        '
        Me.Name = "Ribbon"
        Me.RibbonType = "Microsoft.Excel.Workbook"
        Me.Tabs.Add(Me.TBIP)
        Me.TBIP.ResumeLayout(False)
        Me.TBIP.PerformLayout()
        Me.The_BI_Power.ResumeLayout(False)
        Me.The_BI_Power.PerformLayout()
        Me.Model.ResumeLayout(False)
        Me.Model.PerformLayout()
        Me.Visuals.ResumeLayout(False)
        Me.Visuals.PerformLayout()
        Me.Translations.ResumeLayout(False)
        Me.Translations.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents TBIP As RibbonTab
    Friend WithEvents Model As RibbonGroup
    Friend WithEvents Visuals As RibbonGroup
    Friend WithEvents B_Load_visuals As RibbonButton
    Friend WithEvents B_Clear_visuals As RibbonButton
    Friend WithEvents B_Select_Power_BI_desktop_file As RibbonButton
    Friend WithEvents B_Clear_objects As RibbonButton
    Friend WithEvents Translations As RibbonGroup
    Friend WithEvents B_Translate_selected_cells As RibbonButton
    Friend WithEvents B_Translate_all_lines As RibbonButton
    Friend WithEvents B_Load_objects As RibbonButton
    Friend WithEvents B_Objects_file As RibbonButton
    Friend WithEvents B_Translate_all_blank_lines As RibbonButton
    Friend WithEvents B_Save_objects As RibbonButton
    Friend WithEvents B_Save_labels As RibbonButton
    Friend WithEvents B_Help_model As RibbonButton
    Friend WithEvents B_Help_visuals As RibbonButton
    Friend WithEvents The_BI_Power As RibbonGroup
    Friend WithEvents B_The_BI_Power As RibbonButton
    Friend WithEvents B_Test As RibbonButton
End Class
