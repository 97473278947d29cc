Namespace My.Resources
    ''' <summary>
    ''' The images the forms name. The first commit holds none of the art, so each is a blank
    ''' placeholder PNG in Resources\, embedded as ZentaDex.Resources.&lt;name&gt;.png.
    ''' </summary>
    Friend Class Resources

        Private Shared Function image(name As String) As System.Drawing.Bitmap
            ' The stream stays open: a Bitmap reads from its stream for as long as it lives.
            Return New System.Drawing.Bitmap(GetType(Resources).Assembly.GetManifestResourceStream("ZentaDex.Resources." & name & ".png"))
        End Function

        Friend Shared ReadOnly Property infoIcon As System.Drawing.Bitmap
            Get
                Return image("infoIcon")
            End Get
        End Property

        Friend Shared ReadOnly Property SYROFEN_Logo_Full_small As System.Drawing.Bitmap
            Get
                Return image("SYROFEN_Logo_Full_small")
            End Get
        End Property

        Friend Shared ReadOnly Property SYROFEN2_Logo_Square_small As System.Drawing.Bitmap
            Get
                Return image("SYROFEN2_Logo_Square_small")
            End Get
        End Property

        Friend Shared ReadOnly Property familymononsmall As System.Drawing.Bitmap
            Get
                Return image("familymononsmall")
            End Get
        End Property

        Friend Shared ReadOnly Property revisionmononsmall As System.Drawing.Bitmap
            Get
                Return image("revisionmononsmall")
            End Get
        End Property
    End Class
End Namespace
