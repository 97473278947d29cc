''' <summary>
''' Duplicate Cropping's dialog: the views to copy the active view's crop to, what to copy and
''' the annotation crop offsets. Ticking or clearing Copy crop region closes it with redoViews set,
''' so dupCrop rebuilds the list (only views facing as the active one when the crop is copied).
''' </summary>
Public Class dupCropForm
    Public Shared redoViews As Boolean = False
    Private loading As Boolean = True

    Public Sub New()
        InitializeComponent()
        setvars(False)
        loading = False
    End Sub

    Sub setvars(mode As Boolean)
        formControls.getsetForm(Me, mode, formControls.setFormLocationType.resizeAndLoadData, True, False, False, "", False, Nothing)
    End Sub

    Private Sub dupCropForm_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        setvars(True)
    End Sub

    Private Sub cbCrop_CheckedChanged(sender As Object, e As EventArgs) Handles cbCrop.CheckedChanged
        If loading Then Exit Sub
        redoViews = True
        DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub
End Class
