' Dialog that keeps its option controls and screen position between uses as named settings in the
' "wallfintape" section. The constructor loads them with setvars(False), FormClosed saves them
' with setvars(True), and Shown moves the form to the restored coordinates.
Imports Autodesk.Revit.DB
Imports System.Windows.Forms
Public Class wallFinishesTapeForm

    Private w As Integer = Me.Width
    Private h As Integer = Me.Height
    Private dgW As Integer
    Private dgH As Integer
    Private gb4w As Integer
    Private gb4h As Integer
    Private xpos As Integer
    Private x As Integer = Me.Location.X
    Private y As Integer = Me.Location.Y
    Public Sub New()
        InitializeComponent()
        HelpProvider1.HelpNamespace = Command.arHelpFile
        Call setvars(False)
        w = Me.Width
        h = Me.Height
    End Sub

    ''' <summary>
    ''' One set of calls serves both loading and saving, switched by mode, so each setting is named
    ''' once.
    ''' </summary>
    Public Sub setvars(mode As Boolean)
        Call formControls.getsetForm(Me, mode)
        Dim dft As String = "1"
        ' Refreshing x and y from the current location first means a save records where the form
        ' now sits.
        x = Me.Location.X
        y = Me.Location.Y
        Call Utils.getSetStrVar("wallfintape", x, "Xpos", mode, "150")
        Call Utils.getSetStrVar("wallfintape", y, "Ypos", mode, "150")
        Call Utils.getSetStrVar("wallfintape", cbMulti.Checked, "Multi", mode, True)
        Call Utils.getSetStrVar("wallfintape", cbCreate.Checked, "Create", mode, True)
        Call Utils.getSetStrVar("wallfintape", cbKeynote.Checked, "UseKeynote", mode, False)
        Call Utils.getSetStrVar("wallfintape", cbSkipSplit.Checked, "SkipSplit", mode, False)
        Call Utils.getSetStrVar("wallfintape", tbSep.Text, "SepChar", mode, "/")
        Call Utils.getSetStrVar("wallfintape", cbIncLinks.Checked, "IncLinks", mode, False)
        ' The Offset default is "1", or "300" when the active document displays metric units.
        If MYactiveDoc.doc.DisplayUnitSystem.Equals(DisplayUnit.METRIC) Then dft = "300"
        Call Utils.getSetStrVar("wallfintape", tbOffset.Text, "Offset", mode, dft)
    End Sub

    Private Sub firewallForm_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        Call setvars(True)
    End Sub

    Private Sub copyLegendForm_ResizeEnd(sender As Object, e As System.EventArgs) Handles Me.ResizeEnd
        Dim wdiff = Me.Width - w
        Dim hdiff = Me.Height - h
    End Sub

    Private Sub firewallForm_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        ' Shown applies the x and y restored in the constructor.
        Me.Location = New System.Drawing.Point(x, y)
    End Sub


End Class
