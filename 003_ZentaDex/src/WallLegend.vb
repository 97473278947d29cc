' Builds a legend of wall types as a text note in the active Revit view, or instead writes a value
' for each compound layer into the shared parameters Wall Element 1 to 9 on every wall type.
' Execute stores the active UIDocument in the shared mdoc field and runs gi. gi loops on the
' Wallsform dialog until the user cancels, finishes a parameter run, or gives a valid text style
' and a placement. Legend rows are described by the dialog's shared pA array, and each wall type's
' formatted line goes through the sorted slist before being joined under an optional header.
' WallPars, chkWallParExists and getMatParameter read the document through mdoc, so Execute must
' set it before any of them runs.
Imports System.Collections
Imports System.Collections.Generic

Imports System.IO

Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Selection


<Transaction(TransactionMode.Manual), Journaling(JournalingMode.UsingCommandData)>
Public Class WallLegend
    Implements IExternalCommand
    Public Shared mdoc As UIDocument
    ''' <summary>
    ''' Each key and its value are the same legend line, so duplicate lines collapse and GetByIndex
    ''' returns them in ascending string order.
    ''' </summary>
    Dim slist As New System.Collections.SortedList
    Public Shared app As Application
    Public Shared commandData As ExternalCommandData
    Public Shared csvfile As String
    ''' <summary>
    ''' Separator between the parts of a WallPars value; it is replaced by the dialog's tbSep text
    ''' before each parameter run.
    ''' </summary>
    Dim tbSep As String = " : "
    Public Overloads Function Execute(ByVal commandData As ExternalCommandData, ByRef message As String, ByVal elements As ElementSet) As Result _
             Implements IExternalCommand.Execute
        Dim app As Application = commandData.Application.Application
        Dim MYdoc As Document = commandData.Application.ActiveUIDocument.Document
        mdoc = commandData.Application.ActiveUIDocument


        myDocInit(commandData)

        regularCheckLicense()
        gi()


        transStop(True, False, False)
        Return Result.Succeeded
    End Function

    Private Sub gi()
        Dim doc = mdoc.Document
        If doc.IsFamilyDocument Then
            MsgBox("Cannot create legend in Family document.")
            Exit Sub
        End If
        Dim dlg = New Wallsform()
        ' The transaction starts once, before the dialog loop, and every later exit from gi ends
        ' it through transStop.
        transStart("WallNote", False)
        Dim cbcheck As Boolean = True
        Dim cbheader As Boolean = True
        Dim updatexisting As Boolean = False
        Dim instruct = "Walls List" + vbCrLf
        Dim arr(,) As String
        Dim textstyleid As ElementId
        Dim note As String
        Dim loc As XYZ
        Dim textnote As TextNote

        ' Exits on a cancelled dialog, a committed parameter run, or a valid text style with a
        ' location or note picked; a bad style, a declined parameter log or a cancelled note pick
        ' shows the dialog again.
        While (True)
            If (System.Windows.Forms.DialogResult.OK = dlg.ShowDialog) Then
                ' The control that has focus when the dialog closes identifies which button was
                ' pressed.
                If dlg.ActiveControl.Name = "cmdWallEle" Then ' parameter instead of legend.
                    Dim errStr As String = ""
                    tbSep = dlg.tbSep.Text
                    ' rbCode, rbDesc and otherwise the third choice map to WallPars modes 1, 2 and
                    ' 3.
                    If dlg.rbCode.Checked Then
                        errStr = WallPars(1, dlg.cbThick.Checked)
                    ElseIf dlg.rbDesc.Checked Then
                        errStr = WallPars(2, dlg.cbThick.Checked)
                    Else
                        errStr = WallPars(3, dlg.cbThick.Checked)
                    End If

                    ' When errorLog returns False, the parameter writes are rolled back and the
                    ' dialog reopens; otherwise they are committed and gi ends.
                    If Not errorLog(errStr, "Wall Element Parameter Assignment", True, False, 0, Nothing, Nothing) Then
                        transRollBack(True)
                        Continue While
                    End If
                    transStop(True, False, False)
                    Exit Sub
                End If

                If dlg.ActiveControl Is dlg.cmdUpd Then
                    updatexisting = True
                End If
                cbcheck = dlg.cbCodesOnly.Checked
                cbheader = dlg.cbHeader.Checked
                ' pA is a shared field of Wallsform, read after the dialog closes; each row holds
                ' a title in column 0 and its formatting data in the later columns.
                arr = Wallsform.pA
            Else
                transStop(True, False, False)
                Exit Sub
            End If

            ' get text style
            textstyleid = ElementId.InvalidElementId
            Dim tlist = getTextNoteTypes(doc, dlg.lbTextNotes.Text)
            ' The first text note type that matches the list box text is used; no match leaves
            ' InvalidElementId, and the user is asked again.
            If tlist.Count > 0 Then textstyleid = tlist.First.Id
            If textstyleid.Equals(ElementId.InvalidElementId) Then
                MsgBox("Please select a valid Text Style and try again.")
            Else
                ' layout setup
                note = ""

                loc = New XYZ(0, 0, 0)
                textnote = Nothing
                Try
                    If Not updatexisting Then
                        Dim skpl As Plane = Nothing
                        mySketchPlane(MYactiveDoc.doc.ActiveView, skpl) ' THIS KLUDGE NEEDED FOR TEXTNOTE CREATION OF ACTIVE VIEW
                        loc = mdoc.Selection.PickPoint(ObjectSnapTypes.None, "Location of Legend")
                    Else
                        ' Update mode reuses the chosen note's coordinate, and later replaces its
                        ' text instead of creating a new note.
                        Dim reference As Reference = mdoc.Selection.PickObject(ObjectType.Element, New TextNoteSelectionFilter, "Select existing note")
                        If reference Is Nothing Then
                            Continue While
                        End If
                        textnote = CType(doc.GetElement(reference.ElementId), TextNote)
                        loc = textnote.Coord
                    End If
                Catch e As Autodesk.Revit.Exceptions.OperationCanceledException When updatexisting
                    Continue While
                Catch e As Exception
                    transStop(True, False, False)
                    Exit Sub
                End Try
                Exit While
            End If
        End While

        Dim vdir As XYZ = New XYZ(1, 0, 0)
        Dim tdir As XYZ = New XYZ(0, 0, 1)

        Dim nopars = ""
        ' Builds the header: a Layers row gets fixed Material, Function and Thickness column
        ' titles, and any other row gets its preview string.
        For i As Integer = 0 To arr.GetUpperBound(0)
            Dim NoteTitle As String = arr(i, 0)
            If NoteTitle = "Layers" Then
                instruct = instruct &
                spaceFill(arr(i, 1)) & arr(i, 2) & vbTab &
            "Material" & vbTab & "Function" & vbTab & "Thickness" &
            arr(i, 4) & addTab(arr(i, 5)) & addReturn(arr(i, 6))
            Else
                instruct &= parsFormatForm.bldParPreviewString(arr, i, Nothing)
            End If
        Next

        For Each wt As WallType In doc.myGetWallTypes(False)
            Dim tcode = GetSetParVal(wt, "Type Mark", "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
            ' VB evaluates And before Or, so a type is kept when the codes-only box is off, or
            ' when it is on and the Type Mark is not blank.
            If cbcheck And Not String.IsNullOrWhiteSpace(tcode) Or Not cbcheck Then
                Dim oneNote As String = ""
                oneNote = getFormattedParValue(wt, arr, "", Nothing)
                ' Wall types that format to the same line appear only once in the legend.
                If Not slist.ContainsKey(oneNote) Then slist.Add(oneNote, oneNote)
            Else
                nopars &= wt.Name & " has no code. Ignored." & vbCrLf
            End If
        Next
        If cbheader Then
            note = instruct & vbCrLf
        Else
            note = ""
        End If
        For i As Integer = 0 To slist.Count - 1
            note &= slist.GetByIndex(i).ToString() & vbCrLf
        Next
        ' textnote is only set in update mode.
        If textnote IsNot Nothing Then
            textnote.Text = note
        Else
            Dim opts = New TextNoteOptions With {.TypeId = textstyleid, .Rotation = 0.0, .HorizontalAlignment = HorizontalTextAlignment.Left, .KeepRotatedTextReadable = True}
            Dim t = TextNote.Create(doc, mdoc.Document.ActiveView.Id, loc, note, opts)
            ' The width is computed from the new note through textNoteWidth and then applied to
            ' it.
            t.myTextNoteWidth(textNoteWidth(t, Nothing))
        End If
        transStop(True, False, False)
        ' Skipped types are reported after the transaction is closed; the list stays empty when
        ' codes-only is off.
        errorLog(nopars, "ZentaDex Information", True, False, 0, Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Writes one value for each compound layer into Wall Element 1, 2 and so on of every wall
    ''' type, and returns a log of the values written.
    ''' </summary>
    Private Function WallPars(PTypeAssign As Integer, incThickness As Boolean) As String
        Dim doc As Document = WallLegend.mdoc.Document

        Dim log As String = ""

        MYactiveUIDoc.uidoc = WallLegend.mdoc
        If WallLegend.mdoc.Document.IsFamilyDocument Then
            MsgBox("Cannot create legend in Family document.")
            Exit Function
        End If

        ' Only the first wall type is probed; if the parameter is missing there, the shared
        ' definitions are created when needed and bound to the Walls category.
        If Not chkWallParExists("Wall Element 1") Then
            setSharedParameterFileToZentaDex(False, True, False)
            setSharedParameterFileToZentaDex(False, False, False)
            If WallLegend.mdoc.Document.Application.OpenSharedParameterFile Is Nothing Then
                MsgBox("There is no shared parameter file assigned to this project. " & vbCrLf &
                       "Set one and try again. Paramaters Wall Element 1,2,3,..9 will be created" & vbCrLf &
                       "in the file and then assigned to all walls items")
                Exit Function
            End If
            ' Wall Element 9 serves as the sign that the whole set 1 to 9 already exists in the
            ' shared parameter file.
            If Not ParameterChkAddSharedParamToFileForge("Wall Element 9", "", False, False, Nothing, False, False, False, "") Then
                ' Any answer but Yes, Cancel included, stops without creating parameters.
                If MsgBox("Really Create shared parameters 'Wall Element 1,2,3....9' in shared parameter file?", MsgBoxStyle.YesNoCancel) <> MsgBoxResult.Yes Then
                    MsgBox("Parameters Wall Element 1,2,3...9 not added")
                    Exit Function
                Else
                    ParameterChkAddSharedParamToFileForge("Walls", "ZentaDex", True, True, Nothing, False, False, False, "")
                    For i As Integer = 1 To 9
                        If Not ParameterChkAddSharedParamToFileForge("Wall Element " & i.ToString, "ZentaDex", False, True, Nothing, False, False, False, "") Then
                            MsgBox("Failed to create parameter " & wrap("Wall Element " & i.ToString, False, False, ","))
                            Exit Function
                        End If
                    Next
                    MsgBox("Parameters Wall Element 1,2,3.. 9 added to Shared Parameter file.")
                End If
            End If
            Dim cats As Categories = doc.Settings.Categories
            Dim catSet As CategorySet = doc.Application.Create.NewCategorySet
            catSet.Insert(cats(BuiltInCategory.OST_Walls))

            For i As Integer = 1 To 9
                ParameterAssociateToCategories(ParameterGetSharedDefinition("Wall Element " & i.ToString, ""), catSet, False, Nothing, BuiltInParameterGroup.INVALID)
            Next
            MsgBox("Wall Elem 1,2,3...9 parameter associated to category Wall Types")
            setSharedParameterFileToZentaDex(True, False, False)
        End If

        For Each wt As WallType In doc.myGetWallTypes(False)
            Dim type As WallType = wt
            Dim j As Integer
            Dim wtypecode As String = GetSetParVal(type, "Type Mark", "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
            Try
                ' A type whose GetCompoundStructure is Nothing throws here and is skipped by the
                ' empty Catch; a failure partway through a type leaves its earlier layers already
                ' written.
                For j = 0 To type.GetCompoundStructure.GetLayers().Count - 1
                    Dim wthick As String = unitsNativetoProjDisplay(CStr(type.GetCompoundStructure.GetLayers()(j).Width), Nothing, 2).ToString
                    Dim matparamdesc As String = getMatParameter(getMatNamebyID(type.GetCompoundStructure.GetLayers()(j).MaterialId, Nothing), "Description")
                    ' In VB a comparison with an empty string also matches Nothing, so an unset
                    ' Description falls back to the material name.
                    If matparamdesc = "" Then
                        matparamdesc = getMatNamebyID(type.GetCompoundStructure.GetLayers()(j).MaterialId, Nothing)
                    End If
                    If Not incThickness Then wthick = ""
                    ' This overwrites the Type Mark read above, so the code used is the Mark of
                    ' the layer's material, not of the wall type.
                    wtypecode = getMatParameter(getMatNamebyID(type.GetCompoundStructure.GetLayers()(j).MaterialId, Nothing), "Mark")
                    If wtypecode = "" Then
                        wtypecode = "NoCode"
                    End If

                    ' With tbSep " : ", Mark GB, thickness 12.5 and description Gypsum board, mode
                    ' 1 gives "GB : 12.5", mode 2 "12.5 : Gypsum board" and mode 3 "GB : 12.5 :
                    ' Gypsum board".
                    If PTypeAssign = 1 Then
                        If incThickness Then
                            wtypecode = wtypecode + tbSep + wthick
                        Else
                            wtypecode = wtypecode
                        End If
                    ElseIf PTypeAssign = 2 Then
                        If incThickness Then
                            wtypecode = wthick + tbSep + matparamdesc
                        Else
                            wtypecode = matparamdesc
                        End If
                    Else
                        If incThickness Then
                            wtypecode = wtypecode + tbSep + wthick + tbSep + matparamdesc
                        Else
                            wtypecode = wtypecode + tbSep + matparamdesc
                        End If
                    End If
                    ' Layer index j maps to parameter number j+1, so the first layer in GetLayers
                    ' order goes to Wall Element 1.
                    GetSetParVal(type, "Wall Element " & (j + 1).ToString, wtypecode, False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                    log = log & type.Name & ": Wall Element " & (j + 1).ToString & ": " & wtypecode & vbCrLf
                Next
            Catch ex As Exception
            End Try

        Next

        ' The count comes from the sorted wall type list, not from how many types were actually
        ' written.
        log = log & "Finished updating Wall Element parameters for " & doc.myGetSortedWallTypes(False).Count.ToString & " WallTypes"

        WallPars = log
    End Function

    ''' <summary>
    ''' Returns after looking at only the first wall type: True if reading the parameter succeeds,
    ''' False if it throws; with no wall types the loop never runs and the result is the default
    ''' False.
    ''' </summary>
    Public Shared Function chkWallParExists(pName As String) As Boolean
        For Each walltype As WallType In WallLegend.mdoc.Document.myGetWallTypes(False)
            Dim parToChk As Parameter
            Try
                parToChk = walltype.myParameter(pName)
                Dim ps As String = parToChk.AsString()
                Return True
            Catch ex As Exception
                Return False
            End Try
        Next
    End Function

    ''' <summary>
    ''' Finds materials by exact name and returns the named parameter's string; if several share the
    ''' name the last one wins, and with no match the result is "Parameter Not found: " plus the
    ''' parameter name.
    ''' </summary>
    Public Shared Function getMatParameter(mName As String, Optional desc As String = "Description") As String
        getMatParameter = "Parameter Not found: " & desc
        Dim mate As Material
        For Each mate In getAllMats(Nothing)
            If mName = mate.Name Then
                getMatParameter = mate.myParameter(desc).AsString()
            End If
        Next
    End Function
End Class
