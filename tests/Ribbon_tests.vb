''' <summary>
''' Checks that the version button's label is "V" followed by the add-in assembly's major, minor and
''' build.
''' </summary>
Public Class Ribbon_tests
    <Fact>
    Public Sub Plugin_version_reads_the_add_in_version()
        Dim Version As Version = GetType(Excel_addIns.ThisAddIn).Assembly.GetName().Version

        Assert.Equal("V" & Version.Major & "." & Version.Minor & "." & Version.Build, New Add_in().Button("B_The_BI_Power").Label)
    End Sub
End Class
