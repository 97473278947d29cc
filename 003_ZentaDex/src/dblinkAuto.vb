' Revit external command that shows dbAutoForm repeatedly until the user cancels, closes it with a
' control other than the export or import button, or supplies a usable value. With a usable value
' it launches dbautorun.exe from the install folder, passing the value as arguments. The button
' that had focus decides whether the project-information parameter named by dbAutoForm.dbexport or
' dbAutoForm.dbimport is read.
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
<Transaction(TransactionMode.Manual),
Regeneration(RegenerationOption.Manual),
Journaling(JournalingMode.UsingCommandData)>
Public Class dblinkAuto
    Implements IExternalCommand
    Public Shared commandData As ExternalCommandData
    Public Function Execute(ByVal commandData As ExternalCommandData, ByRef message As String, ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute
        myDocInit(commandData) : regularCheckLicense()
        Dim mydialog As New dbAutoForm
        Do While mydialog.ShowDialog = Windows.Forms.DialogResult.OK
            Dim myres = ""
            Dim myprojInfo = GetProjectInfoElem(doc, MYactiveApp.app)

            ' ActiveControl is the control that had focus when the dialog closed with OK, which
            ' identifies the button used.
            If mydialog.ActiveControl.Name = mydialog.cmdExport.Name Then
                myres = GetSetParVal(myprojInfo, dbAutoForm.dbexport, "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
            ElseIf mydialog.ActiveControl.Name = mydialog.cmdImport.Name Then
                myres = GetSetParVal(myprojInfo, dbAutoForm.dbimport, "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
            Else
                Return Result.Succeeded
            End If
            ' The value must contain exactly two "{" characters: "a{b{c" splits into three parts
            ' (upper bound 2) and proceeds, while "a{b" reopens the dialog after the message.
            If myres.Split("{").GetUpperBound(0) <> 2 Then
                MsgBox("Please fill in the Database name.")
            Else
                Call Command.setZentaDexMenuItem("Utils", "mDBLinkL1")
                uidoc.RefreshActiveView()

                Dim p1 As New System.Diagnostics.Process()
                p1.EnableRaisingEvents = True

                With p1.StartInfo
                    .UseShellExecute = True
                    .FileName = Command.arInstall & "dbautorun.exe"
                    .Arguments = wrap(myres, False, False, ",")
                End With
                p1.Start()
                Exit Do
            End If
        Loop
        System.Windows.Forms.Application.DoEvents()
        Return Result.Succeeded
    End Function

End Class
