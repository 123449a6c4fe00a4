Imports Microsoft.Office.Tools.Ribbon
Imports System.Reflection

Partial Public Class Ribbon
    Private Sub Ribbon_Load(ByVal sender As System.Object, ByVal e As RibbonUIEventArgs) Handles MyBase.Load
        Dim V As Version
        V = System.Reflection.Assembly.GetExecutingAssembly.GetName().Version
        B_The_BI_Power.Label = "V" & V.Major & "." & V.Minor & "." & V.Build
        V = Nothing
    End Sub
    Private Sub B_The_BI_Power_Click(sender As Object, e As RibbonControlEventArgs) Handles B_The_BI_Power.Click
        ' On .NET Framework, starting a URL opens it in the default browser. This is the same page
        ' as the visuals Help button.
        System.Diagnostics.Process.Start("https://addin-docs.example/index.php/2020/05/10/automatic-translation-of-visuals-labels")
    End Sub

    ''' <summary>
    ''' Calls SSAS.Test_SSAS with no arguments and does nothing with its result, so any error
    ''' handling or feedback to the user has to come from that method.
    ''' </summary>
    Private Sub B_Test_Click(sender As Object, e As RibbonControlEventArgs) Handles B_Test.Click
        SSAS.Test_SSAS()
    End Sub

    ''' <summary>
    ''' Each object-group handler forwards straight to a PBI_translator method with no arguments.
    ''' The ribbon keeps no state of its own, so anything that selecting, loading and saving share
    ''' lives in PBI_translator and not in this class.
    ''' </summary>
    Private Sub B_Objects_file_Click(sender As Object, e As RibbonControlEventArgs) Handles B_Objects_file.Click
        PBI_translator.Sélectionner_fichier_référence_modèle()
    End Sub

    Private Sub B_Load_objects_Click(sender As Object, e As RibbonControlEventArgs) Handles B_Load_objects.Click
        PBI_translator.Importer_TSV_vers_Excel()
    End Sub

    Private Sub B_Save_objects_Click(sender As Object, e As RibbonControlEventArgs) Handles B_Save_objects.Click
        PBI_translator.Créer_TSV_traduit()
    End Sub

    Private Sub B_Clear_objects_Click(sender As Object, e As RibbonControlEventArgs) Handles B_Clear_objects.Click
        PBI_translator.Nouveau_fichier_référence()
    End Sub
    ''' <summary>
    ''' The visuals group follows the same pattern as the object group, using the PBI_translator
    ''' methods for visuals in place of the ones for the model.
    ''' </summary>
    Private Sub B_Select_Power_BI_desktop_file_Click(sender As Object, e As RibbonControlEventArgs) Handles B_Select_Power_BI_desktop_file.Click
        PBI_translator.Sélectionner_fichier_référence_visuels()
    End Sub

    Private Sub B_Load_visuals_Click(sender As Object, e As RibbonControlEventArgs) Handles B_Load_visuals.Click
        PBI_translator.Importer_layout_vers_Excel()
    End Sub

    Private Sub B_Save_labels_Click(sender As Object, e As RibbonControlEventArgs) Handles B_Save_labels.Click
        PBI_translator.Créer_TSV_labels_visuels()
    End Sub

    Private Sub B_Clear_visuals_Click(sender As Object, e As RibbonControlEventArgs) Handles B_Clear_visuals.Click
        ' Both clear buttons call the same method, so clearing visuals and clearing objects run
        ' identical code.
        PBI_translator.Nouveau_fichier_référence()
    End Sub

    ''' <summary>
    ''' This is the same address that B_The_BI_Power opens, while B_Help_model opens a different
    ''' page.
    ''' </summary>
    Private Sub B_Help_visuals_Click(sender As Object, e As RibbonControlEventArgs) Handles B_Help_visuals.Click
        System.Diagnostics.Process.Start("https://addin-docs.example/index.php/2020/05/10/automatic-translation-of-visuals-labels")
    End Sub


    ''' <summary>
    ''' Passes an empty string, the same argument that Translate all lines passes to its own method.
    ''' </summary>
    Private Sub B_Translate_selected_cells_Click(sender As Object, e As RibbonControlEventArgs) Handles B_Translate_selected_cells.Click
        PBI_translator.Traduire_cellules_sélectionnées("")
    End Sub

    Private Sub B_Translate_all_blank_lines_Click(sender As Object, e As RibbonControlEventArgs) Handles B_Translate_all_blank_lines.Click
        ' This button and Translate all lines call the same method, and only the argument differs:
        ' "VALEURS VIDES" here and an empty string there. The two strings must stay distinct.
        PBI_translator.Traduire_toutes_lignes_sélectionnées("VALEURS VIDES")
    End Sub

    Private Sub B_Translate_all_lines_Click(sender As Object, e As RibbonControlEventArgs) Handles B_Translate_all_lines.Click
        PBI_translator.Traduire_toutes_lignes_sélectionnées("")
    End Sub

    ''' <summary>
    ''' This is the only handler that opens the model help page; the other two pages are the visuals
    ''' page.
    ''' </summary>
    Private Sub B_Help_model_Click(sender As Object, e As RibbonControlEventArgs) Handles B_Help_model.Click
        System.Diagnostics.Process.Start("https://addin-docs.example/index.php/2020/04/12/automatic-translation-of-tabular-model/")
    End Sub
End Class
