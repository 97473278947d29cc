' A settings dialog for extra room families: it holds a top search directory and the name of the
' room parameter that lists extra families, and stores both under the "ExtraFams" section with
' getSetStrVar. The constructor calls setvars(False) to load the values, and FormClosing calls
' setvars(True) to save them. On load, the parameter combo is refilled with the default name
' followed by the parameter names from getallRoomPars. Other code can read the saved name through
' getExtraFamsPar without opening the form, and a selection change also writes the name straight
' to roomData.extraFamPar.
Imports System.Windows.Forms.FolderBrowserDialog
Imports Autodesk.Revit.DB
Public Class extraFamsForm
    Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        HelpProvider1.HelpNamespace = Command.arHelpFile
        ' False means load here: saved values are read into the controls, while closing calls
        ' setvars(True) to write them back.
        setvars(False)

    End Sub
    Private Sub cmdAddPar_Click(sender As Object, e As EventArgs) Handles cmdAddPar.Click
        Dim bic As BuiltInCategory = BuiltInCategory.INVALID
        Dim cat As Category = getCat("Rooms", "", Nothing, bic)
        Dim catset As New CategorySet
        catset.Insert(cat)
        Dim errMsg As String = ""
        Dim resultFlag As Boolean = False
        Dim changedFlag As Boolean = False
        ' The default extra-families parameter is requested as a text parameter bound only to the
        ' Rooms category, and the combo is then pointed at that name.
        chkCreateSharedProjectParameterAndAssociateToProjectOrCatsForge(roomData.extraFamParDefault, True, SpecTypeId.String.Text, True, Nothing, False, True, catset, errMsg, resultFlag, BuiltInParameterGroup.INVALID, changedFlag, "")
        comboGhostPar.Text = roomData.extraFamParDefault
        MsgBox(errMsg)
    End Sub


    Sub setvars(mode As Boolean)
        getsetForm(Me, mode, formControls.setFormLocationType.locationOnly, True, False, False, "", False, Nothing)

        ' Both the form-value and string-variable reads and writes run between this transStart and
        ' the transStop at the end.
        transStart("SetVars", False)
        Dim siteStuff As Boolean = False
        Dim section As String = "ExtraFams"
        getsetFormValsinProject(Me, mode, "", siteStuff, True, False)
        ' The combo list is rebuilt only when loading. On save, the current text is stored as it
        ' is.
        If mode = False Then
            Dim vals As String()
            Dim roomEls As List(Of Element) = Nothing
            vals = roomData2.getallRoomPars(roomEls, False, False)
            If vals IsNot Nothing AndAlso vals.Count > 0 Then
                ' The typed text is kept before Items.Clear so the previous choice can be selected
                ' again in the rebuilt list.
                Dim oldval = comboGhostPar.Text
                comboGhostPar.Items.Clear()
                comboGhostPar.Items.Add("ExtraRoomFamilies_ZentaDex")
                For Each s As String In vals
                    comboGhostPar.Items.Add(s)
                Next
                If Not String.IsNullOrWhiteSpace(oldval) Then
                    comboGhostPar.SelectedItem = oldval
                End If
            Else
                comboGhostPar.Items.Clear()
                comboGhostPar.Items.Add("ExtraRoomFamilies_ZentaDex")
            End If

        End If

        ' If nothing is stored, the directory falls back to the first library path from the Revit
        ' application.
        getSetStrVar(section, tbDir.Text, "Directory", mode, MYactiveApp.app.GetLibraryPaths().First(), False, Nothing)
        getSetStrVar(section, comboGhostPar.Text, "GhostPar", mode, "ExtraRoomFamilies_ZentaDex", False, comboGhostPar)
        Dim stopped As Boolean = False
        transStop(True, False, stopped)
    End Sub
    Public Shared Function getExtraFamsPar() As String
        Dim param As String = ""
        getSetStrVar("ExtraFams", param, "GhostPar", False, "ExtraRoomFamilies_ZentaDex", False, Nothing)
        ' A blank stored value still gives the default parameter name, so callers never get an
        ' empty name.
        If String.IsNullOrWhiteSpace(param) Then
            Return "ExtraRoomFamilies_ZentaDex"
        Else
            Return param
        End If
    End Function


    Private Sub extraFamsForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        setvars(True)
    End Sub

    Private Sub cmdEditExcel_Click(sender As Object, e As EventArgs) Handles cmdEditExcel.Click
        ' The project path and the file name are joined directly, with no separator added.
        Dim ExcelFile As String = getRevitProjectPath(Nothing, False) & roomData.extrasfile
        If Not IO.File.Exists(ExcelFile) Then
            If MsgBoxResult.Yes = MsgBox("Extra Families file does not exist. Copy sample file to project folder?", vbYesNo) Then
                Try
                    ' The sample is looked up in the add-in data folder as "sample" followed by
                    ' the same file name.
                    IO.File.Copy(Command.arData & "sample" & roomData.extrasfile, ExcelFile)
                    MsgBox("Created file " & myWrap(ExcelFile, """", False, False))
                Catch ex As Exception
                    MsgBox("File copy failed." & myRepeat(vbCrLf, 2) & ex.Message)
                    Return
                End Try
            Else
                Return
            End If
        End If
        ExcelOpen(ExcelFile, False, True)

    End Sub

    Private Sub cmdBrowse_Click(sender As Object, e As EventArgs) Handles cmdBrowse.Click
        Dim FolderBrowserDialog1 As New FolderBrowserDialog
        With FolderBrowserDialog1
            ' The new Windows Vista-style dialog 
            ' displays the text above the TreeView control.
            .Description = "Top directory for family searches."

            .SelectedPath = tbDir.Text

            If .ShowDialog = Windows.Forms.DialogResult.OK Then
                Console.WriteLine(.SelectedPath)
                tbDir.Text = .SelectedPath
            End If
        End With
    End Sub

    Private Sub comboGhostPar_SelectedIndexChanged(sender As Object, e As EventArgs) Handles comboGhostPar.SelectedIndexChanged
        ' This updates the shared value at once, before the form closes and saves.
        roomData.extraFamPar = comboGhostPar.Text
    End Sub
End Class
