Partial Public Class fixRefForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' This assignment must come after InitializeComponent, because the designer sets HelpNamespace
    ''' to "" and would overwrite it.
    ''' </summary>
    Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        HelpProvider1.HelpNamespace = Command.arHelpFile
    End Sub


    ''' <summary>
    ''' True saves the form's size and location on close. Load reads them back with False before the
    ''' form is shown.
    ''' </summary>
    Private Sub fixRefForm_FormClosed(sender As Object, e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        'put stuff here to save anything on this form you want to save.

        'save the stuff, called with true
        setvars(True)
    End Sub

    Private Sub fixRefForm_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        'put stuff here to retrieve prior settings.

        'get the stuff, called with false
        setvars(False)
    End Sub
    Sub setvars(mode As Boolean)
        formControls.getsetForm(Me, mode, formControls.setFormLocationType.resizeFormAndControls, True, False, False, "", False, Nothing)
    End Sub

    Private Sub fixRefForm_Resize(sender As Object, e As System.EventArgs) Handles Me.Resize
        'subs to do things when resized
        'reposition all the controls
        Dim formWidth As Integer = Me.Width()
        Dim formHeight As Integer = Me.Height()
        ' The list leaves 60 px of width and 124 px of height for margins and buttons. For
        ' example, a 400 px tall form gives a 276 px list, with the buttons at y 322.
        Me.lvFind.Size = New Size(formWidth - 60, formHeight - 124)
        Me.cmdAll.Location = New Point(21, formHeight - 78)
        Me.cmdCancel.Location = New Point(316, formHeight - 78)
        Me.cmdHide.Location = New Point(461, formHeight - 78)

    End Sub


End Class
