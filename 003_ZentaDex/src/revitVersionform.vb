''' <summary>
''' Remembers a per-version "don't prompt again" choice: setvars loads it (False) and saves it on
''' closing (True), with the checkbox and last-checked version stored under keys prefixed by revVer.
''' </summary>
Public Class revitVersionform
    Public revVer As String
    Public chkver As String

    Sub setvars(mode As Boolean)
        getsetForm(Me, mode)
        getSetStrVar(revVer & "revitVersion", cbIgnore.Checked, "NoPrompt", mode)

        getSetStrVar(revVer & "revitVersion", chkver, "Lastchecked", mode)
    End Sub


    Public Sub New(ver As String, checkedVersion As String)

        ' This call is required by the designer.
        InitializeComponent()
        ' revVer must be set before setvars, since it prefixes the stored keys.
        revVer = ver
        setvars(False)

        ' Disposes only when the ignore box was saved as checked and the stored version equals
        ' checkedVersion; otherwise the new version is recorded.
        If cbIgnore.Checked And checkedVersion = chkver Then
            MyBase.Dispose()
            Return
        Else
            chkver = checkedVersion
        End If

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        Dim p As New Process
        p.StartInfo.FileName = "iexplore.exe"
        p.StartInfo.Arguments = Me.LinkLabel1.Text
        p.Start()
    End Sub

    Private Sub revitVersionform_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        setvars(True)
    End Sub

End Class
