' Renames files in a chosen folder by changing the case of their names. It can also add a prefix,
' replace text, and upper-case everything before a chosen separator. Execute stores the active
' document and opens the dialog loop. Each dialog run copies its settings into fields that chCase
' reads, then chCaseFiles walks the folder and calls chCase for every writable file. A preview run
' lists the planned names in a log box, and confirming it starts a second, real run; the dialog
' reopens after each run until it is closed without OK.
Imports System.IO
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI

<Transaction(TransactionMode.Manual)>
<Journaling(JournalingMode.NoCommandData)>
Public Class FileCase
    Implements IExternalCommand

    ''' <summary>
    ''' These options are copied from the dialog on each run and read by chCase and findPos, so they
    ''' must be set before chCaseFiles is called.
    ''' </summary>
    Public addPrefix As Boolean
    Public prefixVal As String
    Public StartToUpper As Boolean
    Public cbRepText As Boolean
    Public cbMM As Boolean
    Public tbFrom As String
    Public tbTo As String
    Public tbSep As Integer
    Public tbsepChar As String

    ''' <summary>
    ''' 1 is upper case, 2 lower, 3 proper case and 4 leaves the case unchanged. It is shared, so it
    ''' keeps its value between dialog runs.
    ''' </summary>
    Public Shared caseMode As Integer

    Public Shared splitChar As String = "{"
    ''' <summary>
    ''' Appended after each line of the rename and error texts.
    ''' </summary>
    Public Shared rowSplit As String = vbNewLine
    Public Shared mdoc As UIDocument
    Public Shared app As Autodesk.Revit.ApplicationServices.Application
    Public Shared commandData As Autodesk.Revit.UI.ExternalCommandData

    ''' <summary>
    ''' Stores the active UIDocument in the shared mdoc field, then hands control to the dialog
    ''' loop, which runs until the user cancels.
    ''' </summary>
    Public Function Execute(commandData As ExternalCommandData, ByRef message As String, elements As ElementSet) As Result Implements IExternalCommand.Execute
        Dim app As Autodesk.Revit.ApplicationServices.Application = commandData.Application.Application
        Dim edoc As Document = commandData.Application.ActiveUIDocument.Document
        mdoc = commandData.Application.ActiveUIDocument
        showFileCaseDialog()
    End Function

    Public Sub showFileCaseDialog()

        Do
            Using ff As New filecaseForm

            Dim rslt As System.Windows.Forms.DialogResult = ff.ShowDialog()

            ' Any result other than OK, such as closing the form, ends the loop and the command.
            If rslt <> System.Windows.Forms.DialogResult.OK Then Exit Do

            ' The radio buttons map to caseMode; when none of the first three is checked, mode 4
            ' keeps the original case.
            If ff.rbCaseUpper.Checked Then
                caseMode = 1
            ElseIf ff.rbCaseLower.Checked Then
                caseMode = 2
            ElseIf ff.rbCaseProper.Checked Then
                caseMode = 3
            Else
                caseMode = 4
            End If

            addPrefix = ff.cbPrefix.Checked
            prefixVal = ff.tbPrefix.Text
            tbFrom = ff.tbFrom.Text
            tbTo = ff.tbTo.Text
            ' The separator count box must hold a whole number; otherwise the dialog reopens.
            If Not Integer.TryParse(ff.tbSeps.Text, tbSep) Then
                MsgBox("The separator count """ + ff.tbSeps.Text + """ is not a whole number.")
                Continue Do
            End If
            tbsepChar = ff.tbSepChar.Text
            If ff.cbReplace.Checked Then cbRepText = True Else cbRepText = False
            If ff.cbMM.Checked Then cbMM = True Else cbMM = False
            If ff.cbStartUpper.Checked Then StartToUpper = True Else StartToUpper = False
            ' If the preview button is the focused control when the form closes, the run is a dry
            ' run. Only when the preview box is confirmed is the same folder renamed for real; any
            ' other button renames directly.
            If ff.ActiveControl.Equals(ff.cmdPreview) Then
                Dim res As Boolean = chCaseFiles(ff.tbdir.Text, ff.cbSub.Checked, True)
                If res Then
                    chCaseFiles(ff.tbdir.Text, ff.cbSub.Checked)
                End If
            Else
                chCaseFiles(ff.tbdir.Text, ff.cbSub.Checked)
            End If
            End Using

        Loop

    End Sub
    ''' <summary>
    ''' Renames every file in the folder, and in its subfolders when cbsubdir is set, to the name
    ''' chCase builds. With preview set, nothing is moved and the result tells whether the user
    ''' pressed Apply in the preview box. A missing or empty folder shows a message and returns
    ''' False.
    ''' </summary>
    Public Function chCaseFiles(families As String, Optional cbsubdir As Boolean = False, Optional preview As Boolean = False) As Boolean

        If Not IO.Directory.Exists(families) Then
            MsgBox("The folder " + families + " doesn't exist." + vbLf)
            Return False
        End If

        Dim di As New DirectoryInfo(families)
        Dim so As SearchOption = SearchOption.AllDirectories
        If cbsubdir Then
            so = IO.SearchOption.AllDirectories
        Else
            so = IO.SearchOption.TopDirectoryOnly
        End If
        Dim ff As FileInfo() = di.GetFiles("*.*", so)

        If ff.Length = 0 Then
            MsgBox("No files exist in " + families + " folder.")
            Return False
        End If

        Dim strError As String = ""
        Dim str As String = ""
        ' Holds one row per file plus a spare row, with the old name in column 0 and the new name
        ' in column 1; gg is the last filled row.
        Dim arr(ff.Count, 1) As String
        Dim gg As Integer = -1
        For Each familyFile In ff
            gg = gg + 1
            ' Read-only files are logged and kept in the table with ReadOnly as their new name,
            ' but they are never renamed.
            If familyFile.IsReadOnly = True Then
                strError = strError + "Family file: """ + familyFile.FullName + """ is read only." + rowSplit
                arr(gg, 0) = familyFile.Name
                arr(gg, 1) = "ReadOnly"
                Continue For
            End If
            Dim tnnewnm As String = familyFile.Name

            ' Apply is False, so chCase only returns the new name and leaves familyFile.Name
            ' unchanged.
            Dim tnnewname As String = chCase(familyFile.Name, caseMode, False, tbFrom, tbTo)
            If tnnewnm <> tnnewname Then
                If preview = False Then
                    Try
                        ' Renames the file in place: same directory, new name.
                        familyFile.MoveTo(familyFile.DirectoryName + "\" + tnnewname)
                    Catch ex As Exception
                        strError = strError + "failed on: " + familyFile.FullName
                        Continue For
                    End Try
                    str = str + "Renamed: " + tnnewnm + " to " + tnnewname + " : Directory " + familyFile.DirectoryName + rowSplit
                Else
                    str = str + "Preview: " + tnnewnm + " to " + tnnewname + " : Directory " + familyFile.DirectoryName + rowSplit
                End If

                arr(gg, 0) = tnnewnm
                arr(gg, 1) = tnnewname
            Else
                ' An unchanged name gives back its row, so the next file overwrites it.
                gg = gg - 1
            End If
        Next

        If strError <> "" Then
            Utils.errorLog(strError, "Failed file moves", True, False, 0, Nothing, Nothing)

        End If

        ' Trims the table to the gg + 1 rows actually filled; for example, 10 files with 3 changed
        ' names leave 3 rows.
        arr = Utils.resizeArray(arr, gg + 1)
        If preview Then
            If Utils.advancedErrorlogbox(arr, "File renaming preview", "Apply", ",", "Existing Name,New Name", False, 1, vbCrLf, True, "FILE NAMES CHANGE CASE", False, 0, False, Nothing, False, True, False, Nothing, False, False, False, Nothing, Nothing, Nothing, False, "", Nothing, False) = System.Windows.Forms.DialogResult.OK Then
                Return True
            Else
                Return False
            End If
        End If

        ' Nothing converts to False for a Boolean result, so a real rename run reports False.
        Return Nothing
    End Function

    ''' <summary>
    ''' Builds the new name in a fixed order: case change, prefix, text replacement, upper-casing up
    ''' to a separator, then the mm step. The case change is also applied to the shared prefixVal
    ''' field and to the replacement text, so the prefix keeps the chosen case for later files. With
    ''' Apply set, sVal is overwritten through ByRef.
    ''' </summary>
    Private Function chCase(ByRef sVal As String, cChange As Integer, Optional Apply As Boolean = False, Optional findString As String = "", Optional replWith As String = "") As Object

        Dim workVal As String = ""

        Select Case cChange
            Case 1
                workVal = sVal.ToUpper
                prefixVal = prefixVal.ToUpper
                replWith = replWith.ToUpper
            Case 2
                workVal = sVal.ToLower
                prefixVal = prefixVal.ToLower
                replWith = replWith.ToLower
            Case 3
                workVal = StrConv(sVal, VbStrConv.ProperCase)
                prefixVal = StrConv(prefixVal, VbStrConv.ProperCase)
                replWith = StrConv(replWith, VbStrConv.ProperCase)
            Case 4
                workVal = sVal
                prefixVal = prefixVal
                replWith = replWith
        End Select

        ' The prefix is added only when the name does not already start with it, so a second run
        ' does not add it twice.
        If addPrefix Then
            If InStr(workVal, prefixVal) <> 1 Then
                workVal = prefixVal + workVal
            End If
        End If

        Dim nval As String = workVal

        Dim sval2 As String = findString

        If cbRepText Then
            If Not String.IsNullOrWhiteSpace(findString) Then

                ' A leading ^ and a trailing $ are stripped only for the containment test below,
                ' which ignores case. Utils.repString still receives the text as typed, held in
                ' sval2.
                If findString(0) = "^" Then
                    findString = findString.Substring(1)
                End If

                If findString(findString.Length - 1) = "$" Then
                    findString = findString.Substring(0, findString.Length - 1)
                End If

                If InStr(UCase(nval), UCase(findString)) Then
                    workVal = Utils.repString(nval, sval2, replWith, False, True)
                End If
            End If
        End If

        ' Upper-cases everything before the tbSep-th separator. For example, with workVal
        ' "ab_cd-ef", tbSep 2 and tbsepChar "_-", findPos returns 5 and the result is "AB_CD-ef".
        ' A result of 0 leaves the name unchanged.
        If StartToUpper Then
            Dim r As Integer = findPos(workVal, tbSep, tbsepChar)
            Utils.writelog(r.ToString(), "", False, False, False, False, False, False)
            If r <> 0 Then
                workVal = Left(workVal, r).ToUpper + Right(workVal, Len(workVal) - r)
            End If
        End If

        If cbMM Then
            workVal = Utils.repString(workVal, "mm", "mm", False, True)
        End If

        If Apply = True Then sVal = workVal

        Return workVal

    End Function

    ''' <summary>
    ''' Scans str left to right and returns the zero-based index of the posCnt-th character that
    ''' matches any character of sepChar. If there are fewer matches, it returns the index of the
    ''' last match, and 0 when there is none, so a separator at index 0 looks the same as no
    ''' separator.
    ''' </summary>
    Public Function findPos(str As String, posCnt As Integer, Optional sepChar As String = "_-") As Integer

        Dim res As String() = str.Split({"_"c, "-"c})

        Dim lastPos As Integer

        Dim cnt As Integer = 0

        For r = 0 To Len(str) - 1

            For rr = 0 To Len(sepChar) - 1
                Dim sepChar1 As String
                sepChar1 = sepChar.Substring(rr, 1)
                If str.Substring(r, 1) = sepChar1 Then
                    cnt = cnt + 1
                    lastPos = r
                    If cnt = posCnt Then
                        Return lastPos
                    End If
                End If
            Next
        Next

        Return lastPos

    End Function

End Class
