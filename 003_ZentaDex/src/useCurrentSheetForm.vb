Imports System.Windows.Forms
Imports Autodesk.Revit.DB


Public Class useCurrentSheetForm
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        setvars(False)

    End Sub

    ''' <summary>
    ''' Closing saves the form size, and the constructor's setvars(False) restores it on the next
    ''' open.
    ''' </summary>
    Private Sub useCurrentSheetForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        setvars(True)
    End Sub
    Public Sub setvars(ByVal mode As Boolean)
        Dim userForm As Form = Me
        getsetForm(userForm, mode, formControls.setFormLocationType.resizeFormOnly, True, False, False, "", False, Nothing)
    End Sub
End Class
