' A dialog that shows text in TextBox1 and lets the user copy it. It lays out its controls again
' after a resize and can cancel itself when a timer fires. Its placement is passed to
' formControls.getsetForm on load and on close.
Imports System.Windows
Friend Class ErrorLogForm
    Private Sub cmdCopy_Click(sender As Object, e As EventArgs) Handles cmdCopy.Click
        System.Windows.Clipboard.SetText(TextBox1.Text)
    End Sub

    Private Sub ErrorLogForm_ResizeEnd(sender As Object, e As EventArgs) Handles MyBase.ResizeEnd

        ' newheight holds the form's width and newwidth its height. For example, a 600 by 400 form
        ' gives a text box 559 wide and 294 high.
        Dim newheight As Integer = Me.Width
        Dim newwidth As Integer = Me.Height

        TextBox1.Height = newwidth - 106
        TextBox1.Width = newheight - 41
        cmdCancel.Location = New Drawing.Point(newheight - 254, newwidth - 83)
        cmdOK.Location = New Drawing.Point(newheight - 134, newwidth - 83)

    End Sub


    Sub New(Optional ByVal timerTick As Integer = 0)

        ' This call is required by the designer.
        InitializeComponent()
        ' A value of zero or less leaves the timer off. Otherwise the first tick sets DialogResult
        ' to Cancel, which closes the form when it is shown modally.
        If timerTick > 0 Then
            Timer1.Enabled = True
            Timer1.Interval = timerTick
        End If

    End Sub


    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub


    Private Sub fixRefForm_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        setvars(True)
    End Sub

    Private Sub fixRefForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        setvars(False)
    End Sub

    Sub setvars(ByVal mode As Boolean)
        Call formControls.getsetForm(Me, mode, formControls.setFormLocationType.resizeFormOnly, True, False, False, "", False, Nothing)
    End Sub


End Class
