' Shared helpers on the partial Utils class that prompt the user in Revit or WinForms and hand
' back what was chosen: ordered parameter names, points, lines, elements, rooms and areas, placed
' text notes, outlines, a progress form and a degree conversion. Picks go through
' MYactiveUIDoc.uidoc.Selection, and elements are resolved through MYactiveDoc.doc. Most pickers
' catch the exception raised when a pick is cancelled or fails and return Nothing, so callers test
' for Nothing rather than catching. The room and area pickers may switch category visibility on in
' the active view before picking, and they switch it back afterwards inside a transaction that
' they start only when none is already open.
Option Explicit On
#Disable Warning BC42016 ' Conversion from 'Double' to 'Single' may cause loss of precision.
Imports System.Diagnostics.CodeAnalysis
Imports System.Windows.Media.Media3D
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.DB.Electrical
Imports Autodesk.Revit.DB.Mechanical
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Selection
Imports System.Windows
Imports System.Windows.Forms

Partial Public Class Utils

    ''' <summary>
    ''' Shows ParsSelectOrderForm so the user can choose and order names from pars. With keepFirst,
    ''' the first firstN names bypass the dialog and are put back in front of the result. For
    ''' example, pars = {"A","B","C","D"}, firstN = 1 and a selection of D then B returns
    ''' {"A","D","B"}. Returns Nothing when the dialog is not closed with OK or nothing is selected.
    ''' </summary>
    <SuppressMessage("Microsoft.Naming", "CA1726", MessageId:="parsSelect")>
    Public Shared Function parsSelect(ByVal pars() As String, Optional keepFirst As Boolean = True,
                               Optional firstN As Integer = 0, Optional hideAndOr As Boolean = False, Optional joinChar As String = "|", Optional saveRegSuffix As String = Nothing) As String()

        Dim pOrder = New ParsSelectOrderForm(hideAndOr, joinChar, saveRegSuffix)

        Dim rePars() As String
        ' With firstN = 0 this declares an empty array (upper bound -1), so no leading names are
        ' kept.
        Dim savedPars(firstN - 1) As String

        If keepFirst Then
            ' rePars gets only the names from index firstN onward, shifted down to start at 0.
            ReDim rePars(pars.GetUpperBound(0) - firstN)
            For i = firstN To pars.GetUpperBound(0)
                rePars(i - firstN) = pars(i)
            Next
            ' The assignment shares pars, but the ReDim Preserve that follows allocates a new
            ' array holding just the first firstN names, so pars itself is not truncated.
            savedPars = pars
            ReDim Preserve savedPars(firstN - 1)
        Else
            ' Without keepFirst every name is listed, and firstN and savedPars play no further
            ' part.
            rePars = pars
        End If

        ' The available list must be filled before the preselection check below, because that
        ' check looks names up in lvAll.
        listBoxStuffer(rePars, pOrder.lvAll, False, ",", ",", False)

        'if there is a preloaded lvSelected remove already selected items from lvAll and collect orphan parameters from lvSelected
        If pOrder.lvSelected.Items.Count > 0 Then
            ' Collects parts of preselected entries that are not in the available list, so they
            ' can be dropped from lvSelected after the loop; removing them inside the For Each
            ' would change the collection being enumerated.
            Dim lvsOrphans As New List(Of String)
            For Each selectedPar As String In pOrder.lvSelected.Items
                'check if lvsel contains concatenated parameters and then splits that param into separate individual param to be searched on the lvAll list
                Dim lvsSplitparNames As New List(Of String)
                ' An entry joined with both "&" and "|" is split on either separator, e.g. "A&B|C"
                ' becomes "A|B|C" and then A, B, C.
                If selectedPar.Contains("&") And selectedPar.Contains("|") Then
                    selectedPar = selectedPar.Replace("&", "|")
                    Dim separatedpars = selectedPar.Split("|")
                    For Each sepaPar In separatedpars
                        lvsSplitparNames.Add(sepaPar)
                    Next
                ElseIf selectedPar.Contains("&") Then
                    Dim separatedpars = selectedPar.Split("&")
                    For Each sepaPar In separatedpars
                        lvsSplitparNames.Add(sepaPar)
                    Next
                ElseIf selectedPar.Contains("|") Then
                    Dim separatedpars = selectedPar.Split("|")
                    For Each sepaPar In separatedpars
                        lvsSplitparNames.Add(sepaPar)
                    Next
                Else
                    lvsSplitparNames.Add(selectedPar)
                End If

                ' Each part found in lvAll is removed from it. Otherwise, if the whole combined
                ' entry is itself in lvAll, that entry is removed and the remaining parts are
                ' skipped. Any other part is recorded as an orphan.
                For Each lvsplitparName As String In lvsSplitparNames
                    ' remove the selected item from scr listbox
                    If pOrder.lvAll.Items.Contains(lvsplitparName) Then
                        pOrder.lvAll.Items.RemoveAt(pOrder.lvAll.Items.IndexOf(lvsplitparName))
                    Else
                        'check if the selection exists first:
                        If pOrder.lvAll.Items.IndexOf(selectedPar) > -1 Then
                            ' remove the pre-selection from the available items
                            pOrder.lvAll.Items.RemoveAt(pOrder.lvAll.Items.IndexOf(selectedPar))
                            Exit For
                        Else
                            lvsOrphans.Add(lvsplitparName)
                        End If
                    End If
                Next


            Next
            ' Remove matches whole items, so an orphan part of a combined entry such as "A&B" does
            ' not match and that entry stays selected; only uncombined entries are dropped.
            If lvsOrphans.Count > 0 Then
                For Each orphan As String In lvsOrphans
                    pOrder.lvSelected.Items.Remove(orphan)
                Next
            End If
        End If
        pOrder.Focus()

        If DialogResult.OK = pOrder.ShowDialog() Then
            ' Count is used as a Boolean here, so any nonzero count counts as a selection.
            If pOrder.lvSelected.Items.Count Then
                Dim parsOrder() As String
                If keepFirst Then
                    ' Starting from savedPars and growing it with ReDim Preserve keeps the firstN
                    ' leading names in slots 0 to firstN-1; the selected names follow in dialog
                    ' order.
                    parsOrder = savedPars
                    ReDim Preserve parsOrder(pOrder.lvSelected.Items.Count +
                                                     firstN - 1)
                    For i = 0 To pOrder.lvSelected.Items.Count - 1
                        parsOrder(i + firstN) = pOrder.lvSelected.Items(i)
                    Next
                Else
                    ReDim parsOrder(pOrder.lvSelected.Items.Count - 1)
                    For i = 0 To pOrder.lvSelected.Items.Count - 1
                        parsOrder(i) = pOrder.lvSelected.Items(i)
                    Next
                End If
                Return parsOrder
            Else
                Return Nothing
            End If
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Picks one or two points with snapping off. Any pick exception, including a cancel, shows its
    ''' message and returns Nothing. With pickOne the list holds only the first point. Two points
    ''' that nearlyequals treats as equal within 0.001 also give Nothing, so a returned pair always
    ''' has distinct points.
    ''' </summary>
    <SuppressMessage("Microsoft.Naming", "CA1726", MessageId:="pick2points")>
    Public Shared Function pick2points(Optional ByVal mes1 As String = "Pick first point",
                                Optional ByVal mes2 As String = "Pick second point", Optional ByVal pickOne As Boolean = False) _
                                As List(Of XYZ)

        Dim snapTypes As ObjectSnapTypes
        snapTypes = ObjectSnapTypes.None
        Dim ptHolder As XYZ = Nothing
        Dim resultPoints As New List(Of XYZ)

        Try
            ptHolder = MYactiveUIDoc.uidoc.Selection.PickPoint(snapTypes, mes1)
            resultPoints.Add(ptHolder)
        Catch ex As Exception
            MsgBox(ex.Message)
            Return Nothing
        End Try
        If pickOne Then
            Return resultPoints
        End If

        Try
            ptHolder = MYactiveUIDoc.uidoc.Selection.PickPoint(snapTypes, mes2)
            resultPoints.Add(ptHolder)
        Catch ex As Exception
            MsgBox(ex.Message)
            Return Nothing
        End Try
        If nearlyequals(resultPoints(0), resultPoints(1), 0.001, False, False, -1) Then
            Return Nothing
        End If

        Return resultPoints

    End Function

    ''' <summary>
    ''' Lets the user pick a curve element (curveSelectionFilter by default) and returns its points
    ''' from myGetEndpoints, optionally tessellated, ordered so the first point is the end nearer
    ''' the click. The picked element and click point come back through the ByRef arguments.
    ''' </summary>
    Public Shared Function pickALineAndReturnPoints(Optional ByVal message As String = "Pick a line by its start", Optional selFil As ISelectionFilter = Nothing,
                                              Optional ByRef retCrvElement As Autodesk.Revit.DB.CurveElement = Nothing,
                                              Optional tessDist As Double = 4, Optional ByVal tesselateLines As Boolean = False,
                                              Optional ByRef retHitPt As XYZ = Nothing,
                                              Optional ByRef reversedPts As Boolean = False) As List(Of XYZ)

        Dim doc = MYactiveDoc.doc
        If selFil Is Nothing Then
            selFil = New curveSelectionFilter
        End If
        Try
            Dim pickedReference = MYactiveUIDoc.uidoc.Selection.PickObject(ObjectType.Element, selFil, message)
            If pickedReference IsNot Nothing Then
                Dim myRefPt As XYZ = pickedReference.GlobalPoint
                Dim lineElm As Autodesk.Revit.DB.CurveElement = TryCast(MYactiveDoc.doc.GetElement(pickedReference.ElementId), Autodesk.Revit.DB.CurveElement)
                ' A non-curve element returns Nothing before any ByRef output is set.
                If lineElm Is Nothing Then Return Nothing
                retHitPt = myRefPt
                retCrvElement = lineElm
                Dim linePts As List(Of XYZ) = myGetEndpoints(lineElm, tessDist, tesselateLines, False)
                If linePts Is Nothing Then Return Nothing
                ' Example: ends at (0,0,0) and (10,0,0) with a click at (8,0,0) give distances 8
                ' and 2, so the list is reversed and starts at (10,0,0). reversedPts is only ever
                ' assigned True, so it keeps the caller's value when no reversal happens.
                If (XYZMath.FindDistance(linePts.First, myRefPt, False) > XYZMath.FindDistance(linePts.Last, myRefPt, False)) Then
                    reversedPts = True
                    linePts.Reverse()
                    Return linePts
                End If
                Return linePts
            End If
        Catch ex As Exception
            ' Any exception, including a cancelled pick, gives Nothing; ByRef outputs already
            ' assigned keep their values.
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' prompts user to pick an element and returns that element
    ''' </summary>
    ''' <param name="message">prompt the user with a message</param>
    ''' <param name="selFil">optionally restricted the selection to only elements of a given type by providing a filter</param>
    Public Shared Function pickAnElement(Optional message As String = "Pick an element",
                                          Optional selFil As ISelectionFilter = Nothing) As Element

        ' The two branches differ only in whether selFil is passed to PickObject; a cancel or
        ' failure returns Nothing.
        Dim doc = MYactiveDoc.doc
        Dim pickedRef As Reference
        If selFil Is Nothing Then
            Try
                pickedRef = MYactiveUIDoc.uidoc.Selection.PickObject(ObjectType.Element, message)
                If pickedRef IsNot Nothing Then
                    Return MYactiveDoc.doc.GetElement(pickedRef.ElementId)
                End If
            Catch ex As Exception
                Return Nothing
            End Try
        Else
            Try
                pickedRef = MYactiveUIDoc.uidoc.Selection.PickObject(ObjectType.Element, selFil, message)
                If pickedRef IsNot Nothing Then
                    Return MYactiveDoc.doc.GetElement(pickedRef.ElementId)
                End If
            Catch ex As Exception
                Return Nothing
            End Try
        End If
    End Function

    ''' <summary>
    ''' prompts user to pick a point and returns that point
    ''' </summary>            
    <SuppressMessage("Microsoft.Naming", "CA1726", MessageId:="pick2points")>
    Public Shared Function pickapoint(Optional ByVal mes1 As String = "Pick first point") As XYZ

        ' Unlike pick2points, a failed or cancelled pick here returns Nothing without showing a
        ' message.
        Dim snapTypes As ObjectSnapTypes
        snapTypes = ObjectSnapTypes.None
        Dim ptHolder As XYZ

        Try
            ptHolder = MYactiveUIDoc.uidoc.Selection.PickPoint(snapTypes, mes1)
        Catch ex As Exception
            Return Nothing
        End Try
        Return ptHolder

    End Function

    'prompts user to pick a Room and returns that Room
    Public Shared Function pickARoom(Optional ByVal message As String = "Pick a room or linked document",
                                   Optional ByRef retRef As Reference = Nothing,
                                   Optional ByVal incLinks As Boolean = True) As Autodesk.Revit.DB.Architecture.Room

        ' Rooms are hard to pick when the Rooms category or its Reference subcategory is hidden,
        ' so both are shown for the pick when the view has no template and restored afterwards. A
        ' first pick accepts rooms or links; if the element is not a room, a second pick in
        ' LinkedElement mode takes a room from inside a linked model.
        Dim doc = MYactiveDoc.doc

        Dim roomRefCat As Category = doc.Settings.Categories.Item(BuiltInCategory.OST_Rooms).SubCategories.Item("Reference")
        Dim roomOriginalCat As Category = doc.Settings.Categories.Item(BuiltInCategory.OST_Rooms)

        ' Despite its name, this holds the Reference subcategory's visibility before any change,
        ' and it is the value written back on restore.
        Dim RoomsNeedFixing As Boolean = roomRefCat.Visible(doc.ActiveView)
        Dim roomRefNeedfixing As Boolean = False
        Dim RoomOriginalNeedfixing As Boolean = roomOriginalCat.Visible(doc.ActiveView)
        Dim roomOrigNeedfixing As Boolean = False

        ' If makeCategoryVisible returns False the pick is abandoned before anything is changed.
        If Not makeCategoryVisible(doc.ActiveView, roomRefCat) Then
            MsgBox("Unable to pick rooms in this view.")
            Return Nothing
        End If
        Try
            If Not RoomsNeedFixing Then
                ' An IntegerValue of -1 means no view template is assigned. Visibility is only
                ' changed then, and the flag is raised only after the change succeeds. A swallowed
                ' exception leaves the flag False, so nothing is restored for that category.
                If Not (doc.ActiveView.ViewTemplateId.IntegerValue <> -1) Then
                    roomRefCat.Visible(doc.ActiveView) = True
                    roomRefNeedfixing = True
                End If
            End If
        Catch ex As Exception

        End Try

        Try
            If Not RoomOriginalNeedfixing Then
                If Not (doc.ActiveView.ViewTemplateId.IntegerValue <> -1) Then
                    roomOriginalCat.Visible(doc.ActiveView) = True
                    roomOrigNeedfixing = True
                End If
            End If
        Catch ex As Exception

        End Try
        Dim selFil As ISelectionFilter = New RoomLinkSelectionFilter
        If Not incLinks Then selFil = New RoomSelectionFilter
        Dim pickedRef As Reference
        Try
            pickedRef = MYactiveUIDoc.uidoc.Selection.PickObject(ObjectType.Element, selFil, message)
            retRef = pickedRef
            Dim retRoom As Autodesk.Revit.DB.Architecture.Room = Nothing
            If pickedRef IsNot Nothing Then
                Dim refDoc As Document = Nothing
                ' The type test uses the element resolved from the reference, but the room is then
                ' fetched from the host document by the reference's ElementId.
                If TypeOf myGetElement(pickedRef, refDoc) Is Autodesk.Revit.DB.Architecture.Room Then
                    retRoom = doc.GetElement(pickedRef.ElementId)
                Else
                    Try
                        ' LinkedElement mode picks an element inside a linked document; a failure
                        ' in this second pick clears both the room and retRef but still restores
                        ' visibility below.
                        pickedRef = MYactiveUIDoc.uidoc.Selection.PickObject(ObjectType.LinkedElement, New RoomRefSelectionFilter,
                                                                             "Pick room in linked document")
                        retRef = pickedRef
                        If pickedRef IsNot Nothing Then
                            retRoom = TryCast(myGetElement(pickedRef, refDoc), Autodesk.Revit.DB.Architecture.Room)
                        End If
                    Catch ex As Exception
                        retRef = Nothing
                        retRoom = Nothing
                    End Try
                End If
            End If
            ' A transaction is started only when the document is not already modifiable; otherwise
            ' the caller's open transaction carries the restore. Only the categories this method
            ' switched on are reset.
            Dim t = New Transaction(doc, "Restore Categories")
            If Not doc.IsModifiable Then t.Start()
            If roomRefNeedfixing Then roomRefCat.Visible(doc.ActiveView) = RoomsNeedFixing
            If roomOrigNeedfixing Then roomOriginalCat.Visible(doc.ActiveView) = RoomOriginalNeedfixing

            If t.HasStarted() Then t.Commit()

            Return retRoom
        Catch ex As Exception
            ' Restores visibility the same way when the pick fails or is cancelled, and clears
            ' retRef so it never points at a discarded pick.
            Dim t = New Transaction(doc, "Restore Categories")
            If Not doc.IsModifiable Then t.Start()
            If roomRefNeedfixing Then roomRefCat.Visible(doc.ActiveView) = RoomsNeedFixing
            If roomOrigNeedfixing Then roomOriginalCat.Visible(doc.ActiveView) = RoomOriginalNeedfixing

            If t.HasStarted() Then t.Commit()
            retRef = Nothing
            Return Nothing
        End Try
    End Function

    'prompts user to pick an Area and returns that Area, if incLinks the user can select areas from linked documents
    Public Shared Function pickAnArea(Optional ByVal message As String = "Pick an Area",
                                   Optional ByRef retRef As Reference = Nothing,
                                   Optional ByVal incLinks As Boolean = False) As Autodesk.Revit.DB.Area

        ' Works like pickARoom for Areas, except that links are off by default and the area is
        ' taken from the resolved element itself, so an area found inside a link can be returned.
        Dim doc = MYactiveDoc.doc

        Dim areaRefCat As Category = doc.Settings.Categories.Item(BuiltInCategory.OST_Areas).SubCategories.Item("Reference")
        Dim areaOriginalCat As Category = doc.Settings.Categories.Item(BuiltInCategory.OST_Areas)

        Dim areasNeedFixing As Boolean = areaRefCat.Visible(doc.ActiveView)
        Dim areaRefNeedfixing As Boolean = False
        Dim areaOriginalNeedfixing As Boolean = areaOriginalCat.Visible(doc.ActiveView)
        Dim areaOrigNeedfixing As Boolean = False

        If Not makeCategoryVisible(doc.ActiveView, areaRefCat) Then
            MsgBox("Unable to pick areas in this view.")
            Return Nothing
        End If
        Try
            If Not areasNeedFixing Then
                If Not (doc.ActiveView.ViewTemplateId.IntegerValue <> -1) Then
                    areaRefCat.Visible(doc.ActiveView) = True
                    areaRefNeedfixing = True
                End If
            End If
        Catch ex As Exception

        End Try

        Try
            If Not areaOriginalNeedfixing Then
                If Not (doc.ActiveView.ViewTemplateId.IntegerValue <> -1) Then
                    areaOriginalCat.Visible(doc.ActiveView) = True
                    areaOrigNeedfixing = True
                End If
            End If
        Catch ex As Exception

        End Try
        ' areaLinkSelectionFilter is used when links are allowed and AreaSelectionFilter when they
        ' are not.
        Dim selFil As ISelectionFilter = New areaLinkSelectionFilter
        If Not incLinks Then selFil = New AreaSelectionFilter
        Dim pickedRef As Reference
        Try
            pickedRef = MYactiveUIDoc.uidoc.Selection.PickObject(ObjectType.Element, selFil, message)
            retRef = pickedRef
            Dim retArea As Autodesk.Revit.DB.Area = Nothing
            If pickedRef IsNot Nothing Then
                Dim refDoc As Document = Nothing
                ' myGetElement also receives refDoc, which is reused by the second pick.
                Dim refElem As Element = myGetElement(pickedRef, refDoc)
                If TypeOf refElem Is Autodesk.Revit.DB.Area Then
                    retArea = TryCast(refElem, Autodesk.Revit.DB.Area)
                Else
                    Try
                        pickedRef = MYactiveUIDoc.uidoc.Selection.PickObject(ObjectType.LinkedElement, New AreaRefSelectionFilter,
                                                                             "Pick area in linked document")
                        retRef = pickedRef
                        If pickedRef IsNot Nothing Then
                            retArea = TryCast(myGetElement(pickedRef, refDoc), Autodesk.Revit.DB.Area)
                        End If
                    Catch ex As Exception
                        retRef = Nothing
                        retArea = Nothing
                    End Try
                End If
            End If
            ' Same restore rule as pickARoom: a transaction is started only if none is open, and
            ' only categories changed here are reset.
            Dim t = New Transaction(doc, "Restore Categories")
            If Not doc.IsModifiable Then t.Start()
            If areaRefNeedfixing Then areaRefCat.Visible(doc.ActiveView) = areasNeedFixing
            If areaOrigNeedfixing Then areaOriginalCat.Visible(doc.ActiveView) = areaOriginalNeedfixing

            If t.HasStarted() Then t.Commit()

            Return retArea
        Catch ex As Exception
            ' The failure path restores visibility too and clears retRef.
            Dim t = New Transaction(doc, "Restore Categories")
            If Not doc.IsModifiable Then t.Start()
            If areaRefNeedfixing Then areaRefCat.Visible(doc.ActiveView) = areasNeedFixing
            If areaOrigNeedfixing Then areaOriginalCat.Visible(doc.ActiveView) = areaOriginalNeedfixing

            If t.HasStarted() Then t.Commit()
            retRef = Nothing
            Return Nothing
        End Try
    End Function

    'places "note" text in view, prompts user for location if point is not provided, keeps text horizontal, if view is provided text is placed on the view
    Public Shared Function placeNote(ByVal text As String, ByVal alignment As Integer, Optional ByVal view As Autodesk.Revit.DB.View = Nothing,
                                    Optional ByVal promptLocation As Boolean = False, Optional ByVal location As XYZ = Nothing,
                                    Optional ByVal promptMessage As String = "Location for note", Optional ByVal txtNoteType As TextNoteType = Nothing) _
                                    As TextNote

        ' A supplied view's own document is used so the note is created where that view lives.
        Dim doc = MYactiveDoc.doc
        If view IsNot Nothing Then doc = view.Document

        If location Is Nothing Then
            Try
                ' The location is picked with snapping off; cancelling returns Nothing before
                ' anything is created.
                location = MYactiveUIDoc.uidoc.Selection.PickPoint(Autodesk.Revit.UI.Selection.ObjectSnapTypes.None, promptMessage)
            Catch ex As Exception
                Return Nothing
            End Try
        End If

        ' Without a view the note goes in the active view of MYactiveDoc.doc.
        If view Is Nothing Then view = MYactiveDoc.doc.ActiveView
        Dim rgt = view.RightDirection
        Dim up = view.UpDirection
        Select Case alignment
            Case 1
            Case 2
            Case 3
            Case 4
            Case 5
            Case 6
            Case 7
            Case 8
            Case 9
        End Select
        ' Blank or whitespace-only text is replaced with "Unspecified".
        If String.IsNullOrWhiteSpace(text) Then text = "Unspecified"
        If txtNoteType Is Nothing Then
            ' Without a type, the first entry from getTextNoteTypes(Nothing, Nothing) is used.
            txtNoteType = getTextNoteTypes(Nothing, Nothing).First
        End If

        Dim newTxNote As TextNote
        Dim horAlignment As HorizontalTextAlignment = HorizontalTextAlignment.Center
        ' alignment follows a numeric-keypad layout: columns 1/4/7, 2/5/8 and 3/6/9 give left,
        ' centre and right; for example 9 gives Right with Top below. Values outside 1 to 9 keep
        ' Center and Middle.
        Select Case alignment
            Case 1, 4, 7
                horAlignment = HorizontalTextAlignment.Left
            Case 2, 5, 8
                horAlignment = HorizontalTextAlignment.Center
            Case 3, 6, 9
                horAlignment = HorizontalTextAlignment.Right
        End Select
        Dim verAlignment As VerticalTextAlignment = VerticalTextAlignment.Middle
        ' Rows 7 to 9 are top, 4 to 6 middle and 1 to 3 bottom.
        Select Case alignment
            Case 7, 8, 9
                verAlignment = VerticalTextAlignment.Top
            Case 4, 5, 6
                verAlignment = VerticalTextAlignment.Middle
            Case 1, 2, 3
                verAlignment = VerticalTextAlignment.Bottom
        End Select
        ' TextNote.Create changes the document, so the caller must have a transaction open; none
        ' is started here. Rotation 0 keeps the text horizontal.
        newTxNote = TextNote.Create(doc, view.Id, location, text, New TextNoteOptions() With {.TypeId = txtNoteType.Id, .HorizontalAlignment = horAlignment, .VerticalAlignment = verAlignment, .Rotation = 0.0, .KeepRotatedTextReadable = True})
        If newTxNote Is Nothing Then
            Return Nothing
        End If
        If txtNoteType IsNot Nothing Then newTxNote.TextNoteType = txtNoteType
        Return newTxNote
    End Function


    'returns the outline spanned by two points, kept flat in the plane parallel to a global axis when the points share that coordinate
    Public Shared Function pointsAsOutline(ByVal p1 As XYZ, ByVal p2 As XYZ) As Outline
        ' Builds an Outline whose low corner takes the minimum and whose high corner takes the
        ' maximum on each axis. Example: (5,1,3) and (2,4,3) share Z and give low (2,1,3) and high
        ' (5,4,3).
        Dim lowp, highp As XYZ
        lowp = Nothing
        highp = Nothing
        ' When a coordinate matches within 1e-8, p1's value is copied to both corners, so the
        ' outline has exactly zero thickness on that axis instead of a tiny gap. Z is checked
        ' first, then Y, then X.
        If nearlyequals(p1.Z, p2.Z, 0.00000001) Then
            lowp = New XYZ(Math.Min(p1.X, p2.X), Math.Min(p1.Y, p2.Y), p1.Z)
            highp = New XYZ(Math.Max(p1.X, p2.X), Math.Max(p1.Y, p2.Y), p1.Z)
        ElseIf nearlyequals(p1.Y, p2.Y, 0.00000001) Then
            lowp = New XYZ(Math.Min(p1.X, p2.X), p1.Y, Math.Min(p1.Z, p2.Z))
            highp = New XYZ(Math.Max(p1.X, p2.X), p1.Y, Math.Max(p1.Z, p2.Z))
        ElseIf nearlyequals(p1.X, p2.X, 0.00000001) Then
            lowp = New XYZ(p1.X, Math.Min(p1.Y, p2.Y), Math.Min(p1.Z, p2.Z))
            highp = New XYZ(p1.X, Math.Max(p1.Y, p2.Y), Math.Max(p1.Z, p2.Z))
        Else
            lowp = New XYZ(Math.Min(p1.X, p2.X), Math.Min(p1.Y, p2.Y), Math.Min(p1.Z, p2.Z))
            highp = New XYZ(Math.Max(p1.X, p2.X), Math.Max(p1.Y, p2.Y), Math.Max(p1.Z, p2.Z))
        End If

        Dim retoutline As Outline = New Outline(lowp, highp)

        Return retoutline

    End Function

    ''' <summary>
    ''' Creates and shows a modeless ProgressForm with range 0 to cnt and a step of 1, then brings
    ''' it to the front. A negative cnt becomes 1, while zero stays 0. The caller receives the form
    ''' and is responsible for updating and closing it.
    ''' </summary>
    Public Shared Function progressBar(cnt As Integer, Title As String, Optional ByVal resetAbort As Boolean = True) As ProgressForm
        Dim progForm As New ProgressForm With {.Text = Title, .HelpButton = True}
        progForm.Show()
        progForm.pBar.Minimum = 0
        If cnt < 0 Then cnt = 1
        progForm.pBar.Maximum = cnt
        progForm.pBar.Step = 1
        myBringToFront(progForm)
        progForm.label.Text = ""
        ' Clears the shared Abort flag unless resetAbort is False, so a new run does not inherit
        ' an earlier cancel.
        If resetAbort Then Abort = False

        Return progForm
    End Function

    ''' <summary>
    ''' Converts radians to degrees, e.g. Math.PI / 2 gives 90.
    ''' </summary>
    Public Shared Function rad2deg(ByVal Value As Double) As Double
        Return Value * 180 / Math.PI
    End Function

End Class
