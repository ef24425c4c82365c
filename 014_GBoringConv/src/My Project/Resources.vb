Namespace My.Resources

    ''' <summary>
    ''' The project's resources: the wizard's step images, embedded from the Resources folder
    ''' (blank placeholders of the PictureBoxes' size, 9 x 17).
    ''' </summary>
    Friend Module Resources

        Private Function GetImage(ByVal name As String) As System.Drawing.Bitmap
            Using s As System.IO.Stream = GetType(Resources).Assembly.GetManifestResourceStream("GBoringConv.Resources." & name & ".png")
                Return New System.Drawing.Bitmap(s)
            End Using
        End Function

        ''' <summary>The active step's mark.</summary>
        Friend ReadOnly Property active() As System.Drawing.Bitmap
            Get
                Return GetImage("active")
            End Get
        End Property

        ''' <summary>The finished step's mark.</summary>
        Friend ReadOnly Property check() As System.Drawing.Bitmap
            Get
                Return GetImage("check")
            End Get
        End Property
    End Module
End Namespace
