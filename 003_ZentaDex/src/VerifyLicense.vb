' Decides which feature level of the program a user may run, from a signed XML license file.
' verifyLicenseFile checks the file's XML signature against public keys embedded as assembly
' resources. decodeAuth then reads the license's dates, trial flags, license type and software
' codes. It binds a single-machine license to the host name and a MAC address, and a network
' license to a shared folder and per-feature seat counts. It records human-readable summary lines
' in the shared licInfo array and counts in licCount, and returns an integer level that
' licenseTypeToStr turns into a name.
Imports System.IO
Imports System.Security.Cryptography
Imports System.Security.Cryptography.Xml
Imports System.Xml

Imports System.Net.Sockets
Imports System.Threading
Imports System.IO.FileShare
Friend Class VerifyLicense
    ''' <summary>
    ''' Seat counts parsed from the software codes of a network license, in the order User, Work,
    ''' Leader, HotF, TimeTrack, MelrolinVP; they are only filled in the network branch of
    ''' decodeAuth.
    ''' </summary>
    Public Shared licCount(5) As Integer
    ''' <summary>
    ''' Six display lines built by decodeAuth: type and expiry, computer or domain, MAC or folder,
    ''' seat counts, borrow state, current level.
    ''' </summary>
    Public Shared licInfo(5) As String
    Public Shared usedLicFile As String
    Public Shared usedNetworkLicenseFileLockFile As String
    ''' <summary>
    ''' Verifies license by cycling thru all *PubKey*,xmls and checking for the owner/manufacture update
    ''' </summary>
    <STAThread>
    Public Shared Function verifyLicenseFile(fileName As String) As Boolean
        ' Make sure the argument is provided and valid.
        If Not (File.Exists(fileName)) Then
            MsgBox("You must provide the path to an XML document to verify.")
            Return False
        End If

        Dim sr As Stream = Nothing
        Dim key As String = String.Empty
        Dim verkey As RSACryptoServiceProvider
        Dim signedDoc As SignedXml
        ' Up to four embedded keys are tried in order; the first one that validates the signature
        ' and also covers the whole document wins, and False is returned only after all four fail.
        For iMan As Integer = 0 To 3
            Dim pubName As String = Command.arVer & "PubKey.xml"
            If iMan = 1 Then
                pubName = Command.arVer & "PubKeyGigai5.xml"
            End If
            If iMan = 2 Then
                pubName = Command.arVer & "PubKeyDraviVik.xml"
            End If
            If iMan = 3 Then
                pubName = Command.arVer & "PubKeyLaptop.xml"
            End If

            Try
                ' A missing resource leaves sr as Nothing, so the StreamReader constructor throws
                ' and the whole check ends with False instead of moving on to the next key.
                sr = (GetType(VerifyLicense)).Assembly.GetManifestResourceStream(pubName)
                Dim sr1 As New StreamReader(sr)
                key = sr1.ReadToEnd()
                sr1.Close()
            Catch e As Exception
                Console.Error.WriteLine("Error: could not import public key: {0}" _
                        , e.Message)
                Return False
            End Try

            verkey = New RSACryptoServiceProvider
            verkey.FromXmlString(key)

            Dim xmlDoc As New XmlDocument()
            ' The license is reloaded for each key so every attempt starts from an unmodified
            ' document.
            xmlDoc.Load(fileName)
            signedDoc = New SignedXml(xmlDoc)
            Try
                ' If no ds:Signature element exists, the indexer yields Nothing and LoadXml
                ' throws, which is reported as a missing signature.
                Dim xmlDigitalSignature As XmlNode = xmlDoc.GetElementsByTagName("Signature", SignedXml.XmlDsigNamespaceUrl)(0)
                signedDoc.LoadXml(CType(xmlDigitalSignature, XmlElement))
            Catch
                MsgBox("Error: no signature found.")
                Return False
            End Try

            ' A valid signature alone is not enough; coversWholeDocument stops a signature over
            ' only a fragment from vouching for the rest of the file.
            If signedDoc.CheckSignature(verkey) AndAlso coversWholeDocument(signedDoc) Then
                Return True
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' True when every reference of the signature points to the whole document
    ''' </summary>
    Private Shared Function coversWholeDocument(signedDoc As SignedXml) As Boolean
        Dim refs As System.Collections.ArrayList = signedDoc.SignedInfo.References
        ' A signature with no references signs nothing, so it is rejected.
        If refs Is Nothing OrElse refs.Count = 0 Then Return False
        For Each item As Object In refs
            Dim sigRef As Reference = TryCast(item, Reference)
            ' In XML-DSig an empty URI refers to the whole enclosing document, while a URI such as
            ' "#part" names only one element, so any non-empty URI fails the check.
            If sigRef Is Nothing OrElse Not String.IsNullOrEmpty(sigRef.Uri) Then Return False
        Next
        Return True
    End Function
    ''' <summary>
    ''' Returns 0 for any refusal or missing level, 10 for a single-machine trial, -20 for time
    ''' tracking only, 1 to 4 or 6 for a feature level, and for network licenses whatever the
    ''' network lookup gives, with 0 turned into -1.
    ''' </summary>
    Public Shared Function decodeAuth() As Integer
        'decodes the license file for the software owner. returns >0 for successful read and is the current license
        'a return of <0 means auth read and validated but is trial or the version is older , not version
        Dim lic As New XmlDocument
        Try
            lic.Load(Command.licenseFile)
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & ex.StackTrace)
            Return 0
        End Try

        ' The culture is switched before the expiry text is converted, so the date conversion runs
        ' under Command.defaultLocale.
        Thread.CurrentThread.CurrentCulture = Command.defaultLocale
        Dim expiresDate As DateTime = lic.GetElementsByTagName("expires")(0).InnerText.myTexttoDate
        Command.licenseExpiry = expiresDate
        'Test for old license with new version
        Dim dllPath As String = Reflection.Assembly.GetExecutingAssembly.Location
        Dim dllExpires As DateTime

        Dim fvi As FileVersionInfo = FileVersionInfo.GetVersionInfo(dllPath)
        Dim version As String = fvi.FileVersion
        Command.dllVersion = version
        ' The assembly's last write time stands for the build date: if the license expired before
        ' this build was written, expiredDLL marks the license as too old for this version.
        dllExpires = IO.File.GetLastWriteTime(dllPath)
        Dim expiredDLL As Boolean = False
        If expiresDate < dllExpires Then expiredDLL = True

        Dim trialtext As String = ""
        ' The trial and endOfLife tags are optional; a missing tag makes the indexer throw, which
        ' is swallowed and leaves the text empty.
        Try
            trialtext = lic.GetElementsByTagName("trial")(0).InnerText
        Catch ex As Exception
        End Try
        Dim endOfLifeTxt As String = ""
        Try
            endOfLifeTxt = lic.GetElementsByTagName("endOfLife")(0).InnerText
        Catch ex As Exception
        End Try

        'Software is no longer supported
        If Not String.IsNullOrWhiteSpace(endOfLifeTxt) Then
            ' Only the presence of endOfLife text matters here; the date compared is the main
            ' expires date, and a negative day count means it is already past.
            If DateDiff(DateInterval.Day, Date.Today, expiresDate) < 0 Then
                MsgBox("Your limited life ZentaDex license has expired. " &
                    "Please contact Fabrikam Tools for your licensing options.")
                Return 0
            End If
        End If

        Dim VLendOfLifeTxt As String = ""
        Dim VLLicenseOK As Boolean = True
        Try
            VLendOfLifeTxt = lic.GetElementsByTagName("VLendOfLife")(0).InnerText
        Catch ex As Exception
        End Try

        ' VLLicenseOK stays True when the tag is absent or its date has passed, and turns False
        ' only while the VLendOfLife date is still ahead.
        If Not String.IsNullOrWhiteSpace(VLendOfLifeTxt) Then
            Dim VLendOfLifeDate As DateTime = VLendOfLifeTxt.myTexttoDate
            If DateDiff(DateInterval.Day, Date.Today, VLendOfLifeDate) < 0 Then
                If expiredDLL Then
                    VLLicenseOK = True
                    MsgBox("Your limited life ZentaDex-MelrolinVP license has expired. " &
                    "Please contact Melrolin for your licensing options.")
                Else
                    VLLicenseOK = True
                End If
            Else
                VLLicenseOK = False
            End If
        End If

        Dim expModTodayDay As Long
        Dim today As DateTime = Date.Today
        ' Whole days from today to expiry, for example an expiry nine days ahead gives 9, which is
        ' under 14 and shows the expiring popup.
        expModTodayDay = DateDiff(DateInterval.Day, today, expiresDate)
        Dim expiredNotTrial As Boolean = False

        If trialtext <> "" Then 'is a trial license
            If today > expiresDate Then
                Dim exp As New expiredTrialform
                exp.ShowDialog()
                Return 0
            Else
                If expModTodayDay < 14 Then
                    Dim expPopup As New expiredTrialform
                    expPopup.Text = "Expiring License"
                    expPopup.TextBox1.Text = "Your ZentaDex trial license expires in " & expModTodayDay.ToString & " days."
                    expPopup.ShowDialog()
                End If
            End If
        Else
            'changed 20-07-2023 add check to see if license is outdated
            If expiredDLL And VLLicenseOK Then
                If SystemInformation.UserDomainName.ToString.Equals("ZALBETO") Then
                    MsgBox("Your limited use ZentaDex software subscription has expired." &
                        "Please contact Fabrikam Tools for a new license.")
                Else
                    MsgBox("Your software subscription has expired. You can still run older versions of the software " &
                    "but you are not entitled to run this version of ZentaDex.")
                End If
                Return 0
            Else
                ' The license is not refused but flagged, so that the network branch later zeroes
                ' every seat count except slot 5; other branches ignore this flag.
                If Not VLLicenseOK And expiredDLL Then
                    expiredNotTrial = True
                End If
            End If

        End If

        ' Software codes are colon-separated entries that softCnt and the single-machine checks
        ' search by suffix.
        Dim softwareCodes As String = lic.GetElementsByTagName("software")(0).InnerText
        Dim licType As String = lic.GetElementsByTagName("licType")(0).InnerText
        Utils.initArray(licInfo, "")

        If String.IsNullOrEmpty(trialtext) Then
            licInfo(0) = "License Type: " & licType & vbCrLf & "Expires: " & expiresDate
        Else
            licInfo(0) = "Trial License:" & licType & vbCrLf & "Expires: " & expiresDate
        End If

        Dim gateways As XmlNodeList = lic.GetElementsByTagName("gatewayIP")
        Dim macAds As XmlNodeList = lic.GetElementsByTagName("macAddress")
        ' Gathered up front because both branches draw on the same host, user and adapter
        ' information.
        Dim thisPrincipalName As String = SystemInformation.UserDomainName.ToString.ToLower
        Dim thisUserName As String = SystemInformation.UserName.ToString.ToLower
        Dim ipProperties As Net.NetworkInformation.IPGlobalProperties = Net.NetworkInformation.IPGlobalProperties.GetIPGlobalProperties()
        Dim adapters() As Net.NetworkInformation.NetworkInterface = Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces

        Dim correctMac As Boolean = False
        If licType = "Single" Then
            Dim computerName As String = lic.GetElementsByTagName("computerName")(0).InnerText
            licInfo(1) = "Computer Name: " & computerName
            Dim licComputer As String = ipProperties.HostName.ToLower
            ' The host name is compared case-insensitively because both sides are lower-cased.
            If Not licComputer.Equals(computerName.ToLower) Then
                MsgBox("Computer name " & licComputer & " does not match your license file, " & computerName)
                Utils.writelog("Computer name " & licComputer & " does not match your license file, " & computerName, "", False, False, False, False, False, False)
                Return 0
            End If
            If adapters Is Nothing OrElse adapters.Length < 1 Then
                MsgBox("  No network interfaces found. Unable to validate license.")
                Utils.writelog("  No network interfaces found. Unable to validate license.", "", False, False, False, False, False, False)
                Return 0
            End If
            Dim outstr As String = ""
            ' Every adapter is tried until one MAC matches any macAddress entry in the license;
            ' the outstr text only builds a diagnostic log written when no match is found.
            For Each adapter As Net.NetworkInformation.NetworkInterface In adapters
                outstr &= "Adapter: " & adapter.Name & "," & adapter.Description & "," & adapter.Id & vbCrLf
                Dim astring As String = ""
                If Not adapter.GetIPProperties Is Nothing Then
                    Try
                        Dim machineAdd As Net.NetworkInformation.PhysicalAddress = adapter.GetPhysicalAddress()
                        outstr &= "Address: " & machineAdd.ToString & vbCrLf
                        ' Bytes become upper-case two-digit hex joined by dashes, such as
                        ' 00-1A-2B-3C-4D-5E, and must equal the license text exactly.
                        Dim bytes() As Byte = machineAdd.GetAddressBytes
                        For index As Integer = 0 To bytes.Length - 1
                            astring &= bytes(index).ToString("X2")
                            If index <> (bytes.Length - 1) Then
                                astring &= "-"
                            End If
                        Next
                        outstr &= "Card Mac: " & astring & vbCrLf
                        For Each item As XmlNode In macAds
                            Dim macAddress As String = item.InnerText
                            outstr = outstr & "MacAddress Comparison: " & macAddress & " - " & astring & vbCrLf
                            If macAddress = astring Then
                                correctMac = True
                                licInfo(2) = "Mac Address: " & macAddress
                                outstr = outstr & "MacAddress Comparison: Match Found" & vbCrLf
                                Exit For
                            End If
                        Next
                        If correctMac Then Exit For
                    Catch ex As Exception
                    End Try
                End If
            Next
            If Not correctMac Then
                MsgBox("ZentaDex - Failed to find Mac Address. Licensing ABORTED")
                outstr = outstr & "ZentaDex - Failed to find Mac Address. Licensing ABORTED" & vbCrLf
                Utils.writelog(outstr, "", False, False, False, False, False, False)
                Return 0
            End If
        ElseIf licType = "Network" Then
            Dim domain As String = lic.GetElementsByTagName("domain")(0).InnerText.ToLower
            Dim fpFldr As String = lic.GetElementsByTagName("netLicenseFolder")(0).InnerText.ToLower
            Dim isBIM360 As Boolean = False
            ' The stored folder is passed through Utils.findBIM360 before use, and the result
            ' becomes the shared network license folder.
            Command.netLicenseFolder = Utils.findBIM360(fpFldr, isBIM360)
            ' Appends a backslash when the path does not end in one, for example "x:\lic" has
            ' length 6 and last backslash at 2, so 3 differs from 6 and "\" is added.
            If Command.netLicenseFolder.Length <> (Command.netLicenseFolder.LastIndexOf("\") + 1) Then
                Command.netLicenseFolder &= "\"
            End If

            'If the license file in the network license folder is newer than the one on this computer then copy
            'the network license file to the computer
            Dim fileName As String = Utils.getFileNameOrPath(Command.licenseFile, False, False)

            If System.IO.File.Exists(Command.netLicenseFolder & fileName) Then
                Dim netLicInfo As New IO.FileInfo(Command.netLicenseFolder & fileName)
                Dim compLicInfo As New IO.FileInfo(Command.licenseFile)
                Dim dtt = netLicInfo.LastWriteTime.Subtract(compLicInfo.LastWriteTime)

                ' The network copy replaces the local file only when its write time is strictly
                ' later; failures are reported but licensing continues with the local file.
                If dtt.TotalSeconds > 0 Then
                    Try
                        IO.File.Copy(Command.netLicenseFolder & fileName, Command.licenseFile, True)
                        MsgBox("Updated ZentaDex license file from Network license folder" & myRepeat(vbCrLf, 2) &
                               myWrap(Command.netLicenseFolder & fileName, """", False, False))
                    Catch ex As Exception
                        MsgBox("FAILED update of local license file " & myWrap(Command.licenseFile, """", False, False) & vbCrLf &
                               " from Network license folder" & myRepeat(vbCrLf, 2) &
                               myWrap(Command.netLicenseFolder & fileName, """", False, False) & myRepeat(vbCrLf, 2) & ex.Message)
                    End Try
                End If
            End If

            ' The borrow lock path is this computer's name plus "borrow.lock" inside the network
            ' folder.
            Command.borrowLockFile = Command.netLicenseFolder & Command.computerName & "borrow.lock"
            licInfo(1) = "Domain: " & domain
            licInfo(2) = "Net License Folder: " & Command.netLicenseFolder

            Dim netLicsZENTADEX() As String = softwareCodes.Split(":"c)
            licCount(0) = softCnt(netLicsZENTADEX, "-User")
            licCount(1) = softCnt(netLicsZENTADEX, "-Work")
            licCount(2) = softCnt(netLicsZENTADEX, "-Leader")
            licCount(3) = softCnt(netLicsZENTADEX, "-HotF")
            licCount(4) = softCnt(netLicsZENTADEX, "-TimeTrack")
            licCount(5) = softCnt(netLicsZENTADEX, "-MelrolinVP")
            ' Slot 5 is zeroed whenever VLLicenseOK is True, so the MelrolinVP count survives only
            ' while its end-of-life date is still ahead.
            If VLLicenseOK Then licCount(5) = 0

            If expiredNotTrial Then
                licCount(0) = 0
                licCount(1) = 0
                licCount(2) = 0
                licCount(3) = 0
                licCount(4) = 0
            End If

            licInfo(3) = String.Format("Licenses: User:{0}, Work:{1}, Leader:{2}, HotF:{3}, TimeTrack:{4}, MelrolinVP:{5}",
                                   licCount(0), licCount(1), licCount(2), licCount(3), licCount(4), licCount(5))

            ' The level actually granted comes from networkLicensing, which reads the counts set
            ' above; level 6 marks the MelrolinVP mode.
            Dim netLic As Integer = CInt(networkLicensing.getNetworkLicense(False, False))
            If netLic = 6 Then
                Command.isMelrolin = True
            Else
                Command.isMelrolin = False
            End If

            If System.IO.File.Exists(Command.borrowFile) Then
                licInfo(4) = "Network License: Borrowed, Expires" & networkLicensing.getThisComputerBorrowedLicenseInfo(True, False)
            Else
                licInfo(4) = "Network License: Not Borrowed"
            End If

            licInfo(5) = "Current License Level: " & licenseTypeToStr(netLic)

            ' 0 is shown as "None" in licInfo but returned as -1, which makes a network license
            ' with no free seat distinct from a refusal.
            If netLic = 0 Then netLic = -1
            Return netLic
        End If
        'Single machine
        If trialtext.ToLower.Equals("true") Then
            ' Only trial text equal to "true" in any case returns 10; other non-empty trial text
            ' falls through to the code checks.
            Return 10
        Else
            Command.isMelrolin = False
            ' The first code found in this order sets the level, so a code list holding both -HOTF
            ' and -User gives 4; these Contains tests are case-sensitive, unlike softCnt.
            If softwareCodes.Contains("-MelroLinVP") Then
                licInfo(5) = "Current License Level: " & licenseTypeToStr(6)
                Command.isMelrolin = True
                Return 6
            ElseIf softwareCodes.Contains("-HOTF") Then
                licInfo(5) = "Current License Level: " & licenseTypeToStr(4)
                Return 4
            ElseIf softwareCodes.Contains("-Leader") Then
                licInfo(5) = "Current License Level: " & licenseTypeToStr(3)
                Return 3
            ElseIf softwareCodes.Contains("-Work") Then
                licInfo(5) = "Current License Level: " & licenseTypeToStr(2)
                Return 2
            ElseIf softwareCodes.Contains("-User") Then
                licInfo(5) = "Current License Level: " & licenseTypeToStr(1)
                Return 1
            ElseIf softwareCodes.Contains("-TimeTrack") Then
                licInfo(5) = "Current License Level: " & licenseTypeToStr(-20)
                Return -20
            Else
                licInfo(5) = "Current License Level: " & licenseTypeToStr(0)
                Return 0
            End If
        End If
    End Function
    ''' <summary>
    ''' Returns the number after the last underscore of the first entry whose text contains code in
    ''' any case, or 0 when no entry matches.
    ''' </summary>
    Public Shared Function softCnt(ByVal arr() As String, ByVal code As String) As Integer
        code = code.ToLower
        Dim x As Integer
        For intX As Integer = 0 To arr.GetUpperBound(0)
            Dim str As String = arr(intX).ToLower
            If str.Contains(code) Then
                ' Mid is 1-based, so adding 2 to the 0-based underscore index skips the
                ' underscore: in "ABC-User_5" the underscore is at 8, Mid starts at 10 and yields
                ' "5".
                x = CInt(Mid(arr(intX), arr(intX).LastIndexOf("_") + 2))
                Exit For
            End If
        Next
        Return x
    End Function
    ''' <summary>
    ''' Maps the level codes returned by decodeAuth to display names; any other value gives
    ''' "Unknown".
    ''' </summary>
    Public Shared Function licenseTypeToStr(ByVal licInt As Integer) As String
        Select Case licInt
            Case -20
                Return "TimeTracker"
            Case 6
                Return "MelrolinVP"
            Case -1
                Return "Minimal"
            Case 10
                Return "Trial"
            Case 0
                Return "None"
            Case 1
                Return "User"
            Case 2
                Return "Workshared User"
            Case 3
                Return "Leader"
            Case 4
                Return "Head of the Family"
            Case Else
                Return "Unknown"
        End Select
    End Function

End Class
