Imports System.Windows.Forms

''' <summary>
''' Every command button closes with OK; only Done returns Cancel.
''' </summary>
Public Class roomSizesForm

    'Control Form Location and Size (Mode = True to save, False To Set)
    Public Sub setvars(ByVal mode As Boolean)
        Call formControls.getsetForm(Me, mode, formControls.setFormLocationType.resizeFormOnly, True, False, False, "", False, Nothing)
    End Sub

    Private Sub fixRefForm_FormClosed(sender As Object, e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Call setvars(True)
    End Sub

    Private Sub fixRefForm_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        Call setvars(False)
    End Sub

    ''' <summary>
    ''' Supplies the help file that the designer's "ROOM SIZES" keyword lookup opens.
    ''' </summary>
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.HelpProvider1.HelpNamespace = Command.arHelpFile
    End Sub

End Class
