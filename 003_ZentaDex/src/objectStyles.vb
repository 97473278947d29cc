' Imports and exports Revit category object styles through a spreadsheet: line color, projection
' and cut line weights, material and projection line pattern. Execute prepares the document
' helpers, runs a license check and calls main. main reopens a dialog until it is closed with
' anything but OK, and acts on the button that closed it. exportCats writes one row per category
' and subcategory to the shared outFile path. updateCats reads that path back, compares each row
' with the document and, by its add, update and delete flags, creates, changes, deletes or only
' reports; both rely on the shared column positions delColIndex and linePatColIndex.
Imports System.Collections.Generic
Imports System.Drawing.Graphics
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Events
Imports Autodesk.Revit.UI.Selection


Imports System.Collections
Imports System.Security.Cryptography.X509Certificates
Imports Autodesk.Revit.DB.Architecture

<Transaction(TransactionMode.Manual), Journaling(JournalingMode.NoCommandData)>
Public Class objectStyles
    Implements IExternalCommand

    ''' <summary>
    ''' The command's own work is all in main; the local app and doc are not used further here.
    ''' </summary>
    Public Function Execute(ByVal commandData As Autodesk.Revit.UI.ExternalCommandData, ByRef message As String, ByVal elements As Autodesk.Revit.DB.ElementSet) As Autodesk.Revit.UI.Result Implements Autodesk.Revit.UI.IExternalCommand.Execute
        Dim app As Application = commandData.Application.Application

        Dim doc As Document = commandData.Application.ActiveUIDocument.Document
        mdoc = commandData.Application.ActiveUIDocument

        myDocInit(commandData)
        timedLicenseCheck.regularCheckLicense()
        transStop(True)
        main()
        transStop(True)

        ' Nothing converts to the zero value of the Result enum.
        Return Nothing
    End Function
    Public Shared Sub main()
        Dim fb As New ImpExpMatWallLineForm("objectstyles")
        fb.Text = "Import Export Object Styles"
        ' Each OK runs one export or import and shows the dialog again, so several runs can happen
        ' in one command.
        Do While System.Windows.Forms.DialogResult.OK = fb.ShowDialog
            ' The indices are reset on every pass because updateCats swaps them or sets
            ' linePatColIndex to -1 for the file it reads. The values 9 and 8 match the header
            ' order written by exportCats.
            delColIndex = 9 'effects updates as well
            linePatColIndex = 8
            outFile = fb.tbFile.Text
            ' The button that closed the dialog is still the form's active control, so its name
            ' tells which action was chosen.
            If fb.ActiveControl.Name = "cmdExport" Then
                exportCats()
            ElseIf fb.ActiveControl.Name = fb.cmdAddUpd.Name Then
                ' localDoc is omitted, so updateCats falls back to MYactiveDoc.doc.
                updateCats(, fb.cbAdd.Checked, fb.cbUpd.Checked, fb.cbDelete.Checked)
            End If
        Loop
    End Sub

    Public Shared slist As New SortedList

    ''' <summary>
    ''' Default target path; main overwrites it with the form's file box before each action, and
    ''' both exportCats and updateCats read it.
    ''' </summary>
    Public Shared outFile As String = Command.arSaveTo & excelFileName("objectStyles")

    Public Shared mdoc As UIDocument
    Public Shared app As Application
    Public Shared commandData As ExternalCommandData


    ''' <summary>
    ''' Column positions shared by export and import. These defaults differ from the values main
    ''' sets, and updateCats may change them while detecting the file layout.
    ''' </summary>
    Public Shared delColIndex As Integer = 8
    Public Shared linePatColIndex As Integer = 9
    ''' <summary>
    ''' Reads the spreadsheet at outFile, matches each row to categories by parent and subcategory
    ''' name, and builds a log string. In the log, "{" separates fields and "}" ends a record. All
    ''' changes happen in one transaction that is committed or rolled back only after the user sees
    ''' the log.
    ''' </summary>
    Public Shared Function updateCats(Optional ByVal localDoc As Document = Nothing, Optional ByVal add As Boolean = False, Optional ByVal update As Boolean = False, Optional ByVal delete As Boolean = False)
        'happens inside a transaction created here and escapable
        'column headdings are strict on purpose to ensure imports are from exports
        If localDoc Is Nothing Then localDoc = MYactiveDoc.doc
        ' The given document is also stored in MYactiveDoc.doc and stays there after the call.
        MYactiveDoc.doc = localDoc
        ' Row 0 holds the headers. Later rows hold category, subcategory, red, green, blue,
        ' projection weight, cut weight, material, then line pattern and delete flag in either
        ' order.
        Dim d As String(,) = ExcelRead(outFile)
        Dim log As String = "" ' to store report
        isTransActive()
        transStop(True, False)
        Dim cat As Category
        'ideally line pattern should be the last column

        Dim trn As New Transaction(localDoc, "Category Updates")
        trn.Start()

        Dim pBar = Utils.progressBar(d.GetUpperBound(0), "Importing Category Information")

        ' Layout detection, for example: with delColIndex 9 and linePatColIndex 8, a file whose
        ' column 8 header is "Delete" gets the two indices swapped, giving 8 and 9.
        If d.GetUpperBound(1) >= delColIndex Then
            If d(0, delColIndex) <> "Delete" AndAlso d(0, linePatColIndex) = "Delete" Then 'columns have switched
                Dim tmpIndex As Integer = delColIndex
                delColIndex = linePatColIndex
                linePatColIndex = tmpIndex
            End If

        Else
            ' The file is too narrow to hold both columns, for example columns 0 to 8 with
            ' delColIndex 9. The last column is then read as the delete flag (8), and -1 marks
            ' that there is no line pattern column.
            delColIndex = linePatColIndex
            linePatColIndex = -1
        End If

        ' Starts at 1 to skip the header row.
        For r As Integer = 1 To d.GetUpperBound(0)
            pBar.pBar.PerformStep()

            pBar.label.Text = d(r, 0) & "|" & d(r, 1).TrimEnd("|")
            ' Lets the progress window repaint and lets Abort be set while the loop runs.
            Windows.Forms.Application.DoEvents()
            cat = Nothing

            ' Several categories can share the same names, so every match is handled.
            Dim cats = getMultiCats(d(r, 0), d(r, 1))
            Dim rer As String = ""
            ' For example "Walls" and "Common Edges" give "Walls|Common Edges"; a top-level row
            ' with an empty subcategory gives "Walls".
            Dim catNme As String = (d(r, 0) & "|" & d(r, 1)).TrimEnd("|")
            If catNme.Equals("Stairs|Supports") Then 'This caused crashes. made some assumption
                rer &= catNme & "{Error{" & catNme & "{Revit bug. Stairs|Supports not handled properly}"
                log &= rer
            ElseIf cats Is Nothing OrElse cats.Count = 0 Then
                ' Missing categories are created only as subcategories of an existing parent, and
                ' only when adding is enabled.
                If add Then
                    ' A row already flagged "1" for deletion is not created.
                    If d(r, delColIndex) <> "1" Then
                        'create parent if not existing
                        Dim parCat As Category
                        ' The name indexer throws when no category has that name, so the slower
                        ' search is tried instead.
                        Try
                            parCat = localDoc.Settings.Categories(d(r, 0))
                        Catch ex As Exception
                            parCat = getCatslow(d(r, 0), d(r, 1))
                        End Try
                        If parCat Is Nothing Then
                            log &= catNme & "{FAILED SubCategory creation. Main category not found{" & d(r, 0) & "}"

                        Else
                            Try
                                ' If creation throws, the row is logged as failed and skipped
                                ' before any style is applied.
                                cat = localDoc.Settings.Categories.NewSubcategory(parCat, d(r, 1))
                                cats.Add(cat) ' just in case there is a coneftc duplicate, shouldn't be
                                rer &= "Created{" & d(r, 0) & "{" & d(r, 1) & "}"
                            Catch ex1 As Exception
                                log &= "{FAILED SubCategory creation{" & d(r, 0) & "{" & d(r, 1) & "}"
                                Continue For
                            End Try
                            ' A new subcategory takes all style columns from the row without a
                            ' difference check.
                            assRGB(localDoc, cat, d(r, 2), d(r, 3), d(r, 4))
                            assLineWeights(localDoc, cat, d(r, 5), d(r, 6))
                            Dim matStr As String = d(r, 7)
                            ' "none", "nothing" (any case) or an empty cell leave the material
                            ' unset.
                            If Not (matStr.ToLower.Equals("none") Or
                                    matStr.ToLower.Equals("nothing") Or
                                    matStr.Equals("")) Then
                                cat.Material = getsetMat(d(r, 7), localDoc)

                            End If
                            log &= rer
                        End If
                    End If
                End If
            Else
                For Each cat In cats
                    ' Deletion needs both the row flag "1" and the delete option. Exported rows
                    ' carry "-1" or "0", so the user must mark rows explicitly.
                    If (d(r, delColIndex) = "1") And delete Then 'Delete
                        Try
                            Dim s As String = "Deleted{" & catNme & "}"
                            ' A non-null result of Document.Delete is taken as success.
                            If localDoc.Delete(cat.Id) IsNot Nothing Then
                                rer &= s
                            Else
                                rer &= "FAILED Delete{" & catNme & "}"
                            End If
                        Catch ex As Exception
                            rer &= "FAILED Delete{" & catNme & "}"
                        End Try

                    Else 'Update
                        ' Differences are found first and then either applied or only reported,
                        ' depending on update.
                        Dim colorDiff As Boolean = False
                        Dim projWDiff As Boolean = False
                        Dim cutWDiff As Boolean = False
                        Dim matDiff As Boolean = False
                        Dim lpDiff As Boolean = False
                        ' Color is compared only when the category has a valid color, so an
                        ' invalid one never counts as different.
                        If cat.LineColor.IsValid Then
                            If d(r, 2) <> cat.LineColor.Red.ToString Then colorDiff = True
                            If d(r, 3) <> cat.LineColor.Green.ToString Then colorDiff = True
                            If d(r, 4) <> cat.LineColor.Blue.ToString Then colorDiff = True
                        End If

                        ' Weights are compared as text, so a cell "1" matches weight 1 but "01"
                        ' counts as different.
                        If d(r, 5) <> cat.GetLineWeight(GraphicsStyleType.Projection).Value.ToString Then projWDiff = True
                        ' Categories without a cut weight are never reported as differing in cut
                        ' weight.
                        If cat.GetLineWeight(GraphicsStyleType.Cut).HasValue Then If d(r, 6) <> cat.GetLineWeight(GraphicsStyleType.Cut).Value.ToString Then cutWDiff = True

                        If cat.Material IsNot Nothing Then
                            If d(r, 7) <> cat.Material.Name Then matDiff = True
                        Else
                            ' With no current material, any non-blank cell counts as a difference.
                            If Not String.IsNullOrWhiteSpace(d(r, 7)) Then matDiff = True
                        End If
                        ' Skipped when the file has no line pattern column.
                        If linePatColIndex <> -1 Then

                            Dim lpID As ElementId = Nothing
                            ' The lookup can return an element, or only an id through lpID, or
                            ' neither. All three cases are compared below.
                            Dim lp As LinePatternElement = getLinePatternElementByName(d(r, linePatColIndex), localDoc, lpID)
                            If lp IsNot Nothing Then
                                If lp.Id.IntegerValue <> cat.GetLinePatternId(GraphicsStyleType.Projection).IntegerValue Then
                                    lpDiff = True
                                End If

                            ElseIf lpID IsNot Nothing Then
                                If cat.GetLinePatternId(GraphicsStyleType.Projection).IntegerValue <> lpID.IntegerValue Then lpDiff = True
                            Else
                                ' An unknown or blank pattern name means "no pattern", so any
                                ' assigned pattern counts as a difference.
                                If cat.GetLinePatternId(GraphicsStyleType.Projection) <> ElementId.InvalidElementId Then lpDiff = True ' no need for negative exceptionhandling , updates for all diff values
                            End If
                        End If
                        If update Then
                            If colorDiff Then
                                assRGB(localDoc, cat, d(r, 2), d(r, 3), d(r, 4))
                                rer &= "-- Color Updated{(" & d(r, 2) & "," & d(r, 3) & "," & d(r, 4) & ")}"
                            End If

                            If projWDiff Then
                                Try
                                    cat.SetLineWeight(d(r, 5), GraphicsStyleType.Projection)
                                    rer &= "-- Projection Weight Updated{" & d(r, 5) & "}"
                                Catch ex As Exception
                                    rer &= "-- FAILED Setting Projection Weight to{" & d(r, 5) & "}"
                                End Try
                            End If
                            ' The log reports the cut weight as updated even when the category has
                            ' no cut weight and nothing is set.
                            If cutWDiff Then
                                If cat.GetLineWeight(GraphicsStyleType.Cut).HasValue Then
                                    cat.SetLineWeight(d(r, 6), GraphicsStyleType.Cut)
                                End If
                                rer &= "-- Cut Weight Updated{" & d(r, 6) & "}"
                            End If
                            If matDiff Then
                                ' A blank cell clears the material; otherwise the name must
                                ' resolve to an id or the change is logged as failed.
                                If Not String.IsNullOrWhiteSpace(d(r, 7)) Then
                                    Dim matID As ElementId = setMatIDbyName(d(r, 7))
                                    If matID IsNot Nothing Then
                                        Try
                                            cat.Material = localDoc.GetElement(matID)

                                            rer &= "-- Material Updated{" & d(r, 7) & "}"
                                        Catch ex As Exception
                                            rer &= "-- " & ex.Message & "}"
                                        End Try
                                    Else
                                        rer &= "-- FAILED Setting Material to{" & d(r, 7) & "}"
                                    End If
                                Else ' set to nothing
                                    Try
                                        cat.Material = Nothing
                                        rer &= "-- Material Set to nothing}"
                                    Catch ex As Exception
                                        rer &= "-- FAILED Setting Material to nothing}"
                                    End Try
                                End If
                            End If
                            If lpDiff Then
                                ' A blank cell clears the pattern by assigning InvalidElementId.
                                If Not String.IsNullOrWhiteSpace(d(r, linePatColIndex)) Then
                                    Dim lpID As ElementId = Nothing
                                    Dim lp As LinePatternElement = getLinePatternElementByName(d(r, linePatColIndex), localDoc, lpID)
                                    If lp IsNot Nothing Then
                                        Try
                                            cat.SetLinePatternId(lp.Id, GraphicsStyleType.Projection)
                                            rer &= "-- Line Pattern Updated{" & d(r, linePatColIndex) & "}"
                                        Catch ex As Exception
                                            rer &= "-- " & ex.Message & "}"
                                        End Try
                                    Else
                                        If lpID IsNot Nothing Then
                                            Try
                                                cat.SetLinePatternId(lpID, GraphicsStyleType.Projection)
                                                rer &= "-- Line Pattern Updated{" & d(r, linePatColIndex) & "}"
                                            Catch ex As Exception
                                                rer &= "-- " & ex.Message & "}"

                                            End Try
                                        Else
                                            rer &= "-- FAILED Setting Line Pattern to{" & d(r, linePatColIndex) & "}"
                                        End If
                                    End If
                                Else ' set to nothing
                                    Try
                                        cat.SetLinePatternId(ElementId.InvalidElementId, GraphicsStyleType.Projection)
                                        rer &= "-- Line Pattern Set to nothing}"
                                    Catch ex As Exception
                                        rer &= "-- FAILED Setting Line Pattern to nothing}"
                                    End Try


                                End If


                            End If
                        Else
                            If colorDiff Then rer &= " -- Color differs}"
                            If projWDiff Then rer &= "-- Project weight differs}"
                            If cutWDiff Then rer &= "-- Cut weight differs}"
                            If matDiff Then rer &= "-- Material differs}"
                            If lpDiff Then rer &= "-- Line pattern differs}"
                        End If

                    End If
                Next
                ' The record header is added only when something happened to this row, so
                ' unchanged categories stay out of the log.
                If Not String.IsNullOrWhiteSpace(rer) Then log &= "Category " & catNme & "}" & rer
                Windows.Forms.Application.DoEvents()
                ' Abort is checked only after rows whose category exists. It rolls back every
                ' change so far and returns without showing the log.
                If Abort Then
                    pBar.Close()
                    trn.RollBack()
                    Abort = False
                    Exit Function
                End If
            End If

        Next
        pBar.Close()
        Dim button = "OK"

        ' And binds tighter than Or here, so the button reads "Apply" whenever add or update is
        ' set, or when delete is set and the log is not blank.
        If add Or update Or delete And Not String.IsNullOrWhiteSpace(log) Then button = "Apply"

        ' OK commits the whole transaction and refreshes the view; any other result goes to the
        ' cancel branch.
        If DialogResult.OK = advancedErrorlogbox(log, "Category Log", button, "{", "}", "Category{{{", False, "IMPORT EXPORT OBJECT STYLES", False, 1, 0, 0, "Categories are up to date", False, True, , True, True, True, "", False, True, , False, Nothing, False) Then
            trn.Commit()
            reopenview(setActiveView())
            MYactiveUIDoc.uidoc.RefreshActiveView()
        Else
            If add Or update Or delete And Not String.IsNullOrWhiteSpace(log) Then
                ' Answering No to the cancel question still commits the changes.
                If MsgBox("Really cancel changes?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then

                    trn.RollBack()

                Else
                    trn.Commit()
                End If

            Else
                trn.RollBack()
            End If
        End If


    End Function

    ''' <summary>
    ''' Collects every category and subcategory and writes one row each to outFile, with a fixed
    ''' header row that updateCats expects on import. Returns False when the file may not be
    ''' overwritten, and Nothing otherwise.
    ''' </summary>
    Public Shared Function exportCats(Optional returnVals As Boolean = False, Optional returnPars As Boolean = False, Optional ByVal localDoc As Document = Nothing, Optional externalCall As Boolean = False)
        If localDoc Is Nothing Then localDoc = MYactiveDoc.doc

        Dim s As Settings
        s = localDoc.Settings

        If Not fileOverwrite(outFile) Then Return False


        Dim cat As Category

        ' The sorted keys put each parent just before its subcategories. For example "Walls" sorts
        ' before "Walls,Common Edges".
        Dim cats As New SortedList(Of String, Category)

        For Each cat In s.Categories

            Dim name = cat.Name
            If name.Contains("tairs") Then
                Debug.Print(name)
            End If
            ' Keys use "Parent,Name" so that subcategories with the same name under different
            ' parents stay apart.
            If cat.Parent IsNot Nothing Then name = cat.Parent.Name & "," & name

            Try
                ' A repeated name gets "{" and its id appended, so both categories are exported.
                If cats.ContainsKey(name) Then
                    cats.Add(name & "{" & cat.Id.ToString, cat)
                Else
                    cats.Add(name, cat)
                End If


            Catch ex As Exception
                ' If the suffixed key also exists, Add throws and the category is skipped.
                Continue For ' duplicate of some sort, will duplicate only seems to be the subcategories
            End Try

            If cat.SubCategories.Size = 0 Then

            Else

                ' Subcategories are added under their parent's key prefix, with the same id suffix
                ' for repeats.
                For Each subCat As Category In cat.SubCategories

                    If cats.ContainsKey(cat.Name & "," & subCat.Name) Then
                        cats.Add(cat.Name & "," & subCat.Name & "{" & subCat.Id.ToString, subCat)
                    Else
                        cats.Add(cat.Name & "," & subCat.Name, subCat)
                    End If
                Next

            End If

        Next


        ' One row per collected category. The header is not part of d and is passed separately to
        ' ExcelWrite.
        Dim RowM = cats.Count - 1
        ' Twelve columns are allocated; only 0 to 9 are filled below.
        Dim d(RowM, 11) As String

        initArray(d)
        Dim pBar = Utils.progressBar(d.GetUpperBound(0), "Exporting Category Information")


        ' Values(i) follows key order, so the rows come out sorted.
        For i As Integer = 0 To RowM
            pBar.pBar.PerformStep()
            cat = cats.Values(i)
            If cat.Parent IsNot Nothing Then
                d(i, 0) = cat.Parent.Name
                d(i, 1) = cat.Name
            Else
                d(i, 0) = cat.Name
            End If

            pBar.label.Text = d(i, 0) & "|" & d(i, 1).TrimEnd("|")
            ' A property that throws leaves its cells as initArray set them, and the export
            ' continues.
            Try
                d(i, 2) = cat.LineColor.Red.ToString
                d(i, 3) = cat.LineColor.Green.ToString
                d(i, 4) = cat.LineColor.Blue.ToString
            Catch ex As Exception

            End Try
            Try
                ' Projection and cut weights share one Try, so a failure reading projection also
                ' skips the cut weight.
                d(i, 5) = cat.GetLineWeight(GraphicsStyleType.Projection).Value.ToString
                If cat.GetLineWeight(GraphicsStyleType.Cut).HasValue Then
                    d(i, 6) = cat.GetLineWeight(GraphicsStyleType.Cut).Value.ToString
                End If
            Catch ex As Exception

            End Try

            Try
                If cat.Material IsNot Nothing Then d(i, 7) = cat.Material.Name
            Catch ex As Exception

            End Try
            ' Negative ids are written as "-1" and others as "0"; import deletes only rows set to
            ' "1".
            If cat.Id.IntegerValue < 0 Then
                d(i, delColIndex) = "-1"
            Else
                d(i, delColIndex) = "0"
            End If
            'for best results add linemap column
            Dim lpID As ElementId = cat.GetLinePatternId(GraphicsStyleType.Projection)
            ' The pattern id is resolved to its element's name when an element exists.
            Dim lp As LinePatternElement = getLinePatternElementByID(lpID, localDoc)
            If lp IsNot Nothing Then
                d(i, linePatColIndex) = lp.Name
            End If
            ' The id value -3000010 is always written as "Solid", replacing any name found above.
            If lpID.IntegerValue = -3000010 Then d(i, linePatColIndex) = "Solid"


            Windows.Forms.Application.DoEvents()
            ' Aborting jumps past the write, so no file is written or opened.
            If Abort Then
                pBar.Close()

                Abort = False
                GoTo done
            End If


        Next
        pBar.Close()

        ' The header names fix Line Pattern at column 8 and Delete at 9, matching main's indices.
        ' "{" splits this string into the header array.
        ExcelWrite(outFile, d, stringToSingleArray("Category{Sub Category{Red{Green{Blue{Projection Weight{Cut Weight{Material{Line Pattern{Delete", "{"))
        ExcelOpen(outFile, False)
done:
        Return Nothing
    End Function


End Class 'objectStyles
