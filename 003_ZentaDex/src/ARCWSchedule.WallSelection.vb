' Utilities behind the wall schedule command: they find the next free sheet number, check the
' schedule form's fields, draw detail lines, list parameter names, and let the user pick walls or
' wall references from a grid dialog or filter them by a rule. Filtering with the rule "(Pick)"
' loads a saved column list, passes it by reference to selectWallRefs, and stores the columns the
' user settles on. The selection routines loop around advancedErrorlogbox. A return of "4" reopens
' the dialog with a parameter chooser, "2" cancels, and any other value is read as the picked
' rows. Element lookups go through the shared MYactiveDoc.doc.
Imports System.IO
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Document
Imports Autodesk.Revit.DB.ExtensibleStorage
Imports Autodesk.Revit.DB.Visual
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Selection


Partial Public Class ARCWSchedule
    Implements IExternalCommand

    ''' <summary>
    ''' Strips the prefix from each matching sheet number and keeps the largest integer left over.
    ''' It then returns the prefix plus that value plus one, padded to places digits. For example,
    ''' sheets "A001", "A007" and "AX" with prefix "A" leave "001", "007" and "X". "X" is ignored,
    ''' so the result is "A" followed by 8 padded to 3 digits.
    ''' </summary>
    Public Shared Function findnextSheetNumber(ByVal sheetnamePrefix As String, ByVal numPreFix As String, Optional ByVal places As Integer = 3, Optional ByVal localDoc As Document = Nothing) As String
        'Util to find next available sheetnumber
        'if doc is nothing then use active doc
        setToMyActiveDocIfNothing(localDoc)
        Dim outString As String
        Dim sheets As List(Of View)
        sheets = getSheetsByNumber(numPreFix, localDoc)
        Dim maxNumber As Integer = 0
        If sheets.Count = 0 Then
            outString = numPreFix & padNum(0, places)
        Else
            ' Each item is cast to ViewSheet, so the list from getSheetsByNumber is expected to
            ' hold sheets only.
            For Each sheet As ViewSheet In sheets
                If sheet.SheetNumber.Contains(numPreFix) Then
                    Dim rval As String
                    ' Replace removes every occurrence of the prefix, not only a leading one.
                    rval = sheet.SheetNumber.Replace(numPreFix, "")
                    Try
                        ' The implicit String-to-Integer conversion throws on non-numeric text.
                        ' The empty Catch swallows it, so such sheets don't affect the maximum.
                        Dim i As Integer = rval
                        If i > maxNumber Then
                            maxNumber = i
                        End If

                    Catch ex As Exception


                    End Try
                End If
            Next
            ' Numbering continues after the highest number and does not reuse gaps: "A001" and
            ' "A005" give "A006".
            outString = numPreFix & myPadNum(maxNumber + 1, places)
        End If

        Return outString
    End Function
    ''' <summary>
    ''' Returns False after showing a message at the first failed check, and True only when every
    ''' check passes.
    ''' </summary>
    Public Shared Function verifyFields(ByVal d As ARCWScheduleForm) As Boolean


        If d.comboLegTemplateName.Text = "" Then

            MsgBox("Must name template. Please create a NEW name template before proceeding.")
            Return False

        End If

        ' Only X spacing and dimension offset are tested for blanks here; the Y spacing is checked
        ' only through the conversion below.
        If d.tbXGap.Text = "" Or d.tbDimOffset.Text = "" Then
            MsgBox("Invalid numeric value. Check Spacing and Dimension offset values.")
            Return False
        End If

        Try
            ' All three values, converted from project to native units, must be strictly positive.
            ' The non-short-circuit And runs every conversion, so a failure in any of them lands
            ' in the Catch.
            Dim noError As Boolean = unitsProjtoNative(d.tbXGap.Text) > 0 And unitsProjtoNative(d.tbYGap.Text) > 0 And unitsProjtoNative(d.tbDimOffset.Text) > 0
            If Not noError Then
                MsgBox("Invalid numeric value. Check Spacing and Dimension offset values.")
                Return False
            End If
        Catch ex As Exception
            ' Any conversion exception is reported as the same invalid-value message.
            MsgBox("Invalid numeric value. Check Spacing and Dimension offset values.")
            Return False
        End Try

        Return True

    End Function
    ''' <summary>
    ''' Adds a detail curve from p1 to p2 in v, or in the active view when v is Nothing. It opens
    ''' its own transaction only when the document is not already modifiable, so it can run inside a
    ''' caller's transaction or on its own.
    ''' </summary>
    Public Shared Function ARcreateDetailLine(ByVal p1 As XYZ, ByVal p2 As XYZ, Optional ByVal v As View = Nothing) As DetailCurve
        'helper function _could add layer to view here
        Dim l As Line = Line.CreateBound(p1, p2)
        Dim trans As Boolean = False

        If MYactiveDoc.doc.IsModifiable = False Then
            transStart("CreateLine")
            trans = True
        End If
        Dim l2 As DetailCurve = Nothing
        Try
            If v Is Nothing Then
                l2 = MYactiveDoc.doc.Create.NewDetailCurve(MYactiveDoc.doc.ActiveView, l)
            Else
                l2 = MYactiveDoc.doc.Create.NewDetailCurve(v, l)
            End If
        Finally
            ' Runs in Finally so the transaction this method started is closed even if
            ' NewDetailCurve throws. The exception still reaches the caller.
            If trans = True Then
                transStop(True, False, False)
            End If
        End Try
        Return l2

    End Function

    Public Shared Function setAllPars(ByVal typeCategory As BuiltInCategory) As String
        'get list of all possible parameters to select from


        Dim t As Element = getFirstFamilyTypebyBuiltInCategory(typeCategory)
        If Not t Is Nothing Then
        End If

        ' Fixed column names come first, then the parameter names of the category's first element
        ' type. Double quotes are stripped from the whole result.
        Dim aString As String = (wrap("Family Name", True) & wrap("Type Name", True) & wrap("Count", True) & wrap("Marks", True) & wrap("MarksSpace", True) & wrap("SillHeights", True) & wrap("Layers", True) & ListPars(t.Parameters, "", False, True, False, Nothing, ",", False, vbCrLf, False).ToString) _
            .Replace("""", "")

        Return aString

    End Function

    ''' <summary>
    ''' Returns a new ten-entry array each call. The first seven names match the fixed names in
    ''' setAllPars, followed by Width, Length and Level.
    ''' </summary>
    Public Shared Function extraPars() As String()
        'get list of all possible parameters to select from

        Dim mp(9) As String
        mp(0) = "Family Name"
        mp(1) = "Type Name"
        mp(2) = "Count"
        mp(3) = "Marks"
        mp(4) = "MarksSpace"
        mp(5) = "SillHeights"
        mp(6) = "Layers"
        mp(7) = "Width"
        mp(8) = "Length"
        mp(9) = "Level"

        Return mp

    End Function

    ''' <summary>
    ''' Shows one grid row per reference and returns the references whose rows the user picks, or
    ''' Nothing on cancel. Cells are joined by "{" and rows end with "}". The CntID cell holds the
    ''' row's position in wallRefs, which is how picked rows map back. selectedPars is ByRef, so the
    ''' columns finally used flow back to the caller.
    ''' </summary>
    Public Shared Function selectWallRefs(ByVal wallRefs As List(Of Reference), Optional ByVal mess As String = "Select Walls", Optional ByVal buttonTxt As String = "Select", Optional ByVal singView As Boolean = False, Optional ByVal helpIDString As String = Nothing, Optional ByVal showAllPars As Boolean = False, Optional ByRef selectedPars() As String = Nothing, Optional ByVal saveSuffix As String = "default") As List(Of Reference)
        'select walls in current view or other views

        If wallRefs.Count = 0 Then Return Nothing

        Dim parList As List(Of String)
        Dim parVal() As String
        Dim parValString As String
        Dim headerString As String = ""
        Dim itemString As String = ""
        Dim pickedIndex As String
        Dim outArray(,) As String
        Dim i, j, k As Integer

        parList = Nothing

        While (True)
            itemString = ""
            ' Columns are chosen only when none were supplied or the user asked for the chooser.
            ' Otherwise the supplied list is kept as it is.
            If selectedPars Is Nothing OrElse selectedPars.Count = 0 OrElse showAllPars = True Then
                If showAllPars = True Then
                    ' The chooser offers the first wall's parameters, with CntID and UniqueID
                    ' placed first.
                    parList = getallpars(myGetElement(wallRefs.First))
                    parList.Insert(0, "UniqueID")
                    parList.Insert(0, "CntID")
                    selectedPars = Utils.parsSelect(parList.ToArray, selectedPars, True, 1, saveSuffix)

                    ' Dismissing the chooser ends the whole selection.
                    If selectedPars Is Nothing Then Return Nothing
                Else
                    ' Default columns when nothing was supplied and the chooser was not requested.
                    headerString = "CntID{UniqueID{Mark{Type{Level"
                    selectedPars = stringToSingleArray(headerString)
                End If

            End If


            headerString = ""
            ' For example, with a header of "Mark{Type{", the name "Type" is skipped because
            ' "{Mark{Type{" contains "{Type{", while "Ty" is still added.
            For Each s As String In selectedPars

                ' Duplicate names are dropped by an exact name test against the header built so far.
                If Not ("{" & headerString).Contains("{" & s & "{") Then
                    headerString = headerString & s & "{"
                End If
            Next
            headerString = trimEnd(headerString, "{")

            i = 0
            ' i restarts at 0 on every pass, so CntID equals the reference's index in wallRefs;
            ' the third reference gets 2.
            For Each wallRef In wallRefs
                Dim wall As Wall = myGetElement(wallRef)
                For Each i2 In selectedPars
                    If i2 = "CntID" Then
                        itemString = itemString & i & "{"
                    Else
                        itemString = itemString & Utils.GetSetParVal(wall, i2) & "{"
                    End If
                Next
                i = i + 1

                ' Each row becomes, for example, "0{abc{101{Basic Wall{Level 1}": the trailing
                ' cell separator is dropped and the record separator is appended.
                itemString = trimEnd(itemString, "{")
                itemString = itemString & "}"

            Next
            outArray = stringToArray(itemString)

            'Add header if doesn't exist
            If parList Is Nothing Then
                ' The full parameter list is built even when the chooser was never opened, because
                ' the dialog needs it.
                parList = getallpars(myGetElement(wallRefs(0)))
                parList.Insert(0, "UniqueID")
                parList.Insert(0, "CntID")
            End If


            'now call modal selection
            'next to come back here, they would check default box to enforce those values be used

            pickedIndex = advancedErrorlogbox(outArray, mess, buttonTxt, "{", headerString, True, 1, "}", True, helpIDString, True, 0, False, Nothing, True, False, False, Nothing, False, False, False, parList.ToArray, stringToSingleArray(headerString), Nothing, False, "ARCW", wallRefs, True)
            ' "2" means cancel.
            If pickedIndex = "2" Then Return Nothing
            ' Any result other than "4" is treated as the picked rows and leaves the loop. "4"
            ' sets showAllPars and rebuilds the grid after the chooser.
            If pickedIndex <> "4" Then Exit While
            showAllPars = True
        End While

        'when you come back from a selection based on index of ouput here we then get the selscted pars indicies and collect the pars

        Dim outWallz(,) = stringToArray(pickedIndex)


        Dim outWallList = New List(Of Wall)
        Dim wallRefList As New List(Of Reference)
        Dim i3 As Integer

        Dim uiDoc As Document = myGetElement(wallRefs(0)).Document

        ' The first field of each returned row is used as an index into wallRefs. Rows whose field
        ' fails conversion or is out of range throw and are skipped.
        For i3 = 0 To outWallz.GetUpperBound(0)
            Try
                Dim wallRef As Reference = wallRefs.ElementAt(outWallz(i3, 0))
                wallRefList.Add(wallRef)
            Catch ex As Exception

            End Try
        Next i3
        Return wallRefList

    End Function
    ''' <summary>
    ''' Works like selectWallRefs but on Wall objects and without a CntID column. Picked rows are
    ''' resolved back to walls through the document instead of by list position.
    ''' </summary>
    Public Shared Function selectWalls(ByVal vl As List(Of Wall), Optional ByVal mess As String = "Select Walls", Optional ByVal buttonTxt As String = "Select", Optional ByVal singView As Boolean = False, Optional ByVal helpIDString As String = Nothing, Optional ByVal showAllPars As Boolean = False, Optional ByRef selectedPars() As String = Nothing, Optional ByVal saveSuffix As String = "default") As List(Of Wall)
        'select walls in current view or other views

        If vl.Count = 0 Then Return Nothing

        Dim parList As List(Of String)
        Dim parVal() As String
        Dim parValString As String
        Dim headerString As String = ""
        Dim itemString As String = ""
        Dim pickedIndex As String
        Dim outArray(,) As String
        Dim i, j, k As Integer

        parList = Nothing

        While (True)
            itemString = ""
            ' Same column-choice rule as in selectWallRefs, except that UniqueID is the only extra
            ' name put first.
            If selectedPars Is Nothing OrElse selectedPars.Count = 0 OrElse showAllPars = True Then
                If showAllPars = True Then
                    parList = getallpars(vl.First)
                    parList.Insert(0, "UniqueID")
                    selectedPars = Utils.parsSelect(parList.ToArray, selectedPars, True, 1, saveSuffix)

                    If selectedPars Is Nothing Then Return Nothing
                Else
                    headerString = "UniqueID{Mark{Type{Level"
                    selectedPars = stringToSingleArray(headerString)
                End If

            End If


            headerString = ""
            For Each s As String In selectedPars

                If Not headerString.Contains(s) Then
                    headerString = headerString & s & "{"
                End If
            Next
            headerString = trimEnd(headerString, "{")


            ' itemString is cleared at the top of each pass, so every pass rebuilds all rows.
            For Each wall As Wall In vl
                For Each i2 In selectedPars
                    itemString = itemString & GetSetParVal(wall, i2) & "{"
                Next
                itemString = trimEnd(itemString, "{") & "}"

            Next
            outArray = stringToArray(itemString)

            'Add header if doesn't exist
            If parList Is Nothing Then
                parList = getallpars(vl(0))
                parList.Insert(0, "UniqueID")
            End If


            'now call modal selection
            'next to come back here, they would check default box to ebforce those values be used

            pickedIndex = advancedErrorlogbox(outArray, mess, buttonTxt, "{", headerString, True, 1, "}", True, helpIDString, True, 0, False, Nothing, True, False, False, Nothing, False, False, False, parList.ToArray, stringToSingleArray(headerString), vl.Cast(Of Element).ToList)
            If pickedIndex = "2" Then Return Nothing
            If pickedIndex <> "4" Then Exit While
            showAllPars = True
        End While

        'when you come back from a selection based on index of ouput here we then get the selscted pars indicies and collect the pars

        Dim outWallz(,) = stringToArray(pickedIndex)


        Dim outWallList = New List(Of Wall)
        Dim i3 As Integer

        Dim uiDoc As Document = vl(0).Document
        ' The first field of each picked row is looked up with GetElement in the walls' document.
        ' Rows that yield no wall or throw are skipped.
        For i3 = 0 To outWallz.GetUpperBound(0)
            Try
                Dim wall As Wall = uiDoc.GetElement(outWallz(i3, 0))
                If Not wall Is Nothing Then
                    outWallList.Add(wall)
                End If
            Catch ex As Exception

            End Try
        Next i3
        Return outWallList

    End Function
    ''' <summary>
    ''' With "(Pick)", the user chooses interactively. Otherwise the method keeps the references
    ''' whose wall, or whose wall's type when filterElement is False, passes
    ''' ImportExportFormatted.complexRule, in input order.
    ''' </summary>
    Public Shared Function filterCurtainWallRefsbyParameter(ByVal wallRefs As List(Of Reference), ByVal filterRule As String, Optional filterElement As Boolean = False) As IList(Of Reference)
        Dim parSelectString As String
        Dim wallcolmod As List(Of Wall) = New List(Of Wall)
        Dim addedIDs As New List(Of ElementId)
        Dim filteredRefs As List(Of Reference) = New List(Of Reference)
        Dim idCompare As New elementIDComparer()

        If filterRule = "(Pick)" Then
            parSelectString = ""
            ' Called with False before the dialog and with True afterwards, under the same keys
            ' and default, so the columns chosen in the dialog are what the next run starts with.
            getSetStrVar("WallRefs", parSelectString, "WallPars", False, "CntID{UniqueID{Mark{Type{Level")
            If String.IsNullOrEmpty(parSelectString) Then parSelectString = "CntID{UniqueID{Mark{Type{Level" 'failsafe, should default pars
            Dim tmpStringArray() As String = stringToSingleArray(parSelectString)

            ' tmpStringArray is passed ByRef and holds the user's final column list afterwards.
            Dim wallListsModeless As List(Of Reference) = selectWallRefs(wallRefs, "Select walls", "Select", False, Nothing, False, tmpStringArray)

            If Not tmpStringArray Is Nothing Then
                parSelectString = arrayToString(tmpStringArray)
                getSetStrVar("WallRefs", parSelectString, "WallPars", True, "CntID{UniqueID{Mark{Type{Level")
            End If

            ' This is Nothing when the user cancels either dialog.
            Return wallListsModeless 'select the walls

        End If

        For Each wallRef As Reference In wallRefs
            Dim wall As Wall
            Dim idType As ElementId = ElementId.InvalidElementId
            wall = myGetElement(wallRef)

            If filterElement = True Then
                idType = wall.Id
            Else
                wall.GetTypeId()
            End If

            If addedIDs.Contains(idType, idCompare) Then
                addedIDs.Add(idType)
                Continue For
            End If

            If filterElement = True Then
                ' With filterElement True, the rule is tested on the wall itself.
                If ImportExportFormatted.complexRule(wall, filterRule) Then
                    'the rule check has already been done. this is for remebering typeids for same type as already processed and excluded
                    addedIDs.Add(idType)
                    wallcolmod.Add(wall)
                    filteredRefs.Add(wallRef)
                End If
            Else
                ' Otherwise the rule is tested on the wall's type element, so walls of the same
                ' type pass or fail together.
                If ImportExportFormatted.complexRule(myGetElement(wall.GetTypeId), filterRule) Then
                    'the rule check has already been done. this is for remebering typeids for same type as already processed and excluded
                    addedIDs.Add(wall.Id)
                    wallcolmod.Add(wall)
                    filteredRefs.Add(wallRef)
                End If
            End If

        Next

        Return filteredRefs

    End Function
    ''' <summary>
    ''' Same rule filter as filterCurtainWallRefsbyParameter, on Wall objects. "(Pick)" uses
    ''' selectWalls with its default columns, and no column list is saved.
    ''' </summary>
    Public Shared Function filterCurtainWallsbyParameter(ByVal walls As List(Of Wall), ByVal filterRule As String, Optional filterElement As Boolean = False) As IList(Of Wall)
        Dim parSelectString As String
        Dim wallcolmod As List(Of Wall) = New List(Of Wall)
        Dim addedIDs As New List(Of ElementId)
        Dim idCompare As New elementIDComparer()

        If filterRule = "(Pick)" Then
            Return selectWalls(walls, "Select walls")

        End If


        For Each wall As Wall In walls

            Dim idType As ElementId = ElementId.InvalidElementId
            If filterElement = True Then
                idType = wall.Id
            Else
                wall.GetTypeId()
            End If

            If addedIDs.Contains(idType, idCompare) Then
                addedIDs.Add(idType)
                Continue For
            End If

            If filterElement = True Then
                If ImportExportFormatted.complexRule(wall, filterRule) Then
                    'the rule check has already been done. this is for remebering typeids for same type as already processed and excluded
                    addedIDs.Add(idType)
                    wallcolmod.Add(wall)
                End If
            Else
                If ImportExportFormatted.complexRule(myGetElement(wall.GetTypeId), filterRule) Then
                    'the rule check has already been done. this is for remebering typeids for same type as already processed and excluded
                    addedIDs.Add(wall.Id)
                    wallcolmod.Add(wall)
                End If
            End If

        Next

        ' The walls that passed, in input order.
        Return wallcolmod

    End Function


    ''' <summary>
    ''' Returns the first element type of the category in the active document. Any failure,
    ''' including an empty result where First throws, gives Nothing.
    ''' </summary>
    Public Shared Function getFirstFamilyTypebyBuiltInCategory(builtInCat As BuiltInCategory) As Element
        Try

            Dim filter As ElementCategoryFilter = New ElementCategoryFilter(builtInCat)

            Return New FilteredElementCollector(MYactiveDoc.doc).WherePasses(filter).WhereElementIsElementType.ToElements.First
        Catch ex As Exception
            Return Nothing
        End Try


    End Function
    ''' <summary>
    ''' Matches dimension types by name, ignoring case, so "linear" finds "Linear". When nothing
    ''' matches it returns the first dimension type collected, which requires the document to hold
    ''' at least one.
    ''' </summary>
    Public Shared Function getDimStyle(ByVal dsName As String) As DimensionType

        Dim filter As ElementClassFilter = New ElementClassFilter(GetType(DimensionType))

        Dim dimStyleList As IList(Of Element) = New FilteredElementCollector(MYactiveDoc.doc).WherePasses(filter).ToElements
        Dim dimcolmod As New List(Of Element)

        For i As Integer = 0 To dimStyleList.Count - 1
            ' The class filter limits the list to DimensionType elements, so this cast holds for
            ' every item.
            Dim d As DimensionType = dimStyleList(i)
            If d.Name.ToLower = dsName.ToLower Then Return d
        Next

        'return default
        Return TryCast(dimStyleList(0), DimensionType)

    End Function

End Class
