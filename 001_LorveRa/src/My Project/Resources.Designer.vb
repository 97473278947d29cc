Namespace My.Resources
    ''' <summary>
    ''' The button images of AnalyseForm. The first commit holds no image files, so each is a blank
    ''' placeholder.
    ''' </summary>
    Friend Module Resources
        Friend ReadOnly Property openfile As Bitmap
            Get
                Return New Bitmap(24, 24)
            End Get
        End Property

        Friend ReadOnly Property savefiles As Bitmap
            Get
                Return New Bitmap(24, 24)
            End Get
        End Property
    End Module
End Namespace
