' Form whose only logic hands it to getsetForm: setvars(False) on load and setvars(True) after
' closing, with the fourth argument True where the response dialog passes False.
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.DB
Imports DB = Autodesk.Revit.DB
Imports System.Windows.Forms

Public Class addProjectParsForm

    Private Sub fixRefForm_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        setvars(True)
    End Sub

    Private Sub fixRefForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        setvars(False)
    End Sub

    Public Sub setvars(mode As Boolean)
        getsetForm(Me, mode, setFormLocationType.resizeFormOnly, True, False, False, "", False, Nothing)


    End Sub
End Class
