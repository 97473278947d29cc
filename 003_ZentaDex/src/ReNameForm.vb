''' <summary>
''' Renames an object through the ISettingNameOperation given to the constructor, which copies its
''' current SettingName into both the previous-name and new-name boxes in one statement, using a
''' helper that assigns by reference and returns the value. Clicking OK passes the new-name box's
''' text to Rename as it stands. Loading calls setvars with False and closing calls it with True,
''' each forwarding that flag to getsetForm.
''' </summary>
Public Class ReNameForm
    Private m_settingWithNameOperation As ISettingNameOperation
    Public Sub New(ByVal settingWithNameOperation As ISettingNameOperation)
        MyBase.New()
        Me.InitializeComponent()
        Me.m_settingWithNameOperation = settingWithNameOperation
        Me.previousNameTextBox.Text = InlineAssignHelper(Me.newNameTextBox.Text, Me.m_settingWithNameOperation.SettingName)
    End Sub

    Private Sub okButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles okButton.Click
        Me.m_settingWithNameOperation.Rename(Me.newNameTextBox.Text)
    End Sub

    Private Shared Function InlineAssignHelper(Of T)(ByRef target As T, ByVal value As T) As T
        target = value
        Return value
    End Function

    Private Sub fixRefForm_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        setvars(True)
    End Sub

    Private Sub fixRefForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        setvars(False)
    End Sub

    Public Sub setvars(mode As Boolean)
        getsetForm(Me, mode, setFormLocationType.resizeFormOnly, True, False, False, "", False, Nothing)
    End Sub
End Class
