' Collects the licensed modules and seat counts the user wants, picks a licence type, and turns
' that choice into an XML licence request that is saved to a file and handed to an email helper.
' The shared arrays sw and swCnt carry the selection from the button handlers or requestTrial into
' the shared xmlRequest, so they must be filled before it runs. The constructor sets the layout
' and then restores saved control state with setvars(False), and closing the form stores it again
' with setvars(True). Checkbox and count handlers keep each module's flag and count in step, and
' counts above one seat move the licence type to Network. convertFilePath and GetSharedFolders
' query WMI to turn a drive-letter path into a UNC path for the network licence folder.
Imports System.Threading
Imports System.Windows.Forms
Imports System.Management
Imports System.Net.NetworkInformation
Imports System.IO
Imports System.Linq
Imports System.Xml

Public Class LicenseRequestForm
    ''' <summary>
    ''' Slots 1 to 6 are User, Workshared, Leader, HOTF, TimeTrack and MelrolinVP. They are shared
    ''' state read by xmlRequest, so callers fill both arrays before calling it.
    ''' </summary>
    Public Shared sw(6) As Boolean
    ''' <summary>
    ''' Seat count per slot, indexed like sw; xmlRequest writes a module into the software element
    ''' only when its flag here and its count are both set.
    ''' </summary>
    Public Shared swCnt(6) As Integer
    ''' <summary>
    ''' Layout mode passed to the constructor; the trial button instead reads Command.isMelrolin.
    ''' </summary>
    Dim mIsMelroLin As Boolean = False

    ''' <summary>
    ''' Sends a trial request at once, with none of the purchase checks that cmdRequest_Click makes.
    ''' </summary>
    Private Sub cmdTrial_Click(sender As Object, e As EventArgs) Handles cmdTrial.Click
        requestTrial()
    End Sub

    ''' <summary>
    ''' One call list serves both directions: the constructor passes False to load the settings
    ''' under "licReq" onto the controls, and FormClosed passes True to store them. The string after
    ''' mode is each entry's fallback, so rbSingle is the only licence option whose fallback is
    ''' "True".
    ''' </summary>
    Public Sub setvars(ByVal mode As Boolean)
        Dim arFrm As System.Windows.Forms.Form = Me
        Call formControls.getsetForm(arFrm, mode, formControls.setFormLocationType.resizeFormOnly, False, False, False, "", False, Nothing)
        Utils.getSetStrVar("licReq", cbUser.Checked, "userCheck", mode, "False", False, Nothing)
        Utils.getSetStrVar("licReq", cbWork.Checked, "workCheck", mode, "False", False, Nothing)
        Utils.getSetStrVar("licReq", cbLead.Checked, "leadCheck", mode, "False", False, Nothing)
        Utils.getSetStrVar("licReq", cbHOTF.Checked, "hotfCheck", mode, "False", False, Nothing)
        Utils.getSetStrVar("licReq", cbTimeTrack.Checked, "timeTrackCheck", mode, "False", False, Nothing)
        Utils.getSetStrVar("licReq", cbMelroLin.Checked, "melrolinCheck", mode, "False", False, Nothing)
        Utils.getSetStrVar("licReq", nsUser.Value, "userCnt", mode, "0", False, Nothing)
        Utils.getSetStrVar("licReq", nsWork.Value, "workCnt", mode, "0", False, Nothing)
        Utils.getSetStrVar("licReq", nsLead.Value, "leadCnt", mode, "0", False, Nothing)
        Utils.getSetStrVar("licReq", nsHOTF.Value, "hotFCnt", mode, "0", False, Nothing)
        Utils.getSetStrVar("licReq", nsTimeTrack.Value, "timeTrackCnt", mode, "0", False, Nothing)
        Utils.getSetStrVar("licReq", nsMelroLin.Value, "melrolinCnt", mode, "0", False, Nothing)
        Utils.getSetStrVar("licReq", rbSingle.Checked, "singleRb", mode, "True", False, Nothing)
        Utils.getSetStrVar("licReq", rbUser.Checked, "userRb", mode, "False", False, Nothing)
        Utils.getSetStrVar("licReq", rbSite.Checked, "siteRb", mode, "False", False, Nothing)
        Utils.getSetStrVar("licReq", rbEnterprise.Checked, "enterRb", mode, "False", False, Nothing)
        Utils.getSetStrVar("licReq", rbNetwork.Checked, "netRb", mode, "False", False, Nothing)
        Utils.getSetStrVar("licReq", tbNetFolder.Text, "netfolder", mode, "\\", False, Nothing)
        ' Any exception while moving the expiry value is swallowed, so a bad stored date cannot
        ' stop the form from opening or closing.
        Try
            Utils.getSetStrVar("licreq", VPExpiry.Value, "vpExpiry", mode, DateTime.Now.AddMonths(1), False, Nothing)
        Catch ex As Exception

        End Try
        ' Silent mode brings the folder controls in line with the restored radio choice without
        ' showing the prompt.
        Call rbNetwork_CheckedChanged(Nothing, Nothing, True)
    End Sub

    ''' <summary>
    ''' Fills sw and swCnt for a one-seat trial: slot 4 (HOTF) when Command.isMelrolin is False,
    ''' otherwise slot 6 (MelrolinVP). Both branches request a 31-day Single licence with
    ''' MajorRelease "2".
    ''' </summary>
    Public Sub requestTrial()
        ' The branch is chosen by the shared Command.isMelrolin flag, not by the layout the form
        ' was built with.
        If Command.isMelrolin = False Then
            LicenseRequestForm.sw(1) = False
            LicenseRequestForm.sw(2) = False
            LicenseRequestForm.sw(3) = False
            LicenseRequestForm.sw(4) = True
            LicenseRequestForm.sw(5) = False

            LicenseRequestForm.swCnt(1) = 0
            LicenseRequestForm.swCnt(2) = 0
            LicenseRequestForm.swCnt(3) = 0
            LicenseRequestForm.swCnt(4) = 1
            LicenseRequestForm.swCnt(5) = 0

            ' Both trial branches send version 1, a 31-day expiry, licence type Single and release
            ' "2", so the request carries host, gateway and MAC details. The Exit Sub keeps the
            ' MelrolinVP settings below from overwriting these slots.
            LicenseRequestForm.xmlRequest("1", 31, "Single", CStr(2), True, "", Now().AddDays(31))
            Exit Sub
        End If
        LicenseRequestForm.sw(1) = False
        LicenseRequestForm.sw(2) = False
        LicenseRequestForm.sw(3) = False
        LicenseRequestForm.sw(4) = False
        LicenseRequestForm.sw(5) = False
        LicenseRequestForm.sw(6) = True

        LicenseRequestForm.swCnt(1) = 0
        LicenseRequestForm.swCnt(2) = 0
        LicenseRequestForm.swCnt(3) = 0
        LicenseRequestForm.swCnt(4) = 0
        LicenseRequestForm.swCnt(5) = 0
        LicenseRequestForm.swCnt(6) = 1

        LicenseRequestForm.xmlRequest("1", 31, "Single", CStr(2), True, "", Now().AddDays(31))
    End Sub

    Private Sub cmdRequest_Click(sender As Object, e As EventArgs) Handles cmdRequest.Click
        Dim licenseType As String

        ' Answering No leaves the form open and changes nothing.
        If MsgBoxResult.Yes = MsgBox("Use this option only if you have PURCHASED a license." & myRepeat(vbNewLine, 2) & "Continue?", MsgBoxStyle.YesNo) Then


            Dim netLicFolder = tbNetFolder.Text
            Dim bFound = False
            ' Utils.findBIM360 is given the folder text and the bFound flag. When it reports
            ' bFound True, a drive-letter path is accepted as it stands.
            Call Utils.findBIM360(netLicFolder, bFound)
            If String.IsNullOrWhiteSpace(netLicFolder) = False Then
                ' A colon marks a drive-letter path, which convertFilePath tries to rewrite as
                ' UNC. For example, "P:\lic" on a drive mapped to "\\srv\share" becomes
                ' "\\srv\share\lic" and passes, while "C:\lic" with no mapping and no covering
                ' share keeps its colon and is refused.
                If netLicFolder.Contains(":") = True Then
                    If bFound = False Then
                        tbNetFolder.Text = convertFilePath(netLicFolder)
                        netLicFolder = tbNetFolder.Text
                        If netLicFolder.Contains(":") = True Then
                            MsgBox("Unable to use a local drive for network licensing." & myRepeat(vbNewLine, 2) & _
                                   "Network Licensing Folder must begin with something like '\\server\share'" & _
                                   vbNewLine & _
                                   "e.g. \\myserver\nfsshare")
                            Exit Sub
                        End If
                    End If

                End If
            End If

            ' The chosen radio button picks the licType branch in xmlRequest. Single adds host and
            ' adapter details, Network adds domain and folder, and Site, Enterprise and User add
            ' neither.
            If rbSite.Checked Then
                licenseType = "Site"
            ElseIf rbSingle.Checked Then
                licenseType = "Single"
                ' A Single licence caps the five ZentaDex counts at 1. Lowering a count to 1 does
                ' not reach the ValueChanged threshold, so the type stays Single.
                If nsUser.Value > 1 Then
                    nsUser.Value = 1
                End If
                If nsWork.Value > 1 Then
                    nsWork.Value = 1
                End If
                If nsLead.Value > 1 Then
                    nsLead.Value = 1
                End If
                If nsHOTF.Value > 1 Then
                    nsHOTF.Value = 1
                End If
                If nsTimeTrack.Value > 1 Then
                    nsTimeTrack.Value = 1
                End If

            ElseIf rbEnterprise.Checked Then
                licenseType = "Enterprise"
            ElseIf rbUser.Checked Then
                licenseType = "User"
            ElseIf rbNetwork.Checked Then
                licenseType = "Network"

                ' Network needs a folder that exists now. The text is converted before the message
                ' so the user sees the UNC form of the path.
                If Not System.IO.Directory.Exists(tbNetFolder.Text) Then
                    Dim sFolder = tbNetFolder.Text
                    tbNetFolder.Text = convertFilePath(sFolder)
                    MsgBox("Network license folder " & Chr(34) & tbNetFolder.Text & " does not exist. Please correct.")
                    cmdRequest.DialogResult = DialogResult.Ignore
                    Exit Sub
                End If
            End If

            ' Hidden checkboxes count as unselected, so modules hidden by the MelrolinVP layout
            ' drop out of <software> even when their count is still set.
            LicenseRequestForm.sw(1) = cbUser.Checked() And cbUser.Visible
            LicenseRequestForm.sw(2) = cbWork.Checked() And cbWork.Visible
            LicenseRequestForm.sw(3) = cbLead.Checked() And cbLead.Visible
            LicenseRequestForm.sw(4) = cbHOTF.Checked() And cbHOTF.Visible
            LicenseRequestForm.sw(5) = cbTimeTrack.Checked() And cbTimeTrack.Visible
            LicenseRequestForm.sw(6) = cbMelroLin.Checked() And cbMelroLin.Visible

            LicenseRequestForm.swCnt(1) = nsUser.Value
            LicenseRequestForm.swCnt(2) = nsWork.Value
            LicenseRequestForm.swCnt(3) = nsLead.Value
            LicenseRequestForm.swCnt(4) = nsHOTF.Value
            LicenseRequestForm.swCnt(5) = nsTimeTrack.Value
            LicenseRequestForm.swCnt(6) = nsMelroLin.Value

            ' The check reads counts only, so any slot with a count above 0 lets the request go
            ' ahead.
            Dim bSwitch = False
            For a = 1 To 6
                If LicenseRequestForm.swCnt(a) > 0 Then
                    bSwitch = True
                End If
            Next
            If bSwitch = False Then
                MsgBox("You have not selected any licenses." & _
                       myRepeat(vbNewLine, 2) & _
                       "Please select at least one license type and quantity" & vbNewLine & _
                       "e.g. 1 x Head of the Family")
                Exit Sub
            End If

            ' Expiry comes from nsDays, the release is fixed at "2", and the MelrolinVP end date
            ' comes from the picker. Setting DialogResult to OK closes the modal form once the
            ' request has been produced.
            LicenseRequestForm.xmlRequest(tbSWVersion.Text, nsDays.Value, licenseType, CStr(2), False, netLicFolder, VPExpiry.Value)
            DialogResult = DialogResult.OK
        End If
    End Sub

    ''' <summary>
    ''' Builds the request by string concatenation in a fixed order: userDetails, expires, optional
    ''' VLendOfLife and trial, software, the type-specific elements, then the closing tag. It writes
    ''' the text to a file under Command.arData and then offers it by email or, failing that, opens
    ''' the file for manual sending.
    ''' </summary>
    Public Shared Sub xmlRequest(Optional ByVal Sversion As Integer = 0, Optional ByVal expiresIn As Integer = 30, _
                                 Optional ByVal licType As String = "Single", _
                                 Optional ByVal MajorRelease As String = "1", _
                                 Optional ByVal trial As Boolean = False, Optional ByVal netLicFolder As String = "", _
                                 Optional ByVal VLExpiry As DateTime = Nothing)
        Dim gP As IPGlobalProperties = IPGlobalProperties.GetIPGlobalProperties()
        Dim adapters As NetworkInterface() = NetworkInterface.GetAllNetworkInterfaces()
        Dim adapter As NetworkInterface
        Dim xml As String = "<license>" + vbNewLine
        xml += vbTab & "<userDetails>" & Command.UserInfo & "</userDetails>" & vbNewLine

        ' The culture is set before any date is formatted, so myDateasString follows
        ' Command.defaultLocale. The setting stays on the calling thread after this method
        ' returns.
        System.Threading.Thread.CurrentThread.CurrentCulture = Command.defaultLocale
        Dim i As Integer
        Dim Nw As Date = Now()
        ' The expiry is counted from the current moment, so a 31-day request made at 10:00 expires
        ' 31 days later at 10:00.
        Nw = Nw.AddDays(expiresIn)
        xml = xml + vbTab & "<expires>" & myDateasString(Nw) & "</expires>" & vbNewLine
        ' Nothing for a Date is DateTime.MinValue, so an omitted expiry becomes 31 days from now.
        ' VLendOfLife is written only when the MelrolinVP count is above 0.
        If VLExpiry = Nothing Then VLExpiry = Now().AddDays(31)
        If swCnt(6) > 0 Then xml = xml + vbTab & "<VLendOfLife>" & myDateasString(VLExpiry) & "</VLendOfLife>" & vbNewLine
        If trial = True Then xml = xml + vbTab & "<trial>" & trial.ToString & "</trial>" & vbNewLine

        ' Each module whose flag is set and whose count is above 0 adds "name_release_count:". For
        ' example, User 3 and HOTF 1 with MajorRelease "2" give
        ' "ZentaDex-User_2_3:ZentaDex-HOTF_2_1:".
        Dim lXml = ""
        If LicenseRequestForm.sw(1) And LicenseRequestForm.swCnt(1) > 0 Then lXml = lXml & "ZentaDex-User_" & MajorRelease.ToString & "_" & LicenseRequestForm.swCnt(1).ToString & ":"
        If LicenseRequestForm.sw(2) And LicenseRequestForm.swCnt(2) > 0 Then lXml = lXml & "ZentaDex-WorkSharedUser_" & MajorRelease.ToString & "_" & LicenseRequestForm.swCnt(2).ToString & ":"
        If LicenseRequestForm.sw(3) And LicenseRequestForm.swCnt(3) > 0 Then lXml = lXml & "ZentaDex-Leader_" & MajorRelease.ToString & "_" & LicenseRequestForm.swCnt(3).ToString & ":"
        If LicenseRequestForm.sw(4) And LicenseRequestForm.swCnt(4) > 0 Then lXml = lXml & "ZentaDex-HOTF_" & MajorRelease.ToString & "_" & LicenseRequestForm.swCnt(4).ToString & ":"
        If LicenseRequestForm.sw(5) And LicenseRequestForm.swCnt(5) > 0 Then lXml = lXml & "ZentaDex-TimeTrack_" & MajorRelease.ToString & "_" & LicenseRequestForm.swCnt(5).ToString & ":"
        If LicenseRequestForm.sw(6) And LicenseRequestForm.swCnt(6) > 0 Then lXml = lXml & "ZentaDex-MelroLinVP_" & MajorRelease.ToString & "_" & LicenseRequestForm.swCnt(6).ToString & ":"
        xml = xml + vbTab & "<software>" & lXml & "</software>" & vbNewLine

        Dim licSaved As String

        ' Host name and adapter details are added only for Single. The licType element is written
        ' only when at least one network interface is found.
        If licType = "Single" Then
            xml = xml + vbTab & "<computerName>" + gP.HostName + "</computerName>" & vbNewLine
            If adapters Is Nothing OrElse adapters.Length < 1 Then
                MsgBox("  No network interfaces found. Unable to create license request.")
            Else
                xml = xml & vbTab & "<licType>Single</licType>" & vbNewLine
                For Each adapter In adapters
                    lXml = ""
                    Dim properties As IPInterfaceProperties = adapter.GetIPProperties()
                    If properties IsNot Nothing Then
                        Try
                            ' GatewayAddresses(0) throws for an adapter with no gateway, and the
                            ' Catch then drops that adapter, because lXml is added to xml only
                            ' after its MAC is complete. Each kept adapter yields one gatewayIP
                            ' and macAddress pair on a single line.
                            lXml = lXml & vbTab & "<gatewayIP>" & myIPStripPercent(CStr(properties.GatewayAddresses(0).Address.ToString())) & "</gatewayIP>" & vbNewLine
                            Dim address As System.Net.NetworkInformation.PhysicalAddress
                            address = adapter.GetPhysicalAddress
                            lXml = lXml & vbTab & "<macAddress>"
                            Dim bytes As Byte() = address.GetAddressBytes()

                            ' Bytes become two-digit uppercase hex joined by hyphens, so
                            ' 00,1A,2B,3C,4D,5E gives "00-1A-2B-3C-4D-5E". An empty address gives
                            ' an empty macAddress element.
                            For i = 0 To bytes.Length - 1
                                lXml = lXml & bytes(i).ToString("X2")
                                If i <> bytes.Length - 1 Then
                                    lXml = lXml & "-"
                                End If
                            Next
                            lXml = lXml & "</macAddress>"
                            xml = xml & lXml & vbNewLine
                        Catch ex As Exception
                        End Try
                    End If
                Next
            End If
            ' The file name depends only on the host name, so every Single request from one
            ' machine uses the same path.
            licSaved = Command.arData + "request" + gP.HostName + ".xml"
        ElseIf licType = "Network" Then
            xml += vbTab & "<licType>Network</licType>" + vbNewLine
            ' The user's domain name identifies a Network licence and also names its file, for
            ' example requestCORPNetwork.xml for domain CORP.
            Dim d As String = System.Windows.Forms.SystemInformation.UserDomainName.ToString()
            xml = xml & vbTab & "<domain>" & d & "</domain>" & vbNewLine
            Dim n As String = d & "Network"
            licSaved = Command.arData + "request" + n + ".xml"
            Dim str1() As String = netLicFolder.Replace("\\", "").Split("\")

            If str1(0).Split(".").Count >= 4 AndAlso Uri.CheckHostName(str1(0)) <> UriHostNameType.Unknown Then
                Call Shell("ping -a " & str1(0) & " >" & licSaved, AppWinStyle.MinimizedFocus)
                Dim netFiles = Utils.textFileReadLines(licSaved, False)
            End If
            netLicFolder = convertFilePath(netLicFolder)
            ' The folder is turned into UNC form, and & is escaped so the folder element does not
            ' break the XML.
            xml = xml & vbTab & "<netLicenseFolder>" & netLicFolder.Replace("&", "&amp;") & "</netLicenseFolder>" & vbNewLine
        End If
        xml = xml & "</license>" & vbNewLine
        ' The request file is written before the email is tried, so it exists on both branches
        ' below.
        Utils.writelog(xml, licSaved, True, True, False, False, False, False)
        ' Default recipient for every request.
        Dim sTo = "info@vendor.example"
        ' The second recipient is used only when MelrolinVP has a count and swCnt(0) to swCnt(5)
        ' are all 0.
        Dim bVL = False
        If swCnt(6) > 0 Then bVL = True
        For i = 0 To 5
            If swCnt(i) > 0 Then bVL = False
        Next

        If bVL = True Then
            sTo = "support@partner.example;info@vendor.example"

        End If
        ' OpenEmail is given the recipients, a subject naming the saved file, the XML text and the
        ' file path. A True result means the message was prepared for the user to send.
        If Sendmail.OpenEmail(sTo, "License Request - " & licSaved, xml, licSaved, "") = True Then
            MsgBox("Please send this email to receive your activation file." & _
                   myRepeat(vbNewLine, 2) & "This may take up to 3 days." & myRepeat(vbNewLine, 2) & "This information can be found in:" & myRepeat(vbNewLine, 2) & Utils.wrap(licSaved, False, False, ","))
        Else
            ' When no email program starts, the user gets the path and recipients, and the saved
            ' file is opened so its text can be copied.
            MsgBox("Your email program could not be started. Please send the file" & vbNewLine & Utils.wrap(licSaved, False, False, ",") & vbNewLine & " to " & sTo & "," & vbNewLine & "or copy and paste the text in the opened file.")
            Utils.ArNotepad(licSaved)
        End If
    End Sub


    ''' <summary>
    ''' Wired only to mouse clicks on rbNetwork and rbSingle, and also called directly with silent
    ''' set. Folder text and picker button show only for Network, and a non-silent call also prompts
    ''' for the folder.
    ''' </summary>
    Private Sub rbNetwork_CheckedChanged(sender As Object, e As EventArgs, Optional ByVal silent As Boolean = False) Handles rbNetwork.MouseClick, rbSingle.MouseClick
        If rbNetwork.Checked = True Then
            tbNetFolder.Visible = True
            cmdSelFolder.Visible = True
            If silent = False Then MsgBox("You must set a location for your network license control folder. This must be writeable by all users of Revit.")
            cmdSelFolder.Focus()
        Else
            tbNetFolder.Visible = False
            cmdSelFolder.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' The browser opens at the current folder text. The choice is stored in UNC form, and storing
    ''' it runs tbNetFolder_TextChanged, which validates it.
    ''' </summary>
    Private Sub cmdSelFolder_Click(sender As Object, e As EventArgs) Handles cmdSelFolder.Click
        Dim fbd As New FolderBrowserDialog
        fbd.Description = "Which directory do you want to use?"
        fbd.SelectedPath = tbNetFolder.Text
        If fbd.ShowDialog() = DialogResult.OK Then
            Console.WriteLine(fbd.SelectedPath)
            tbNetFolder.Text = convertFilePath(fbd.SelectedPath)
        End If
    End Sub

    ''' <summary>
    ''' Runs only while Network is chosen. Clearing the text after a failed check fires this handler
    ''' again with an empty path, which fails the existence check, so cmdRequest stays disabled.
    ''' </summary>
    Private Sub tbNetFolder_TextChanged(sender As Object, e As EventArgs) Handles tbNetFolder.TextChanged
        If rbNetwork.Checked = True Then
            If Not System.IO.Directory.Exists(tbNetFolder.Text) Then
                cmdRequest.Enabled = False
                ToolTip1.SetToolTip(cmdRequest, "Network folder does not exist.")
                tbNetFolder.Text = ""
            ElseIf tbNetFolder.Text.ToLower.Contains("zentadex20" & Command.RevitVersion & "\data") Then
                MsgBox("You cannot use " & Command.arData & " folder for network licensing. Try again.")
                cmdRequest.Enabled = False
                ToolTip1.SetToolTip(cmdRequest, "Network folder invalid.")
                tbNetFolder.Text = ""
            Else
                cmdRequest.Enabled = True
                ToolTip1.SetToolTip(cmdRequest, "Request a license file for a purchased product")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Visibility is set before setvars(False) so restored states land on the chosen layout. In
    ''' MelrolinVP mode only that row shows, moved to the top slot; a saved check on any other
    ''' module then brings back the full list.
    ''' </summary>
    Sub New(ByVal isMelroLin As Boolean)
        mIsMelroLin = isMelroLin
        InitializeComponent()
        If isMelroLin = True Then
            cbHOTF.Visible = False
            nsHOTF.Visible = False
            cbLead.Visible = False
            nsLead.Visible = False
            cbWork.Visible = False
            nsWork.Visible = False
            cbTimeTrack.Visible = False
            nsTimeTrack.Visible = False
            cbUser.Visible = False
            nsUser.Visible = False
            cbMelroLin.Visible = True
            cbMelroLin.Location = New System.Drawing.Point(7, 29)
            nsMelroLin.Visible = True
            nsMelroLin.Location = New System.Drawing.Point(106, 29)
            VPExpiry.Visible = True
            VPLabel.Visible = True
            ' This is only a starting value. setvars(False) below may replace it with the stored
            ' date.
            VPExpiry.Value = Now().AddMonths(1)
            cmdTrial.Text = "Request ZentaDex-MelrolinVP Trial"
        Else
            cbHOTF.Visible = True
            nsHOTF.Visible = True
            cbLead.Visible = True
            nsLead.Visible = True
            cbWork.Visible = True
            nsWork.Visible = True
            cbTimeTrack.Visible = True
            nsTimeTrack.Visible = True
            cbUser.Visible = True
            nsUser.Visible = True
            cbMelroLin.Visible = False
            nsMelroLin.Visible = False
            VPExpiry.Visible = False
            VPLabel.Visible = False
            cmdTrial.Text = "Request ZentaDex Trial"
        End If
        Me.setvars(False)
        ' Checks restored by setvars on modules that this layout hides would otherwise be cleared
        ' from sw by the visibility test in cmdRequest_Click, so the full list is shown instead.
        If isMelroLin = True AndAlso (cbHOTF.Checked = True Or cbLead.Checked = True Or cbWork.Checked = True Or cbUser.Checked = True Or cbTimeTrack.Checked = True) Then
            cmdShowAll_Click(Nothing, Nothing)
        End If
        ' Runs after the restore so the folder controls match whichever licence option was loaded.
        rbNetwork_CheckedChanged(Nothing, Nothing, True)
    End Sub


    ''' <summary>
    ''' Checking a module gives it at least one seat, and unchecking sets its count to 0. A count of
    ''' 1 stays below the ValueChanged threshold, so the licence type is left alone.
    ''' </summary>
    Private Sub cbUser_CheckedChanged(sender As Object, e As EventArgs) Handles cbUser.CheckedChanged
        If cbUser.Checked Then
            If nsUser.Value = 0 Then nsUser.Value = 1
        Else
            nsUser.Value = 0
        End If
    End Sub

    ''' <summary>
    ''' Same pairing as cbUser: checking ensures one seat, and unchecking sets the count to 0.
    ''' </summary>
    Private Sub cbWork_CheckedChanged(sender As Object, e As EventArgs) Handles cbWork.CheckedChanged
        If cbWork.Checked Then
            If nsWork.Value = 0 Then nsWork.Value = 1
        Else
            nsWork.Value = 0
        End If

    End Sub
    ''' <summary>
    ''' Same pairing as cbUser for the Leader slot.
    ''' </summary>
    Private Sub cbLead_CheckedChanged(sender As Object, e As EventArgs) Handles cbLead.CheckedChanged
        If cbLead.Checked Then
            If nsLead.Value = 0 Then nsLead.Value = 1
        Else
            nsLead.Value = 0
        End If

    End Sub


    ''' <summary>
    ''' Same pairing as cbUser for the HOTF slot.
    ''' </summary>
    Private Sub cbHOTF_CheckedChanged(sender As Object, e As EventArgs) Handles cbHOTF.CheckedChanged
        If cbHOTF.Checked Then
            If nsHOTF.Value = 0 Then nsHOTF.Value = 1
        Else
            nsHOTF.Value = 0
        End If

    End Sub

    ''' <summary>
    ''' Same pairing as cbUser for the TimeTrack slot.
    ''' </summary>
    Private Sub cbTimeTrack_CheckedChanged(sender As Object, e As EventArgs) Handles cbTimeTrack.CheckedChanged
        If cbTimeTrack.Checked Then
            If nsTimeTrack.Value = 0 Then nsTimeTrack.Value = 1
        Else
            nsTimeTrack.Value = 0
        End If
    End Sub

    ''' <summary>
    ''' Handles MouseClick rather than CheckedChanged, so setting cbMelroLin.Checked from code, as
    ''' nsMelroLin_ValueChanged does, does not run it. A click on 15 March sets the expiry to 15
    ''' April of the next year.
    ''' </summary>
    Private Sub cbMelrolin_CheckedChanged(sender As Object, e As EventArgs) Handles cbMelroLin.MouseClick
        If cbMelroLin.Checked = True Then
            If nsMelroLin.Value = 0 Then nsMelroLin.Value = 1
            VPExpiry.Value = Now().AddYears(1).AddMonths(1)
            VPExpiry.Visible = True
            VPLabel.Visible = True
        Else
            nsMelroLin.Value = 0
            VPExpiry.Visible = False
            VPLabel.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' Paths of two characters or fewer, and paths that already start with "\\", come back
    ''' unchanged. Otherwise a mapped network drive is tried first, then a local share whose folder
    ''' holds the path, and the input is returned if neither matches.
    ''' </summary>
    Public Shared Function convertFilePath(ByVal strPath As String) As String

        If strPath.Length > 2 Then
            If strPath.Substring(0, 2) = "\\" Then
                convertFilePath = strPath
                Exit Function
            End If
        Else
            convertFilePath = strPath
            Exit Function
        End If
        '******************************************************************************************************************************
        ' Fills the hashtable with mapped network paths (i.e. "P:" -> "\\server\share1")
        Dim networkPaths As Hashtable = New Hashtable()
        Dim managementObjectSearcher As ManagementObjectSearcher
        ' DriveType 4 limits the query to network drives, so ProviderName holds the UNC root each
        ' letter maps to.
        Dim query As WqlObjectQuery = New WqlObjectQuery("select DriveType,DeviceID,ProviderName from Win32_LogicalDisk where DriveType=4")
        Dim scope As ManagementScope = New ManagementScope("\\.\root\CIMV2")
        scope.Options.Impersonation = ImpersonationLevel.Impersonate
        scope.Options.EnablePrivileges = True

        managementObjectSearcher = New ManagementObjectSearcher(scope, query)

        For Each ManagementObject As ManagementObject In managementObjectSearcher.Get()
            networkPaths.Add(ManagementObject("DeviceID").ToString(), ManagementObject("ProviderName").ToString())
        Next

        Dim strDriveName As String = strPath.Substring(0, 2)
        If networkPaths.Contains(strDriveName.ToUpper) = True Then
            ' The lookup uses the uppercased letter, but Replace uses the letter as typed, so
            ' "p:\lic" also becomes "\\srv\share\lic".
            convertFilePath = strPath.Replace(strDriveName, networkPaths(strDriveName.ToUpper()).ToString())
            Exit Function
        End If
        ' ***********************************************************************************************************************
        ' Fills the list with shared folders paths
        Dim iShare = GetSharedFolders(strPath)
        If iShare.Count > 0 Then
            convertFilePath = iShare.First
        Else
            convertFilePath = strPath
        End If

    End Function
    ''' <summary>
    ''' Lists this machine's disk shares as UNC paths. With no argument it returns every share root.
    ''' With a path it returns each share whose local folder appears in that path, with the rest of
    ''' the path added, in the order WMI reports them.
    ''' </summary>
    Public Shared Function GetSharedFolders(Optional ByVal driveName As String = "") As List(Of String)
        Dim sharedFolders As List(Of String) = New List(Of String)()
        Dim managementObjectSearcher As ManagementObjectSearcher = New ManagementObjectSearcher _
            ("select * from win32_share")
        Dim sharedFolder As String

        For Each ManagementObject As ManagementObject In managementObjectSearcher.Get()
            ' "0" = Disk Drive
            If ManagementObject("Type").ToString() = "0" Then
                Dim nameString As String = ManagementObject("Name").ToString()
                Dim path As String = ManagementObject("Path").ToString()
                Dim descr As String = ManagementObject("Caption").ToString()
                ' The server comes from the WMI object's own path, which names the machine that
                ' answered the query.
                Dim server As String = ManagementObject.Path.Server.ToString()

                If String.IsNullOrWhiteSpace(driveName) Then
                    sharedFolder = "\\" + server + "\" + nameString
                    sharedFolders.Add(sharedFolder)
                ElseIf driveName.Contains(path) Then
                    ' Share "lic" on "C:\Data" with input "C:\Data\Net" gives "\\HOST\lic\Net".
                    ' Because the test uses Contains, a share on "C:\" also matches, and
                    ' convertFilePath takes whichever match comes first.
                    sharedFolder = "\\" + server + "\" + nameString + driveName.Replace(path, "")
                    sharedFolders.Add(sharedFolder)
                End If

            End If
        Next

        Return sharedFolders
    End Function

    Private Sub LicenseRequestForm_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' Stores the control state so the next form opens with the same choices.
        Call setvars(True)
    End Sub

    ''' <summary>
    ''' More than one seat cannot be a Single licence, so Network is selected and the module
    ''' checked. For this module only, the folder controls are also refreshed and the folder prompt
    ''' shown.
    ''' </summary>
    Private Sub nsUser_ValueChanged(sender As Object, e As EventArgs) Handles nsUser.ValueChanged
        If nsUser.Value > 1 Then
            rbNetwork.Checked = True
            cbUser.Checked = True
            rbNetwork_CheckedChanged(Nothing, Nothing, False)
        End If
    End Sub

    ''' <summary>
    ''' Switches to Network without refreshing the folder controls, which keep their state until the
    ''' next radio click.
    ''' </summary>
    Private Sub nsWork_ValueChanged(sender As Object, e As EventArgs) Handles nsWork.ValueChanged
        If nsWork.Value > 1 Then
            rbNetwork.Checked = True
            cbWork.Checked = True
        End If
    End Sub

    ''' <summary>
    ''' Same switch as nsWork for the Leader count.
    ''' </summary>
    Private Sub nsLead_ValueChanged(sender As Object, e As EventArgs) Handles nsLead.ValueChanged
        If nsLead.Value > 1 Then
            rbNetwork.Checked = True
            cbLead.Checked = True
        End If
    End Sub

    ''' <summary>
    ''' Same switch as nsWork for the HOTF count.
    ''' </summary>
    Private Sub nsHOTF_ValueChanged(sender As Object, e As EventArgs) Handles nsHOTF.ValueChanged
        If nsHOTF.Value > 1 Then
            rbNetwork.Checked = True
            cbHOTF.Checked = True
        End If
    End Sub

    ''' <summary>
    ''' Same switch as nsWork for the TimeTrack count.
    ''' </summary>
    Private Sub nsTimeTrack_ValueChanged(sender As Object, e As EventArgs) Handles nsTimeTrack.ValueChanged
        If nsTimeTrack.Value > 1 Then
            rbNetwork.Checked = True
            cbTimeTrack.Checked = True
        End If
    End Sub

    ''' <summary>
    ''' Any MelrolinVP count above 0 switches to Network, while the other modules need more than
    ''' 1.
    ''' </summary>
    Private Sub nsMelroLin_ValueChanged(sender As Object, e As EventArgs) Handles nsMelroLin.ValueChanged
        If nsMelroLin.Value > 0 Then
            rbNetwork.Checked = True
            cbMelroLin.Checked = True
            VPExpiry.Visible = True
            VPLabel.Visible = True
            ' Silent, so raising the count does not repeat the folder prompt, though the folder
            ' controls are shown.
            rbNetwork_CheckedChanged(Nothing, Nothing, True)
        Else
            cbMelroLin.Checked = False
            VPExpiry.Visible = False
            VPLabel.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Shows every module and puts the MelrolinVP row back in its designer slot. The expiry
    ''' resets to one year and one month ahead.
    ''' </summary>
    Private Sub cmdShowAll_Click(sender As Object, e As EventArgs) Handles cmdShowAll.Click
        VPExpiry.Visible = True
        VPExpiry.Value = Now().AddYears(1).AddMonths(1)
        VPLabel.Visible = True
        cbMelroLin.Visible = True
        ' These coordinates put the row back below the other modules, moving it from the top slot
        ' the MelrolinVP layout uses.
        cbMelroLin.Location = New System.Drawing.Point(7, 184)
        nsMelroLin.Visible = True
        nsMelroLin.Location = New System.Drawing.Point(106, 180)
        cbHOTF.Visible = True
        nsHOTF.Visible = True
        cbLead.Visible = True
        nsLead.Visible = True
        cbWork.Visible = True
        nsWork.Visible = True
        cbTimeTrack.Visible = True
        nsTimeTrack.Visible = True
        cbUser.Visible = True
        nsUser.Visible = True
        cmdTrial.Text = "Request ZentaDex Trial"
    End Sub

    Private Sub LinkLabel1_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        LinkLabel1.LinkVisited = True
        ' The link label's own text is passed to Process.Start, which opens it with the system's
        ' default handler.
        System.Diagnostics.Process.Start(LinkLabel1.Text)
    End Sub


End Class
