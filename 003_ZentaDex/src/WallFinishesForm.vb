' Runs one list of named wall finishes settings through Utils.getSetStrVar, with mode False when
' the form is built and True when it closes, and toggles the form between two widths.
Imports System.ComponentModel

Public Class WallFinishesForm
    Sub New()
        MyBase.New()
        InitializeComponent()
        HelpProvider1.HelpNamespace = Command.arHelpFile
        setvars(False)
    End Sub
    Sub setvars(mode As Boolean)
        formControls.getsetForm(Me, mode, formControls.setFormLocationType.resizeFormOnly)
        Dim sName As String = "WallFinishes"

        ' The literal here equals sName, so every key falls under the same section name.
        Utils.getSetStrVar("WallFinishes", cbDesc.Checked, "Description", mode, True)
        Utils.getSetStrVar(sName, cbMark.Checked, "Mark", mode, False)
        Utils.getSetStrVar(sName, rbNorth.Checked, "North", mode, True)
        Utils.getSetStrVar(sName, rbSeq.Checked, "Sequential", mode, False)
        Utils.getSetStrVar(sName, rbArea.Checked, "Area", mode, True)
        Utils.getSetStrVar(sName, rbExtent.Checked, "Extent", mode, False)
        Utils.getSetStrVar(sName, spTol.Value, "Tolerance", mode, "5")
        Utils.getSetStrVar(sName, nsGrid.Value, "Grid", mode, "5")
        Utils.getSetStrVar(sName, cbIntense.Checked, "Intense", mode, False)
        ' Width is in the list, so the width set with the toggle button goes through the same call
        ' as the options.
        Utils.getSetStrVar(sName, Me.Width, "Width", mode, "375")
        Utils.getSetStrVar(sName, cbCols.Checked, "IgnoreCols", mode, True)
        Utils.getSetStrVar(sName, tbMinLength.Text, "MinLength", mode, "200")
        Utils.getSetStrVar(sName, tbSep.Text, "Sep", mode, " - ")
        Utils.getsetFormValsinProject(Me, mode)

    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ' Only an exact width of 375 widens the form; any other width, such as 400 after a manual
        ' resize, narrows it back to 375.
        If Me.Width = 375 Then
            Me.Width = 514
            Button1.Text = "<<"
        Else
            Me.Width = 375
            Button1.Text = ">>"
        End If
    End Sub

    Private Sub WallFinishesForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        setvars(True)
    End Sub
End Class
