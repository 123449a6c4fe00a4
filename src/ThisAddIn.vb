Imports Excel = Microsoft.Office.Interop.Excel

''' <summary>
''' The add-in's start, as the VSTO designer generates it: Excel creates ThisAddIn with its
''' Application, then asks it for the ribbons it shows.
''' </summary>
Public Class ThisAddIn
    Public ReadOnly Application As Excel.Application

    Public Sub New(Application As Excel.Application)
        Me.Application = Application
        Globals.ThisAddIn = Me
    End Sub

    Public Function CreateRibbonObjects() As Microsoft.Office.Tools.Ribbon.RibbonBase()
        Return {New Ribbon()}
    End Function
End Class

Friend NotInheritable Class Globals
    Friend Shared ThisAddIn As ThisAddIn
    Friend Shared ReadOnly Factory As New Microsoft.Office.Tools.Excel.ApplicationFactory()
End Class
