Imports System.IO
Imports System.Security
Imports System.Security.Cryptography
Imports System.Security.Cryptography.Xml
Imports System.Windows.Forms
Imports System.Xml
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports System.Threading
Partial Public Class networkLicensing
    ''' <summary>
    ''' Name of the options file that getReservedLicenses looks for inside Command.netLicenseFolder.
    ''' </summary>
    Public Shared zentadexOptFile As String = "zentadex.options"

    ''' <summary>
    ''' Returns Nothing when the licence folder, the options file or its lines are missing.
    ''' Otherwise it joins the lines with "}" and passes the result to Utils.stringToArray, with "}"
    ''' and ":" as the separators.
    ''' </summary>
    Public Shared Function getReservedLicenses() As String(,)
        getReservedLicenses = Nothing
        If Not IO.Directory.Exists(Command.netLicenseFolder) Then Return Nothing
        If Not IO.File.Exists(Command.netLicenseFolder + zentadexOptFile) Then Return Nothing
        Dim optVals() As String = Utils.textFileReadLines(Command.netLicenseFolder + zentadexOptFile, True)
        If optVals Is Nothing OrElse optVals.Count = 0 Then Return Nothing
        getReservedLicenses = Utils.stringToArray(Utils.arrayToString(optVals, "}", False), False, "}", ":", -1, -1)
    End Function

    ''' <summary>
    ''' Builds a small XML licence, signs it with the machine-store RSA key, and writes it to
    ''' Command.borrowFile. It then copies the file to a hidden lock file. It returns 0 on success
    ''' and -1 when the lock file cannot be made. Dates use the current culture's short format,
    ''' which is why readers switch to Command.defaultLocale before parsing.
    ''' </summary>
    Public Shared Function createBorrowedLicenseFile(ByVal licLevel As Integer, ByVal endDate As Date) As Integer
        Dim stringToSign As String = "<license>" + vbCrLf
        stringToSign += "<now>" + Now.ToShortDateString + "</now>" + vbCrLf
        stringToSign += "<licenseLevel>" + licLevel.ToString + "</licenseLevel>" + vbCrLf
        stringToSign += "<expires>" + endDate.ToShortDateString + "</expires>" + vbCrLf
        ' Only level 6 also gets a VLendOfLife element, and it carries the same date as the
        ' expiry.
        If (licLevel = 6) Then
            stringToSign += "<VLendOfLife>" + endDate.ToShortDateString + "</VLendOfLife>" + vbCrLf
        End If
        stringToSign += "</license>" + vbCrLf

        Dim tmpFile As String = Command.artemp + "tmp.xml"
        ' The text is written to tmp.xml in Command.artemp and loaded back so that XmlDocument
        ' parses it. The temporary file is left in place.
        IO.File.WriteAllText(tmpFile, stringToSign)
        Dim xmlToSign As New XmlDocument()
        xmlToSign.Load(tmpFile)
        ' Provider type 1 with the machine key store, the named container and key number 2 must
        ' match getMachPubKey exactly. Otherwise verifyBorrowedLicenseFile checks against a
        ' different key and rejects every borrow file.
        Dim cspParams As New CspParameters(1)
        cspParams.Flags = CspProviderFlags.UseMachineKeyStore
        Dim everyoneRule As New System.Security.AccessControl.CryptoKeyAccessRule("everyone", System.Security.AccessControl.CryptoKeyRights.FullControl, System.Security.AccessControl.AccessControlType.Allow)
        cspParams.CryptoKeySecurity = New System.Security.AccessControl.CryptoKeySecurity
        cspParams.CryptoKeySecurity.SetAccessRule(everyoneRule)

        cspParams.KeyContainerName = "CodeProject"
        cspParams.KeyNumber = 2
        Dim rsaKey As New RSACryptoServiceProvider(cspParams)

        Dim xmlSigner As New SignedXml(xmlToSign)
        xmlSigner.SigningKey = rsaKey
        xmlSigner.SignedInfo.CanonicalizationMethod = "http://www.w3.org/TR/2001/REC-xml-c14n-20010315"
        ' The empty reference URI covers the whole document. The enveloped transform leaves the
        ' Signature element out of the digest, so appending it afterwards does not break
        ' verification.
        Dim signReference As New System.Security.Cryptography.Xml.Reference("")
        signReference.AddTransform(New XmlDsigEnvelopedSignatureTransform(False))
        xmlSigner.AddReference(signReference)
        xmlSigner.ComputeSignature()
        Dim xmlDigitalSignature As XmlElement = xmlSigner.GetXml
        xmlToSign.DocumentElement.AppendChild(xmlDigitalSignature)

        Dim writer As New XmlTextWriter(Command.borrowFile, System.Text.Encoding.UTF8)
        writer.Formatting = Formatting.Indented
        ' The writer is flushed and closed in Finally, so the borrow file handle is released even
        ' if WriteTo throws.
        Try
            xmlToSign.WriteTo(writer)
        Finally
            writer.Flush()
            writer.Close()
        End Try
        ' create a hidden lock file
        Try
            ' The lock file is a byte copy of the signed borrow file, so it verifies and parses
            ' the same way. Any older lock file is overwritten.
            IO.File.Copy(Command.borrowFile, Command.borrowLockFile, True)
            IO.File.SetAttributes(Command.borrowLockFile, IO.FileAttributes.Hidden)
        Catch ex As Exception
            MsgBox("Failure creating ZentaDex borrowedLocking file." + vbCrLf + Command.borrowLockFile)
            Return -1
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Reads the expiry and level from any borrow-format file without checking its signature, and
    ''' deletes the file once expired. The result type depends on the flags: expires returns the
    ''' Date and takes precedence, licLevel returns the Integer level, and otherwise a Boolean
    ''' active flag is returned.
    ''' </summary>
    Public Shared Function getCommonBorrowedLicenseInfo(ByVal fileName As String, Optional ByVal expires As Boolean = False, Optional ByVal licLevel As Boolean = False) As Object
        Dim borrowDoc As New XmlDocument
        borrowDoc.Load(fileName)
        ' Sets the current thread's culture for the rest of the thread, not just this parse, so
        ' the short dates written earlier parse consistently.
        Thread.CurrentThread.CurrentCulture = Command.defaultLocale
        Dim dtm As Date = borrowDoc.GetElementsByTagName("expires")(0).InnerText.myTexttoDate
        Dim borrowLevel As Integer = borrowDoc.GetElementsByTagName("licenseLevel")(0).InnerText

        Dim borrowActive As Boolean = True
        ' Expiry applies only when today is strictly after the stored date. For example, a file
        ' expiring on the 10th is still active on the 10th and deleted on the 11th.
        If Date.Compare(Date.Today, dtm) > 0 Then
            Try
                IO.File.Delete(fileName)
                borrowActive = False
            Catch ex As Exception
                ' A failed delete still reports the borrow as inactive.
                borrowActive = False
            End Try
        End If
        If expires Then Return dtm
        If licLevel Then Return borrowLevel
        Return borrowActive
    End Function

    ''' <summary>
    ''' Returns True only after a matching network licence level refreshes the stored timestamp. In
    ''' every other path it returns the default False. A borrow file, when present, replaces the
    ''' network check.
    ''' </summary>
    Public Shared Function regularNetworkLicenseCheck() As Boolean
        Dim ts As Date
        ' The "timcheck" setting is called with False here and with True after a successful check,
        ' where Now is stored as the new timestamp.
        Utils.getSetStrVar("Licensing", ts, "timcheck", False, Now.ToString, False, Nothing)
        regularNetworkLicenseCheck = Nothing
        Dim tm As Integer = 1
        Dim tmout As Integer = 2
        ' The body runs only while the stored time plus tm minutes is later than Now. For example,
        ' with ts at 10:00, a call at 10:00:30 checks, but a call at 10:01:30 does nothing.
        If ts.AddMinutes(tm) > Now Then
            If Not IO.File.Exists(Command.borrowFile) Then
                ' getLicenseLevelfromUsedNetworkLicenseFile returns -1 when the file or this
                ' computer's row is missing, which differs from any positive authlevel.
                If Command.authlevel <> getLicenseLevelfromUsedNetworkLicenseFile(Command.computerName) Then
                    If ts.AddMinutes(tmout) > Now Then
                        MsgBox("ZentaDex licensing has failed. Application is being unloaded.")
                        ' Disables every ribbon panel whose name contains "zentadex", ignoring
                        ' case.
                        For Each pnl As Autodesk.Revit.UI.RibbonPanel In MYactiveControlledUIApp.uiapp.GetRibbonPanels()
                            If pnl.Name.ToLower.Contains("zentadex") Then pnl.Enabled = False
                        Next
                    End If
                Else
                    Utils.getSetStrVar("Licensing", Now.ToString, "timcheck", True, Now.ToString, False, Nothing)
                    regularNetworkLicenseCheck = True
                End If
            Else
                ' borrowed license - check the status of the borrow file
                If Command.authlevel <> getThisComputerBorrowedLicenseInfo(False, False) Then
                    MsgBox("ZentaDex licensing has been compromised. Borrowed license is no longer valid." + vbCrLf + "Please save your work and restart Revit.")
                    For Each pnl As Autodesk.Revit.UI.RibbonPanel In MYactiveControlledUIApp.uiapp.GetRibbonPanels()
                        If pnl.Name.ToLower.Contains("zentadex") Then pnl.Enabled = False
                    Next
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Rows come from ZentaDexLicenses.txt, split on line breaks and commas. Column 0 is matched
    ''' against the computer name, and column 2 is the level. The path is also stored in
    ''' VerifyLicense.usedLicFile. The method returns -1 when the file or row is absent, and a
    ''' non-numeric column 2 throws on conversion.
    ''' </summary>
    Public Shared Function getLicenseLevelfromUsedNetworkLicenseFile(ByVal computer As String) As Integer
        VerifyLicense.usedLicFile = Command.netLicenseFolder + "ZentaDexLicenses.txt"
        If Not IO.File.Exists(VerifyLicense.usedLicFile) Then Return -1
        Dim tmp As String = IO.File.ReadAllText(VerifyLicense.usedLicFile)
        Dim usedList(,) As String = Utils.stringToArray(tmp, False, vbCrLf, ",", -1, -1)
        Dim idx As Integer = Utils.checkArrayForValue(usedList, computer, 0, True, False)
        If idx > -1 Then
            Return usedList(idx, 2)
        End If
        Return -1
    End Function

    ''' <summary>
    ''' Shows, hides, enables and disables the panels and split-button items on Command.zentadexTab
    ''' according to Command.authlevel. It returns False when the panels cannot be fetched.
    ''' </summary>
    Public Shared Function enableZentaDexMenus() As Boolean
        Dim cLic As Integer = Command.authlevel
        Dim ribbonPanels As List(Of Autodesk.Revit.UI.RibbonPanel)
        Try
            ribbonPanels = MYactiveControlledUIApp.uiapp.GetRibbonPanels(Command.zentadexTab)
        Catch ex As Exception
            Return False
        End Try
        ' A major menu change forces level -1, which hides every panel except help.
        If Command.majorMenuChange Then
            MsgBox("Swapping between MelrolinVP and ZentaDex requires a restart of Revit to show Menus correctly. Sorry.")
            cLic = -1
        End If
        ' hiding buttons
        For Each p As Autodesk.Revit.UI.RibbonPanel In ribbonPanels
            Dim pIdx As Integer = ribbonPanels.IndexOf(p)
            ' Levels -20, 0 and -1 hide every panel except "help". With -20, the panel at index 10
            ' also stays visible. For example, a level of 0 leaves only help showing.
            If ((cLic = -20) Or (cLic = 0) Or (cLic = -1)) And (Not p.Name.ToLower.Equals("help")) AndAlso (Not ((pIdx = 10) And (cLic = -20))) Then
                p.Visible = False
            Else
                p.Visible = True
                For Each itm In p.GetItems
                    Dim splitB As SplitButton = TryCast(itm, SplitButton)
                    If Not splitB Is Nothing Then
                        For Each pb In splitB.GetItems
                            ' An item's level comes from tags in its name, checked in order so
                            ' later tags win. The default is 1, "L2" to "L4" give 2 to 4, "L0"
                            ' gives -1 (always enabled), and "L-20" gives -20.
                            Dim bLic As Integer = 1
                            If pb.Name.Contains("L2") Then bLic = 2
                            If pb.Name.Contains("L3") Then bLic = 3
                            If pb.Name.Contains("L4") Then bLic = 4
                            If pb.Name.Contains("L0") Then bLic = -1
                            If pb.Name.Contains("L-20") Then bLic = -20
                            ' An item is enabled when tagged L0 or when its level is at most cLic,
                            ' unless cLic is -20. For example, with cLic 2, "L2" items are enabled
                            ' and "L3" items are disabled.
                            If (bLic = -1) Or (bLic <= cLic AndAlso Not cLic = -20) Then pb.Enabled = True Else pb.Enabled = False
                            ' At level -20, only items on the help panel or tagged "L-20" stay
                            ' visible and enabled.
                            If cLic = -20 Then
                                If p.Name.ToLower.Equals("help") OrElse bLic = -20 Then
                                    pb.Visible = True
                                    pb.Enabled = True
                                Else
                                    pb.Visible = False
                                    pb.Enabled = False
                                End If
                            End If
                        Next
                    End If
                Next
            End If
        Next
        ' making sure that the active buttons are showing - can lead to slow loading of menus
        For Each p In ribbonPanels
            ' The second pass uses the same level rule. A split button with an eligible item is
            ' made visible, and if its current button is disabled it is switched to an eligible
            ' item. The panel is shown only when it has such a button and cLic is not -20, 0 or
            ' -1.
            Dim hasvisibleRb As Boolean = False
            For Each itm In p.GetItems
                Dim hasenabledButton As Boolean = False
                Dim splitB As SplitButton = TryCast(itm, SplitButton)
                If Not splitB Is Nothing Then
                    For Each pb In splitB.GetItems
                        Dim bLic As Integer = 1
                        If pb.Name.Contains("L2") Then bLic = 2
                        If pb.Name.Contains("L3") Then bLic = 3
                        If pb.Name.Contains("L4") Then bLic = 4
                        If pb.Name.Contains("L0") Then bLic = -1
                        If pb.Name.Contains("L-20") Then bLic = -20
                        If (bLic = -1) Or (bLic <= cLic AndAlso Not cLic = -20) Then
                            If Not splitB.CurrentButton.Enabled Then
                                splitB.CurrentButton = pb
                            End If
                            hasenabledButton = True
                        End If
                    Next
                    If hasenabledButton Then itm.Visible = True
                    If hasenabledButton Then hasvisibleRb = True
                End If
            Next
            If hasvisibleRb AndAlso ((Not cLic = -20) And Not cLic = 0 And Not cLic = -1) Then
                p.Visible = True
            End If
        Next
        Return enableZentaDexMenus
    End Function

    ''' <summary>
    ''' Verifies the signature of Command.borrowFile first. On failure it deletes both the borrow
    ''' and lock files and returns 0. It then reads the borrow file or, when asked, the lock file,
    ''' which is not verified separately. The result is 0 when expired (both files deleted), or else
    ''' the expiry Date or the level.
    ''' </summary>
    Public Shared Function getThisComputerBorrowedLicenseInfo(Optional ByVal returnExpiry As Boolean = False, Optional ByVal useLockFile As Boolean = False) As Object
        ' verify license borrow file
        If Not verifyBorrowedLicenseFile(Command.borrowFile) Then
            ' These deletes are outside a Try, so an access failure propagates to the caller.
            IO.File.Delete(Command.borrowFile)
            IO.File.Delete(Command.borrowLockFile)
            MsgBox("The ZentaDex Borrow license file has been corrupted." + vbCrLf + "Please re borrow a license.")
            Return 0
        End If
        Dim borrowDoc As New XmlDocument
        If useLockFile = False Then borrowDoc.Load(Command.borrowFile) Else borrowDoc.Load(Command.borrowLockFile)
        Thread.CurrentThread.CurrentCulture = Command.defaultLocale
        Dim dtm As Date = borrowDoc.GetElementsByTagName("expires")(0).InnerText.myTexttoDate
        Dim borrowLevel As Integer = borrowDoc.GetElementsByTagName("licenseLevel")(0).InnerText
        If Date.Compare(Date.Today, dtm) > 0 Then
            Try
                IO.File.Delete(Command.borrowFile)
                IO.File.Delete(Command.borrowLockFile)
            Catch ex As Exception
            End Try
            MsgBox("ZentaDex license borrowing has expired. Borrow license file deleted.")
            Return 0
        Else
            If returnExpiry Then Return dtm Else Return borrowLevel
        End If
    End Function

    ''' <summary>
    ''' Checks the file's XML digital signature against the public half of the machine key from
    ''' getMachPubKey. A missing file or missing Signature element returns False with a message.
    ''' </summary>
    Public Shared Function verifyBorrowedLicenseFile(fileName As String) As Boolean
        If Not File.Exists(fileName) Then
            MsgBox("You must provide the path to an XML document to verify.")
            Return False
        End If
        Dim xmlDoc As String = getMachPubKey()
        Dim rsaKey As New RSACryptoServiceProvider
        ' Only the public key is imported, so this key can verify but not sign.
        rsaKey.FromXmlString(xmlDoc)

        Dim xmlToSign As New XmlDocument
        xmlToSign.Load(fileName)
        Dim xmlVerifier As New SignedXml(xmlToSign)
        Dim nodeList As XmlNodeList = xmlToSign.GetElementsByTagName("Signature", "http://www.w3.org/2000/09/xmldsig#")
        Try
            ' The node list yields Nothing when no Signature element exists. LoadXml then throws,
            ' and the Catch reports the missing signature.
            Dim signature As XmlNode = nodeList(0)
            xmlVerifier.LoadXml(signature)
        Catch
            MsgBox("Error: no signature found.")
            Return False
        End Try
        ' Check the signature of the signature node.
        If xmlVerifier.CheckSignature(rsaKey) Then
            Return True
        Else
            Return False
        End If
    End Function

    <STAThread>
    Public Shared Function getMachPubKey() As String
        Dim cspParams As New CspParameters(1)
        cspParams.Flags = CspProviderFlags.UseMachineKeyStore
        Dim everyoneRule As New System.Security.AccessControl.CryptoKeyAccessRule("everyone", System.Security.AccessControl.CryptoKeyRights.FullControl, System.Security.AccessControl.AccessControlType.Allow)
        cspParams.CryptoKeySecurity = New System.Security.AccessControl.CryptoKeySecurity
        cspParams.CryptoKeySecurity.SetAccessRule(everyoneRule)
        cspParams.KeyContainerName = "CodeProject"
        cspParams.KeyNumber = 2
        Dim rsaKey As New RSACryptoServiceProvider(cspParams)
        getMachPubKey = rsaKey.ToXmlString(False)
    End Function

    ''' <summary>
    ''' The first pass deletes expired "*borrow.lock" files in the licence folder. The second pass
    ''' merges the remaining ones into arr, keyed by computer name in column 0, and arr needs at
    ''' least six columns. An unlisted computer gets a new row; a listed one with a different level
    ''' has columns 2, 4 and 5 updated. Equal levels leave the row untouched.
    ''' </summary>
    Public Shared Function checkNetworkBorrowedLockFiles(ByVal arr(,) As String) As String(,)
        Dim borrowLockFiles() As String = IO.Directory.GetFiles(Command.netLicenseFolder, "*borrow.lock")
        Dim idx As Integer
        For idx = 0 To borrowLockFiles.Length - 1
            ' check to see if any borrowed licenses have expired
            getCommonBorrowedLicenseInfo(borrowLockFiles(idx), False, False)
        Next
        ' get new borrowed lockfiles
        borrowLockFiles = IO.Directory.GetFiles(Command.netLicenseFolder, "*borrow.lock")
        For Each s As String In borrowLockFiles
            ' The path without "borrow.lock" is passed to Utils.getFileNameOrPath, and the result
            ' is used as the computer name for the lookups below.
            Dim tpm As String = Utils.getFileNameOrPath(s.Replace("borrow.lock", ""), False, False)
            Dim tInt As Integer = getLicenseLevelfromUsedNetworkLicenseFile(tpm)
            Dim lckInt As Integer = getCommonBorrowedLicenseInfo(s, False, True)
            If tInt <> lckInt Then
                If tInt = -1 Then
                    ' The new row gets the name twice, the borrowed level, the lock file's
                    ' creation date, "True" and the expiry date.
                    arr = Utils.addRowstoArray(arr, 1, False, "")
                    Dim rm = arr.GetUpperBound(0)
                    arr(rm, 0) = tpm
                    arr(rm, 1) = tpm
                    arr(rm, 2) = CStr(lckInt)
                    arr(rm, 3) = IO.File.GetCreationTime(s).ToShortDateString
                    arr(rm, 4) = "True"
                    arr(rm, 5) = getCommonBorrowedLicenseInfo(s, True, False)
                Else
                    ' Locates the existing row by matching the computer name in column 0.
                    Dim rm = Utils.checkArrayForValue(arr, tpm, 0, False, False)
                    arr(rm, 2) = CStr(lckInt)
                    arr(rm, 4) = "True"
                    arr(rm, 5) = getCommonBorrowedLicenseInfo(s, True, False)
                End If
            End If
        Next
        Return arr
    End Function
End Class
