' A splash form that moves itself to the shared myLoc position when shown and closes after a set
' number of seconds, or returns OK when clicked.
Imports System.Windows.Forms

Public Class melrolinLogoForm

    Public Shared myLoc As Point = New Point()

    Public Sub New(Optional displayTime As Integer = 3)
        InitializeComponent()
        Timer1.Enabled = True
        ' The interval is in milliseconds, so the default of 3 seconds gives 3000.
        Timer1.Interval = displayTime * 1000
        Timer1.Start()
    End Sub


    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Me.Close()
        MyBase.Dispose()
    End Sub

    Private Sub imageForm_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Me.Location = myLoc
    End Sub

    Private Sub PictureBox1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Click
        Me.DialogResult = DialogResult.OK
    End Sub
End Class
