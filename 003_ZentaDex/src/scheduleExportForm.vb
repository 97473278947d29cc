' Shows the active document's schedules in a grid and keeps the export options between uses. The
' constructor sets the help file, passes the grid and both buttons to growForm, sorts the grid
' ascending on its second column and calls setvars(False) to load the stored options, the schedule
' rows and the form layout. On Shown the grid is filled through dgvFill. On closing, hidden rows
' are taken out of the selection before setvars(True) writes the options and layout back.
Imports System.ComponentModel

Public Class scheduleExportForm
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        HelpProvider1.HelpNamespace = Command.arHelpFile
        Dim c As New List(Of Control)
        c.Add(cmdCancel)
        c.Add(cmdExport)
        Dim ME_Form As Form = Me
        Dim newForm As New growForm(ME_Form, dgv, False, c, True)
        dgv.Sort(dgv.Columns(1), ComponentModel.ListSortDirection.Ascending)
        setvars(False)
    End Sub
    Private Sub ME_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        formControls.dgvRemoveNonVisibleRowsfromSelectedRows(dgv)
        setvars(True)
    End Sub
    Private Sub me_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        formControls.dgvFill(dgv)
    End Sub
    ''' <summary>
    ''' With mode False each option is read from the "TruSchedExport" store into its control, and
    ''' with True the controls are written back. The same getSetStrVar call serves both directions,
    ''' so load and save always use the same key.
    ''' </summary>
    Public Function setvars(mode As Boolean, Optional forceReload As Boolean = False) As Boolean
        ''True is set the file based on what is found on the form.
        ''flase is set the form based on what is found in the file.
        Dim Storagefilename As String = "TruSchedExport"
        Dim keyname As String
        Dim D_S_String As String
        Dim RTN As Boolean ''not used
        With Me
            ''---------------------------
            keyname = "Project"
            ' The project value is built from the active document's path, which is the same value
            ' cmdReset puts back.
            D_S_String = Utils.getFileNameOrPath(MYactiveDoc.doc.PathName, False, True)
            Utils.getSetStrVar("TruSchedExport", .tbProject.Text, keyname, mode, D_S_String, False, Nothing)
            ''
            Utils.getSetStrVar(Storagefilename, .cbMultiSheet.Checked, "MultiSheet", mode, False, False, Nothing)
            Utils.getSetStrVar(Storagefilename, .cbXlsx.Checked, "CreateXLSX", mode, False, False, Nothing)
            Utils.getSetStrVar(Storagefilename, .cbCSV.Checked, "CreateCSV", mode, False, False, Nothing)
            Utils.getSetStrVar(Storagefilename, .cbTxt.Checked, "CreateTxt", mode, False, False, Nothing)
            Utils.getSetStrVar(Storagefilename, .cbTitle.Checked, "IncludeTitle", mode, False, False, Nothing)
            Utils.getSetStrVar(Storagefilename, .cbOverWrite.Checked, "OverWrite", mode, False, False, Nothing)

            If Not mode Then ''get is true
                '' Get the schedules
                Dim scheds As List(Of Autodesk.Revit.DB.ViewSchedule) = Utils.getSchedules(Nothing, Nothing, False)
                ''*** id, name
                Dim str(scheds.Count - 1, 1) As String
                Dim cnt As Integer = 0
                For Each sched As Autodesk.Revit.DB.ViewSchedule In scheds
                    str(cnt, 0) = sched.Id.myIntegerValue.ToString
                    str(cnt, 1) = sched.Name
                    cnt += 1
                Next
                ''fill dgv from current global settings.
                formControls.dataGridViewStuffer(str, dgv, False, 64, True, Nothing, False, False, False, False, Nothing, True)
                formControls.getsetForm(Me, mode, formControls.setFormLocationType.resizeFormAndControls, False, False, False, "", False, Nothing)
            Else
                ''' save settings.
                formControls.getsetForm(Me, mode, formControls.setFormLocationType.resizeFormAndControls, False, False, False, "", False, Nothing)
            End If
        End With
        Return RTN
    End Function

    Private Sub cmdReset_Click(sender As Object, e As EventArgs) Handles cmdReset.Click
        ' This puts back the project text built from the document path, so any edit the user made
        ' is dropped.
        tbProject.Text = Utils.getFileNameOrPath(MYactiveDoc.doc.PathName, False, True)
    End Sub


End Class
