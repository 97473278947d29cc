' Builds Revit external commands that frame elements in a temporary 3D view, and that grow or
' shrink the section box of the active 3D view. Isolate3d.Execute stores the application and UI
' document in shared fields and runs the license check, then RunMain. RunMain takes the selection,
' reads the settings array from iso3dSettingsForm.getVals and turns the border setting into a
' number. It hands these to boxItemsin3d, which joins the element bounding boxes, pads them with
' growBox and creates the view through CreateView3d. That view's name comes from bldTempViewName,
' and boxItemsin3d then hides scope boxes, optionally isolates the elements and sets the
' selection. growSectBox and shrinkSectBox each wrap one growBox call on the active section box in
' a transaction.
Option Explicit On
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.UI.Selection
Imports Autodesk.Revit.Attributes
Imports System
#Region "Isolate3d"
''' <summary>
''' Manual transaction mode means nothing can change the model until the code opens its own
''' transaction, which it does through transStart and transStop.
''' </summary>
<Transaction(TransactionMode.Manual)> <Journaling(JournalingMode.NoCommandData)>
Public Class Isolate3d
    Implements IExternalCommand
    ''' <summary>
    ''' Execute fills these shared fields; RunMain falls back to MYactiveUIDoc.uidoc when mdoc is
    ''' Nothing, so it also runs when called without Execute.
    ''' </summary>
    Public Shared mdoc As UIDocument
    Public Shared m_doc As Autodesk.Revit.UI.UIDocument
    Public Shared app As Autodesk.Revit.ApplicationServices.Application
    Public Shared commandData As Autodesk.Revit.UI.ExternalCommandData

    Public Function Execute(ByVal commandData As Autodesk.Revit.UI.ExternalCommandData, ByRef message As String, ByVal elements As Autodesk.Revit.DB.ElementSet) As Autodesk.Revit.UI.Result Implements Autodesk.Revit.UI.IExternalCommand.Execute
        app = commandData.Application.Application
        mdoc = commandData.Application.ActiveUIDocument
        myDocInit(commandData)
        timedLicenseCheck.regularCheckLicense()
        RunMain()
        ' transStop runs once RunMain returns, whichever path RunMain left by.
        transStop(True, False)
        Return Result.Succeeded
    End Function
    Public Shared Sub RunMain()
        'isolate elements in new 3d view
        If mdoc Is Nothing Then
            mdoc = MYactiveUIDoc.uidoc
        End If
        ' With nothing preselected the user must pick one element; the loop ends after one
        ' successful pick because the count becomes 1.
        Dim ss As List(Of ElementId) = mdoc.Selection.GetElementIds
        While ss.Count = 0
            Try
                Dim selectme As Reference = mdoc.Selection.PickObject(ObjectType.Element)
                ss.Add(selectme.ElementId)
            Catch ex As Exception
                ' PickObject throws when the user cancels the pick, so pressing Esc ends the
                ' command without creating a view.
                Exit Sub
            End Try
        End While
        ' Slots 0 to 6 are read here and slots 7 to 11 in bldTempViewName; CBool throws if a slot
        ' holds text that is not a Boolean.
        Dim iso3dSettingsData() As String = iso3dSettingsForm.getVals

        Dim ISO3d_borderValue As String = iso3dSettingsData(0)
        Dim ISO3d_percentVal As String = iso3dSettingsData(1)
        Dim ISO3d_borderBasedonLength As Boolean = CBool(iso3dSettingsData(2))
        Dim ISO3d_borderisPercent As Boolean = CBool(iso3dSettingsData(3))
        Dim ISO3d_clipBorder As Boolean = CBool(iso3dSettingsData(4))
        Dim ISO3d_isolateSel As Boolean = CBool(iso3dSettingsData(5))
        Dim ISO3d_inverseSelection As Boolean = CBool(iso3dSettingsData(6))


        ' The 0.1 default is always replaced below. A percent setting of "10" gives 10 / 100 =
        ' 0.1, the same fraction the section box commands pass to growBox.
        Dim BorderVal As Double = 0.1
        If ISO3d_borderisPercent Then
            BorderVal = CDbl(ISO3d_percentVal) / 100
        Else
            ' Otherwise the border is a length entered in project units, converted to native units
            ' before use.
            BorderVal = CDbl(unitsProjtoNative(ISO3d_borderValue, Nothing))
        End If
        ' newView is False here, so bldTempViewName is not forced into numbered new-view naming.
        boxItemsin3d(ss, ISO3d_isolateSel, Nothing, ISO3d_borderisPercent, BorderVal, ISO3d_inverseSelection, Nothing, False)
    End Sub
    ''' <summary>
    ''' Builds the name for a new 3D view. The base is "tmp3d-" plus the login name, or "&lt;source
    ''' name&gt;-3D-FromView" when a source view exists and setting 10 is on. In new-view mode a
    ''' two-digit number is found, and the loop then appends " N" to avoid a clash or lets the user
    ''' type a name.
    ''' </summary>
    Public Shared Function bldTempViewName(Optional fromView As Autodesk.Revit.DB.View = Nothing, Optional mustBeNew As Boolean = False) As String
        Dim iso3dSettingsData As String() = iso3dSettingsForm.getVals
        Dim ISO3d_demoHide As Boolean = CBool(iso3dSettingsData(7))
        Dim ISO3d_useNewViewfor_isolatedView As Boolean = CBool(iso3dSettingsData(8))
        If mustBeNew Then
            ISO3d_useNewViewfor_isolatedView = True
        End If
        Dim ISO3d_UseBrowserNamer As Boolean = CBool(iso3dSettingsData(9))
        Dim ISO3d_GrabfromVC_name As Boolean = CBool(iso3dSettingsData(10))
        Dim newName As String = ""
        Dim fromName As String = ""
        Dim chkView As Autodesk.Revit.DB.View = Nothing


        If fromView IsNot Nothing Then
            ' Braces are stripped, so a source view named "{3D}" contributes "3D".
            fromName = fromView.Name.Replace("{", "").Replace("}", "")
        End If

        newName = "tmp3d-" & Environment.UserName

        If fromView IsNot Nothing And ISO3d_GrabfromVC_name Then
            newName = fromName & "-3D-FromView"
        Else
            Dim myNum As Integer = 1

            If ISO3d_useNewViewfor_isolatedView Then
                'check if a view already with this name
                While chkViewExists_Delete(String.Format("{0}-{1}", newName, padNum(myNum, 2)), False, chkView, ViewType.Undefined, Nothing, False, Nothing, Nothing, Nothing) 'Returns new view in chkview
                    ' With no source view, every existing name bumps the number. If
                    ' tmp3d-<user>-01 and -02 exist, the name becomes tmp3d-<user>-03.
                    If fromView Is Nothing Then
                        myNum += 1
                    ElseIf chkView IsNot Nothing AndAlso
                           Not (chkView.Id.Equals(fromView.Id)) AndAlso
                           Math.Abs(fromView.Id.IntegerValue - chkView.Id.IntegerValue) <> 2 Then
                        myNum += 1
                    Else
                        Exit While
                    End If
                End While
                newName = newName & "-" & padNum(myNum, 2)
            End If
        End If

        ' The flag stays True for the whole naming loop, including the user prompt, and is reset
        ' from Command.viewRenameEnabled just before return.
        Command.skipViewRename = True
        While True
            'needs a unique name for new view for Rename
            Dim baseName As String = newName
            Dim suffixNum As Integer = 1
            If chkViewExists_Delete(baseName, False, chkView, ViewType.Undefined, Nothing, False, Nothing, Nothing, Nothing) Then
                If ISO3d_useNewViewfor_isolatedView Then
                    'check if view with this name is the fromView (current)
                    ' - ignore (allow rename to same)
                    ' - if not same number as this view then increment and try again
                    While chkViewExists_Delete(baseName & " " & suffixNum, False, chkView, ViewType.Undefined, Nothing, False, Nothing, Nothing, Nothing) 'Returns new view in chkview
                        ' With no source view the first match ends this search, so the suffix
                        ' stays at 1.
                        If chkView Is Nothing OrElse fromView Is Nothing OrElse
                           chkView.Id.Equals(fromView.Id) OrElse
                           Math.Abs(fromView.Id.IntegerValue - chkView.Id.IntegerValue) = 2 Then
                            Exit While
                        End If
                        suffixNum += 1
                    End While
                    newName = baseName & " " & suffixNum
                End If
            End If
            ' In batch mode, or with setting 9 off, the generated name is returned without
            ' prompting.
            If Not ISO3d_UseBrowserNamer Or Command.batchMode Then
                Exit While
            End If

            newName = getUserInput("View Namer", "Name for View", newName, System.Windows.Forms.DialogResult.OK, False, 0, 10)
            ' A typed name is accepted if no view has it, if it belongs to the source view or a
            ' view whose Id is 2 away, or if there is no source view; otherwise the user is warned
            ' and asked again.
            If Not chkViewExists_Delete(newName, False, chkView, ViewType.Undefined, Nothing, False, Nothing, Nothing, Nothing) OrElse chkView Is Nothing OrElse fromView Is Nothing OrElse chkView.Id.Equals(fromView.Id) OrElse Math.Abs(fromView.Id.IntegerValue - chkView.Id.IntegerValue) = 2 Then
                Exit While
            Else
                MsgBox("View exists. Enter a unique name.")
            End If
        End While
        Command.skipViewRename = Command.viewRenameEnabled
        Return newName
    End Function
    ''' <summary>
    ''' Renames an existing view. With setting 11 on and trapped True, the current name is returned
    ''' unchanged and ignored is set True. Otherwise Revit-style "Copy N of X" names are reordered,
    ''' the user may be prompted, and clashes are resolved with myIncrement.
    ''' </summary>
    Public Shared Function bldTempViewName(ByVal fromView As Element, Optional trapped As Boolean = True, Optional ByRef ignored As Boolean = False) As String
        'caller decides on whether naming or increment naming of the viewtype when it is used for patterns
        Dim iso3dSettingsData As String() = iso3dSettingsForm.getVals
        Dim demoHide As Boolean = CBool(iso3dSettingsData(7))
        Dim useNewViewfor_isolatedView As Boolean = CBool(iso3dSettingsData(8))
        Dim UseBrowserNamer As Boolean = CBool(iso3dSettingsData(9))
        Dim GrabfromVC_name As Boolean = CBool(iso3dSettingsData(10))
        Dim isoCleanname As Boolean = CBool(iso3dSettingsData(11))
        If isoCleanname And trapped Then
            ignored = True
            Return fromView.Name
        End If
        Dim newName As String = ""
        Dim fromName As String = ""
        Dim chkView As Autodesk.Revit.DB.View = Nothing
        If fromView IsNot Nothing Then
            fromName = fromView.Name.Replace("{", "").Replace("}", "")
        End If
        newName = fromName

        If newName.Contains("Copy") Then
            If newName.Contains(" of ") Then
                Dim posOf As Integer = newName.IndexOf(" of ")
                ' For "Copy 1 of Level 1", posOf is 6, the first 10 characters "Copy 1 of " reduce
                ' to "1", and newName becomes "Level 1 Copy 1". Contains is case-sensitive, so
                ' "copy" is left alone.
                Dim currViewName = newName.Substring(0, posOf + 4).Replace("Copy ", "").Replace(" of ", "")
                newName = (newName.Substring(posOf + 4) & " Copy " & currViewName).Trim(" "c)

                While chkViewExists_Delete(newName, False, chkView, ViewType.Undefined, Nothing, False, Nothing, Nothing, Nothing)
                    'check if view with this name is the fromView (current)
                    ' - ignore (allow rename to same)
                    ' - if not same number as this view then increment and try again
                    If chkView IsNot Nothing AndAlso fromView IsNot Nothing AndAlso Not (chkView.Id.Equals(fromView.Id)) AndAlso Math.Abs(fromView.Id.IntegerValue - chkView.Id.IntegerValue) <> 2 Then
                        ' Each clash with a different view, one whose Id is more than 2 away,
                        ' bumps the name through myIncrement and checks again.
                        newName = myIncrement(newName, 1, True, True)
                    Else
                        Exit While
                    End If
                End While
            End If
        End If

        If UseBrowserNamer Then
            Dim nuname As String = newName
            While True
                nuname = getUserInput("View Namer", "Name for View", newName, System.Windows.Forms.DialogResult.OK, False, 0, 10)
                ' Keeping the offered default accepts it without another existence check; note
                ' this test allows an Id gap of up to 2, not exactly 2 as in the other loops.
                If nuname.Equals(newName) Then
                    Exit While
                Else
                    If Not chkViewExists_Delete(nuname, False, chkView, ViewType.Undefined, Nothing, False, Nothing, Nothing, Nothing) OrElse chkView Is Nothing OrElse fromView Is Nothing OrElse chkView.Id.Equals(fromView.Id) OrElse Math.Abs(fromView.Id.IntegerValue - chkView.Id.IntegerValue) <= 2 Then
                        Exit While
                    Else
                        MsgBox("View exists. Enter a unique name.")
                    End If
                End If
            End While
            newName = nuname
        End If

        ' When fromView is a View, the final clash check is limited to views of the same type;
        ' otherwise vt keeps its default value.
        Dim vt As ViewType = Nothing
        Dim curView As View = TryCast(fromView, View)
        If curView IsNot Nothing Then
            vt = curView.ViewType
        End If
        While chkViewExists_Delete(newName, False, chkView, vt, Nothing, False, Nothing, Nothing, Nothing)
            If chkView IsNot Nothing AndAlso fromView IsNot Nothing AndAlso Not (chkView.Id.Equals(fromView.Id)) AndAlso Math.Abs(fromView.Id.IntegerValue - chkView.Id.IntegerValue) > 2 Then
                ' A source name starting with "{" is returned with its braces intact instead of
                ' the brace-stripped, incremented name.
                If fromView.Name.IndexOf("{") = 0 Then 'this is an actual 3d - use just a single "t3d-"
                    Return fromView.Name
                End If
                'check if view with this name is the fromView (current)
                newName = myIncrement(newName, 1, True, True)
            Else
                Exit While
            End If
        End While
        Return newName
    End Function

    ''' <summary>
    ''' Joins the model-space bounding boxes of the listed elements, each moved by linkTrans
    ''' (identity unless a link transform is given). It pads the result by borderVal, creates and
    ''' activates a named 3D view boxed to it, hides scope boxes, optionally isolates, then selects
    ''' the elements or their inverse.
    ''' </summary>
    Public Shared Function boxItemsin3d(ss As List(Of ElementId), _
                                        Optional isolate As Boolean = False, _
                                        Optional nestedEls As ElementSet = Nothing, _
                                        Optional percentBorder As Boolean = True, _
                                        Optional borderVal As Double = 0.1, _
                                        Optional inverseSel As Boolean = False, _
                                        Optional linkTrans As Transform = Nothing, _
                                        Optional newView As Boolean = False) _
                                    As View3D
        Dim first As Boolean = True
        Dim minPt As XYZ
        Dim maxPt As XYZ
        If linkTrans Is Nothing Then
            linkTrans = Transform.Identity
        End If
        For Each fid As ElementId In ss
            Dim curEl As Element = MYactiveDoc.doc.GetElement(fid)
            ' Ids that resolve to no element, and elements without a bounding box, are skipped;
            ' they do not widen the box.
            If curEl Is Nothing Then GoTo gotNothing
            Dim elBounds As BoundingBoxXYZ = curEl.BoundingBox(Nothing)
            If elBounds Is Nothing Then GoTo gotNothing
            If first Then
                first = False
                minPt = linkTrans.OfPoint(elBounds.Min)
                maxPt = linkTrans.OfPoint(elBounds.Max)
            Else
                ' After the first box, chkMaxMinPts is given the running corners and each new
                ' box's corners.
                chkMaxMinPts(minPt, maxPt, linkTrans.OfPoint(elBounds.Min), linkTrans.OfPoint(elBounds.Max))
            End If
gotNothing:
        Next
        ' When no element had a box, both corners stay Nothing, growBox is skipped and
        ' CreateView3d receives Nothing for both points.
        If minPt Is Nothing Or maxPt Is Nothing Then
            If Command.debugAr Then writelog("Unable to determine bounding box", "", False, False, False, False, False, False)
        Else
            growBox(minPt, maxPt, borderVal, percentBorder, True, 10, 1)
        End If
        ' A transaction is opened only if none is running. If the document is still not modifiable
        ' afterwards, the user is told and Nothing is returned before any view is made.
        If Not MYactiveDoc.doc.IsModifiable Then
            transStart("Create3DView", False)
            If Not MYactiveDoc.doc.IsModifiable Then
                MsgBox("Unable to generated isolated 3D")
                Return Nothing
            End If
        End If
        ' fromView is Nothing, so the name comes from the "tmp3d-" branch of bldTempViewName.
        Dim new3d As View3D = CreateView3d(bldTempViewName(Nothing, newView), MYactiveUIDoc.uidoc, minPt, maxPt, True, 0, Nothing, False)
        ' Scope boxes are looked up by the category name "Scope Boxes" and hidden in the new view
        ' when the category allows it; a failure there is ignored.
        Dim cat As Category = getCat("Scope Boxes", "", Nothing, BuiltInCategory.INVALID)
        transStart("ScopeHide", False)
        If cat.AllowsVisibilityControl(new3d) Then
            Try
                cat.Visible(new3d) = False
            Catch ex As Exception
            End Try
        End If
        ' hideSet is the same list object as ss, so nested ids added below are also in ss when ss
        ' is later selected or inverted.
        Dim hideSet As List(Of ElementId) = ss
        If nestedEls IsNot Nothing Then
            For Each el As Element In nestedEls
                If Not el Is Nothing Then
                    hideSet.Add(el.Id)
                End If
            Next
        End If
        If isolate Then isolateElements(new3d, hideSet)
        transStop(False, False)
        ' Inverse selection selects what invertSelectionInView returns for the new view; nested
        ' elements, when given, take the place of ss in both branches.
        If inverseSel Then
            Dim ssinverse As ElementSet
            If nestedEls IsNot Nothing Then
                ssinverse = invertSelectionInView(nestedEls, new3d)
            Else
                ssinverse = invertSelectionInView(ss, new3d)
            End If
            selectElementSet(ssinverse)
        Else
            If nestedEls IsNot Nothing Then
                selectElementSet(nestedEls)
            Else
                selectElementSet(ss)
            End If
        End If
        Return new3d
    End Function


    ''' <summary>
    ''' Does the same as the list overload for an ElementSet of elements, with differences. activate
    ''' is passed to CreateView3d, and a missing box is reported by message box. The transaction is
    ''' closed only when this call opened it, so a caller that already holds one keeps it open.
    ''' </summary>
    Public Shared Function boxItemsin3d(ss As ElementSet, _
                                        Optional isolate As Boolean = False, _
                                        Optional nestedEls As ElementSet = Nothing, _
                                        Optional percentBorder As Boolean = True, _
                                        Optional borderVal As Double = 0.1, _
                                        Optional inverseSel As Boolean = False, _
                                        Optional activate As Boolean = True, _
                                        Optional linkTrans As Transform = Nothing) _
                                    As View3D
        Dim first As Boolean = True
        Dim minPt As XYZ
        Dim maxPt As XYZ
        If linkTrans Is Nothing Then
            linkTrans = Transform.Identity
        End If
        For Each el As Element In ss
            Dim curBB As BoundingBoxXYZ = el.BoundingBox(Nothing)
            If Not curBB Is Nothing Then
                If first Then
                    first = False
                    minPt = linkTrans.OfPoint(curBB.Min)
                    maxPt = linkTrans.OfPoint(curBB.Max)
                Else
                    chkMaxMinPts(minPt, maxPt, linkTrans.OfPoint(curBB.Min), linkTrans.OfPoint(curBB.Max))
                End If
            End If
        Next
        If minPt Is Nothing Or maxPt Is Nothing Then
            MsgBox("Unable to determine bounding box")
        Else
            growBox(minPt, maxPt, borderVal, percentBorder, True, 10, 1)
        End If
        Dim justMadeTrans As Boolean = False
        If Not MYactiveDoc.doc.IsModifiable Then
            transStart("Create3DView", False)
            justMadeTrans = True
            If Not MYactiveDoc.doc.IsModifiable Then
                MsgBox("Unable to generated isolated 3D")
                Return Nothing
            End If
        End If
        ' Unlike the list overload, the last CreateView3d argument is True and activation follows
        ' the activate parameter.
        Dim new3d As View3D = CreateView3d(bldTempViewName(Nothing, False), MYactiveUIDoc.uidoc, minPt, maxPt, activate, 0, Nothing, True)
        Dim cat As Category = getCat("Scope Boxes", "", Nothing, BuiltInCategory.INVALID)
        Try
            If cat.AllowsVisibilityControl(new3d) Then
                cat.Visible(new3d) = False
            End If
        Catch ex As Exception
        End Try
        ' hideSet is the same set as ss, so Insert adds the nested elements to ss as well.
        Dim hideSet As ElementSet = ss
        If nestedEls IsNot Nothing Then
            For Each el As Element In nestedEls
                If Not el Is Nothing Then
                    hideSet.Insert(el)
                End If
            Next
        End If
        If isolate Then isolateElements(new3d, hideSet)
        ' Scope box hiding and isolation run inside whichever transaction is open, the caller's or
        ' the one opened above.
        If justMadeTrans Then transStop(False, False)
        If inverseSel Then
            Dim ssinverse As ElementSet
            If nestedEls IsNot Nothing Then
                ssinverse = invertSelectionInView(nestedEls, new3d)
            Else
                ssinverse = invertSelectionInView(ss, new3d)
            End If
            selectElementSet(ssinverse)
        Else
            If nestedEls IsNot Nothing Then
                selectElementSet(nestedEls)
            Else
                selectElementSet(ss)
            End If
        End If
        Return new3d
    End Function
End Class
#End Region

#Region "Grow/Shrink Section Box"

''' <summary>
''' Pads the active 3D view's section box using the percent mode of growBox with 0.1, the same
''' fraction RunMain gets from a 10 percent setting.
''' </summary>
<Transaction(TransactionMode.Manual)> <Journaling(JournalingMode.NoCommandData)>
Public Class growSectBox
    Implements IExternalCommand
    Public Shared mdoc As UIDocument
    Public Shared m_doc As Autodesk.Revit.UI.UIDocument
    Public Shared app As Autodesk.Revit.ApplicationServices.Application
    Public Shared commandData As Autodesk.Revit.UI.ExternalCommandData

    Public Function Execute(ByVal commandData As Autodesk.Revit.UI.ExternalCommandData, ByRef message As String, ByVal elements As Autodesk.Revit.DB.ElementSet) As Autodesk.Revit.UI.Result Implements Autodesk.Revit.UI.IExternalCommand.Execute
        app = commandData.Application.Application
        mdoc = commandData.Application.ActiveUIDocument
        myDocInit(commandData)
        timedLicenseCheck.regularCheckLicense()
        Main()
        Return Result.Succeeded
    End Function
    Public Shared Sub Main()
        'grow section box in 3d view by a percent of size
        transStart("GrowScopeBox", False)
        Dim curView As View = MYactiveUIDoc.uidoc.ActiveView
        Dim bxActive3D As View3D
        Dim thebox As BoundingBoxXYZ
        If curView.ViewType = ViewType.ThreeD Then
            ' The ThreeD check above lets this implicit conversion from View to View3D succeed.
            bxActive3D = curView
            If bxActive3D.IsSectionBoxActive Then
                thebox = bxActive3D.GetSectionBox
                growBox(thebox.Min, thebox.Max, 0.1, True, True, 10, 1)
                ' The padded box only reaches the view through SetSectionBox; reading the box
                ' alone changes nothing.
                bxActive3D.SetSectionBox(thebox)
            End If
        End If
        transStop(False, False)
    End Sub
End Class

''' <summary>
''' Mirrors growSectBox with -0.1, so the box shrinks by the same percent-based amount that
''' growSectBox adds.
''' </summary>
<Transaction(TransactionMode.Manual)> <Journaling(JournalingMode.NoCommandData)>
Public Class shrinkSectBox
    Implements IExternalCommand
    Public Shared mdoc As UIDocument
    Public Shared m_doc As Autodesk.Revit.UI.UIDocument
    Public Shared app As Autodesk.Revit.ApplicationServices.Application
    Public Shared commandData As Autodesk.Revit.UI.ExternalCommandData
    Public Function Execute(ByVal commandData As Autodesk.Revit.UI.ExternalCommandData, ByRef message As String, ByVal elements As Autodesk.Revit.DB.ElementSet) As Autodesk.Revit.UI.Result Implements Autodesk.Revit.UI.IExternalCommand.Execute
        app = commandData.Application.Application
        mdoc = commandData.Application.ActiveUIDocument
        myDocInit(commandData)
        timedLicenseCheck.regularCheckLicense()
        Main()
        Return Result.Succeeded
    End Function
    Public Shared Sub Main()
        'shrink section box in 3d view by a percent of size
        transStart("ShrinkScopeBox", False)
        Dim curView As View = MYactiveUIDoc.uidoc.ActiveView
        Dim bxActive3D As View3D
        Dim thebox As BoundingBoxXYZ
        If curView.ViewType = ViewType.ThreeD Then
            bxActive3D = curView
            If bxActive3D.IsSectionBoxActive Then
                thebox = bxActive3D.GetSectionBox
                ' A negative border in percent mode moves the corners inward; nothing here stops a
                ' small box from collapsing.
                growBox(thebox.Min, thebox.Max, -0.1, True, True, 10, 1)
                bxActive3D.SetSectionBox(thebox)
            End If
        End If
        transStop(False, False)
    End Sub
End Class

#End Region
