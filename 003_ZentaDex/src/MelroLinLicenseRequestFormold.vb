' Builds a license request for a networked install from a dialog form and hands it to the email
' program. setvars is called with False on construction and True on close, passing the user count,
' network choice and folder to Utils.getSetStrVar. When the user confirms, the click handler
' checks the license folder and copies the user count into the shared swCnt array. It then calls
' xmlRequest, which reads that count back, writes an XML request file and offers it by email.
' convertFilePath turns mapped-drive paths into UNC paths, so the folder names a share rather than
' a local drive letter.
Imports System.Net.NetworkInformation
Imports System.Management
Public Class MelroLinLicenseRequestFormold

    ''' <summary>
    ''' Shared arrays keep their values across form instances. swCnt(1) carries the user count from
    ''' the click handler into xmlRequest, so it must be set before xmlRequest runs.
    ''' </summary>
    Public Shared sw(5) As Boolean
    Public Shared swCnt(5) As Integer

    ''' <summary>
    ''' The same three calls serve both directions, chosen by mode. The strings "10", "True" and
    ''' "\\" are passed as defaults for each setting.
    ''' </summary>
    Public Sub setvars(ByVal mode As Boolean)
        Utils.getSetStrVar("licReq", nsUser.Value, "userCnt", mode, "10", False, Nothing)

        Utils.getSetStrVar("licReq", rbNetwork.Checked, "netRb", mode, "True", False, Nothing)
        Utils.getSetStrVar("licReq", tbNetFolder.Text, "netfolder", mode, "\\", False, Nothing)
        tbNetFolder.Visible = True

    End Sub

    Private Sub cmdRequest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRequest.Click
        Dim strLicType As String
        Dim strNetLicFile As String

        If MsgBoxResult.Yes = MsgBox("Use this option only if you have purchased a license. Continue?", MsgBoxStyle.YesNo) Then
            strNetLicFile = tbNetFolder.Text
            If rbNetwork.Checked = True Then
                strLicType = "Network"
                ' On the network path the folder must exist before a request is written. If it
                ' does not, the path is shown in UNC form, the button's DialogResult is set to
                ' Ignore and the method returns.
                If Not System.IO.Directory.Exists(tbNetFolder.Text()) Then
                    tbNetFolder.Text = convertFilePath(tbNetFolder.Text)
                    MsgBox("Network license folder """ & tbNetFolder.Text() & " does not exist. Please correct.")
                    cmdRequest.DialogResult = DialogResult.Ignore
                    Exit Sub
                End If
            End If

            ' This must come before xmlRequest, which builds the software tag from swCnt(1).
            swCnt(1) = Convert.ToInt32(nsUser.Value)

            ' MajorRelease receives 2, which becomes the text "2", and trial keeps its default
            ' False, so no trial element is written.
            xmlRequest(Me.tbSWVersion.Text, nsDays.Value, strLicType, 2, , strNetLicFile)
            Me.DialogResult = DialogResult.OK


        End If
    End Sub


    Shared Sub xmlRequest(Optional ByVal Sversion As Integer = 0, Optional ByVal expiresIn As Integer = 30, Optional ByVal licType As String = "Single", Optional ByVal MajorRelease As String = "1", Optional trial As Boolean = False, Optional netLicFolder As String = "")
        Dim myIP As IPGlobalProperties = IPGlobalProperties.GetIPGlobalProperties()
        Dim adapters As NetworkInterface() = NetworkInterface.GetAllNetworkInterfaces()
        Dim xmlstr As String
        xmlstr = "<license>" & vbNewLine
        xmlstr = xmlstr & vbTab & "<userDetails>" & Command.UserInfo & "</userDetails>" & vbNewLine
        Dim dt As Date
        ' The thread culture is switched before the Date values are joined into the string, so the
        ' expiry text follows Command.defaultLocale.
        System.Threading.Thread.CurrentThread.CurrentCulture = Command.defaultLocale
        dt = Now()
        ' For example, expiresIn 30 gives a date 30 days from now, and that one value fills both
        ' expires and VLendOfLife.
        dt = dt.AddDays(expiresIn)
        xmlstr = xmlstr & vbTab & "<expires>" & dt & "</expires>" & vbNewLine
        xmlstr = xmlstr & vbTab & "<VLendOfLife>" & dt & "</VLendOfLife>" & vbNewLine

        If trial = True Then
            xmlstr = xmlstr & vbTab & "<trial>" & trial.ToString & "</trial>" & vbNewLine
        End If
        Dim tststring As String
        ' For example, MajorRelease "2" and 10 users give "ZentaDex-MelrolinVP_2_10:".
        tststring = "ZentaDex-MelrolinVP_" & MajorRelease.ToString & "_" & swCnt(1).ToString & ":"
        xmlstr = xmlstr & vbTab & "<software>" & tststring & "</software>" & vbNewLine
        xmlstr = xmlstr & vbTab & "<licType>Network</licType>" & vbNewLine

        Dim strDomain As String
        strDomain = SystemInformation.UserDomainName.ToString
        xmlstr = xmlstr & vbTab & "<domain>" & strDomain & "</domain>" & vbNewLine
        ' Only the ampersand is escaped, so a folder \\srv\a&b is written as \\srv\a&amp;b.
        xmlstr = xmlstr & vbTab & "<netLicenseFolder>" & netLicFolder.Replace("&", "&amp;") & "</netLicenseFolder>" & vbNewLine
        Dim fname As String = strDomain & "Network"

        Dim strCopy As String
        ' The file name includes the domain; for example, domain CORP gives requestCORPNetwork.xml
        ' under Command.arData.
        strCopy = Command.arData & "request" & fname & ".xml"
        xmlstr = xmlstr & "</license>" & vbNewLine
        Utils.writelog(xmlstr, strCopy, True, True, False, False, False, False)
        Dim strSupport As String
        strSupport = "helpdesk@support.example"
        ' If OpenEmail returns anything but True, the user is told to send the file by hand, and
        ' the path is passed to Utils.ArNotepad so the text can be copied.
        If (Sendmail.OpenEmail(strSupport, "MelrolinVP License Request - " & strCopy, xmlstr, strCopy, "") = True) Then
            MsgBox("Please send this email to receive your activation file. This may take up to 3 days." & vbNewLine & "This information can be found in " & vbNewLine & Utils.wrap(strCopy, False, False, ","), MsgBoxStyle.OkOnly)
        Else

            MsgBox("Your email program could not be started. Please send the file" & vbNewLine & Utils.wrap(strCopy, False, False, ",") & vbNewLine & " to " & strSupport & "," & vbNewLine & "or copy and paste the text in the opened file.")
            Utils.ArNotepad(strCopy)
        End If


    End Sub

    ''' <summary>
    ''' Reveals the folder box and picker and moves focus to the picker, so that a network folder
    ''' gets chosen.
    ''' </summary>
    Private Sub rbNetwork_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        tbNetFolder.Visible = True
        cmdSelFolder.Visible = True
        MsgBox("You must set a location for your network license control folder. This must be writeable by all users of Revit.")
        cmdSelFolder.Focus()
    End Sub

    ''' <summary>
    ''' Paths of two characters or fewer, and paths already starting with \\, come back unchanged.
    ''' Otherwise WMI lists network drives (DriveType 4) as DeviceID-to-ProviderName pairs, and the
    ''' leading drive letter is replaced by its provider path.
    ''' </summary>
    Public Shared Function convertFilePath(ByVal strPath As String) As String
        '\\arequired to allow windows path\\ instead of \\10.0.0.1\
        If strPath.Length > 2 Then
            If strPath.Substring(0, 2) = "\\" Then
                Return strPath
            End If
        Else
            Return strPath
        End If

        Dim _driveList As New Hashtable()
        Dim queryCollection As ManagementObjectCollection
        Dim wql As New WqlObjectQuery("select DriveType,DeviceID,ProviderName from Win32_LogicalDisk where DriveType=4")
        Dim Search As ManagementObjectSearcher
        Dim MyScope As New ManagementScope("\\.\root\CIMV2")
        MyScope.Options.Impersonation = ImpersonationLevel.Impersonate
        MyScope.Options.EnablePrivileges = True
        Search = New ManagementObjectSearcher(MyScope, wql)
        queryCollection = Search.Get
        Dim m As ManagementObject
        For Each m In queryCollection
            _driveList.Add(m("DeviceID").ToString(), m("ProviderName").ToString())
        Next

        Dim drvLetter As String
        ' For example, "Z:\lic" with Z: mapped to \\srv\share gives "\\srv\share\lic". A local C:
        ' path is not in the table and is returned as is.
        drvLetter = strPath.Substring(0, 2)
        If _driveList.Contains(drvLetter) Then
            Return strPath.Replace(drvLetter, _driveList(drvLetter).ToString)

        Else
            Return strPath
        End If
    End Function

    Private Sub cmdSelFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSelFolder.Click
        Dim dialog As New FolderBrowserDialog()
        dialog.Description = "Which directory do you want to use?"
        dialog.SelectedPath = tbNetFolder.Text
        If dialog.ShowDialog = DialogResult.OK Then
            Console.WriteLine(dialog.SelectedPath)
            ' Setting Text fires tbNetFolder_TextChanged, which rechecks the folder and enables or
            ' disables the request button.
            tbNetFolder.Text = convertFilePath(dialog.SelectedPath)
        End If
    End Sub

    ''' <summary>
    ''' The check runs only while the network option is selected; otherwise the button state is left
    ''' unchanged.
    ''' </summary>
    Private Sub tbNetFolder_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbNetFolder.TextChanged
        If rbNetwork.Checked = True Then
            If Not System.IO.Directory.Exists(tbNetFolder.Text()) Then
                cmdRequest.Enabled = False
                ToolTip1.SetToolTip(cmdRequest, "Network folder does not exist.")
            Else
                cmdRequest.Enabled = True
                ToolTip1.SetToolTip(cmdRequest, "Request a license file for a purchased product")
            End If
        End If
    End Sub


    ''' <summary>
    ''' setvars(False) runs after InitializeComponent so that the controls exist when the settings
    ''' are applied.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        setvars(False)
    End Sub

    ''' <summary>
    ''' Runs on every close, including a cancelled dialog, so the current control values are passed
    ''' back with mode True.
    ''' </summary>
    Private Sub LicenseRequestForm_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        setvars(True)
    End Sub

End Class
