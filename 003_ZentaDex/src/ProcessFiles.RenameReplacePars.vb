' Reads a control spreadsheet of parameter fixes and applies each row whose category matches the
' open family. A row can rename a parameter, replace it with a shared parameter, add it, update
' its value, group and instance/type state, or delete it, and every outcome is appended to
' errlogString. A catalog backup is taken once, on the first row that needs one. Parameters named
' by matching rows are collected so that, after the loop, the family's parameters can be sorted
' alphabetically, reordered with the sheet's rows first, or both. A shared helper builds text by
' putting a family type's parameter values in place of tags.
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB.Structure
Imports Autodesk.Revit.UI
Imports ZentaDex.Utils
Imports System.Linq
Imports DocumentFormat.OpenXml.Drawing
Imports System.Management
Imports Autodesk.Revit.UI.Selection
Imports DocumentFormat.OpenXml.Office2013.Excel
Imports ModifTools.DelegateCmd
Imports Autodesk.Revit.DB.Mechanical

Partial Public Class ProcessFiles

    '----------------------------------------------------------------------------------------

    Private Function renameReplacePars(doc As Autodesk.Revit.DB.Document, Optional sortPars As myParameterSort = myParameterSort.None, Optional resolveNames As System.Windows.Forms.CheckState = System.Windows.Forms.CheckState.Unchecked) As Boolean
        'replaceFamilyPar

        setSharedParameterFile(m_sharedFilePath)
        ' The control workbook path is cntrlDirectory joined to the workbook name that Utils gives
        ' for "fixpars".
        Dim controlfile As String = cntrlDirectory & Utils.excelFileName("fixpars")
        Dim startColumn As Long = 0
        Dim startRow As Long = 0
        Dim sheetHasHeader As Boolean = False
        Dim sheetlabelColumn As Integer = -1
        Dim sheetlabelRowContains As String = ""
        Dim sheetContains As Boolean = False
        ' Each row of the array is one fix. Column 0 is the action and column 1 the category.
        ' Columns 2 to 7 describe the old parameter and columns 8 to 13 the new one. Column 14,
        ' when the sheet has it, holds a value for getSetParValForAllTypes.
        Dim fixParArray(,) As String = ExcelRead(controlfile, startColumn, startRow, sheetHasHeader, sheetlabelColumn, sheetlabelRowContains, sheetContains, False, False, False, "Select Sheet")

        ' This flag makes backupCatalogFile run at most once per call, however many rows ask for a
        ' backup.
        Dim bakupDone As Boolean = False
        Dim i As Integer
        ' Collects, in sheet row order, the parameters named by matching rows; it later becomes
        ' the head of the reorder list.
        Dim parsToBesorted As New List(Of FamilyParameter)
        For i = fixParArray.GetLowerBound(0) To fixParArray.GetUpperBound(0)
            Dim ctgStr As String = fixParArray(i, 1)
            ' The category must equal column 1 exactly, with case counting, unless column 1 reads
            ' "all" or "multiplecategories" in any letter case.
            If doc.OwnerFamily.FamilyCategory.Name.Equals(ctgStr) Or ctgStr.ToLower = "all" Or ctgStr.ToLower = "multiplecategories" Then
                Dim doRenameReplace As String = fixParArray(i, 0)
                ' renameorReplace is 0 for no name change, 1 for rename and 2 for replace with a
                ' shared parameter. updateValues starts at 1, so "Update" and any unrecognised
                ' action still update values.
                Dim renameorReplace As Integer = 0
                Dim addWhereNeeded As Integer = 0
                Dim updateValues As Integer = 1
                Dim deleteParameter As Integer = 0

                ' Actions are matched as exact, case-sensitive strings; any other text, including
                ' an empty cell, falls to Case Else.
                Select Case doRenameReplace

                    Case "No Change"
                        renameorReplace = 0
                        updateValues = 0

                    Case "Update"

                    Case "Rename Only", "Rename"
                        renameorReplace = 1
                        updateValues = 0
                        If Not bakupDone Then backupCatalogFile(doc)
                        bakupDone = True

                    Case "Rename and Update"
                        renameorReplace = 1
                        updateValues = 1
                        If Not bakupDone Then backupCatalogFile(doc)
                        bakupDone = True

                    Case "Replace"
                        renameorReplace = 2
                        updateValues = 0
                        If Not bakupDone Then backupCatalogFile(doc)
                        bakupDone = True

                    Case "Add"
                        addWhereNeeded = 1

                    Case "Rename and Add"
                        renameorReplace = 1
                        addWhereNeeded = 1
                        If Not bakupDone Then backupCatalogFile(doc)
                        bakupDone = True

                    Case "Replace and Add"
                        renameorReplace = 2
                        addWhereNeeded = 1
                        If Not bakupDone Then backupCatalogFile(doc)
                        bakupDone = True

                    Case "Delete"
                        updateValues = 0
                        deleteParameter = 1
                        If Not bakupDone Then backupCatalogFile(doc)
                        bakupDone = True

                    ' An unrecognised action keeps updateValues = 1. It takes a backup only when a
                    ' sort was requested, because the reorder step will change the family.
                    Case Else
                        If Not sortPars = myParameterSort.None Then
                            If Not bakupDone Then backupCatalogFile(doc)
                            bakupDone = True
                        End If


                End Select

                Dim oldField As String = fixParArray(i, 2)
                Dim oldChoices As String = fixParArray(i, 3)
                Dim oldValue As String = fixParArray(i, 4)
                Dim oldTypeString As String = fixParArray(i, 5)
                ' groupSplit keeps the text before the first colon, so "Dimensions:Length" becomes
                ' "Dimensions".
                Dim oldGroup As String = groupSplit(fixParArray(i, 6))
                Dim oldIsInstance As Boolean = stringToBoolean(fixParArray(i, 7))
                Dim newField As String = fixParArray(i, 8)
                Dim newChoices As String = fixParArray(i, 9)
                Dim newTypeString As String = fixParArray(i, 10)
                ' The old value column is what AddFamilyParameterForge receives as the type of a
                ' new project parameter.
                Dim newNewtype As String = oldValue
                Dim newGroup As String = groupSplit(fixParArray(i, 11))
                Dim newisInstance As Boolean = stringToBoolean(fixParArray(i, 12))

                Dim newFormula As String = fixParArray(i, 13)
                Dim newSharedPar As String = "NA"
                ' Column 14 is read only when the sheet is that wide. Otherwise the "NA" default
                ' keeps the shared-value update at the value step from running.
                If fixParArray.GetUpperBound(1) >= 14 Then
                    newSharedPar = fixParArray(i, 14)
                End If


                ' A rename or replace needs both names. On success, oldField takes the new name,
                ' so every later step looks the parameter up under that name.
                If oldField.Length > 0 And newField.Length > 0 And Not renameorReplace = "0" Then
                    If renameorReplace = "1" Then
                        Dim isBuiltParameter As Boolean = False
                        Dim renamepar As Boolean = renameFamilyParameter(oldField, newField, Nothing, Nothing, isBuiltParameter)
                        If Not renamepar Then
                            ' A failed rename of a built-in parameter is not logged. A failed
                            ' rename skips the rest of the row unless the action also adds.
                            If Not isBuiltParameter Then errlogString &= errFiller & "Unable to rename family parameter " & oldField & " to " & newField & Chr(13) & Chr(10)
                            If Not addWhereNeeded = 1 Then Continue For
                        Else
                            errlogString &= errFiller & "Renamed family parameter from: " & oldField & ", to: " & newField & Chr(13) & Chr(10)
                            oldField = newField
                        End If
                    ElseIf renameorReplace = "2" Then
                        ' The new group is passed along so the shared parameter lands in it. As
                        ' with rename, a failure skips the row unless the action also adds.
                        Dim replacepar As Boolean = replaceWithSharedParameter(oldField, newField, newGroup)
                        If Not replacepar Then
                            errlogString &= errFiller & "Unable to replace family parameter with shared parameter: " & oldField & " to " & newField & Chr(13) & Chr(10)
                            If Not addWhereNeeded = 1 Then Continue For
                        Else
                            errlogString &= errFiller & "replaced family parameter with shared parameter: " & oldField & ", to: " & newField & Chr(13) & Chr(10)
                            oldField = newField
                        End If
                    End If
                End If
                ' With no new name, the old name, group, type and instance flag are used, so an
                ' "Add" row that fills only the old columns adds that parameter.
                If addWhereNeeded = 1 Then
                    'add parameter IN CASE OF RENAME
                    If newField.Length = 0 Then
                        newField = oldField
                        newGroup = oldGroup
                        newTypeString = oldTypeString
                        newisInstance = oldIsInstance
                    End If

                    ' Existence is checked in MYactiveFam.famDoc. A parameter that already exists
                    ' is only logged, never re-added.
                    If Not Utils.chkFamilyParameterExists(newField, MYactiveFam.famDoc.FamilyManager.Parameters, Nothing, Nothing, Nothing) Then
                        ' Type text "Project Parameter" adds a plain family parameter, except on a
                        ' replace row. Every other case adds a shared parameter by name from the
                        ' file set at the top of the function.
                        If newTypeString = "Project Parameter" And Not renameorReplace = 2 Then
                            If Not AddFamilyParameterForge(newField, newGroup, newNewtype, newisInstance, newFormula) Then
                                errlogString &= errFiller & "Unable to add Project Parameter " & newField & Chr(13) & Chr(10)
                            Else
                                errlogString &= errFiller & "added Project Parameter: " & newField & ", type: " & newNewtype & ", to group: " & newGroup & Chr(13) & Chr(10)
                            End If
                        Else
                            If Not AddSharedParameterForge(newField, newGroup, newisInstance, Nothing) Then
                                errlogString &= errFiller & "Unable to add Shared Parameter " & newField & Chr(13) & Chr(10)
                            End If
                        End If
                    Else
                        errlogString &= errFiller & "parameter: " & newField & " already exists." & Chr(13) & Chr(10)
                    End If
                End If
                If updateValues = 1 Then
                    ' In VB, And binds tighter than Or. The test is therefore: a formula is given,
                    ' or column 14 is non-blank and is neither "NA" nor "No Change".
                    If Not String.IsNullOrWhiteSpace(newFormula) Or Not String.IsNullOrWhiteSpace(newSharedPar) And Not newSharedPar = "NA" And Not newSharedPar = "No Change" Then
                        If newField.Length = 0 Then
                            getSetParValForAllTypes(fdoc_shared, fdoc_shared.FamilyManager.Parameters, oldField, newFormula, newSharedPar)
                        Else
                            getSetParValForAllTypes(fdoc_shared, fdoc_shared.FamilyManager.Parameters, newField, newFormula, newSharedPar)
                        End If
                    End If


                    ' A blank group or "Automatic" leaves the group alone. oldField already
                    ' carries the new name after a successful rename or replace.
                    If Not String.IsNullOrWhiteSpace(newGroup) AndAlso Not newGroup.Equals("Automatic") Then
                        changeParameterGroup(oldField, newGroup, False)
                    End If


                    ' Column 7 states the wanted instance/type state. The parameter is switched
                    ' only when it differs from that state.
                    Dim pr As FamilyParameter = getFamilyParameter(oldField, fdoc_shared.FamilyManager.Parameters, False)
                    If pr IsNot Nothing Then
                        If Not oldIsInstance.Equals(pr.IsInstance) Then
                            If oldIsInstance Then
                                fdoc_shared.FamilyManager.MakeInstance(pr)
                                errlogString &= errFiller & "parameter changed from Type to Instance: " & newField & Chr(13) & Chr(10)
                            Else
                                fdoc_shared.FamilyManager.MakeType(pr)
                                errlogString &= errFiller & "parameter changed from Instance to Type: " & newField & Chr(13) & Chr(10)
                            End If
                        End If
                    End If
                End If

                If Not deleteParameter = 0 Then

                    Dim prdel As FamilyParameter = getFamilyParameter(oldField, fdoc_shared.FamilyManager.Parameters, False)
                    If prdel IsNot Nothing Then
                        Dim fdelInt As InternalDefinition = TryCast(prdel.Definition, InternalDefinition)
                        If fdelInt IsNot Nothing Then
                            ' A built-in parameter (BuiltInParameter other than INVALID) is not
                            ' removed. The GoTo jumps past the removal but still runs the sort and
                            ' resolve steps for this row.
                            If Not fdelInt.BuiltInParameter.Equals(BuiltInParameter.INVALID) Then
                                errlogString &= errFiller & "Builtin Parameter cannot be deleted: " & oldField & Chr(13) & Chr(10)
                                GoTo skipDelete
                            End If
                        End If
                        ' A failed removal is caught and logged, and the loop goes on to the next
                        ' row.
                        Try
                            fdoc_shared.FamilyManager.RemoveParameter(prdel)
                            errlogString &= errFiller & "Parameter deleted: " & oldField & Chr(13) & Chr(10)
                        Catch ex As Exception
                            errlogString &= errFiller & "Parameter DELETION FAILED: " & oldField & " - " & ex.Message & Chr(13) & Chr(10)
                        End Try
                    End If
                End If
skipDelete:
                ' Each matching row adds its parameter, looked up by its current name, unless it
                ' is already listed.
                If Not sortPars = myParameterSort.None Then
                    Dim sortPar As FamilyParameter = getFamilyParameter(oldField, fdoc_shared.FamilyManager.Parameters, False)
                    If sortPar IsNot Nothing AndAlso Not parsToBesorted.myContains(sortPar) Then
                        parsToBesorted.Add(sortPar)
                    End If
                End If

                ' When resolveNames is checked, changeParameterGroup is called with an empty group
                ' for the row's parameter.
                If resolveNames = System.Windows.Forms.CheckState.Checked Then
                    changeParameterGroup(oldField, "", False)
                    Debug.Print(oldField & " : " & MYactiveApp.app.SharedParametersFilename)
                End If
            End If

        Next

        ' Sorting runs once, after every row has been applied.
        If Not sortPars.Equals(myParameterSort.None) Then
            'order the parameters here
            Dim orglist As List(Of FamilyParameter) = doc.FamilyManager.GetParameters()
            ' This list is read before any sort. Under "Both", it is read again after the
            ' alphabetical sort, so the parameters missing from the sheet keep that order.
            Dim parOrderLog As String = "Existing Parameter Order" & vbCrLf & showParOrder(orglist)

            ' Under Ascending or Both, an alphabetical sort is applied first. orglist is read
            ' again so the later reorder starts from that order.
            If sortPars.Equals(myParameterSort.Ascending) Or sortPars.Equals(myParameterSort.Both) Then
                doc.FamilyManager.SortParameters(ParametersOrder.Ascending)
                orglist = doc.FamilyManager.GetParameters()
                errlogString &= errFiller & "Parameters Ordered Alphabetically" & Chr(13) & Chr(10)
            End If
            If sortPars.Equals(myParameterSort.ByList) OrElse sortPars.Equals(myParameterSort.Both) Then


                ' The sheet's parameters come first in row order, then the rest in orglist order.
                ' For example, sheet rows C, A and a family holding A, B, C, D give C, A, B, D.
                For Each prkey As FamilyParameter In orglist
                    If Not parsToBesorted.myContains(prkey) Then
                        parsToBesorted.Add(prkey)
                    End If
                Next
                ' Revit's ReorderParameters expects a list holding all of the family's parameters,
                ' which is why the unlisted ones were appended.
                doc.FamilyManager.ReorderParameters(parsToBesorted)
                parOrderLog &= "New Parameter Order" & vbCrLf & showParOrder(doc.FamilyManager.GetParameters())
                errlogString &= errFiller & "Parameters Ordered" & Chr(13) & Chr(10) & parOrderLog
            End If
        End If

    End Function


    ''' <summary>
    ''' Produces one line per parameter in the form "group - name", using the name of the
    ''' ParameterGroup enum value.
    ''' </summary>
    Private Function showParOrder(fpl As List(Of FamilyParameter)) As String
        Dim parlist As New List(Of String)
        For Each fp As FamilyParameter In fpl
            parlist.Add(fp.Definition.ParameterGroup.ToString & " - " & fp.Definition.Name)
        Next
        Dim outstring As String = ""
        For Each var As String In parlist
            outstring &= var & vbCrLf
        Next
        Return outstring
    End Function

    ''' <summary>
    ''' Returns the text before the first colon, or the whole string when it has no colon;
    ''' "Data:Extra" gives "Data".
    ''' </summary>
    Private Function groupSplit(str As String) As String
        If str.Contains(":") Then
            Dim gr() As String = str.Split(":")
            Return gr(0)
        Else
            Return str
        End If
    End Function

    ''' <summary>
    ''' Builds text from a template by putting the value of a family parameter, for type ft, in
    ''' place of each tag. A blank template returns "" when canbeblank is set, and otherwise the
    ''' type's name.
    ''' </summary>
    Public Shared Function generateParameterisedValue(fm As FamilyManager, ft As FamilyType, pars As String,
              Optional canbeblank As Boolean = False) As String

        If String.IsNullOrWhiteSpace(pars) Then
            If canbeblank Then
                Return ""
            Else
                Return ft.Name
            End If
        End If
        ' Slot n holds the name of the nth tag and the literal text that follows it. Only slots 0
        ' to 6 are read when the output is built.
        Dim sourceArray(10) As String
        Dim destArray(10) As String


        Dim tagstart As String = "<"
        Dim tagend As String = ">"
        Dim i As Integer

        ' Without "<", double quotes alternate as opening and closing tags, so "Width"x"Height"
        ' becomes <Width>x<Height>.
        If Not pars.Contains("<") Then
            Dim instring As Boolean = True
            Dim outpars As String = ""
            For i = 0 To pars.Length - 1
                If pars(i) = """"c Then
                    If instring Then
                        outpars = outpars & "<"
                        instring = False
                    Else
                        outpars = outpars & ">"
                        instring = True
                    End If
                Else
                    outpars = outpars & pars(i)
                End If
            Next
            pars = outpars
        End If
        Dim wordStartPos As Integer = pars.IndexOf(tagstart)
        Dim found As Integer = 0
        ' A template with no tag is returned as it stands. Any text before the first tag is kept
        ' as the output's start.
        If wordStartPos = -1 Then Return pars
        Dim beginstring As String = pars.Substring(0, wordStartPos)

        ' Setting i to tagEndPos - 1 makes the next search begin at the tag's end. Tracing
        ' <W>x<H>: the first pass stores W with "x" and sets i to 1. The second pass stores H with
        ' "" and jumps to finishedCheck.
        For i = 0 To pars.Length
            Dim tagStartPos As Integer = pars.IndexOf(tagstart, i)
            If tagStartPos = -1 Then
                Exit For
            End If
            Dim tagEndPos As Integer = pars.IndexOf(tagend, tagStartPos + 1)
            If tagEndPos = -1 Then Exit For
            sourceArray(found) = pars.Substring(tagStartPos + 1, tagEndPos - tagStartPos - 1).Trim()
            Dim tagStartPos2 As Integer = pars.IndexOf(tagstart, tagEndPos + 1)
            ' Adjacent tags such as <A><B> leave the first tag's following text empty. That
            ' Nothing adds nothing when it is concatenated.
            If tagStartPos2 > 0 Then
                If tagStartPos2 - 1 = tagEndPos Then
                    i = tagEndPos - 1
                Else
                    destArray(found) = pars.Substring(tagEndPos + 1, tagStartPos2 - tagEndPos - 1)
                    i = tagEndPos - 1
                End If
            Else
                destArray(found) = pars.Substring(tagEndPos + 1)
                ' After the last tag, the trailing text is stored and scanning stops. A "<" with
                ' no closing ">" ends the scan without recording that tag.
                GoTo finishedCheck
            End If
            found += 1
        Next
finishedCheck:
        Dim outparvalue As String = beginstring
        ' Empty slots add nothing. A tag named "None" drops both its value and the text that
        ' follows it.
        For i = 0 To 6
            If sourceArray(i) Is Nothing Then
                'done
            ElseIf sourceArray(i) = "None" Then
            Else
                Dim tagPar As FamilyParameter = getFamilyParameter(sourceArray(i), fm.Parameters, False)
                If tagPar Is Nothing Then
                    ' A tag that names no parameter of the family is kept as written.
                    outparvalue = outparvalue & tagstart & sourceArray(i) & tagend & destArray(i)
                Else
                    ' The value is read from type ft and followed by the literal text stored after
                    ' the tag.
                    outparvalue = outparvalue & getFamilyTypeParameterValue(ft, tagPar, False) & destArray(i)
                End If
            End If
        Next
        Return outparvalue

    End Function

    '----------------------------------------------------------------------------------------
End Class
