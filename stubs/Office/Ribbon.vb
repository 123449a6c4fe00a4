' Stand-in for the VSTO runtime's ribbon (Microsoft.Office.Tools.Ribbon), which only Office can
' load: the ribbon's tabs, groups and buttons as plain objects that the host window shows, with
' the Load and Click events that the host raises.
Imports System.ComponentModel

Namespace Microsoft.Office.Tools.Excel
    Public Class ApplicationFactory
        Public Function GetRibbonFactory() As Microsoft.Office.Tools.Ribbon.RibbonFactory
            Return New Microsoft.Office.Tools.Ribbon.RibbonFactory()
        End Function
    End Class
End Namespace

Namespace Microsoft.Office.Tools.Ribbon
    Public Class RibbonFactory
        Public Function CreateRibbonTab() As RibbonTab
            Return New RibbonTab()
        End Function

        Public Function CreateRibbonGroup() As RibbonGroup
            Return New RibbonGroup()
        End Function

        Public Function CreateRibbonButton() As RibbonButton
            Return New RibbonButton()
        End Function
    End Class

    Public Class RibbonUIEventArgs
        Inherits EventArgs
    End Class

    Public Class RibbonControlEventArgs
        Inherits EventArgs
    End Class

    ''' <summary>What the designer sets on every ribbon part; layout calls change nothing here.</summary>
    Public Class RibbonComponent
        Inherits Component
        Public Property Name As String
        Public Property Label As String

        Public Sub SuspendLayout()
        End Sub

        Public Sub ResumeLayout(performLayout As Boolean)
        End Sub

        Public Sub PerformLayout()
        End Sub
    End Class

    Public Class RibbonBase
        Inherits RibbonComponent
        Public ReadOnly Property Factory As RibbonFactory
        Public Property RibbonType As String
        Public ReadOnly Property Tabs As New List(Of RibbonTab)
        Public Event Load As EventHandler(Of RibbonUIEventArgs)

        Public Sub New(factory As RibbonFactory)
            Me.Factory = factory
        End Sub

        ''' <summary>Raised by the host once the ribbon is created, as Office does.</summary>
        Public Sub PerformLoad()
            RaiseEvent Load(Me, New RibbonUIEventArgs())
        End Sub
    End Class

    Public Class RibbonTab
        Inherits RibbonComponent
        Public ReadOnly Property Groups As New List(Of RibbonGroup)
    End Class

    Public Class RibbonGroup
        Inherits RibbonComponent
        Public ReadOnly Property Items As New List(Of RibbonButton)
    End Class

    Public Class RibbonButton
        Inherits RibbonComponent
        Public Property ControlSize As Microsoft.Office.Core.RibbonControlSize
        Public Property Image As System.Drawing.Image
        Public Property OfficeImageId As String
        Public Property ScreenTip As String
        Public Property SuperTip As String
        Public Property ShowImage As Boolean
        Public Event Click As EventHandler(Of RibbonControlEventArgs)

        ''' <summary>Raised by the host when the user presses the button.</summary>
        Public Sub PerformClick()
            RaiseEvent Click(Me, New RibbonControlEventArgs())
        End Sub
    End Class
End Namespace

Namespace Microsoft.Office.Core
    Public Enum RibbonControlSize
        RibbonControlSizeRegular
        RibbonControlSizeLarge
    End Enum

    Public Enum MsoFileDialogView
        msoFileDialogViewDetails
    End Enum
End Namespace
