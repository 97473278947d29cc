' Drives Revit selection and pick-list dialogs through the shared MYactiveUIDoc, MYactiveDoc and
' MYactiveApp holders. The selectElement functions replace the current UI selection. The family,
' level, view and project pickers build rows for advancedErrorlogbox with fields joined by "{" and
' rows ended by "}". They parse the reply back with stringToArray using the same delimiters and
' look elements up by the value in column 0. A reply of "2" makes a picker return Nothing, and "4"
' rebuilds the list with every parameter as a column. The last functions reset the shared active
' document, view or family type.
Imports System.Diagnostics
Imports System.Management
Imports Autodesk.Revit
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.UI
Imports System.Windows.Forms
Imports Autodesk.Revit.DB.Structure

Partial Public Class Utils

    ''' <summary>
    ''' Clears the selection first, so a Nothing element leaves nothing selected and the result is
    ''' False.
    ''' </summary>
    Public Shared Function selectElement(e As Element) As Boolean
        MYactiveUIDoc.uidoc.Selection.SetElementIds(New List(Of ElementId))
        Dim eIDs As New List(Of ElementId)
        If e IsNot Nothing Then
            eIDs.Add(e.Id)
            MYactiveUIDoc.uidoc.Selection.SetElementIds(eIDs)
            selectElement = True
        Else
            selectElement = False
        End If

    End Function
    ''' <summary>
    ''' Passes the list straight to the selection, replacing whatever was selected before.
    ''' </summary>
    Public Shared Function selectElements(ids As List(Of ElementId)) As Boolean
        MYactiveUIDoc.uidoc.Selection.SetElementIds(ids)

    End Function

    ''' <summary>
    ''' Collects the id of every element in the set; a Nothing set clears the selection. The count
    ''' is read back from the selection after setting it, so three elements give 3.
    ''' </summary>
    Public Shared Function selectElementSet(es As ElementSet) As Integer
        MYactiveUIDoc.uidoc.Selection.SetElementIds(New List(Of ElementId))
        Dim eIDs As New List(Of ElementId)
        If es IsNot Nothing Then
            For Each e As Element In es
                eIDs.Add(e.Id)
            Next
        End If
        MYactiveUIDoc.uidoc.Selection.SetElementIds(eIDs)
        Return MYactiveUIDoc.uidoc.Selection.GetElementIds.Count
    End Function
    ''' <summary>
    ''' Clears and then sets the given ids, returning the count that the selection reports
    ''' afterwards.
    ''' </summary>
    Public Shared Function selectElementSet(es As List(Of ElementId)) As Integer
        MYactiveUIDoc.uidoc.Selection.SetElementIds(New List(Of ElementId))

        MYactiveUIDoc.uidoc.Selection.SetElementIds(es)
        Return MYactiveUIDoc.uidoc.Selection.GetElementIds.Count
    End Function
    ''' <summary>
    ''' Offers a pick list of the category's families or host types and returns the element whose id
    ''' is in the chosen row, or Nothing.
    ''' </summary>
    Public Shared Function selectFamilyorHostObjTypeofCategory(cat As Category, Optional localDoc As Document = Nothing) As Element
        If localDoc Is Nothing Then localDoc = MYactiveDoc.doc
        Dim allTypesofCat = getAllofCategoryTypes(cat, False, localDoc)

        Dim catOutPuts As New List(Of String)
        Dim allFams As New List(Of Family)
        Dim Types As New List(Of HostObjAttributes)
        ' A FamilySymbol adds its family only once, using familyEqualityComparer. A symbol whose
        ' family is already listed falls to the Else branch, where the HostObjAttributes cast
        ' yields Nothing and it is dropped.
        For Each t As ElementType In allTypesofCat
            Dim fs = TryCast(t, FamilySymbol)
            If fs IsNot Nothing AndAlso Not allFams.Contains(fs.Family, New familyEqualityComparer) Then
                allFams.Add(fs.Family)
            Else
                Dim ho = TryCast(t, HostObjAttributes)
                If ho IsNot Nothing Then Types.Add(ho)

            End If
        Next
        Dim s As String
        ' Families take precedence: host types are offered only when the category has no family
        ' symbols.
        If allFams.Count > 0 Then
            s = ""
            For Each fam In allFams
                ' A family with id 1234 named Desk in Furniture gives the row
                ' "1234{Desk{Furniture}".
                s &= fam.Id.ToString & "{" & fam.Name & "{" & fam.FamilyCategory.Name & "}"
            Next

            Dim slctdTypes As String = advancedErrorlogbox(s,
                                                 "Family Selector",
                                                 "Select",
                                                 "{", "}",
                                                 "ID{Family{Category",
                                                 True, "PARAMETER MANAGER",
                                                 True, 1, 2, 0,
                                                 Nothing, False, True,
                                                 Nothing, True,
                                                 True, True, "", False, False, Nothing, False, Nothing, False)

            ' "2" is the dialog's cancel reply.
            If slctdTypes = "2" Then Return Nothing
            Dim typestoChange As String(,) = Utils.stringToArray(slctdTypes, False, "}", "{", -1, -1)
            allFams.Clear()
            Dim eIds As New List(Of ElementId)
            For i = 0 To typestoChange.GetUpperBound(0)
                ' The loop returns on its first pass, so only the first chosen row is used. Its
                ' column 0 is converted with CInt into an ElementId.
                Return myGetElement(New ElementId(CInt(typestoChange(i, 0))), Nothing)

            Next

        ElseIf Types.Count > 0 Then
            s = ""
            For Each hostType In Types
                ' The third column holds the type's FamilyName, shown under the Category header.
                s &= hostType.Id.ToString & "{" & hostType.Name & "{" & hostType.FamilyName & "}"
            Next

            Dim slctdTypes As String = advancedErrorlogbox(s,
                                                 cat.Name & " Selector",
                                                 "Select",
                                                 "{", "}",
                                                 "ID{Name{Category",
                                                 True, "PARAMETER MANAGER",
                                                 True, 1, 2, 0,
                                                 Nothing, False, True,
                                                 Nothing, True,
                                                 True, True, "", False, False, Nothing, False, Nothing, False)

            If slctdTypes = "2" Then Return Nothing
            Dim typestoChange As String(,) = Utils.stringToArray(slctdTypes, False, "}", "{", -1, -1)
            Types.Clear()
            Dim eIds As New List(Of ElementId)
            For i = 0 To typestoChange.GetUpperBound(0)
                Return myGetElement(New ElementId(CInt(typestoChange(i, 0))), Nothing)

            Next

        Else
            ' Reached when the category has neither family symbols nor host object types.
            Return Nothing

        End If


    End Function


    ''' <summary>
    ''' Shows the levels in a column grid and returns those the user picks. The ByRef selectedPars
    ''' hands the chosen column names back to the caller for the next call.
    ''' </summary>
    Public Shared Function selectLevels(lvls As List(Of Level), Optional mess As String = "Select Levels",
                                        Optional ByVal buttonTxt As String = "Select",
                                        Optional ByVal singView As Boolean = False,
                                        Optional helpIDString As String = Nothing,
                                        Optional ByVal showAllPars As Boolean = False, Optional ByRef selectedPars() As String = Nothing, Optional ByVal saveSuffix As String = "default") As List(Of Level)
        ' An empty list returns Nothing before lvls(0) is read.
        If lvls.Count = 0 Then Return Nothing

        Dim allPars As List(Of String) = Nothing
        Dim sPars As String = ""
        Dim v1 As Level = lvls(0)

' Re-entered when the dialog replies "4". Because the Dim on the next line has an initializer, the
' rows restart empty on every pass.
getViews:
        Dim userSelectedPar As String = ""
        ' Columns are rebuilt only when the caller gave none or asked for all parameters;
        ' otherwise the caller's selectedPars are reused as they are.
        If selectedPars Is Nothing OrElse selectedPars.Count = 0 OrElse showAllPars Then
            If showAllPars Then
                If v1 IsNot Nothing Then
                    allPars = getallpars(v1, Nothing)
                Else
                    allPars = getallpars(lvls(0), Nothing)
                End If
                ' UniqueID goes first so column 0 of every row is the key used to find the level
                ' again after the dialog.
                allPars.Insert(0, "UniqueID")
                selectedPars = parsSelect(allPars.ToArray, selectedPars, True, 1, saveSuffix)

                ' A Nothing reply from parsSelect is treated as a cancel.
                If selectedPars Is Nothing Then

                    Return Nothing
                End If
            Else
                sPars = "UniqueID" & "{" & "Name" & "{" & "Elevation" & "{" & "Building Story"
                selectedPars = UTILS.stringToSingleArray(sPars, "{")
            End If
        End If
        ' The header is rebuilt from the final column list so it lines up with the row values.
        sPars = String.Join("{", selectedPars)
        Dim picklist() As String = {"FALSE", "TRUE"}
        For Each v As Level In lvls
            For Each par In selectedPars
                ' Each value is followed by "{". The trailing one is trimmed and "}" closes the
                ' row, so a level gives a row like "uid{Level 1{3000{value}".
                userSelectedPar &= GETSETPARVAL(v, par, "NotSet", False, Nothing, False, picklist, False, -1, False, False, Nothing, False, False) & "{"
            Next
            userSelectedPar = trimEnd(userSelectedPar, "{") & "}"
        Next

        Dim viewStrings As String = advancedErrorlogbox(userSelectedPar,
                          mess,
                          buttonTxt,
                          "{", "}",
                          sPars,
                          True, helpIDString,
                          True, 1, 2, 0,
                          Nothing, False, True,
                          Nothing, True, True, True, "viewPick", True, True, Nothing, False, Nothing, False)


        If viewStrings = "2" Then Return Nothing ' null list is returned

        ' Switches to all parameters and jumps back to rebuild both the columns and the rows.
        If viewStrings = "4" Then showAllPars = True : GoTo getViews
        Dim views2Change As String(,) = Utils.stringToArray(viewStrings, False, "}", "{", -1, -1)
        Dim out As New List(Of Level)
        ' Lookups use the first level's document, so all levels are assumed to come from one
        ' document.
        Dim doc = lvls(0).Document
        For i = 0 To views2Change.GetUpperBound(0)
            Try
                ' GetElement with a string looks the element up by unique id. A failed lookup is
                ' swallowed by the empty Catch and the row is skipped.
                Dim v As Level = doc.GetElement(views2Change(i, 0))
                If v IsNot Nothing Then out.Add(v)
            Catch
            End Try
        Next

        Return out

    End Function

    ''' <summary>
    ''' Returns another open document chosen by path name, or Nothing.
    ''' </summary>
    Public Shared Function selectProject(Optional title As String = "Select from Project") As Autodesk.Revit.DB.Document
        Dim docSet = MYactiveApp.app.Documents
        Dim s = ""
        Dim currDoc = setActiveView().Document
        Dim counter = 0
        For Each d As Document In docSet
            ' Documents are compared by PathName, so any document sharing the active view's path
            ' is left out.
            If d.PathName <> currDoc.PathName Then
                s += d.PathName & "}"
                counter += 1
            End If
        Next
        Dim selectedPName = ""
        ' With no other project there is nothing to choose, so a message is shown and Nothing is
        ' returned.
        If counter = 0 Then MsgBox("There are no other projects open.") : Return Nothing
        If counter > 1 Then
            Dim out As String = advancedErrorlogbox(s, title, "Select",
"{", "}", "Project", True, Nothing, False, 1, 0, 0, Nothing, False, True, Nothing, True, True, True, "", False, False, Nothing, False, Nothing, False)
            If out = "2" Then Return Nothing
            selectedPName = stringToArray(out, False, "}", "{", -1, -1)(0, 0)

        Else
            ' With exactly one candidate no dialog is shown; trimming the closing "}" leaves its
            ' path.
            selectedPName = trimEnd(s, "}")

        End If

        ' Maps the chosen path back to the first open document with that PathName.
        For Each d As Document In docSet
            If selectedPName = d.PathName Then
                Return d
            End If
        Next

        Return Nothing
    End Function
    ''' <summary>
    ''' Resolves each id with myGetElement and hands the views to the main overload with the same
    ''' options.
    ''' </summary>
    Public Shared Function selectViews(vl As List(Of ElementId), Optional mess As String = "Select views",
                                                Optional ByVal buttonTxt As String = "Select",
                                                Optional ByVal singView As Boolean = False,
                                                Optional helpIDString As String = Nothing,
                                                Optional ByVal showAllPars As Boolean = False, Optional ByRef selectedPars() As String = Nothing, Optional ByVal saveSuffix As String = "default", Optional ByVal selectAll As Boolean = False) As List(Of Autodesk.Revit.DB.View)
        Dim out As New List(Of Autodesk.Revit.DB.View)
        For Each id In vl
            out.Add(myGetElement(id, Nothing))
        Next

        Return selectViews(out, mess, buttonTxt, singView, helpIDString, showAllPars, selectedPars, saveSuffix, selectAll)
    End Function

    ''' <summary>
    ''' Shows the views or sheets in a column grid and returns those the user picks. The default
    ''' columns depend on whether the first item is a ViewSheet.
    ''' </summary>
    Public Shared Function selectViews(vl As List(Of Autodesk.Revit.DB.View), Optional mess As String = "Select views",
                                                Optional ByVal buttonTxt As String = "Select",
                                                Optional ByVal singView As Boolean = False,
                                                Optional helpIDString As String = Nothing,
                                                Optional ByVal showAllPars As Boolean = False, Optional ByRef selectedPars() As String = Nothing, Optional ByVal saveSuffix As String = "default", Optional ByVal selectAll As Boolean = False) As List(Of Autodesk.Revit.DB.View)

        If vl.Count = 0 Then Return Nothing

        Dim allPars As List(Of String) = Nothing
        Dim sPars As String = ""
        ' v1 is set only when the first item is a sheet, and it decides between sheet columns and
        ' view columns.
        Dim v1 As ViewSheet = TryCast(vl(0), ViewSheet)
getViews:
        Dim userSelectedPar As String = ""
        If selectedPars Is Nothing OrElse selectedPars.Count = 0 OrElse showAllPars Then
            If showAllPars Then
                If v1 IsNot Nothing Then
                    allPars = getallSheetpars(v1)
                Else
                    allPars = getallSheetpars(vl(0))
                End If


                allPars.Insert(0, "UniqueID")
                selectedPars = parsSelect(allPars.ToArray, selectedPars, True, 1, saveSuffix)

                If selectedPars Is Nothing Then

                    Return Nothing
                End If
            Else
                If v1 IsNot Nothing Then
                    sPars = "UniqueID" & "{Sheet Name" & "{Sheet Number{" & "Current Revision"
                Else
                    sPars = "UniqueID" & "{View Name" & "{View Type{" & "View Scale"
                End If

                selectedPars = UTILS.stringToSingleArray(sPars, "{")
            End If
        End If
        ' Every name gets a header column, so the header matches the row values.
        sPars = String.Join("{", selectedPars)
        For Each v As Autodesk.Revit.DB.View In vl
            For Each par In selectedPars
                userSelectedPar &= GETSETPARVAL(v, par, "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False) & "{"
            Next
            userSelectedPar = trimEnd(userSelectedPar, "{") & "}"
        Next
        ' The rows are parsed into a two-dimensional array, because this dialog overload takes a
        ' grid rather than a delimited string.
        Dim views2Change2 As String(,) = Utils.stringToArray(userSelectedPar, False, "}", "{", -1, -1)
        ' The dialog needs the full parameter list even when the user has not asked for all of
        ' them. The list is built here with UniqueID in front, matching the layout used when
        ' showAllPars is set.
        If allPars Is Nothing Then
            If v1 IsNot Nothing Then
                allPars = getallSheetpars(v1)
            Else
                allPars = getallSheetpars(vl(0))
            End If


            allPars.Insert(0, "UniqueID")
        End If
        ' The views are also passed as elements, together with selectAll, alongside the grid, the
        ' header and the full parameter list.
        Dim viewStrings As String = advancedErrorlogbox(views2Change2, mess, buttonTxt, "{", sPars, True, 1, "}", True, helpIDString, True, 0, False, Nothing, True, False, False, Nothing, False, False, False, allPars.ToArray, stringToSingleArray(sPars, "{"), vl.Cast(Of Element).ToList, selectAll, "", Nothing, False)

        If viewStrings = "2" Then Return Nothing ' null list is returned

        ' "4" rebuilds the grid with all parameters, as in selectLevels.
        If viewStrings = "4" Then showAllPars = True : GoTo getViews
        Dim views2Change As String(,) = Utils.stringToArray(viewStrings, False, "}", "{", -1, -1)
        Dim out As New List(Of Autodesk.Revit.DB.View)
        ' As with levels, every chosen unique id is looked up in the first view's document, and
        ' unmatched rows are skipped.
        Dim doc = vl(0).Document
        For i = 0 To views2Change.GetUpperBound(0)
            Try
                Dim v As Autodesk.Revit.DB.View = doc.GetElement(views2Change(i, 0))
                If v IsNot Nothing Then out.Add(v)
            Catch
            End Try
        Next

        Return out

    End Function

    ''' <summary>
    ''' Walks the open documents and stops at the first one with an active view. It then stores that
    ''' document and a new UIDocument for it in the shared holders.
    ''' </summary>
    Public Shared Function setActiveDoc() As Boolean
        Dim di As DocumentSetIterator = MYactiveApp.app.Documents.ForwardIterator
        di.Reset()
        Dim d As Document
        While di.MoveNext
            d = CType(di.Current, Document)
            If d.ActiveView IsNot Nothing Then Exit While
        End While
        If d IsNot Nothing Then
            MYactiveDoc.doc = d
            MYactiveUIDoc.uidoc = New UIDocument(d)
        End If
    End Function
    ''' <summary>
    ''' Returns the active view of the given document, or of the shared document when none is given.
    ''' </summary>
    Public Shared Function setActiveView(Optional doc As Autodesk.Revit.DB.Document = Nothing, Optional uidoc As UIDocument = Nothing) As Autodesk.Revit.DB.View
        If doc Is Nothing Then doc = MYactiveDoc.doc

        ' The active view cannot be changed while a transaction is open, so the current one is
        ' logged and returned unchanged.
        If doc.IsModifiable = True Then
            Dim v1 = doc.ActiveView
            writelog("Warning: Cannot set active view with a transaction open. Active View returned.", "", False, False, False, False, False, False)
            Return v1
        End If
        If uidoc Is Nothing Then uidoc = MYactiveUIDoc.uidoc


        Dim v As Autodesk.Revit.DB.View = doc.ActiveView
        ' With no active view, this falls back to the shared document's active view, which may
        ' also be Nothing.
        If v Is Nothing Then
            doc = MYactiveDoc.doc
            v = doc.ActiveView
            Return v
        End If
        ' An active view whose type id is the invalid id is replaced by the first open UI view.
        ' Any failure is shown in a message box.
        If v.GetTypeId = New ElementId(-1) Then
            Dim currUI As UIView = uidoc.GetOpenUIViews().First
            Try
                uidoc.ActiveView = doc.GetElement(currUI.ViewId)
            Catch ex As Exception
                MsgBox(ex.Message & vbCrLf & ex.StackTrace)
            End Try
        End If
        ' Re-reads ActiveView so that a view switched above is the one returned.
        Return doc.ActiveView
    End Function
    ''' <summary>
    ''' Makes the named type current in a family document and returns it. If create is set and no
    ''' type matches, a new type is made instead. Because localdoc is ByRef, a caller passing
    ''' Nothing gets the shared document back.
    ''' </summary>
    Public Shared Function setCurrentFamilyType(fType As String, Optional ByRef localdoc As Document = Nothing, Optional create As Boolean = False) As FamilyType
        If localdoc Is Nothing Then localdoc = MYactiveDoc.doc

        If localdoc.IsFamilyDocument Then
            Dim fs As FamilyTypeSetIterator = localdoc.FamilyManager.Types.ForwardIterator()
            fs.Reset()
            If localdoc.FamilyManager.Types.Size > 0 Then
                While fs.MoveNext()
                    Dim fsCurr As FamilyType = CType(fs.Current, FamilyType)

                    ' And binds tighter than Or, so a type matches by equal name, or when both its
                    ' name and fType are blank. The first match wins.
                    If fsCurr.Name = fType Or String.IsNullOrWhiteSpace(fsCurr.Name) And String.IsNullOrWhiteSpace(fType) Then
                        localdoc.FamilyManager.CurrentType = fsCurr
                        Return fsCurr
                    End If
                End While
                ' When no type matches, NewType is called only if create is set; otherwise the
                ' function falls through to Nothing.
                If create Then Return localdoc.FamilyManager.NewType(fType)
            Else
                If create Then Return localdoc.FamilyManager.NewType(fType)


            End If
        Else
            ' Outside a family document, a type is made only when create is set and a
            ' FamilyManager exists.
            If create AndAlso localdoc.FamilyManager IsNot Nothing Then Return localdoc.FamilyManager.NewType(fType)


        End If


        ' Reached when no type matched and none was created.
        Return Nothing

    End Function

End Class
