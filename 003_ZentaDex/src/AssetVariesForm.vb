''' <summary>
''' Stores whichever of the four asset-resolution buttons the user clicks in the Shared field
''' assetResolutionResult, which callers read after the dialog closes. The field is Shared, so
''' nothing in this form resets it: closing without clicking a button leaves the value from an
''' earlier showing. Load and FormClosed both go through setvars, which passes False on load and
''' True on close to getsetForm.
''' </summary>
Public Class AssetVariesForm
    Public Shared assetResolutionResult As assetresolution
    Enum assetresolution As Integer
        UseMatched = 1
        OverrideExisting = 2
        CreateNew = 3
        NoChange = 4
    End Enum
    Public Sub New()
        InitializeComponent()
        ' Sets the help file that the form's HelpProvider opens when help is asked for on its
        ' controls.
        HelpProvider1.HelpNamespace = Command.arHelpFile
    End Sub
    Private Sub cmdUseExi_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdUseMatched.Click
        assetResolutionResult = assetresolution.UseMatched
    End Sub

    Private Sub cmdOverride_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOverride.Click
        assetResolutionResult = assetresolution.OverrideExisting
    End Sub

    Private Sub cmdDuplicate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdDuplicate.Click
        assetResolutionResult = assetresolution.CreateNew
    End Sub

    Private Sub cmdIgnore_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdIgnore.Click
        assetResolutionResult = assetresolution.NoChange
    End Sub

    Private Sub fixRefForm_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        setvars(True)
    End Sub

    Private Sub fixRefForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        setvars(False)
    End Sub

    Public Sub setvars(ByVal mode As Boolean)
        getsetForm(Me, mode, setFormLocationType.resizeFormOnly, True, False, False, "", False, Nothing)
    End Sub

End Class
