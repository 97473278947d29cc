' Shows and remembers the settings for a renumbering command, using one dialog for rooms and for
' other elements. The constructor stores the caller text and then calls setvars with False to fill
' the controls. On an OK close, setvars runs again with True to store them. The caller text picks
' which settings section is used and which controls are hidden. Editing the start value relabels
' the three option buttons to show either digit places or letter sequences.
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI

Public Class RenumRoomsform
    Public PubCalledBy As String
    Public Sub setvars(mode As Boolean)
        getsetForm(Me, mode, setFormLocationType.resizeFormOnly, True, False, False, "", False, Nothing)
        ' String.Contains is case-sensitive, so a caller such as "RenumRooms" takes this branch,
        ' while "ROOMS" or any other text falls to the Every branch.
        If PubCalledBy.Contains("oom") Then
            With tbPrefix
                ' The two branches use different sections, "Rooms" and "Every", under the same
                ' keys, so each command keeps its own values. The literal after mode also differs
                ' between them: G. here and CP below.
                getSetStrVar("Rooms", .Text, "Prefix", mode, "G.", False, Nothing)
            End With
            With tbSuf
                getSetStrVar("Rooms", .Text, "Suffix", mode, "", False, Nothing)
            End With
            With tbStart
                getSetStrVar("Rooms", .Text, "StartNo", mode, "1", False, Nothing)
            End With
            ' Each of the three radio buttons is stored under its own key instead of one stored
            ' choice.
            With rbSig1
                getSetIntVar("Rooms", .Checked, "Sig1", mode, True)
            End With
            With rbSig2
                getSetIntVar("Rooms", .Checked, "Sig2", mode, True)
            End With
            With rbSig3
                getSetIntVar("Rooms", .Checked, "Sig3", mode, True)
            End With
            With cbViews
                getSetIntVar("Rooms", .Checked, "Views", mode, True)
            End With
            With cbDoors
                getSetIntVar("Rooms", .Checked, "Doors", mode, True)
            End With
            With cbWindows
                getSetIntVar("Rooms", .Checked, "Windows", mode, True)
            End With
            With cbNotes
                getSetIntVar("Rooms", .Checked, "Notes", mode, True)
            End With

            ' Room renumbering uses no parameter, line-based renumbering or type matching, so
            ' those controls are hidden. Their stored Every values are left untouched.
            tbParameter.Visible = False
            cmdSelPar.Visible = False
            cmdModByLine.Visible = False
            cmdByLineSeries.Visible = False
            Label6.Visible = False
            cbMatchTypeName.Visible = False
            HelpProvider1.SetHelpKeyword(Me, "RENUMBER ROOMS")
        Else
            With tbPrefix
                getSetStrVar("Every", .Text, "Prefix", mode, "CP", False, Nothing)
            End With
            With tbSuf
                getSetStrVar("Every", .Text, "Suffix", mode, "", False, Nothing)
            End With
            With tbStart
                getSetStrVar("Every", .Text, "StartNo", mode, "1", False, Nothing)
            End With
            With rbSig1
                getSetIntVar("Every", .Checked, "Sig1", mode, True)
            End With
            With rbSig2
                getSetIntVar("Every", .Checked, "Sig2", mode, True)
            End With
            With rbSig3
                getSetIntVar("Every", .Checked, "Sig3", mode, True)
            End With
            With cbViews
                getSetIntVar("Every", .Checked, "Views", mode, True)
            End With
            With cbDoors
                getSetIntVar("Every", .Checked, "Doors", mode, True)
            End With
            With cbWindows
                getSetIntVar("Every", .Checked, "Windows", mode, True)
            End With
            With cbNotes
                getSetIntVar("Every", .Checked, "Notes", mode, True)
            End With
            ' Only the Every branch keeps a parameter name, with Mark as the literal passed.
            With tbParameter
                getSetStrVar("Every", .Text, "Par", mode, "Mark", False, Nothing)
            End With
            With cbMatchTypeName
                getSetStrVar("Every", .Checked, "MatchType", mode, False, False, Nothing)
            End With

            HelpProvider1.SetHelpKeyword(Me, "RENUMBER EVERYTHING ELSE")

            ' These checkboxes are hidden, but their values are still read and stored above, so
            ' their state carries over between runs.
            cbWindows.Visible = False
            cbDoors.Visible = False
            cbNotes.Visible = False
            cbViews.Visible = False
            Label5.Visible = False
        End If
    End Sub

    Public Sub New(calledBy As String)
        ' This must be set before setvars runs, because setvars branches on it.
        PubCalledBy = calledBy
        InitializeComponent()
        HelpProvider1.HelpNamespace = Command.arHelpFile
        ' Called with False here; the Cancel click stores only the form size.
        setvars(False)
    End Sub

    Private Sub cbCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        getsetForm(Me, True, setFormLocationType.resizeFormOnly, True, False, False, "", False, Nothing)
    End Sub

    Private Sub RenumRoomsform_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Each button that closes the dialog with OK stores the settings.
        If DialogResult = DialogResult.OK Then setvars(True)
    End Sub

    Private Sub tbStart_TextChanged(sender As Object, e As EventArgs) Handles tbStart.TextChanged
        ' The stored Sig1–Sig3 choice stays checked, and only its meaning changes. For example, a
        ' start value of 101 shows place counts, while a start value of A shows letter-sequence
        ' options.
        If IsNumeric(tbStart.Text) Then
            Label3.Text = "Number Places"
            rbSig1.Text = "1"
            rbSig2.Text = "2"
            rbSig3.Text = "3"
            ToolTip1.SetToolTip(rbSig1, "Set number to one place")
            ToolTip1.SetToolTip(rbSig2, "Set number to two places")
            ToolTip1.SetToolTip(rbSig3, "Set number to three places")
        Else
            ' The first option goes from Z to AA, the second from Z to Aa in mixed case, and the
            ' third from Z to doubled letters.
            Label3.Text = "Letter Sequence"
            rbSig1.Text = "Z to AA,AB,AC"
            rbSig2.Text = "Z to Aa,Ab,Ac"
            rbSig3.Text = "Z to AA,BB,CC"
            ToolTip1.SetToolTip(rbSig1, "Increment Z to AA,AB,AC, etc")
            ToolTip1.SetToolTip(rbSig2, "Increment Z to Aa,Ab,Ac, etc")
            ToolTip1.SetToolTip(rbSig3, "Increment Z to AA,BB,CC, etc")
        End If
    End Sub
End Class
