''' <summary>
''' Form that sets its help file, wraps dgv in a growForm, and calls setvars with False when built
''' and True when closed.
''' </summary>
Public Class viewFilterManagerForm

    Private WithEvents mCMS As ContextMenuStrip

    Public Property CMS() As ContextMenuStrip
        Get
            Return mCMS
        End Get
        Set(ByVal value As ContextMenuStrip)
            ' Replaces the menu field directly with no checks, so Nothing is accepted.
            mCMS = value
        End Set
    End Property

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        HelpProvider1.HelpNamespace = Command.arHelpFile
        Dim rh As New growForm(Me, dgv, False, Nothing, True)
        setvars(False)
    End Sub

    'set variables
    Public Sub setvars(ByVal mode As Boolean)
        ' The mode flag goes straight to getsetForm, with resizeFormAndControls as the location
        ' type.
        getsetForm(Me, mode, formControls.setFormLocationType.resizeFormAndControls, True, False, False, "", False, Nothing)
    End Sub

    Private Sub viewFilterManagerForm_FormClosed(sender As Object, e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        setvars(True)
    End Sub
End Class
