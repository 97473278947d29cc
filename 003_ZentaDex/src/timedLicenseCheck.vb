Imports System.IO
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI

<CLSCompliant(False)>
<Autodesk.Revit.Attributes.Transaction(Autodesk.Revit.Attributes.TransactionMode.Manual)>
<Autodesk.Revit.Attributes.Journaling(Autodesk.Revit.Attributes.JournalingMode.NoCommandData)>
Public Class timedLicenseCheck
    Implements IExternalCommand

    Public Function Execute(ByVal commandData As ExternalCommandData, ByRef message As String, ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute
        If Not String.IsNullOrEmpty(Command.netLicenseFolder) Then
            regularCheckLicense()
        End If
        Return Result.Succeeded
    End Function


    Shared Function regularCheckLicense() As Boolean
        If String.IsNullOrEmpty(Command.netLicenseFolder) Then Return True
        'checking every 5 minutes with a 10 minute extra grace period to make sure its still there and valid, disabling the ribbons, not closing the app.
        Dim lastChecked As Date
        Dim checkTime As Integer = 5
        Dim gracePeriod As Integer = 10
        ' The timestamp is stored as text from Now.ToString and read back as a Date, so both must
        ' use the same culture.
        System.Threading.Thread.CurrentThread.CurrentCulture = Command.defaultLocale
        getSetStrVar("Licensing", lastChecked, "timcheck", False, Now.ToString)
        ' Rechecks at most every 5 minutes: a last check at 10:00 skips until 10:05.
        If lastChecked.AddMinutes(checkTime).CompareTo(Now) >= 0 Then
            Exit Function
        End If


        If Not File.Exists(Command.borrowFile) Then
            If Command.authlevel <> networkLicensing.getLicenseLevelfromUsedNetworkLicenseFile(Command.computerName) Then
                'failed licnese check, i would like to disable the app, with a grace period
                If lastChecked.AddMinutes(gracePeriod).CompareTo(Now) < 0 Then
                    MsgBox("ZentaDex licensing has failed. Application is being disabled.")

                    Dim rlist As List(Of RibbonPanel) = MYactiveControlledUIApp.uiapp.GetRibbonPanels(Command.zentadexTab)
                    For Each rp As RibbonPanel In rlist

                        ' Help stays usable after a network licence failure.
                        If rp.Name <> "Help" Then
                            rp.Enabled = False
                        End If


                    Next
                End If
                Return False
            Else
                'good to go, have a second license level that matches what was pulled from acad file when it was first initialized.
                System.Threading.Thread.CurrentThread.CurrentCulture = Command.defaultLocale
                getSetStrVar("Licensing", Now.ToString, "timcheck", True, Now.ToString)
                Return True
            End If
        Else
            'need to check the info in the borrowed file 
            If Command.authlevel <> networkLicensing.getThisComputerBorrowedLicenseInfo(False, False) Then
                MsgBox("ZentaDex licensing has been compromised. Borrowed license is no longer valid." & vbCrLf & "Please save your work and restart Revit.")
                Dim rlist As List(Of RibbonPanel) = MYactiveControlledUIApp.uiapp.GetRibbonPanels(Command.zentadexTab)
                For Each rp As RibbonPanel In rlist
                    rp.Enabled = False
                Next
                Return False
            End If
            Return True
        End If
    End Function

End Class
