' Runs a Revit external command that opens a print manager dialog inside one manual transaction
' named PDFCreator. Execute reads the stored printer and print setup names and tries to switch the
' document's print driver and apply that setup. It then shows PrintMgrForm until the form closes
' with anything other than Abort. No installed printer, Cancel or an exception rolls the
' transaction back; otherwise it is committed. The shared fields keep the current print manager
' and command data reachable from other classes.
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports System.Diagnostics

''' <summary>
''' View Printer family of commands
''' </summary>

<Autodesk.Revit.Attributes.Transaction(Autodesk.Revit.Attributes.TransactionMode.Manual)> <Autodesk.Revit.Attributes.Regeneration(Autodesk.Revit.Attributes.RegenerationOption.Manual)> <Autodesk.Revit.Attributes.Journaling(Autodesk.Revit.Attributes.JournalingMode.UsingCommandData)>
Public Class ViewPrinter
    Implements Autodesk.Revit.UI.IExternalCommand

    Public Shared myRevPrintManager As PrintManager = Nothing
    Public Shared myCommandData As ExternalCommandData

    ''' <summary>
    ''' Returns Cancelled when no printer is installed or the dialog is cancelled, Failed with the
    ''' exception text in message on an uncaught exception, and Succeeded after the commit.
    ''' </summary>
    Public Function Execute(ByVal commandData As ExternalCommandData, ByRef message As String, ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute
        Dim execResult As Result
        Dim myDocument As Document = commandData.Application.ActiveUIDocument.Document
        myCommandData = commandData
        Command.batchMode = True
        myRevPrintManager = myDocument.PrintManager
        Command.batchMode = False
        Debug.Print(Utils.listPrintPars(myRevPrintManager))
        Utils.myDocInit(commandData)
        timedLicenseCheck.regularCheckLicense()
        ' Every exit path below ends this transaction with either transStop or transRollBack.
        Utils.transStart("PDFCreator", False)
        Utils.getSetStrVar("PrintName", PrintMgrForm.mySelectedPrinter, "Printer", False, "None", False, Nothing)
        Utils.getSetStrVar("PrintName", PrintMgrForm.myPrintSetupName, "PrintSetUp", False, "None", False, Nothing)

        Try
            Command.batchMode = True
            ' A failure to switch the driver is swallowed so the dialog still opens. The manager
            ' is then read again from the document so later steps see the applied driver.
            myRevPrintManager.SelectNewPrintDriver(PrintMgrForm.mySelectedPrinter)
            myRevPrintManager.Apply()
            myRevPrintManager = myDocument.PrintManager
        Catch ex As Exception
        Finally
            Command.batchMode = False
        End Try

        Try
            Try
                If Not String.IsNullOrWhiteSpace(PrintMgrForm.mySelectedPrinter) Then
                    ' With "<In-Session>" no saved setup is loaded and the current session
                    ' settings stay in force.
                    If Not PrintMgrForm.myPrintSetupName = "<In-Session>" Then
                        Dim myPrintSTP As New PrintSTP(myRevPrintManager, commandData, Nothing)
                        ' A setup name not found among the saved names is ignored rather than
                        ' created.
                        If myPrintSTP.PrintSettingNames.Contains(PrintMgrForm.myPrintSetupName) Then
                            myPrintSTP.SettingName = PrintMgrForm.myPrintSetupName
                            myPrintSTP.Save()
                            ' If saving changed the setting name, the form's shared name follows
                            ' it and the in-session setup is kept under ARTemp.
                            If Not PrintMgrForm.myPrintSetupName.Equals(myPrintSTP.SettingName) Then
                                PrintMgrForm.myPrintSetupName = myPrintSTP.SettingName
                                Utils.saveInSessionPrintSetup(myRevPrintManager, "ARTemp", False)
                            End If
                            myRevPrintManager.Apply()
                        End If
                    End If
                End If
            Catch ex As Exception
                ' A failed setup assignment is only logged, and the dialog opens with whatever
                ' settings are active.
                Debug.Print("Failed printer assignment")
            End Try

            Using printerManager As New PrintMgr(commandData, Nothing)
                If printerManager.InstalledPrinterNames Is Nothing Then
                    PrintMgr.MyMessageBox("No installed printer, the external command can't work.")
                    Utils.transRollBack(True)
                    Command.batchMode = False
                    Return Result.Cancelled
                End If

                ' A stored printer that is not installed leaves printerManager's current printer
                ' unchanged.
                If (printerManager.InstalledPrinterNames.Contains(PrintMgrForm.mySelectedPrinter)) Then
                    If (Not printerManager.PrinterName = PrintMgrForm.mySelectedPrinter) Then printerManager.PrinterName = PrintMgrForm.mySelectedPrinter
                End If

                Using form As New PrintMgrForm(printerManager)
                    Dim dlgResult As System.Windows.Forms.DialogResult
                    ' Abort shows the same form again, Cancel leaves, and any other result ends
                    ' the loop and commits.
                    Do
                        dlgResult = form.ShowDialog()
                        If dlgResult = System.Windows.Forms.DialogResult.Cancel Then
                            Utils.transRollBack(True)
                            execResult = Result.Cancelled
                            ' Exit Try disposes the form and printerManager and continues after
                            ' the outer Try with the Cancelled result set here.
                            Exit Try
                        End If
                    Loop While dlgResult = System.Windows.Forms.DialogResult.Abort

                    Utils.transStop(True, False, False)
                    execResult = Result.Succeeded
                End Using
            End Using
        Catch ex As Exception
            Utils.transRollBack(True)
            message = ex.ToString()
            Command.batchMode = False
            Return Result.Failed
        End Try

        Command.batchMode = False
        Return execResult
    End Function

    ''' <summary>
    ''' For each view in vSS, builds a one-view set and submits a separate print to a PDF file named
    ''' after that view in a fixed folder.
    ''' </summary>
    Private Sub CreateAndPrintViewSet(ByVal document As Document, ByVal vSS As ViewSheetSet)
        Dim prManager = document.PrintManager
        prManager.PrintRange = PrintRange.Select
        Dim vSSS = prManager.ViewSheetSetting
        For Each v As View In vSS.Views

            Dim vSet = New ViewSet()
            vSet.Insert(v)
            prManager.PrintToFile = True
            prManager.PrintToFileName = "c:\temp\export1\" & (v.Name) & ".pdf"
            prManager.PrintRange = PrintRange.Select

            ' The current sheet set always gets every view of vSS. The in-session set is narrowed
            ' to the single view only when vSS holds more than one.
            vSSS.CurrentViewSheetSet.Views = vSS.Views

            If vSS.Views.Size > 1 Then
                prManager.ViewSheetSetting.InSession.Views = vSet
            End If
            prManager.CombinedFile = True
            prManager.SubmitPrint()
        Next
    End Sub
End Class
