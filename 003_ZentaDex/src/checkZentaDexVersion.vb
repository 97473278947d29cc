Imports Autodesk.Revit.UI
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB

<Transaction(TransactionMode.Manual)> _
<Journaling(JournalingMode.NoCommandData)> _
Public Class checkZentaDexVersion
    Implements IExternalCommand

    ''' <summary>
    ''' Runs the version check when the command is invoked from Revit. All the work is in the Shared
    ''' checkVersion, so other code can also call it without a command instance.
    ''' </summary>
    Public Function Execute(commandData As ExternalCommandData, ByRef message As String, elements As ElementSet) As Result Implements IExternalCommand.Execute
        Call checkVersion()
    End Function
    Public Shared Sub checkVersion()
        Dim webClient As New System.Net.WebClient
        ' Command.RevitVersion is embedded in both the local version-file name and the installer
        ' name. The download URLs below are fixed and do not use it.
        Dim versionFileName As String = "zentadex20" + Command.RevitVersion + "version.txt"
        Dim installerName As String = "InstallZentaDex20" + Command.RevitVersion + ".exe"
        Dim downloadFileName As String = Command.artemp + versionFileName
        Dim versionUrl As String = "https://downloads.example/solrinoversion.txt"
        Dim installerUrl As String = "https://downloads.example/InstallSolriNo.exe"

        ' Overwrites any earlier copy in Command.artemp. A network or write failure throws out of
        ' this method uncaught.
        webClient.DownloadFile(versionUrl, downloadFileName)
        Dim installedVersion As String = Utils.textFileRead(downloadFileName, True).Trim
        ' Only the first line, split on carriage return, is compared with Command.dllVersion. The
        ' whole trimmed text is still shown to the user in the download prompt.
        Dim txtList() As String = installedVersion.Split(Chr(13))
        If (Command.dllVersion <> txtList(0)) Then
            ' The first line is read as dotted year, month and day parts. For example, "24.3.15"
            ' becomes year "2024", month 3 and day 15. A line without three numeric parts throws
            ' here.
            Dim ver() As String = txtList(0).Split(".")
            ver(0) = "20" + ver(0)
            Dim versionDate As New DateTime(ver(0), ver(1), ver(2))
            ' The download is refused when the licence expired before the newer version's date.
            ' For example, an expiry of 31 Jan 2024 against version 24.3.15 shows the expiry
            ' message instead.
            If Command.licenseExpiry < versionDate Then
                MsgBox("Your subscription has expired and you cannot install or run the latest version of ZentaDex. Please contact Northwind Design Group to update your subscription." & vbCrLf & "Your subscription expiry was: " & Command.licenseExpiry)
            Else
                If Utils.errorLog("A newer version of ZentaDex Exists. Download?" + vbCrLf + vbCrLf + installedVersion + vbCrLf + vbCrLf + "Download the new version?", "A newer version of ZentaDex Exists. Download?", True, True, 0, Nothing, Nothing) Then
                    webClient.DownloadFile(installerUrl, Command.artemp + installerName)
                    ' The explorer step runs only when the installer actually landed in
                    ' Command.artemp.
                    If (System.IO.File.Exists(Command.artemp + installerName)) Then
                        MsgBox("Please exit from Revit and run the Installer to install the latest version of ZentaDex for Revit")
                        Utils.ArExplorerSelFile(Command.artemp + installerName, 0)
                    End If
                End If
            End If
        Else
            MsgBox("Your copy of ZentaDex is up to date")
        End If
    End Sub
End Class
