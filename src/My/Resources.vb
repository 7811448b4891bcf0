Namespace My.Resources

    ''' <summary>
    ''' The project's resources, embedded in the assembly.
    ''' </summary>
    Friend Module Resources

        ''' <summary>
        ''' The image of the pick buttons: a blank 18x18 placeholder.
        ''' </summary>
        Friend ReadOnly Property ALTAVAN_Pick18 As System.Drawing.Bitmap
            Get
                Return New System.Drawing.Bitmap(GetType(Resources).Assembly.GetManifestResourceStream("MDLink.ALTAVAN_Pick18.png"))
            End Get
        End Property

    End Module

End Namespace
