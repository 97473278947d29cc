''' <summary>
''' A form that is never shown: dimTextFit takes the graphics of its button to measure how wide a
''' dimension's text is drawn.
''' </summary>
Public Class dimDummyForm
    Inherits System.Windows.Forms.Form
    Friend WithEvents cmdOK As New System.Windows.Forms.Button With {.Name = "cmdOK", .Text = "OK"}

    Public Sub New()
        Me.Controls.Add(cmdOK)
    End Sub
End Class
