' Places and maintains "tape" annotations along walls in Revit, each showing the value of a chosen
' wall parameter such as Fire Rating. Execute stores the application handles in shared fields and
' calls RunMain, which loops on a dialog; the button that closed the dialog decides whether tape
' is placed (on all walls in the view or on picked walls), brought up to date with current wall
' values, or deleted. Tape is made of line-based instances from one family and point instances
' from another. Two text parameters on each tape element link it to its wall and record
' 'kind{parameter{value', and the update pass parses both back. The shared parType, parToUse and
' isInstance carry the current parameter choice between methods, and values read back from
' existing tape overwrite them. genLine handles a single picked element that is not a Wall.
#Region "Namespaces"
Imports System
Imports System.Collections.Generic
Imports System.Linq
Imports System.IO
Imports Autodesk.Revit
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Selection
Imports Autodesk.Revit.DB.Structure
Imports System.Runtime.InteropServices.Marshal
#End Region 'Namespaces

''' <summary>
''' Manual transaction mode leaves every transaction to this command, which opens and closes them
''' through transStart, transStop and a SubTransaction.
''' </summary>
<Autodesk.Revit.Attributes.Transaction(Autodesk.Revit.Attributes.TransactionMode.Manual)>
<Autodesk.Revit.Attributes.Journaling(Autodesk.Revit.Attributes.JournalingMode.UsingCommandData)>
Public Class firewall : Implements Autodesk.Revit.UI.IExternalCommand
    ''' <summary>
    ''' Execute sets these handles on every run. Being Shared, they and the settings below keep
    ''' their values between runs for as long as the add-in's assembly stays loaded.
    ''' </summary>
    Public Shared mdoc As Autodesk.Revit.UI.UIDocument
    Public Shared app As Autodesk.Revit.ApplicationServices.Application
    Public Shared commandData As Autodesk.Revit.UI.ExternalCommandData
    Public Shared uiapp As Autodesk.Revit.UI.UIApplication
    ''' <summary>
    ''' Default parameter name. The dialog replaces it on each OK, and the update pass replaces it
    ''' with the parameter stored on each tape it reads.
    ''' </summary>
    Public Shared parToUse As String = "Fire Rating"
    ''' <summary>
    ''' Always ends in '-' while in use. Joined with parToUse and a value, it forms type and style
    ''' names such as 'WallType-Fire Rating-2 HR'.
    ''' </summary>
    Public Shared parType As String = "WallType-"
    ''' <summary>
    ''' When True, the value is read from the wall itself; otherwise it is read from the wall's
    ''' type.
    ''' </summary>
    Public Shared isInstance As Boolean = False
    ''' <summary>
    ''' Tape offset in internal units, kept as a string. genLine shows it as the default and stores
    ''' the user's last entry back here.
    ''' </summary>
    Public Shared offsetDist As String = "0.33"
    ''' <summary>
    ''' Revit entry point. It fills the shared handles before RunMain and genLine read them, runs
    ''' the tool, calls transStop once more, and returns Succeeded whatever RunMain did.
    ''' </summary>
    Public Function Execute(commandData As Autodesk.Revit.UI.ExternalCommandData, ByRef message As String, elements As Autodesk.Revit.DB.ElementSet) As Autodesk.Revit.UI.Result Implements Autodesk.Revit.UI.IExternalCommand.Execute
        app = commandData.Application.Application
        mdoc = commandData.Application.ActiveUIDocument
        uiapp = commandData.Application
        myDocInit(commandData)
        timedLicenseCheck.regularCheckLicense()
        RunMain()
        transStop(True, False, False)
        Return Autodesk.Revit.UI.Result.Succeeded
    End Function

    ''' <summary>
    ''' Turns on visibility in view for the named category and for its hidden subcategories whose
    ''' names contain subcatWild, ignoring case. It returns one log row per change, or Nothing when
    ''' no category of that name exists. With the default subcatWild of Nothing, only the category
    ''' itself is handled.
    ''' </summary>
    Public Shared Function showCategory(catName As String, view As View, Optional subcatWild As String = vbNullString, Optional makeVisible As Boolean = False) As String
        Dim cat As Category = getCat(catName, "", Nothing, BuiltInCategory.INVALID)
        If cat Is Nothing Then Return Nothing
        Dim errmsg As String = ""
        ' An already visible category is left alone and only its hidden matching subcategories are
        ' switched on. makeVisible matters only when the category itself is hidden.
        If cat.Visible(view) Then
            If (Not subcatWild Is Nothing) And (Not cat.SubCategories Is Nothing) Then
                For Each sc As Category In cat.SubCategories
                    ' And and AndAlso share one precedence level, left to right, so this reads
                    ' (name match And control allowed) AndAlso hidden. A subcategory is changed
                    ' only while it is hidden, so repeat calls add no rows.
                    If sc.Name.ToLower.Contains(subcatWild.ToLower) And sc.AllowsVisibilityControl(view) AndAlso sc.Visible(view) = False Then
                        Debug.WriteLine("Setting Visibility of " & sc.Name)
                        sc.Visible(view) = True
                        errmsg &= sc.Name & "{Sub Category of " & cat.Name & " made visible" & vbCrLf
                    End If
                Next
            End If
        Else
            ' With makeVisible False, a hidden category is left hidden and its subcategories are
            ' not touched, so an empty string comes back.
            If makeVisible Then
                cat.Visible(view) = True
                errmsg &= cat.Name & "{Made visible" & vbCrLf
                If (Not subcatWild Is Nothing) And (Not cat.SubCategories Is Nothing) Then
                    For Each sc As Category In cat.SubCategories
                        If sc.Name.ToLower.Contains(subcatWild.ToLower) And sc.AllowsVisibilityControl(view) AndAlso sc.Visible(view) = False Then
                            Debug.WriteLine("Setting Visibility of " & sc.Name)
                            sc.Visible(view) = True
                            errmsg &= sc.Name & "{Sub Category of " & cat.Name & " made visible" & vbCrLf
                        End If
                    Next
                End If
            End If
        End If
        ' Rows look like 'Lines{Made visible' plus a line break. When RunMain joins results, a
        ' Nothing from an unknown category concatenates as an empty string.
        showCategory = errmsg
    End Function
    ''' <summary>
    ''' Runs the dialog loop and carries out the chosen action. Tagging and updating share the same
    ''' type lookup, creation and line-style rules, and every visible change happens inside a
    ''' transaction that transStart opens and transStop closes.
    ''' </summary>
    Public Sub RunMain()
        Dim numTypes As Integer
        Dim ptfamsym As FamilySymbol

        Dim activeview As View = doc.ActiveView
        Dim activeViewPlan As Boolean = False

        ' ViewType names are matched by substring, so FloorPlan, CeilingPlan, AreaPlan and
        ' EngineeringPlan all count as plan views.
        If activeview.ViewType.ToString.Contains("lan") Then 'in planview
            activeViewPlan = True
        End If
        ' viewz2 is the Z given to both ends of straight tape lines, taken from
        ' ExtensionsModule.mySketchPlane for this view.
        Dim viewz2 As Double = ExtensionsModule.mySketchPlane(activeview, Nothing)
        ' Only views whose ViewType name contains 'lan' or 'ection' (for example FloorPlan or
        ' Section) go on. Any other view ends the command with a message before initTrans is
        ' called.
        If Not activeViewPlan And Not activeview.ViewType.ToString.Contains("ection") Then
            MsgBox("ZentaDex Wall taping only handles plan and section views.")
            Exit Sub
        End If

        initTrans(True)

        Dim fireOutline As Outline
        Dim fireFilter As BoundingBoxIntersectsFilter

        Dim f As New firewallForm
        ' Each pass handles one dialog result. Continue While shows the dialog again, while Exit
        ' While or Exit Sub ends the command; closing the dialog with anything but OK also ends
        ' it.
        While f.ShowDialog = Windows.Forms.DialogResult.OK
            parToUse = f.comboPar.Text
            isInstance = f.rbInstance.Checked
            ' The prefix becomes part of every tape type, style and stored value, so switching
            ' between Instance and Type works on a separate set of types.
            If isInstance Then
                parType = "WallInstance-"
            Else
                parType = "WallType-"
            End If
            Dim linefamname As String = "line_based_text"
            Dim ptfamname As String = "textAtPt"
            ' With Multi ticked, the '-multiline' line family is used; the point family stays the
            ' same either way.
            If f.cbMulti.Checked Then linefamname &= "-multiline"
            Dim linefam = getFamilybyName(linefamname, Nothing)
            Dim ptfam = getFamilybyName(ptfamname, Nothing)
            ' Both families must exist before anything else runs; a missing one is loaded on
            ' request or the pass ends.
            If linefam Is Nothing Or ptfam Is Nothing Then
                ' ActiveControl stands for the button that closed the dialog. For Delete there is
                ' nothing to remove when a family is absent, so no load is offered and the dialog
                ' reopens.
                If Not f.ActiveControl.Equals(f.cmdDelete) Then
                    If MsgBoxResult.Yes <> MsgBox("Load the default families '" & linefamname & "' and '" & ptfamname & "' families?", MsgBoxStyle.YesNo) Then
                        Continue While
                    End If
                    ' LoadFamily fills linefam or ptfam through its out argument from the families
                    ' folder under Command.arInstall. If the load fails the variable stays
                    ' Nothing, which the check after this block catches.
                    transStart("Wall Tape - LoadFamilies", False)
                    If linefam Is Nothing Then mdoc.Document.LoadFamily(Command.arInstall & "families\" & linefamname & ".rfa", linefam)
                    If ptfam Is Nothing Then mdoc.Document.LoadFamily(Command.arInstall & "families\" & ptfamname & ".rfa", ptfam)
                    ' Each call matches subcategories whose names contain the prefix plus
                    ' parameter, e.g. 'WallType-Fire Rating', so the tape's own subcategories are
                    ' shown along with their parent categories.
                    Dim cstring As String = showCategory("Detail Items", activeview, parType & parToUse, True)
                    cstring = cstring & showCategory("Generic Models", activeview, parType & parToUse, True)
                    cstring = cstring & showCategory("Lines", activeview, parType & parToUse, True)
                    cstring = cstring & showCategory("Generic Annotations", activeview, parType & parToUse, True)
                    ' showCategory rows end in vbCrLf, which is passed here as the row separator,
                    ' and '{' splits each row into the Category and Operation columns.
                    Call advancedErrorlogbox(cstring, "Category Visibility Changed", "OK", "{", vbCrLf, "Category{Operation", False, "FIREWALL TAPE", False, 1, 0, 0, Nothing, False, True, Nothing, True, True, True, "", False, False, Nothing, False, Nothing, False)

                    transStop(False, False, False)
                Else
                    MsgBox("Nothing to delete. Consider changing the 'Multi' checkbox value.")
                    Continue While
                End If
            End If
            ' Reached only if loading was attempted and still left a family missing; the command
            ' stops without changing anything else.
            If linefam Is Nothing Or ptfam Is Nothing Then
                MsgBox("Unable to load either " & linefamname & " or " & ptfamname & ". These should be in " & Command.arInstall & "families\. Routine aborted.")
                Exit Sub
            End If
            ' Both tape families get the two text parameters. famEidPar identifies the wall a tape
            ' belongs to and wallTapePar records what it shows; the update pass reads both back.
            addProjectParameterToFamilyForge(linefam, wallFinishesTape.famEidPar, GroupTypeId.Text, SpecTypeId.String.Text, True, "")
            addProjectParameterToFamilyForge(ptfam, wallFinishesTape.famEidPar, GroupTypeId.Text, SpecTypeId.String.Text, True, "")
            addProjectParameterToFamilyForge(linefam, wallFinishesTape.wallTapePar, GroupTypeId.Text, SpecTypeId.String.Text, True, "")
            addProjectParameterToFamilyForge(ptfam, wallFinishesTape.wallTapePar, GroupTypeId.Text, SpecTypeId.String.Text, True, "")
            ' linefamsyms is the line family's type list at this moment. Types created later are
            ' found because createNewLineType receives this list.
            Dim linefamsyms As List(Of FamilySymbol) = getFamilySymbolSet(linefam, Nothing, False)
            ' Line styles whose names contain the prefix and parameter. The first of them is the
            ' fallback style whenever no per-value style matches.
            Dim linegrstyles As List(Of GraphicsStyle) = getLineStyles(parType & parToUse, Nothing, True, False, CategoryType.AnalyticalModel)
            ' Casting ActiveControl to Button assumes the dialog closed from one of its buttons;
            ' the button's Name selects update, tag or delete below.
            Dim b As Windows.Forms.Button = f.ActiveControl
            If b.Name = f.cmdUpdView.Name OrElse b.Name = f.cmdUpdAll.Name Then
                Dim searchalldocs As Boolean = False
                ' Update View scans instances in the active view only, and Update All scans the
                ' whole document.
                If b.Name.Equals(f.cmdUpdAll.Name) Then
                    searchalldocs = True
                End If
                ' Ids to delete are gathered during the scan and removed in one call after both
                ' passes, so no element disappears while later lookups in the loop still reach it.
                ' groupsProcessed makes sure a group's curve is restyled only once.
                Dim deleteIds As New List(Of ElementId)
                Dim groupsProcessed As New List(Of ElementId)
                Dim report As String = ""
                Dim codefams As Boolean = False
                Dim curdoc = doc
                Dim numLineTypes As Integer = 0
                Dim numPoints As Integer = 0
                Dim numDeleted As Integer = 0
                transStart("UpdWallTape", False)
                ' Pass 0 visits the line tape (detail components whose type belongs to linefam)
                ' and pass 1 the point tape (generic annotations of ptfam). Restyling and deleting
                ' grouped curves happen only in pass 1.
                For i = 0 To 1
                    Dim fams As New List(Of ElementId)
                    If i = 0 Then
                        fams = getFamiliesInView(linefam, BuiltInCategory.OST_DetailComponents, searchalldocs)
                    Else
                        fams = getFamiliesInView(ptfam, BuiltInCategory.OST_GenericAnnotation, searchalldocs)
                    End If
                    numTypes += fams.Count
                    For Each fgr As ElementId In fams
                        Dim fgr1 As FamilyInstance = myGetElement(fgr, Nothing)
                        Dim famval As String = GetSetParVal(fgr1, wallFinishesTape.famEidPar, "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)  'Basically just the element Id of the master unique parameter wall

                        ' The link value is split on '{'. Two parts mean the wall is in this
                        ' document and part 0 is its element id. Three parts mean part 2 is
                        ' matched against linked document titles. E.g. 'a{b' has upper bound 1,
                        ' while 'a{b{Tower' has upper bound 2 and leads to a search for a link
                        ' whose title contains 'Tower'.
                        Dim parval() = famval.Split("{")

                        Dim MasterWall As Element = Nothing
                        Dim lDocs = GetLinkedDocuments(doc, "")
                        If parval.GetUpperBound(0) = 1 Then
                            MasterWall = doc.GetElement(New ElementId(CInt(parval(0))))
                            Dim walldoc = doc
                        ElseIf parval.GetUpperBound(0) = 2 Then
                            For Each ld In lDocs
                                ' The loop does not stop on a hit, so when several link titles
                                ' contain the text, the last match wins.
                                If ld.Title.Contains(parval(2)) Then MasterWall = ld.GetElement(New ElementId(CInt(parval(0))))
                            Next
                        Else
                            ' Any other shape, including a value with no '{', cannot be traced to
                            ' a wall. Such tape is queued for deletion only when Delete is ticked
                            ' and is otherwise left as it is.
                            If f.cbDelete.Checked Then
                                deleteIds.Add(fgr1.Id)
                                numDeleted += 1
                            End If
                            Continue For
                        End If
                        ' A found wall means the tape is still hosted and may need updating.
                        ' Nothing means the wall is gone or its link was not found; the Else
                        ' branch handles that case.
                        If Not MasterWall Is Nothing Then
                            Dim firevalp As String = GetSetParVal(fgr1, wallFinishesTape.wallTapePar, "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)  'the parameters that will be set already for existing items "fire rating{value"
                            ' wallTapePar holds 'kind{parameter{value', e.g. 'WallType{Fire
                            ' Rating{1 HR'. Exactly three parts are needed; any other shape leaves
                            ' this tape untouched.
                            Dim fireval() = firevalp.Split("{")
                            If fireval.GetUpperBound(0) = 2 Then
                                ' then readset everything
                                parType = fireval(0) & "-"
                                ' The shared parType and parToUse are overwritten from each tape,
                                ' so tape for different parameters is checked against its own
                                ' parameter. Later code in this run, including the NA and delete
                                ' branches, keeps the last values read. 'WallType' gets its '-'
                                ' back here to match the name format.
                                parToUse = fireval(1)
                                Dim valOld = fireval(2)
                                Dim wall As Wall = MasterWall
                                Dim etype As Element
                                ' A kind containing 'stance' (WallInstance) reads from the wall
                                ' itself. Otherwise the type comes from wall.Document, which for a
                                ' linked wall is the link document.
                                If parType.Contains("stance") Then
                                    etype = wall
                                Else
                                    etype = wall.Document.GetElement(wall.GetTypeId)
                                End If

                                Dim val = GetSetParVal(etype, parToUse, "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                                If Not String.IsNullOrWhiteSpace(val) Then
                                    ' A tape whose stored value still equals the wall's value is
                                    ' skipped. A blank current value also falls through with no
                                    ' change.
                                    If val = valOld Then
                                        Continue For
                                    Else
                                        'Do update
                                        Dim fsym = getSymbol(linefamsyms, parType & parToUse & "-" & val)
                                        Dim newlinetxt = val

                                        ' Missing line or point types are created only when Create
                                        ' is ticked. Otherwise a three-column report row is added
                                        ' and this tape keeps its old type.
                                        If fsym Is Nothing Then
                                            If f.cbCreate.Checked Then
                                                wallFinishesTape.createNewLineType(parType, parToUse, val, linefam, linegrstyles, linefamname, linefamsyms, fsym, newlinetxt, Nothing)
                                            Else
                                                report &= "Line Type does not exist and creation not enabled{" & parType & parToUse & "-" & val & "{No change}"
                                                Continue For
                                            End If
                                        End If
                                        ptfamsym = getFamilybyNameandType(ptfamname, parType & parToUse & "-" & val, False, True)
                                        If ptfamsym Is Nothing Then
                                            If f.cbCreate.Checked Then
                                                wallFinishesTape.createNewPointType(parType, parToUse, val, ptfam, linegrstyles, ptfamname, linefamsyms, ptfamsym, newlinetxt)
                                            Else
                                                report &= "Point Type does not exist and creation not enabled{" & parType & parToUse & "-" & val & "{No change}"
                                                Continue For
                                            End If
                                        End If
                                        myActivate(ptfamsym)
                                        Dim lsfound As Boolean = False
                                        Dim targetgrstyle As GraphicsStyle
                                        ' The first style in the list is the fallback; a style
                                        ' whose name contains 'prefix parameter-value' in lower
                                        ' case replaces it. With Multi unticked, '-generic' is
                                        ' searched instead, and linegrstyles becomes that narrower
                                        ' list for every later tape in this run.
                                        If linegrstyles.Count > 0 Then
                                            targetgrstyle = linegrstyles.Item(0)
                                        End If
                                        Dim ls = parType & parToUse & "-" & val.ToLower
                                        If Not f.cbMulti.Checked Then
                                            ls = "-generic"
                                            linegrstyles = getLineStyles(ls, Nothing, True, False, CategoryType.AnalyticalModel)
                                        End If
                                        If linegrstyles.Count > 0 Then
                                            For Each lstyle In linegrstyles
                                                If lstyle.Name.ToLower.Contains(ls.ToLower) Then
                                                    lsfound = True
                                                    targetgrstyle = lstyle
                                                    Exit For
                                                End If
                                            Next
                                        End If
                                        ' The tape is still retyped when no style matches; the
                                        ' report notes which name was searched.
                                        If Not lsfound Then report &= "No matching 'LINE STYLE' in PROJECT for " & parToUse & " value """ & ls & """}"
                                        If String.IsNullOrWhiteSpace(val) Then
                                            Continue For
                                        End If
                                        ' Looked up again because a type may have been created
                                        ' just above.
                                        fsym = getSymbol(linefamsyms, parType & parToUse & "-" & val)
                                        If Not fsym Is Nothing Then
                                            fsym.Activate()
                                            If i = 0 Then 'Linebased and has a start/end
                                                ' Setting Symbol retypes the existing instance in
                                                ' place, so the tape keeps its position.
                                                fgr1.Symbol = fsym
                                                ' The stored value is rewritten, e.g. to
                                                ' 'WallType{Fire Rating{2 HR', so the next update
                                                ' compares against the new value.
                                                GetSetParVal(fgr1, wallFinishesTape.wallTapePar, ExtensionsModule.trimEnd(parType, "-") & "{" & parToUse & "{" & val, False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                                                report = report & "Updated Wall Tape Line{" & valOld & "{" & val & "}"
                                            Else
                                                fgr1.Symbol = ptfamsym
                                                GetSetParVal(fgr1, wallFinishesTape.wallTapePar, ExtensionsModule.trimEnd(parType, "-") & "{" & parToUse & "{" & val, False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                                                report = report & "Updated Wall Tape Point{" & valOld & "{" & val & "}"
                                                Dim pt = TryCast(fgr1.Location, LocationPoint).Point
                                                Dim filGrLines As List(Of Element) = collectorsAR.collectorElemInView(doc.ActiveView.Id, Nothing).OfCategory(BuiltInCategory.OST_Lines).ToElements
                                                ' A point placed along a curved wall sits in a group
                                                ' with its detail curve. The first curve in the
                                                ' active view that has the same group id gets the
                                                ' chosen style, and the group is then marked as
                                                ' done.
                                                If Not fgr1.GroupId = ElementId.InvalidElementId Then
                                                    If Not groupsProcessed.Contains(fgr1.GroupId) Then 'make sure we only process the group once (i.e. the point)
                                                        For Each grO As DetailCurve In filGrLines
                                                            If grO.GroupId.Equals(fgr1.GroupId) Then
                                                                grO.LineStyle = targetgrstyle
                                                                groupsProcessed.Add(grO.GroupId)
                                                                Exit For
                                                            End If
                                                        Next
                                                    End If
                                                End If
                                            End If
                                            If codefams Then numLineTypes += 1
                                        End If
                                    End If
                                End If
                            End If
                        Else
                            ' Tape whose wall is gone: with Delete ticked the instance is queued.
                            ' For a grouped point, the first detail curve found in its group and
                            ' the group id are queued as well.
                            If f.cbDelete.Checked Then
                                Dim delvalp As String = GetSetParVal(fgr1, wallFinishesTape.wallTapePar, "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                                Dim delval() = delvalp.Split("{")
                                ' The stored kind and parameter only label the report row here,
                                ' but they also replace the shared parType and parToUse.
                                If delval.GetUpperBound(0) = 2 Then
                                    parType = delval(0) & "-"
                                    parToUse = delval(1)
                                    Dim valOld = delval(2)
                                    report &= "Deleting unhosted item{" & parType & parToUse & "-" & valOld & "}"
                                End If
                                deleteIds.Add(fgr1.Id)
                                If i = 1 AndAlso Not fgr1.GroupId = ElementId.InvalidElementId AndAlso Not groupsProcessed.Contains(fgr1.GroupId) Then
                                    Dim delLines As List(Of Element) = collectorsAR.collectorElemInView(doc.ActiveView.Id, Nothing).OfCategory(BuiltInCategory.OST_Lines).ToElements
                                    For Each grO As DetailCurve In delLines
                                        If grO.GroupId.Equals(fgr1.GroupId) Then
                                            deleteIds.Add(grO.Id)
                                            deleteIds.Add(fgr1.GroupId)
                                            Exit For
                                        End If
                                    Next
                                End If
                            Else
                                ' Without Delete, orphaned tape is retyped to an NA type, e.g.
                                ' 'WallType-Fire Rating-NA', and stays in place. If the stored
                                ' value is not in three parts, the name uses whatever parType and
                                ' parToUse currently hold.
                                Dim navalp As String = GetSetParVal(fgr1, wallFinishesTape.wallTapePar, "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                                Dim naval() = navalp.Split("{")
                                Dim oldval As String = ""
                                If naval.GetUpperBound(0) = 2 Then
                                    parType = naval(0) & "-"
                                    parToUse = naval(1)
                                    oldval = naval(2)
                                    report &= "Setting unhosted item to NA{" & parType & parToUse & "-" & oldval & "}"
                                End If
                                If i = 0 Then
                                    ' Found by substring in the list fetched before the loop, or
                                    ' created below.
                                    Dim naSym As FamilySymbol = getSymbol(linefamsyms, parType & parToUse & "-NA")
                                    Dim natxt As String = "NA"
                                    If naSym Is Nothing Then
                                        ' A missing NA line type is created whether or not Create
                                        ' is ticked, with red (255, 0, 0) passed as its color.
                                        wallFinishesTape.createNewLineType(parType, parToUse, "NA", linefam, linegrstyles, linefamname, linefamsyms, naSym, natxt, New Autodesk.Revit.DB.Color(255, 0, 0))
                                    End If
                                    If Not naSym Is Nothing Then
                                        myActivate(naSym)
                                        fgr1.Symbol = naSym
                                    End If
                                Else
                                    ' The Family overload of getSymbol reads the family's current
                                    ' types, so a point NA type created for an earlier tape in
                                    ' this run is found.
                                    Dim naPtSym As FamilySymbol = getSymbol(ptfam, parType & parToUse & "-NA")
                                    Dim naPtTxt As String = "NA"
                                    If naPtSym Is Nothing Then
                                        Dim ptfamsyms As List(Of FamilySymbol) = getFamilySymbolSet(ptfam, Nothing, False)
                                        wallFinishesTape.createNewPointType(parType, parToUse, "NA", ptfam, linegrstyles, ptfamname, ptfamsyms, ptfamsym, naPtTxt)
                                    Else
                                        ptfamsym = naPtSym
                                    End If
                                    If Not ptfamsym Is Nothing Then
                                        myActivate(ptfamsym)
                                        fgr1.Symbol = ptfamsym
                                    End If
                                    ' A grouped NA point restyles its group's first detail curve
                                    ' to a style containing 'prefix parameter-NA', or '-generic'
                                    ' when Multi is off. If no style matches, it falls back to the
                                    ' first style in the list.
                                    If Not fgr1.GroupId = ElementId.InvalidElementId AndAlso Not groupsProcessed.Contains(fgr1.GroupId) Then
                                        Dim naLines As List(Of Element) = collectorsAR.collectorElemInView(doc.ActiveView.Id, Nothing).OfCategory(BuiltInCategory.OST_Lines).ToElements
                                        Dim naStyle As GraphicsStyle
                                        If linegrstyles.Count > 0 Then
                                            naStyle = linegrstyles.Item(0)
                                        End If
                                        Dim nals = parType & parToUse & "-NA"
                                        If Not f.cbMulti.Checked Then
                                            nals = "-generic"
                                            linegrstyles = getLineStyles(nals, Nothing, True, False, CategoryType.AnalyticalModel)
                                        End If
                                        If linegrstyles.Count > 0 Then
                                            For Each lstyle In linegrstyles
                                                If lstyle.Name.ToLower.Contains(nals.ToLower) Then
                                                    naStyle = lstyle
                                                    Exit For
                                                End If
                                            Next
                                        End If
                                        For Each grO As DetailCurve In naLines
                                            If grO.GroupId.Equals(fgr1.GroupId) Then
                                                grO.LineStyle = naStyle
                                                Exit For
                                            End If
                                        Next
                                    End If
                                End If
                                If codefams Then numPoints += 1
                            End If
                        End If
                        ' Regenerating after each tape lets the next lookup see this tape's new
                        ' type and parameter values.
                        doc.Regenerate()
                    Next
                Next

                ' Every queued id is deleted in one call, inside the same transaction as the
                ' updates.
                doc.Delete(deleteIds)

                transStop(False, False, False)
                Dim rslt = report
                ' Report rows use '{' between columns and '}' between rows, e.g. 'Updated Wall
                ' Tape Line{1 HR{2 HR}'. The update path then ends the command instead of
                ' reopening the dialog.
                Call advancedErrorlogbox(rslt, "Update Log", "OK", "{", "}", "Inf1{Inf2{Inf3", False, "FIREWALL TAPE", False, 1, 0, 0, Nothing, False, True, Nothing, True, True, True, "", False, False, Nothing, False, Nothing, False)
                Exit Sub
            ElseIf b.Name = f.cmdTagAll.Name OrElse b.Name = f.cmdTag.Name OrElse b.Name = f.cmdDelete.Name Then
                '
                ' Do the tagging here
                '
                Dim tagOnly As Boolean = False
                ' Tag picks walls one at a time without clearing anything. Tag All and Delete
                ' first remove existing tape for the current prefix and parameter; only for Delete
                ' is the second argument of deleteExistingTape False.
                If b.Name = f.cmdTag.Name Then
                    tagOnly = True
                Else
                    ' A Cancel answer reopens the dialog. After Delete the dialog also reopens, so
                    ' Delete never places tape.
                    If MsgBoxResult.Cancel = wallFinishesTape.deleteExistingTape(linefam, Not f.ActiveControl.Equals(f.cmdDelete), parType & parToUse) Then Continue While
                    If b.Name = f.cmdDelete.Name Then Continue While
                End If

                ' In sections, walls are narrowed by a box built from the crop box. Its two
                ' corners are moved into model coordinates and re-ordered axis by axis, because
                ' the transform can reverse directions.
                If Not activeViewPlan Then ' we are in an elevation or section, so collect all walls.
                    Dim vs As ViewSection = activeview
                    Dim cropbb As New BoundingBoxXYZ
                    cropbb.Min = activeview.CropBox.Min
                    cropbb.Max = activeview.CropBox.Max

                    ' The near corner keeps the crop box's minimum X and Y but takes a local Z of
                    ' 0.01 in place of the crop box's minimum Z.
                    Dim cLeft As XYZ = activeview.CropBox.Transform.OfPoint(New XYZ(activeview.CropBox.Min.X, activeview.CropBox.Min.Y, 0.01))
                    Dim cRight As XYZ = activeview.CropBox.Transform.OfPoint(activeview.CropBox.Max)
                    Dim fRight As XYZ = New XYZ(activeview.Outline.Max.U, activeview.Outline.Max.V, 0)
                    Dim fLeft As New XYZ(activeview.Outline.Min.U, activeview.Outline.Min.V, 0)
                    ' Corners mapped to (10, 0, 0) and (2, 0, 8), for example, give an outline
                    ' from (2, 0, 0) to (10, 0, 8).
                    fireOutline = New Outline(New XYZ(Math.Min(cLeft.X, cRight.X), Math.Min(cLeft.Y, cRight.Y), Math.Min(cLeft.Z, cRight.Z)), New XYZ(Math.Max(cLeft.X, cRight.X), Math.Max(cLeft.Y, cRight.Y), Math.Max(cLeft.Z, cRight.Z)))

                    fireFilter = New BoundingBoxIntersectsFilter(fireOutline)

                    Dim minZ = Math.Min(cLeft.Z, cRight.Z)
                    Dim maxZ = Math.Max(cLeft.Z, cRight.Z)
                End If

                ' Placement runs in one transaction opened here; category visibility is turned on
                ' and logged inside it.
                transStart("Wall Tape - Place", False)
                ' Update the categories to be visible
                Dim cstring As String = showCategory("Detail Items", activeview, parType & parToUse, True)
                cstring = cstring & showCategory("Generic Models", activeview, parType & parToUse, True)
                cstring = cstring & showCategory("Lines", activeview, parType & parToUse, True)
                cstring = cstring & showCategory("Generic Annotations", activeview, parType & parToUse, True)
                Call advancedErrorlogbox(cstring, "Category Visibility Changed", "OK", "{", vbCrLf, "Category{Operation", False, "FIREWALL TAPE", False, 1, 0, 0, Nothing, False, True, Nothing, True, True, True, "", False, False, Nothing, False, Nothing, False)

                Dim wallColl As New List(Of Element)

                'Now tag all walls
nextpick:
                ' nextpick is reached again after each picked wall is taped, so Tag keeps asking
                ' for walls within the same transaction.
                If tagOnly Then
                    Dim lref As Reference
                    Try
                        wallColl.Clear()
                        Dim Msg As String = "Select Wall for marking"
                        ' wallColl is cleared before each pick so only the newly picked element is
                        ' taped.
                        lref = uidoc.Selection.PickObject(ObjectType.Element, New WallSelectionFilter(),
                                                          Msg)
                    Catch ex As Exception
                        ' PickObject raises an exception when the pick is cancelled. Any exception
                        ' here closes the transaction through transStop and reopens the dialog.
                        transStop(True, False, False)
                        Continue While
                    End Try

                    ' A Nothing reference ends the dialog loop altogether.
                    If lref Is Nothing Then
                        Exit While
                    End If
                    wallColl.Add(doc.GetElement(lref.ElementId))
                Else
                    Dim fec2 = New FilteredElementCollector(doc, doc.ActiveView.Id)
                    If activeViewPlan Then 'Just collect the walls in plan view as they tend to be smaller.
                        wallColl = fec2.OfClass(GetType(Wall)).ToElements
                    Else
                        ' In sections, only walls whose bounding boxes intersect fireOutline are
                        ' taken.
                        wallColl = fec2.OfClass(GetType(Wall)).WherePasses(fireFilter).ToElements
                    End If
                End If

                Dim msgs As String = ""

                ' A single picked element whose type is exactly FamilyInstance goes to genLine,
                ' which traces a picked face edge instead of a location line; the next pick
                ' follows.
                If wallColl.Count = 1 AndAlso wallColl.Item(0).GetType.Equals(GetType(FamilyInstance)) Then
                    genLine(wallColl.Item(0), linefamsyms, f.cbCreate.Checked, linegrstyles, linefam, linefamname, ptfamname, ptfamsym, ptfam, f.cbMulti.Checked, activeViewPlan, activeview, viewz2)
                    GoTo nextpick
                End If
                ' The value comes from the wall or its type according to isInstance. Walls with a
                ' blank value get no tape and no log row, but are still counted in the final
                ' total.
                For Each w As Wall In wallColl
                    Dim e As Element
                    If isInstance Then
                        e = w
                    Else
                        e = doc.GetElement(w.GetTypeId)
                    End If

                    Dim val As String = GetSetParVal(e, parToUse, "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                    If Not String.IsNullOrWhiteSpace(val) Then
                        Dim fsym = getSymbol(linefamsyms, parType & parToUse & "-" & val)

                        Dim newlinetxt = val
                        ' wallIDstr goes into famEidPar on the tape placed below; the update pass
                        ' later splits it on '{' to find this wall again.
                        Dim wallIDstr As String = faceUtils.buildIDstring(w.Id, 0, w.Document, -1, Nothing, Nothing, "")
                        If fsym Is Nothing Then
                            If f.cbCreate.Checked Then wallFinishesTape.createNewLineType(parType, parToUse, val, linefam, linegrstyles, linefamname, linefamsyms, fsym, newlinetxt, Nothing)
                        End If
                        ' Line and point types share the name 'prefix parameter-value', e.g.
                        ' 'WallType-Fire Rating-2 HR'. With Create ticked, a missing type of
                        ' either kind is added first.
                        ptfamsym = getFamilybyNameandType(ptfamname, parType & parToUse & "-" & val, False, True)
                        If ptfamsym Is Nothing And f.cbCreate.Checked Then wallFinishesTape.createNewPointType(parType, parToUse, val, ptfam, linegrstyles, ptfamname, linefamsyms, ptfamsym, newlinetxt)
                        myActivate(ptfamsym)
                        Dim lsfound As Boolean = False
                        Dim targetgrstyle As GraphicsStyle

                        If linegrstyles.Count > 0 Then
                            targetgrstyle = linegrstyles.Item(0)
                        End If
                        Dim ls = parType & parToUse & "-" & val.ToLower
                        If Not f.cbMulti.Checked Then
                            ls = "-generic"
                            linegrstyles = getLineStyles(ls, Nothing, True, False, CategoryType.AnalyticalModel)
                        End If

                        If linegrstyles.Count > 0 Then
                            For Each lstyle In linegrstyles
                                If lstyle.Name.ToLower.Contains(ls.ToLower) Then
                                    lsfound = True
                                    targetgrstyle = lstyle
                                    Exit For
                                End If
                            Next
                        End If
                        If Not lsfound Then msgs &= "No matching 'LINE STYLE' in PROJECT for " & parToUse & " value """ & ls & """}"

                        If Not String.IsNullOrWhiteSpace(val) Then
                            ' Sections get a single line across the wall face that looks toward
                            ' the viewer, and then the loop moves on to the next wall.
                            If Not activeViewPlan Then
                                Dim opts As New Autodesk.Revit.DB.Options
                                opts.View = activeview
                                opts.ComputeReferences = False
                                Dim sol As Solid = faceUtils.GetSolid(w, opts, Nothing, Nothing, False, Nothing)
                                Dim vs2 As XYZ = activeview.ViewDirection
                                Dim pf As Face = faceUtils.GetFaces(sol, vs2, Nothing, False, Nothing, Nothing, 0.001, Nothing)
                                Dim cBox As BoundingBoxUV = pf.GetBoundingBox
                                Dim p1 As XYZ = Nothing
                                Dim p2 As XYZ = Nothing
                                Dim p3 As XYZ = Nothing
                                Dim p4 As XYZ = Nothing

                                Debug.Print(strXYZ(TryCast(pf, PlanarFace).FaceNormal, False, ",", False))
                                ' The line runs along the longer side of the face's UV box,
                                ' through the middle of the shorter side. E.g. with U from 0 to 2
                                ' and V from 0 to 10, V is longer, so the ends are at UV (1, 0)
                                ' and (1, 10).
                                If Math.Abs(cBox.Max.V - cBox.Min.V) > Math.Abs(cBox.Max.U - cBox.Min.U) Then
                                    p1 = pf.Evaluate(New UV((cBox.Min.U + cBox.Max.U) / 2, cBox.Min.V))
                                    p2 = pf.Evaluate(New UV((cBox.Min.U + cBox.Max.U) / 2, cBox.Max.V))
                                Else
                                    p1 = pf.Evaluate(New UV(cBox.Min.U, (cBox.Min.V + cBox.Max.V) / 2))
                                    p2 = pf.Evaluate(New UV(cBox.Max.U, (cBox.Min.V + cBox.Max.V) / 2))
                                End If
                                ' When the view looks along +Y or -Y, the face on the far side is
                                ' traced the same way. The line then takes X and Z from that face
                                ' while keeping Y from the near face.
                                If (activeview.ViewDirection.IsAlmostEqualTo(New XYZ(0, 1, 0), 0.000001) Or activeview.ViewDirection.IsAlmostEqualTo(New XYZ(0, -1, 0), 0.000001)) Then
                                    Dim pf2 As Face = faceUtils.GetFaces(sol, activeview.ViewDirection.Negate, Nothing, False, Nothing, Nothing, 0.001, Nothing)
                                    Dim cBox2 As BoundingBoxUV = pf2.GetBoundingBox

                                    If Math.Abs(cBox2.Max.V - cBox2.Min.V) > Math.Abs(cBox2.Max.U - cBox2.Min.U) Then
                                        p3 = pf2.Evaluate(New UV((cBox2.Min.U + cBox2.Max.U) / 2, cBox2.Min.V))
                                        p4 = pf2.Evaluate(New UV((cBox2.Min.U + cBox2.Max.U) / 2, cBox2.Max.V))
                                    Else
                                        p3 = pf2.Evaluate(New UV(cBox2.Min.U, (cBox2.Min.V + cBox2.Max.V) / 2))
                                        p4 = pf2.Evaluate(New UV(cBox2.Max.U, (cBox2.Min.V + cBox2.Max.V) / 2))
                                    End If
                                    p1 = New XYZ(p3.X, p1.Y, p3.Z)
                                    p2 = New XYZ(p4.X, p2.Y, p4.Z)
                                End If
                                Dim plineb As Line
                                ' When XYZMath.FindSmallestPoint answers 2, the ends are swapped.
                                ' The line therefore always starts at the point it ranks smallest,
                                ' whichever way the face is parameterised.
                                If XYZMath.FindSmallestPoint(p1, p2) = 2 Then
                                    plineb = Line.CreateBound(p2, p1)
                                Else
                                    plineb = Line.CreateBound(p1, p2)

                                End If
                                ' A failed creation adds a log row and the loop goes on to the
                                ' next wall.
                                fsym = getSymbol(linefamsyms, parType & parToUse & "-" & val)
                                If Not fsym Is Nothing Then
                                    Try
                                        doc.Create.NewFamilyInstance(plineb, fsym, doc.ActiveView)
                                    Catch ex As Exception
                                        msgs &= "Unable to create line """ & parType & parToUse & "-" & val & """}"
                                    End Try
                                Else
                                    msgs &= "No matching 'TYPE' in '" & linefamname & "' for " & parType & parToUse & " value """ & val & """}"
                                End If
                                doc.Regenerate()
                                Continue For
                            Else
                                ' Plan views other than ceiling plans skip walls whose face found
                                ' for the view direction (or, failing that, the solid's box)
                                ' reaches no more than 0.001 above the view's associated level.
                                ' E.g. a level at 10.0 and a top at 10.0005 differ by 0.0005, so
                                ' the wall is skipped.
                                If TypeOf activeview Is ViewPlan Then
                                    If activeview.ViewType <> ViewType.CeilingPlan Then
                                        Dim noLevel = False
                                        If activeview.ViewType = ViewType.CeilingPlan Then
                                            noLevel = True
                                        End If
                                        Dim levn = getSetLevel(GetSetParVal(activeview, "Associated Level", "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False), doc, False, False, False, False, noLevel)
                                        Dim levz = levn.Elevation
                                        Dim opts As New Autodesk.Revit.DB.Options
                                        opts.View = activeview
                                        opts.ComputeReferences = True
                                        Dim sol As Solid = faceUtils.GetSolid(w, opts, Nothing, Nothing, False, Nothing)
                                        Dim vs2 As XYZ = activeview.ViewDirection
                                        Dim solbox As BoundingBoxXYZ = Nothing
                                        Dim pf As Face = faceUtils.GetFaces(sol, vs2, Nothing, False, solbox, Nothing, 0.001, Nothing)
                                        If pf IsNot Nothing Then
                                            If TryCast(pf, PlanarFace).Origin.Z - levz <= 0.001 Then Continue For
                                        ElseIf solbox IsNot Nothing Then
                                            If solbox.Max.Z - levz <= 0.001 Then Continue For
                                        End If
                                    End If
                                End If
                            End If
                            ' Plan tape follows the wall's location curve, so the wall's Location
                            ' must be a LocationCurve.
                            Dim lcrv As LocationCurve = w.Location
                            Dim crv As Curve = lcrv.Curve
                            Dim typl = crv.GetType()
                            ' Curved walls become a detail curve plus rotated text points, all
                            ' grouped together. Straight walls become one line-based instance.
                            ' Other curve types place nothing.
                            If typl = GetType(Arc) OrElse typl = GetType(Ellipse) OrElse typl = GetType(HermiteSpline) OrElse typl = GetType(NurbSpline) Then 'Complex Curve
                                Dim ellpoints As New List(Of ElementId)
                                ' The detail curve uses the location curve unchanged, keeping its
                                ' own Z, whereas the straight case moves both ends to viewz2.
                                Dim dcurve = doc.Create.NewDetailCurve(doc.ActiveView, crv)
                                If Not targetgrstyle Is Nothing Then
                                    dcurve.LineStyle = targetgrstyle
                                End If
                                ellpoints.Add(dcurve.Id)
                                Dim lp0 As XYZ = crv.GetEndPoint(0)
                                Dim lp1 As XYZ = crv.GetEndPoint(1)

                                Dim len = crv.ApproximateLength
                                fsym = getSymbol(linefamsyms, val)
                                GetSetParVal(fsym, "Line Text", "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)

                                ' Curves shorter than 3 feet (Revit's internal unit) get one text
                                ' point at the normalized middle, 0.5.
                                If len < 3 Then
                                    Dim pt = crv.Evaluate(0.5, True)
                                    Dim pi = doc.Create.NewFamilyInstance(pt, ptfamsym, doc.ActiveView)
                                    ellpoints.Add(pi.Id)

                                    ' The tangent at that point sets the rotation about a vertical
                                    ' axis through it, and uprightAngle keeps the text from
                                    ' reading upside down.
                                    Dim xfTx = crv.ComputeDerivatives(0.5, True)
                                    Dim cl = xfTx.BasisX
                                    Dim rotAxis As Autodesk.Revit.DB.Line = Autodesk.Revit.DB.Line.CreateBound(pt, New XYZ(pt.X, pt.Y, pt.Z + 10))
                                    Dim rotAngle As Double = uprightAngle(cl)
                                    ElementTransformUtils.RotateElement(doc, pi.Id, rotAxis, rotAngle)
                                    GetSetParVal(pi, wallFinishesTape.famEidPar, wallIDstr, False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                                    GetSetParVal(pi, wallFinishesTape.wallTapePar, ExtensionsModule.trimEnd(parType, "-") & "{" & parToUse & "{" & val, False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                                Else
                                    ' Longer curves get about one point per 4 feet, rounded by the
                                    ' Integer conversion and centered in equal spans. Length 14
                                    ' gives 3.5, rounded to 4, so inc is 0.25 and points fall at
                                    ' 0.125, 0.375, 0.625 and 0.875. Length 10 gives 2.5, which
                                    ' rounds to the even 2, so points fall at 0.25 and 0.75.
                                    Dim numb As Integer = len / 4
                                    Dim inc As Double = 1 / numb
                                    ' Adding 0.0001 to the end keeps the last point when
                                    ' repeatedly adding inc lands just above 1 - inc/2.
                                    For i = inc / 2 To 1 - inc / 2 + 0.0001 Step inc
                                        Dim pt = crv.Evaluate(i, True)
                                        Dim pi = doc.Create.NewFamilyInstance(pt, ptfamsym, doc.ActiveView)
                                        ellpoints.Add(pi.Id)
                                        Dim xfTx = crv.ComputeDerivatives(i, True)
                                        Dim cl = xfTx.BasisX
                                        Dim rotangle As Double = uprightAngle(cl)
                                        Dim rotAxis As Autodesk.Revit.DB.Line = Autodesk.Revit.DB.Line.CreateBound(pt, New XYZ(pt.X, pt.Y, pt.Z + 1))
                                        ElementTransformUtils.RotateElement(doc, pi.Id, rotAxis, rotangle)
                                        GetSetParVal(pi, wallFinishesTape.famEidPar, wallIDstr, False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)

                                        GetSetParVal(pi, wallFinishesTape.wallTapePar, ExtensionsModule.trimEnd(parType, "-") & "{" & parToUse & "{" & val, False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)

                                    Next
                                End If
                                doc.Regenerate()
                                ' Grouping ties the curve to its points, so the update and delete
                                ' passes can reach the curve through a point's GroupId. For wall
                                ' id 12345 the group type becomes 'WallType-Fire
                                ' RatingGroup-12345'.
                                Dim tapeGroup As Group = doc.Create.NewGroup(ellpoints)

                                Dim linetype As GroupType = tapeGroup.GroupType
                                linetype.Name = parType & parToUse & "Group-" & w.Id.ToString
                            ElseIf typl = GetType(Autodesk.Revit.DB.Line) Then
                                Dim lo As Autodesk.Revit.DB.Line = crv
                                ' Both ends move to viewz2, the height from the view's sketch
                                ' plane.
                                Dim p1 As New XYZ(lo.GetEndPoint(0).X, lo.GetEndPoint(0).Y, viewz2)
                                Dim p2 As New XYZ(lo.GetEndPoint(1).X, lo.GetEndPoint(1).Y, viewz2)
                                Dim plineb As Autodesk.Revit.DB.Line
                                If XYZMath.FindSmallestPoint(p1, p2) = 2 Then
                                    plineb = Autodesk.Revit.DB.Line.CreateBound(p2, p1)
                                Else
                                    plineb = Autodesk.Revit.DB.Line.CreateBound(p1, p2)
                                End If
                                fsym = getSymbol(linefamsyms, parType & parToUse & "-" & val)
                                If Not fsym Is Nothing Then
                                    Try
                                        Dim plineb2 = doc.Create.NewFamilyInstance(plineb, fsym, doc.ActiveView)
                                        GetSetParVal(plineb2, wallFinishesTape.famEidPar, wallIDstr, False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                                        ' The stored value is e.g. 'WallType{Fire Rating{2 HR'.
                                        ' trimEnd drops the prefix's trailing '-', and the update
                                        ' pass adds it back after splitting.
                                        GetSetParVal(plineb2, wallFinishesTape.wallTapePar, ExtensionsModule.trimEnd(parType, "-") & "{" & parToUse & "{" & val, False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                                    Catch ex As Exception
                                        ' An error whose message contains 'work' is shown and ends
                                        ' the command after transStop. Any other error adds a log
                                        ' row and the loop goes on.
                                        If ex.Message.ToLower.Contains("work") Then
                                            MsgBox(ex.Message)
                                            transStop(True, False, False)
                                            Exit Sub
                                        End If
                                        msgs &= "Unable to create line """ & parType & parToUse & "-" & val & """}"
                                    End Try

                                Else
                                    msgs &= "No matching 'TYPE' in '" & linefamname & "' for " & parType & parToUse & " value """ & val & """}"
                                End If
                                doc.Regenerate()

                            End If
                        End If
                    End If
                Next

                ' Tag goes back to pick another wall. Tag All closes the transaction and shows the
                ' log.
                If tagOnly Then GoTo nextpick

                transStop(True, False, False)
                ' The log reports how many walls were collected, then the problems found.
                msgs = "Processed " & wallColl.Count & " walls." & "}}" & msgs
                Dim rstring = msgs
                ' Rows end with '}' and split into columns on '{'; the title names the current
                ' parameter.
                Call advancedErrorlogbox(rstring, "Missing " & parToUse & " line types", "OK", "{", "}", "Error", False, "FIREWALL TAPE", False, 1, 0, 0, Nothing, False, True, Nothing, True, True, True, "", False, False, Nothing, False, Nothing, False)

            End If
            ' Every branch that reaches this point ends the loop, so the dialog is not shown
            ' again.
            Exit While
        End While

    End Sub

    ''' <summary>
    ''' Tapes one element that is not a Wall, called from RunMain for a single picked
    ''' FamilyInstance. Missing types are created when create is set, and the refreshed lists and
    ''' families are handed back through the ByRef arguments. In sections it draws the face line. In
    ''' plan it asks for a face and places tape along that face's bottom edge, offset by a distance
    ''' the user enters. It returns the log text, or Nothing for a blank value, an element at or
    ''' below the level, a cancelled pick, or a 'work' error.
    ''' </summary>
    Public Function genLine(ByRef w As Element, ByRef fsymset As List(Of FamilySymbol), create As Boolean, ByRef gslist As List(Of GraphicsStyle), ByRef linefam As Family, ByRef linefamname As String, ByRef ptfamname As String, ByRef ptfamsym As FamilySymbol,
                       ByRef ptfam As Family, ByRef multi As Boolean, isplan As Boolean, av As View, viewz As Double) As String
        Dim msgs As String = ""
        Dim e As Element
        If isInstance Then
            e = w
        Else
            e = doc.GetElement(w.GetTypeId)
        End If

        Dim val As String = GetSetParVal(e, parToUse, "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
        If String.IsNullOrWhiteSpace(val) Then
            Return Nothing
        End If

        ' Names here join parameter and value with no '-' between them, e.g. 'WallType-Fire
        ' Rating2 HR'.
        Dim fsym = getSymbol(fsymset, parType & parToUse & val)
        Dim newlinetxt = val

        If fsym Is Nothing Then
            If create Then
                ' The open transaction is closed before addTypeToFamily and a new one is started
                ' after it. The style list, family and type list are then fetched again so the new
                ' type can be found, and because these are ByRef, RunMain's variables see the
                ' refreshed objects.
                transStop(False, False, False)
                newlinetxt = wallFinishesTape.addTypeToFamily(linefam, parType & parToUse & val, val, True, Nothing)
                transStart("Wall Tape - Created Type", False)
                gslist = getLineStyles(parType & parToUse, Nothing, True, False, CategoryType.AnalyticalModel)
                linefam = getFamilybyName(linefamname, Nothing)
                fsymset = getFamilySymbolSet(linefam, Nothing, False)
                fsym = getSymbol(fsymset, parType & parToUse & val)
            End If
        End If

        ' Point types follow the same steps, with their own transaction break around
        ' addTypeToFamily.
        ptfamsym = getFamilybyNameandType(ptfamname, parType & parToUse & val, False, True)
        If ptfamsym Is Nothing And create Then
            transStop(False, False, False)
            wallFinishesTape.addTypeToFamily(ptfam, parType & parToUse & val, newlinetxt, False, Nothing)
            transStart("Wall Tape - Created Type", False)
            gslist = getLineStyles(parType & parToUse, Nothing, True, False, CategoryType.AnalyticalModel)
            ptfam = getFamilybyName(ptfamname, Nothing)
            ptfamsym = getSymbol(CType(getFamilySymbolSet(ptfam, Nothing, False), List(Of FamilySymbol)), parType & parToUse & val)
        End If
        myActivate(ptfamsym)
        Dim lsfound As Boolean = False
        Dim targetgrstyle As GraphicsStyle
        If gslist.Count > 0 Then
            targetgrstyle = gslist.Item(0)
        End If
        ' Style choice follows RunMain's rules. With Multi off, gslist is replaced by the
        ' '-generic' list, and the caller sees that replacement too.
        Dim ls = parType & parToUse & val.ToLower
        If Not multi Then
            ls = "-generic"
            gslist = getLineStyles(ls, Nothing, True, False, CategoryType.AnalyticalModel)
        End If

        If gslist.Count > 0 Then
            For Each lstyle In gslist
                If lstyle.Name.ToLower.Contains(ls.ToLower) Then
                    lsfound = True
                    targetgrstyle = lstyle
                    Exit For
                End If
            Next
        End If
        If Not lsfound Then msgs &= "No matching 'LINE STYLE' in PROJECT for " & parToUse & " value """ & ls & """}"
        If String.IsNullOrWhiteSpace(val) Then
            Return Nothing
        End If
        ' Sections use the same longer-side face line as RunMain, without the far-face step for
        ' views along Y.
        If Not isplan Then
            Dim opts As New Autodesk.Revit.DB.Options
            opts.View = av
            opts.ComputeReferences = True
            Dim sol As Solid = faceUtils.GetSolid(w, opts, Nothing, Nothing, False, Nothing)
            Dim vs2 As XYZ = av.ViewDirection
            Dim pf As Face = faceUtils.GetFaces(sol, vs2, Nothing, False, Nothing, Nothing, 0.001, Nothing)
            Dim cBox As BoundingBoxUV = pf.GetBoundingBox
            Dim p1 As XYZ = Nothing
            Dim p2 As XYZ = Nothing

            If Math.Abs(cBox.Max.V - cBox.Min.V) > Math.Abs(cBox.Max.U - cBox.Min.U) Then
                p1 = pf.Evaluate(New UV((cBox.Min.U + cBox.Max.U) / 2, cBox.Min.V))
                p2 = pf.Evaluate(New UV((cBox.Min.U + cBox.Max.U) / 2, cBox.Max.V))
            Else
                p1 = pf.Evaluate(New UV(cBox.Min.U, (cBox.Min.V + cBox.Max.V) / 2))
                p2 = pf.Evaluate(New UV(cBox.Max.U, (cBox.Min.V + cBox.Max.V) / 2))
            End If
            Dim plineb As Autodesk.Revit.DB.Line
            Dim minpt = XYZMath.FindSmallestPoint(p1, p2)
            If minpt = 2 Then
                plineb = Autodesk.Revit.DB.Line.CreateBound(p2, p1)
            Else
                plineb = Autodesk.Revit.DB.Line.CreateBound(p1, p2)
            End If
            fsym = getSymbol(fsymset, parType & parToUse & val)
            If Not fsym Is Nothing Then
                myActivate(fsym)
                Try
                    doc.Create.NewFamilyInstance(plineb, fsym, doc.ActiveView)
                Catch ex As Exception
                    msgs &= "Unable to create line """ & parType & parToUse & val & """}"
                End Try

            Else
                msgs &= "No matching 'TYPE' in '" & linefamname & "' for " & parType & parToUse & " value """ & val & """}"
            End If
            doc.Regenerate()
        Else
            ' Plan views other than ceiling plans return early when the face found for the view
            ' direction is no more than 0.001 above the associated level; here there is no
            ' bounding-box fallback.
            If TypeOf av Is ViewPlan Then
                If av.ViewType <> ViewType.CeilingPlan Then
                    Dim noLevel = False
                    If av.ViewType = ViewType.CeilingPlan Then
                        noLevel = True
                    End If
                    Dim levn = getSetLevel(GetSetParVal(av, "Associated Level", "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False), doc, False, False, False, False, noLevel)
                    Dim levz = levn.Elevation
                    Dim opts As New Autodesk.Revit.DB.Options
                    opts.View = av
                    opts.ComputeReferences = True
                    Dim sol As Solid = faceUtils.GetSolid(w, opts, Nothing, Nothing, False, Nothing)
                    Dim vs2 As XYZ = av.ViewDirection
                    Dim pf As Face = faceUtils.GetFaces(sol, vs2, Nothing, False, Nothing, Nothing, 0.001, Nothing)
                    If pf IsNot Nothing Then
                        If TryCast(pf, PlanarFace).Origin.Z - levz <= 0.001 Then Return Nothing

                    End If
                End If
            End If
            ' The user picks a face of the element; cancelling raises an exception, and the
            ' function returns Nothing with nothing placed.
            Dim sel As Autodesk.Revit.UI.Selection.Selection
            sel = uiapp.ActiveUIDocument.Selection
            Dim ref As Reference
            Try
                ref = sel.PickObject(ObjectType.Face, "Select in place Wall edge")
            Catch ex As Exception
                Return Nothing
            End Try

            ' faceUtils.bottomEdgeofFaceAsCurve turns the picked face into the base curve for the
            ' tape.
            Dim tedge = faceUtils.bottomEdgeofFaceAsCurve(doc.GetElement(ref.ElementId).GetGeometryObjectFromReference(ref), 0)

            ' The stored internal-unit offset is shown in project units as the default. The answer
            ' is converted back and stored, so the next pick offers the last distance entered.
            Dim currOffsetDist As String = unitsNativetoProj(offsetDist, Nothing, True, True, Nothing)
            offsetDist = unitsProjtoNative(getUserInput("Offset Distance", "Please enter the offset of the tape from the selected curve", currOffsetDist, Windows.Forms.DialogResult.OK, False, 0, 10), Nothing)
            ' offsetCurve receives the negated distance, which moves the tape to the other side
            ' from a positive offset.
            Dim ucrv As Curve = textOnCurve.offsetCurve(tedge, -offsetDist, False)

            Dim cT As Type = ucrv.GetType()

            If cT = GetType(Arc) OrElse cT = GetType(Ellipse) OrElse cT = GetType(HermiteSpline) OrElse cT = GetType(NurbSpline) Then 'Complex Curve
                Dim ellpoints As New List(Of ElementId)
                ' A sub-transaction tries NewDetailCurve on the offset curve and is always rolled
                ' back; it only tests whether the curve is accepted. If it is, the curve is
                ' created for real.
                Dim subT As New SubTransaction(doc)
                Dim subFail As Boolean = False
                subT.Start()
                Try
                    Using dcurve = doc.Create.NewDetailCurve(doc.ActiveView, ucrv)
                        If dcurve Is Nothing Then subFail = True
                    End Using
                Catch ex As Exception
                    subFail = True
                End Try
                subT.RollBack()
                Dim ldC As List(Of DetailCurve)
                If Not subFail Then
                    Dim dcurve As DetailCurve = doc.Create.NewDetailCurve(doc.ActiveView, ucrv)
                    If Not targetgrstyle Is Nothing Then
                        dcurve.LineStyle = targetgrstyle
                    End If
                    ellpoints.Add(dcurve.Id)
                Else
                    ' Otherwise wallFinishesTape.curveaslines builds replacement detail curves
                    ' with the chosen style, and a log row is added.
                    ldC = wallFinishesTape.curveaslines(ucrv, targetgrstyle)
                    For Each dc As DetailCurve In ldC
                        ellpoints.Add(dc.Id)
                    Next
                    msgs &= "Unable to handle one of the room boundaries" & vbCrLf
                End If

                Dim lp0 As XYZ = ucrv.GetEndPoint(0)
                Dim lp1 As XYZ = ucrv.GetEndPoint(1)

                Dim len = ucrv.ApproximateLength
                fsym = getSymbol(fsymset, val)

                GetSetParVal(fsym, "Line Text", "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)

                ' Text points use RunMain's spacing: one at 0.5 for curves under 3 feet, otherwise
                ' about one per 4 feet, each rotated upright along the tangent.
                If len < 3 Then
                    Dim pt = ucrv.Evaluate(0.5, True)
                    Dim pi = doc.Create.NewFamilyInstance(pt, ptfamsym, doc.ActiveView)
                    ellpoints.Add(pi.Id)

                    Dim xfTx = ucrv.ComputeDerivatives(0.5, True)
                    Dim cl = xfTx.BasisX
                    Dim rotAxis As Line = Line.CreateBound(pt, New XYZ(pt.X, pt.Y, pt.Z + 10))
                    Dim rotAngle As Double = uprightAngle(cl)
                    ElementTransformUtils.RotateElement(doc, pi.Id, rotAxis, rotAngle)
                Else
                    Dim numb As Integer = len / 4
                    Dim inc As Double = 1 / numb
                    For i = inc / 2 To 1 - inc / 2 + 0.0001 Step inc
                        Dim pt = ucrv.Evaluate(i, True)
                        Dim pi = doc.Create.NewFamilyInstance(pt, ptfamsym, doc.ActiveView)
                        ellpoints.Add(pi.Id)
                        Dim xfTx = ucrv.ComputeDerivatives(i, True)
                        Dim cl = xfTx.BasisX
                        Dim rotangle As Double = uprightAngle(cl)
                        Dim rotAxis As Line = Line.CreateBound(pt, New XYZ(pt.X, pt.Y, pt.Z + 1))
                        ElementTransformUtils.RotateElement(doc, pi.Id, rotAxis, rotangle)
                    Next
                End If
                doc.Regenerate()
                ' The curve and points are grouped, and the group type is named from the element
                ' id, e.g. 'WallType-Fire RatingGroup-12345'.
                Dim tapeGroup = doc.Create.NewGroup(ellpoints)
                Dim linetype = tapeGroup.GroupType
                linetype.Name = parType & parToUse & "Group-" & w.Id.ToString

            ElseIf cT = GetType(Autodesk.Revit.DB.Line) Then
                Dim lo As Autodesk.Revit.DB.Line = ucrv
                ' Straight offset curves move to height viewz and start at the point
                ' FindSmallestPoint ranks smallest, as in RunMain.
                Dim p1p = New XYZ(lo.GetEndPoint(0).X, lo.GetEndPoint(0).Y, viewz)
                Dim p2p = New XYZ(lo.GetEndPoint(1).X, lo.GetEndPoint(1).Y, viewz)
                Dim minpt = XYZMath.FindSmallestPoint(p1p, p2p)
                Dim plineb As Autodesk.Revit.DB.Line
                If minpt = 2 Then
                    plineb = Autodesk.Revit.DB.Line.CreateBound(p2p, p1p)
                Else
                    plineb = Autodesk.Revit.DB.Line.CreateBound(p1p, p2p)
                End If
                fsym = getSymbol(fsymset, parType & parToUse & val)
                If Not fsym Is Nothing Then
                    Try
                        myActivate(fsym)
                        doc.Create.NewFamilyInstance(plineb, fsym, doc.ActiveView)
                    Catch ex As Exception
                        ' On a 'work' error the transaction is closed and a new 'Wall Tape -
                        ' Place' one is opened, so RunMain continues inside an open transaction;
                        ' the function then returns Nothing.
                        If ex.Message.ToLower.Contains("work") Then
                            MsgBox(ex.Message)
                            transStop(True, False, False)
                            transStart("Wall Tape - Place", False)
                            Exit Function
                        Else
                            msgs &= "Unable to create line """ & parType & parToUse & val & """}"
                        End If
                    End Try
                Else
                    msgs &= "No matching 'TYPE' in '" & linefamname & "' for " & parType & parToUse & " value """ & val & """}"
                End If
                doc.Regenerate()
            End If
        End If

        ' msgs holds '}'-terminated rows for type, style or creation problems, and is empty when
        ' everything was found.
        genLine = msgs

    End Function

    ''' <summary>
    ''' Angle of dir in plan, folded into the range from -pi/2 to pi/2 so that text never reads
    ''' upside down. A tangent of (-1, 0) gives pi, which becomes 0.
    ''' </summary>
    Private Shared Function uprightAngle(dir As XYZ) As Double
        ' Math.Atan2 returns an angle between -pi and pi, and one half turn is added or removed to
        ' bring it upright. E.g. tangent (-1, 1) gives 3pi/4, which becomes pi/4. Tangent (0, -1)
        ' gives -pi/2, which stays, since only values strictly below -pi/2 change.
        Dim a As Double = Math.Atan2(dir.Y, dir.X)
        If a > Math.PI / 2 Then a = a - Math.PI
        If a < -Math.PI / 2 Then a = a + Math.PI
        Return a
    End Function


    ''' <summary>
    ''' Opens the family file at path and looks in its Detail Items category for subcategories whose
    ''' names contain catname, ignoring case. It reads each match's line weight, color and
    ''' projection style, then closes the file without saving. It returns False when the file does
    ''' not exist.
    ''' </summary>
    Private Function getSubCategoryInfoFromFamily(path As String, catname As String)
        If Not File.Exists(path) Then
            Return False
        End If
        Dim famdoc As Document = MYactiveApp.app.OpenDocumentFile(path)

        Dim c1 As Category = getCat("Detail Items", "", famdoc, BuiltInCategory.INVALID)
        Dim subcats As CategoryNameMap = c1.SubCategories
        For Each cgr As Category In subcats
            If cgr.Name.ToLower.Contains(catname.ToLower) Then
                Try
                    ' GetLineWeight returns a nullable value, so .Value throws when no weight is
                    ' set. The error is shown in a message box and the loop continues.
                    Dim linewidth = cgr.GetLineWeight(GraphicsStyleType.Projection).Value
                    Dim linecolor = cgr.LineColor
                    Dim linepattern = cgr.GetGraphicsStyle(GraphicsStyleType.Projection)
                Catch ex As Exception
                    MsgBox(ex.Message & vbCrLf & ex.StackTrace)
                End Try

            End If
        Next

        ' Closing with False discards any changes made to the opened family document.
        famdoc.Close(False)

    End Function
    ''' <summary>
    ''' Returns the ids of instances in cat whose type belongs to fam, taken from the active view
    ''' or, with entireProject, from the whole document.
    ''' </summary>
    Private Function getFamiliesInView(ByVal fam As Family, cat As BuiltInCategory, entireProject As Boolean) As List(Of ElementId)
        Dim fec2 = New FilteredElementCollector(doc, doc.ActiveView.Id)
        If entireProject Then fec2 = New FilteredElementCollector(doc)
        Dim famsyms = myGETFamilySymbolIds(fam)
        ' OfClass and OfCategory narrow this collector itself, so their return values need not be
        ' kept.
        fec2.OfClass(GetType(FamilyInstance))
        fec2.OfCategory(cat)
        Dim famset As New List(Of ElementId)
        For Each fgr As FamilyInstance In fec2
            ' Matching by type id keeps instances of other families in the same category out.
            If famsyms.Contains(fgr.Symbol.Id) Then
                famset.Add(fgr.Id)
            End If
        Next
        Return famset
    End Function
    ''' <summary>
    ''' Returns the ids of detail groups in the active view whose names contain nameContains,
    ''' ignoring case. returned_groupTypes receives their group type ids in the same order, so one
    ''' type can appear more than once.
    ''' </summary>
    Private Function getDetailGroupsInView(ByRef returned_groupTypes As List(Of ElementId), Optional nameContains As String = "Fire") As List(Of ElementId)
        Dim fec2 = New FilteredElementCollector(doc, doc.ActiveView.Id)
        fec2.OfCategory(BuiltInCategory.OST_IOSDetailGroups)
        ' A Nothing list is replaced with a new one, and an existing list is cleared, so the
        ' caller always gets only this call's results.
        If returned_groupTypes Is Nothing Then returned_groupTypes = New List(Of ElementId)
        returned_groupTypes.Clear()
        nameContains = nameContains.ToLower
        Dim famset As New List(Of ElementId)
        For Each fgr As Group In fec2
            If fgr.Name.ToLower.Contains(nameContains) Then
                famset.Add(fgr.Id)
                returned_groupTypes.Add(fgr.GroupType.Id)
            End If
        Next
        Return famset
    End Function
    ''' <summary>
    ''' Returns the first of the family's types whose name contains nameContains, ignoring case, or
    ''' Nothing. Order decides ties: searching 'Fire Rating-1' also matches a type ending in '-12'
    ''' if that one comes first.
    ''' </summary>
    Private Function getSymbol(ftypes As Family, nameContains As String) As FamilySymbol
        nameContains = nameContains.ToLower
        For Each FamilySymbolId As ElementId In ftypes.GetFamilySymbolIds
            Dim cts As FamilySymbol = myGetElement(FamilySymbolId, Nothing)
            If cts.Name.ToLower.Contains(nameContains) Then
                Return cts
            End If
        Next

        Return Nothing
    End Function
    ''' <summary>
    ''' Same substring match over a list fetched earlier, so types created after the list was built
    ''' are found only if they were added to it. An empty nameContains matches the first type.
    ''' </summary>
    Private Function getSymbol(ftypes As List(Of FamilySymbol), nameContains As String) As FamilySymbol
        nameContains = nameContains.ToLower
        For Each cts As FamilySymbol In ftypes
            If cts.Name.ToLower.Contains(nameContains) Then
                Return cts
            End If
        Next

        Return Nothing
    End Function


End Class
