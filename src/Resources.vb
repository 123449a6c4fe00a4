Namespace My.Resources
    ''' <summary>
    ''' The add-in's resources. Very_small_logo is a blank placeholder for the missing logo.
    ''' </summary>
    Friend Module Resources
        Friend ReadOnly Property Very_small_logo As System.Drawing.Bitmap
            Get
                Return New System.Drawing.Bitmap(32, 32)
            End Get
        End Property
    End Module
End Namespace
