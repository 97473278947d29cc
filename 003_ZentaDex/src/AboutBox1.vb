Imports System.Reflection
Public NotInheritable Class AboutBox1

    Private Sub AboutBox1_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Dim revitbUILD As String = MYactiveControlledUIApp.uiapp.ControlledApplication.VersionBuild

        Dim revitVersion As String = MYactiveControlledUIApp.uiapp.ControlledApplication.VersionName

        ' Initialize the AboutBox to display the product information from the assembly information.
        ' Change assembly information settings for your application through either:
        ' - Project->Properties->Application->Assembly Information
        ' - AssemblyInfo.vb

        Dim arTitle As String
        ' When the Title attribute is empty, the assembly name without its extension is used
        ' instead.
        If My.Application.Info.Title <> "" Then
            arTitle = My.Application.Info.Title
        Else
            arTitle = System.IO.Path.GetFileNameWithoutExtension(My.Application.Info.AssemblyName)
        End If
        Me.Text = String.Format("About {0} - {1}", arTitle, revitVersion)

        Me.LabelProductName.Text = My.Application.Info.ProductName

        Dim asmVer As String = ""
        ' Takes element 0 of the AssemblyFileVersionAttribute array, so the assembly must carry
        ' that attribute or the indexing throws.
        asmVer = System.Reflection.Assembly.GetExecutingAssembly().GetCustomAttributes _
            (GetType(System.Reflection.AssemblyFileVersionAttribute), True)(0).version
        LabelVersion.Text = String.Format("Version {0} - Revit Build {1}", asmVer, revitbUILD)

        Me.LabelCopyright.Text = My.Application.Info.Copyright
        Me.LabelCompanyName.Text = My.Application.Info.CompanyName

        TextBoxDescription.Text = My.Application.Info.Description & vbCrLf
        ' Entry 0 is the heading line, and entries 1 to 5 follow as " -- " lines with empty ones
        ' skipped, so licInfo needs at least six slots.
        Dim licDetails As String = VerifyLicense.licInfo(0) & vbCrLf
        For i As Integer = 1 To 5
            If Not String.IsNullOrEmpty(VerifyLicense.licInfo(i)) Then
                licDetails &= " -- " & VerifyLicense.licInfo(i) & vbCrLf
            ElseIf i = 5 And Command.authlevel = 0 Then
                licDetails &= vbCrLf & "ZentaDex LICENSING HAS FAILED!!!" & _
                    vbCrLf & vbCrLf & "Refer to %tmp%\revit.log for more details" & vbCrLf
                Utils.ArExplorerSelFile(Command.arLogfolder & "revit.log", 0)
            End If
        Next
        TextBoxDescription.Text &= licDetails

        ' If the folder is set but missing, neither branch runs, so the button keeps whatever
        ' visibility the designer gave it.
        If Not String.IsNullOrEmpty(Command.netLicenseFolder) Then
            If System.IO.Directory.Exists(Command.netLicenseFolder) Then
                cmdLicense.Visible = True
                cmdLicense.Enabled = True
            End If
        Else
            cmdLicense.Visible = False
            cmdLicense.Enabled = False
        End If
    End Sub

    Private Sub OKButton_Click(sender As Object, e As EventArgs) Handles OKButton.Click
        Me.Close()
    End Sub

    Private Sub cmdLicense_Click(sender As Object, e As EventArgs) Handles cmdLicense.Click

        Dim registryType As String = "Licensing"
        Dim defaultValue As Object = False
        ' Order matters here: the licensing value is fetched first, then authlevel is recomputed,
        ' and only after that are the time tracking config and menus refreshed from the new level.
        Call Utils.getSetStrVar(registryType, defaultValue, "Default", True, False, False, Nothing)
        Command.authlevel = VerifyLicense.decodeAuth()
        timetracker.timeTrackerReadConfig()
        networkLicensing.enableZentaDexMenus()


    End Sub

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        HelpProvider1.HelpNamespace = Command.arHelpFile

    End Sub

    Private Sub cmdManageSetup_Click(sender As Object, e As EventArgs) Handles cmdManageSetup.Click
        ' Using disposes the setup form once its modal dialog returns.
        Using setupform As New registryExpImpForm
            setupform.ShowDialog()
        End Using
    End Sub
End Class
