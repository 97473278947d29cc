' A Revit external command that copies the crop region shape and the annotation crop offsets from
' the active view onto other views the user picks in a dialog. Execute prepares the shared
' document state through Utils, runs a license check, then hands control to main. main gathers
' candidate views of the active view's type, fills the dialog's grid, and loops back through
' labels until the user confirms or cancels. For each chosen view it sets crop visibility with
' cropControl, then calls one of the two copyCrop overloads. Every step appends a brace-delimited
' message to a log string, which is shown at the end.
#Region "Imports"
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.DB.Events
Imports Autodesk.Revit.DB.ExternalService
Imports Autodesk.Revit.UI.Events
Imports Autodesk.Revit.Attributes
Imports System.Windows.Controls
Imports System.Collections.Generic
Imports System.Management
Imports System.Windows
Imports System.Windows.Forms

#End Region

''' <summary>
''' Manual transaction mode means Revit opens no transaction for this command, so every edit must
''' run inside one that the code itself starts, as the Utils.transStart call and copyCrop do.
''' </summary>
<Autodesk.Revit.Attributes.TransactionAttribute(TransactionMode.Manual)>
<Autodesk.Revit.Attributes.RegenerationAttribute(RegenerationOption.Manual)>
<Autodesk.Revit.Attributes.JournalingAttribute(JournalingMode.UsingCommandData)>
Public Class dupCrop
    Implements Autodesk.Revit.UI.IExternalCommand
    Public Shared mdoc As UIDocument
    Public Shared app As Autodesk.Revit.ApplicationServices.Application
    Public Shared commandData As ExternalCommandData
    ''' <summary>
    ''' The command returns Succeeded even when the dialog is cancelled, because main then just
    ''' jumps to theend and shows the log.
    ''' </summary>
    Public Function Execute(commandData As ExternalCommandData, ByRef message As String, elements As ElementSet) As Result Implements IExternalCommand.Execute
        'main function
        Dim app As Autodesk.Revit.ApplicationServices.Application = commandData.Application.Application
        Dim mdoc As Document = commandData.Application.ActiveUIDocument.Document

        ' The qualified name is required here because the local mdoc declared above shadows the
        ' shared field and holds a Document rather than a UIDocument.
        dupCrop.mdoc = commandData.Application.ActiveUIDocument

        Utils.myDocInit(commandData)
        timedLicenseCheck.regularCheckLicense()
        main()
        Utils.transStop(True, False, False)
        Return Result.Succeeded
    End Function
    ''' <summary>
    ''' Maps the two visibility radio buttons; NoChange leaves VIEWER_CROP_REGION_VISIBLE untouched.
    ''' </summary>
    Public Enum cropVis
        NoChange = 0
        Visible = 1
        Hidden = 2
    End Enum

    Sub main()

        Dim CurView As Autodesk.Revit.DB.View
        CurView = Utils.setActiveView(Nothing, Nothing) 'specify ActiveView for master if desired by setting 2nd ARG.

        Dim varstring As String

        Dim form1 As New dupCropForm

        Dim param6() As String
        Dim allViews As New List(Of Autodesk.Revit.DB.View)
        ' Candidates are views that share both the active view's .NET class and its ViewType.
        allViews = Utils.getAllViewsOfType(CurView.GetType, CurView.ViewType, Nothing, Nothing, False, True, True, Nothing, True)
        Dim filteredViews As New List(Of Autodesk.Revit.DB.View)
' Jump target for the dialog's redo request: filteredViews is cleared first, then refilled from
' allViews using the current state of cbCrop. On the first pass the form has not been shown yet,
' so cbCrop still holds its initial value.
REDooViews:
        For Each oView As Autodesk.Revit.DB.View In allViews

            If form1.cbCrop.Checked = False Then
                filteredViews.Add(oView)
            Else

                ' With cbCrop checked, a view is kept only if its ViewDirection matches the active
                ' view's within a tolerance of 0.001, so a copied crop loop is applied only to
                ' views facing the same way.
                If Not (oView.ViewDirection.nearlyequals(CurView.ViewDirection, 0.001, False, True, -1)) Then
                    Continue For
                Else
                    filteredViews.Add(oView)
                End If
            End If


        Next
        ' ID must stay the first column, because the selection loop later reads cell 0 of each row
        ' as the element id.
        Dim param3() As String = {"ID", "Name", "View Type", "View Scale"}

        Dim elementArray = filteredViews.Cast(Of Autodesk.Revit.DB.Element).ToList()

        Dim SelectedcatArr As New List(Of Category)
        ' The category of the first filtered view supplies the parameter columns for every row, so
        ' at least one view must pass the filter.
        SelectedcatArr.Add(filteredViews.First.Category)
        param6 = ImportExportAnything.tableParVals(SelectedcatArr, False, True, False, Nothing, True, Nothing, False, False, ":", True, Nothing, False, elementArray.ToList, Nothing, False, False, False, False)

        ' Rebuilt on each pass through REDooViews, so the grid shows the refiltered list.
        Dim filterGrid As New dgAddFiltersNew(form1.dgv, param6, param3, elementArray, False, True, 0, False, True, Nothing, True)

        varstring = ""

REDo:
        ' form1 is the same instance on every pass, so values typed in the dialog survive each
        ' REDo.
        form1.Text = "Duplicate Cropping - " & CurView.Name
        If form1.ShowDialog() <> DialogResult.OK Then GoTo theend
        If dupCropForm.redoViews = True Then
            dupCropForm.redoViews = False
            filteredViews.Clear()
            GoTo REDooViews
        End If


        ' The set-from-view button also closes the dialog with OK; it is recognised as the active
        ' control. The active view's annotation offsets are then written into the text boxes, and
        ' the dialog is shown again.
        If form1.ActiveControl.Name = form1.cmdAnnSetFromView.Name Then
            form1.tbBot.Text = Utils.unitsNativetoProjDisplay(CurView.GetCropRegionShapeManager.BottomAnnotationCropOffset, Nothing, 2)
            form1.tbTop.Text = Utils.unitsNativetoProjDisplay(CurView.GetCropRegionShapeManager.TopAnnotationCropOffset, Nothing, 2)
            form1.tbLeft.Text = Utils.unitsNativetoProjDisplay(CurView.GetCropRegionShapeManager.LeftAnnotationCropOffset, Nothing, 2)
            form1.tbRight.Text = Utils.unitsNativetoProjDisplay(CurView.GetCropRegionShapeManager.RightAnnotationCropOffset, Nothing, 2)
            GoTo REDo
        End If

        ' The same checkbox drives both the direction filter and the copying of the crop shape.
        Dim UseCrop As Boolean = form1.cbCrop.Checked
        Dim useAnnCrop As Boolean = form1.cbAnnCopy.Checked

        Dim SelectedViews As New List(Of Autodesk.Revit.DB.View)

        Dim mseldgr As System.Windows.Forms.DataGridViewRow
        For Each mseldgr In form1.dgv.SelectedRows
            ' Cell 0 holds the ID column, converted with CInt into an ElementId.
            Dim mview As Autodesk.Revit.DB.View = myGetElement(New ElementId(CInt(mseldgr.Cells(0).Value)), Nothing)
            SelectedViews.Add(mview)
        Next
        Utils.transStart("Update Cropping", False)
        varstring += "Copying crops from:{" & CurView.Name & "}"
        Dim top As Double
        Dim bottom As Double
        Dim left As Double
        Dim right As Double
        ' Typed offsets are converted from project units to internal units; only the
        ' eight-argument copyCrop overload uses them.
        left = Utils.unitsProjtoNative(form1.tbLeft.Text, Nothing)
        right = Utils.unitsProjtoNative(form1.tbRight.Text, Nothing)
        top = Utils.unitsProjtoNative(form1.tbTop.Text, Nothing)
        bottom = Utils.unitsProjtoNative(form1.tbBot.Text, Nothing)
        ' If neither radio button is checked, the value stays NoChange and crop visibility is not
        ' touched.
        Dim cropped As cropVis = cropVis.NoChange
        If form1.rbHidden.Checked = True Then
            cropped = cropVis.Hidden
        End If
        If form1.rbVisible.Checked = True Then
            cropped = cropVis.Visible
        End If

        Dim ElList As New List(Of ElementId)
        For Each oView As Autodesk.Revit.DB.View In SelectedViews
            varstring += "Processing:{" & oView.Name & "}"
            varstring += cropControl(oView, cropped)
            ' rbAnnUseView selects the overload that reads the offsets from the active view
            ' itself; otherwise the typed values are applied to every selected view.
            If form1.rbAnnUseView.Checked Then
                varstring += copyCrop(CurView, oView, UseCrop, useAnnCrop)
            Else
                varstring += copyCrop(CurView, oView, UseCrop, useAnnCrop, top, bottom, left, right)
            End If

        Next

        Utils.transStop(True, False, False)
        ' Views are opened only after the Utils.transStop call that follows the edits.
        If form1.cbOpen.Checked = True Then
            For Each viewEL As Autodesk.Revit.DB.Element In SelectedViews
                Utils.openView(viewEL.Id, Nothing, "", False)
            Next
        End If

        MYactiveUIDoc.uidoc.Selection.SetElementIds(ElList)
theend:
        Utils.advancedErrorlogbox(varstring, "Copy / Override log", "OK", "{", "}", "Info 1{Info 2", False, "DUPLICATE CROP", False, 1, 0, 0, Nothing, False, True, Nothing, True, True, True, "", False, False, Nothing, True, Nothing, False)


    End Sub
    ''' <summary>
    ''' Writes VIEWER_CROP_REGION_VISIBLE as 0 or 1 only when the value differs. When nothing
    ''' changes, varstring stays Nothing, and in VB it concatenates as an empty string, so main's
    ''' log gains no text.
    ''' </summary>
    Public Shared Function cropControl(v As Autodesk.Revit.DB.View, visibility As cropVis) As String
        Dim varstring As String
        Select Case visibility
            Case cropVis.Hidden
                If v.Parameter(BuiltInParameter.VIEWER_CROP_REGION_VISIBLE).AsInteger <> 0 Then
                    v.Parameter(BuiltInParameter.VIEWER_CROP_REGION_VISIBLE).Set(0)
                    varstring = " - Crop region hidden}"
                End If
            Case cropVis.Visible
                If v.Parameter(BuiltInParameter.VIEWER_CROP_REGION_VISIBLE).AsInteger <> 1 Then
                    v.Parameter(BuiltInParameter.VIEWER_CROP_REGION_VISIBLE).Set(1)
                    varstring = " - Crop region made visible}"
                End If
            Case cropVis.NoChange

        End Select
        Return varstring
    End Function


    ''' <summary>
    ''' Starts its own transaction only when the document is not already modifiable, and commits
    ''' only a transaction it started. Inside main's open transaction the edits join that one;
    ''' called on its own, the method wraps itself.
    ''' </summary>
    Public Shared Function copyCrop(vfrm As Autodesk.Revit.DB.View, vTo As Autodesk.Revit.DB.View, cpyCrop As Boolean, cpyAnn As Boolean, top As Double, bottom As Double, left As Double, right As Double) As String
        Dim varstring As String = ""
        Dim doBorr As Document = vfrm.Document
        Dim t As Transaction
        t = New Transaction(vfrm.Document, "Crop")
        If doBorr.IsModifiable = False Then
            t.Start()
        End If
        Dim crm As ViewCropRegionShapeManager
        If cpyCrop = True Or cpyAnn = True Then
            crm = vfrm.GetCropRegionShapeManager
            ' A source with no crop shape gets its crop region switched on, so that reading the
            ' shape later in this method can find a loop.
            If crm.GetCropShape.Count = 0 Then
                vfrm.Parameter(BuiltInParameter.VIEWER_CROP_REGION).Set(1)
            End If
            ' The target's crop region is switched on before its shape or annotation offsets are
            ' set.
            If vTo.Parameter(BuiltInParameter.VIEWER_CROP_REGION).AsInteger = 0 Then
                vTo.Parameter(BuiltInParameter.VIEWER_CROP_REGION).Set(1)
            End If
        End If
        ' An exception is caught and logged rather than rethrown, so main carries on with the
        ' remaining views. Edits made earlier in this call are still committed.
        Try
            If cpyCrop = True Then

                If crm.GetCropShape.Count > 0 Then
                    ' Only the first curve loop of the source shape is copied.
                    Dim curveloop As CurveLoop = crm.GetCropShape.First
                    If vTo.GetCropRegionShapeManager.CanHaveShape = True Then
                        vTo.GetCropRegionShapeManager.SetCropShape(curveloop)
                        varstring += " - Applied crop to{" & vTo.Name & "}"
                    Else
                        varstring += " - FAILED to apply crop{" & vTo.Name & "}"
                    End If

                Else
                    varstring += "Unable to get crop from view{" & vfrm.Name & "}"
                End If
            End If

            If cpyAnn = True Then
                If vTo.GetCropRegionShapeManager.CanHaveAnnotationCrop = True Then
                    ' The annotation crop is activated on the target before the four offsets are
                    ' written.
                    vTo.Parameter(BuiltInParameter.VIEWER_ANNOTATION_CROP_ACTIVE).Set(1)
                    vTo.GetCropRegionShapeManager.BottomAnnotationCropOffset = bottom
                    vTo.GetCropRegionShapeManager.LeftAnnotationCropOffset = left
                    vTo.GetCropRegionShapeManager.RightAnnotationCropOffset = right
                    vTo.GetCropRegionShapeManager.TopAnnotationCropOffset = top
                    varstring += " - Applied Annotation crop to{" & vTo.Name & "}"
                Else
                    varstring += " - FAILED to apply Annotation crop{" & vTo.Name & "}"
                End If
            End If
        Catch ex As Exception
            varstring += " - Failed to apply crop / annotation crop{" & ex.Message & "}"
        End Try
        If t.HasStarted Then
            Dim status As TransactionStatus = t.Commit()
        End If

        Return varstring
    End Function
    ''' <summary>
    ''' Follows the same steps as the overload above, except that the annotation offsets are read
    ''' from vfrm at call time. For example, a source with a left offset of 0.05 in internal units
    ''' gives every target a left offset of 0.05.
    ''' </summary>
    Public Shared Function copyCrop(vfrm As Autodesk.Revit.DB.View, vTo As Autodesk.Revit.DB.View, cpyCrop As Boolean, cpyAnn As Boolean) As String
        Dim varstring As String = ""
        Dim doBorr As Document = vfrm.Document
        Dim t As Transaction
        t = New Transaction(vfrm.Document, "Crop")
        If doBorr.IsModifiable = False Then
            t.Start()
        End If
        Dim crm As ViewCropRegionShapeManager
        If cpyCrop = True Or cpyAnn = True Then
            crm = vfrm.GetCropRegionShapeManager
            If crm.GetCropShape.Count = 0 Then
                vfrm.Parameter(BuiltInParameter.VIEWER_CROP_REGION).Set(1)
            End If
            If vTo.Parameter(BuiltInParameter.VIEWER_CROP_REGION).AsInteger = 0 Then
                vTo.Parameter(BuiltInParameter.VIEWER_CROP_REGION).Set(1)
            End If
        End If
        Try
            If cpyCrop = True Then

                If crm.GetCropShape.Count > 0 Then
                    Dim curveloop As CurveLoop = crm.GetCropShape.First
                    If vTo.GetCropRegionShapeManager.CanHaveShape = True Then
                        vTo.GetCropRegionShapeManager.SetCropShape(curveloop)
                        varstring += " - Applied crop to{" & vTo.Name & "}"
                    Else
                        varstring += " - FAILED to apply crop{" & vTo.Name & "}"
                    End If

                Else
                    varstring += "Unable to get crop from view{" & vfrm.Name & "}"
                End If
            End If

            If cpyAnn = True Then
                If vTo.GetCropRegionShapeManager.CanHaveAnnotationCrop = True Then
                    vTo.Parameter(BuiltInParameter.VIEWER_ANNOTATION_CROP_ACTIVE).Set(1)
                    vTo.GetCropRegionShapeManager.BottomAnnotationCropOffset = vfrm.GetCropRegionShapeManager.BottomAnnotationCropOffset
                    vTo.GetCropRegionShapeManager.LeftAnnotationCropOffset = vfrm.GetCropRegionShapeManager.LeftAnnotationCropOffset
                    vTo.GetCropRegionShapeManager.RightAnnotationCropOffset = vfrm.GetCropRegionShapeManager.RightAnnotationCropOffset
                    vTo.GetCropRegionShapeManager.TopAnnotationCropOffset = vfrm.GetCropRegionShapeManager.TopAnnotationCropOffset
                    varstring += " - Applied Annotation crop to{" & vTo.Name & "}"
                Else
                    varstring += " - FAILED to apply Annotation crop{" & vTo.Name & "}"
                End If
            End If
        Catch ex As Exception
            varstring += " - Failed to apply crop / annotation crop{" & ex.Message & "}"
        End Try
        If t.HasStarted Then
            Dim status As TransactionStatus = t.Commit()
        End If

        Return varstring
    End Function


End Class
