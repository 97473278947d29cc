' Shows a list view in a dialog that closes with OK on a double-click and keeps the list sized to
' the window, calling setvars with False on load and True on close.
Imports Autodesk.Revit.UI
Imports System.Windows.Forms
Imports Autodesk.Revit.DB

Public Class pickList


    Private Sub lvGen_ColumnClick(ByVal sender As Object,
ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lvGen.ColumnClick

    End Sub

    Private Sub ListView1_MouseDoubleClick(sender As Object,
                                    e As MouseEventArgs) Handles lvGen.MouseDoubleClick
        ' Setting DialogResult on a form shown modally closes it, so a double-click confirms the
        ' choice.
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub pickList_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        ' Keeps a fixed margin: a 600 by 400 form gives a 550 by 304 list view.
        lvGen.Width = Me.Width - 50
        lvGen.Height = Me.Height - 96
    End Sub

    Private Sub fixRefForm_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        setvars(True)
    End Sub

    Private Sub fixRefForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        setvars(False)
    End Sub
    Public Sub setvars(ByVal mode As Boolean)
        getsetForm(Me, mode, setFormLocationType.resizeFormOnly, True, False, False, "", False, Nothing)
    End Sub

    Private Sub pickList_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ExtensionsModule.myBringToFront(Me)
    End Sub
End Class
