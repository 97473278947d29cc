' A settings dialog for 3D view options that keeps its controls in stored settings under the
' "3dView" section, and switches a Revit updater on or off when views are added. setvars is called
' with False when the form is built, to fill the controls, and with True when it closes, to write
' them back. getVals reads the same keys into an array without opening the form.
' startViewNamingUpdater registers or unregisters the updater once per session, guarded by a
' shared flag that the Enable button clears before calling it again.
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.ApplicationServices


Public Class iso3dSettingsForm

    Public Sub setvars(mode As Boolean)
        Dim frm As System.Windows.Forms.Form = Me
        formControls.getsetForm(frm, mode, formControls.setFormLocationType.resizeFormOnly)

        Dim stype As String = "3dView"
        ' The last argument of each call is the default used when nothing is stored yet; here it
        ' is one native unit shown in project display units.
        getSetStrVar(stype, tbDistance.Text, "Distance", mode, unitsNativetoProjDisplay("1")) ' distance is stored as feet
        getSetStrVar(stype, tbPercent.Text, "Perc", mode, "10")
        getSetIntVar(stype, rbDistance.Checked, "rbDistance", mode, False)
        getSetIntVar(stype, rbPercent.Checked, "rbPerc", mode, True)
        getSetIntVar(stype, rbSelect.Checked, "rbSelect", mode, True)
        getSetIntVar(stype, rbIsolate.Checked, "rbIsolate", mode, False)
        getSetIntVar(stype, rbReverse.Checked, "rbRev", mode, False)

        getSetIntVar(stype, rbTemp.Checked, "rbTemp", mode, True)
        getSetStrVar(stype, cmdEnable.Text, "cmdEnable", mode, "Enable")
        getSetIntVar(stype, cbIgnoreRevit.Checked, "rbIgnoreRevit", mode, True)
        getSetIntVar(stype, rbTempAuto.Checked, "rbTempAuto", mode, False)
        getSetIntVar(stype, cbPrompt.Checked, "cbPrompt", mode, False)
        getSetIntVar(stype, cbView3dAuto.Checked, "cbView3dAuto", mode, False)
        enableNamingOptions()
    End Sub

    Public Shared Function getVals() As String()
        ' Thirteen slots, indexes 0 to 12. From index 7 on, the order differs from setvars
        ' (rbIgnoreRevit is 11, cmdEnable is 12), so callers must use these indexes, not the
        ' form's order.
        Dim ar(12) As String
        Dim mode As Boolean = False

        Dim stype As String = "3dView"
        getSetStrVar(stype, ar(0), "Distance", mode, unitsNativetoProjDisplay("1")) ' distance is stored as feet
        getSetStrVar(stype, ar(1), "Perc", mode, "10")
        getSetIntVar(stype, ar(2), "rbDistance", mode, False)
        getSetIntVar(stype, ar(3), "rbPerc", mode, True)
        getSetIntVar(stype, ar(4), "rbSelect", mode, True)
        getSetIntVar(stype, ar(5), "rbIsolate", mode, False)
        getSetIntVar(stype, ar(6), "rbRev", mode, False)

        getSetIntVar(stype, ar(7), "rbTemp", mode, True)
        getSetIntVar(stype, ar(8), "rbTempAuto", mode, False)
        getSetIntVar(stype, ar(9), "cbPrompt", mode, False)
        getSetIntVar(stype, ar(10), "cbView3dAuto", mode, False)
        getSetIntVar(stype, ar(11), "rbIgnoreRevit", mode, True)

        getSetStrVar(stype, ar(12), "cmdEnable", mode, "Enable")
        Return ar
    End Function

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        HelpProvider1.HelpNamespace = Command.arHelpFile
        ' Fills the controls from stored values before the form is shown, which also sets the
        ' options group's enabled state.
        Call setvars(False)

    End Sub

    ' HasBeenStarted makes sure the program can't be run more than once.
    Public Shared hasBeenStarted As Boolean = False 'Let's make sure it can only be instantiated once per session

    Public Shared Sub startViewNamingUpdater(Optional ByVal forcestop As Boolean = False, Optional ByVal forcestart As Boolean = False)


        ' Once the flag is True, later calls do nothing until something resets it, as
        ' cmdEnable_Click does.
        If hasBeenStarted = False Then

            '--------------------------------------------------
            '  set enable/disable with settings
            Dim cmdEnable As String = ""
            Dim sType As String = "3dView"
            getSetStrVar(sType, cmdEnable, "cmdEnable", False, "Enable")
            ' The saved caption names the next action, so a stored "Disable" means renaming was
            ' left on. forcestop turns it off and forcestart on, whatever the stored caption.
            If (cmdEnable = "Disable" Or forcestart = True) And forcestop = False Then
                '---------------------------------------------------
                'register updater if not already registered
                Dim upd As IUpdater = New viewAddedUpdater(MYactiveControlledApp.app.ActiveAddInId)
                ' Registered only when no updater with this id exists yet, so a repeat start does
                ' not try to register it twice.
                If Not UpdaterRegistry.IsUpdaterRegistered(upd.GetUpdaterId()) Then UpdaterRegistry.RegisterUpdater(upd, True)

                '--------------------------------------------
                'add trigger on ViewCreated event
                Dim viewTypeFilter As ElementClassFilter = New ElementClassFilter(GetType(Autodesk.Revit.DB.View), True)
                ' An exception from adding the trigger is ignored, so the stored caption and the
                ' flags below are still written.
                Try

                    UpdaterRegistry.AddTrigger(upd.GetUpdaterId(), viewTypeFilter, Element.GetChangeTypeElementAddition())

                Catch ex As Exception

                End Try

                ' Stores "Disable" so the next session starts with renaming on, and sets the two
                ' shared flags to match.
                getSetStrVar(sType, cmdEnable, "cmdEnable", True, "Disable")
                Command.skipViewRename = False
                Command.viewRenameEnabled = True

            Else
                ' A new instance is made only to get the updater id for unregistering.
                Dim upd As IUpdater = New viewAddedUpdater(MYactiveControlledApp.app.ActiveAddInId)
                '--------------------------------------------------
                ' unregister the updator 
                If UpdaterRegistry.IsUpdaterRegistered(upd.GetUpdaterId()) Then UpdaterRegistry.UnregisterUpdater(upd.GetUpdaterId())

                getSetStrVar(sType, cmdEnable, "cmdEnable", True, "Enable")
                Command.skipViewRename = True
                Command.viewRenameEnabled = False

            End If

            '-------------------------------------------
            ' set flag to ensure it's never started twice
            hasBeenStarted = True

        End If

    End Sub

    ''' <summary>
    ''' Runs on FormClosing, not just on OK, so every way of closing the form saves the controls.
    ''' </summary>
    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles MyBase.FormClosing
        Call setvars(True)
    End Sub

    Private Sub cmdEnable_Click(sender As Object, e As EventArgs) Handles cmdEnable.Click

        ' For example, a caption of "Enable" becomes "Disable", the updater is registered, and
        ' "Disable" is stored. The caption is flipped first because startViewNamingUpdater does
        ' not touch the button.
        If cmdEnable.Text = "Enable" Then
            cmdEnable.Text = "Disable"
            hasBeenStarted = False   ' temporarily set to false so it restarts.
            startViewNamingUpdater(forcestart:=True)

        Else
            cmdEnable.Text = "Enable"
            hasBeenStarted = False  ' temporarily set to false so it restarts.
            startViewNamingUpdater(forcestop:=True)
        End If

        enableNamingOptions()
    End Sub

    ''' <summary>
    ''' The naming options are usable only while renaming is on, which is when the button offers
    ''' "Disable".
    ''' </summary>
    Private Sub enableNamingOptions()

        If cmdEnable.Text = "Disable" Then
            grpNamOptions.Enabled = True
        Else
            grpNamOptions.Enabled = False
        End If

    End Sub
End Class
