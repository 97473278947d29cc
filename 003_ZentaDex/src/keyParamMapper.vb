' Revit external command that copies each instance's key schedule value into a new text project
' parameter on the same category. It gathers the key schedules into a "{"/"}" delimited string of
' category id, key parameter name and category name, and shows that string as rows in a grid for
' the user to pick. For each picked row it builds a parameter name, binds a shared text parameter
' to that one category, and copies every instance's key value into it, all inside one transaction.
' The binding messages and the elements that were updated are then shown in a log box.
Option Explicit On
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Mechanical
Imports Autodesk.Revit.DB.Lighting
Imports Autodesk.Revit.DB.Plumbing
Imports Autodesk.Revit.DB.Fabrication

Imports System.Linq
Imports System.Windows.Forms
Imports System.ComponentModel
Imports System.Runtime.InteropServices.Marshal

''' <summary>
''' Manual transaction mode lets the command open and close its own transaction around the mapping
''' loop.
''' </summary>
<TransactionAttribute(TransactionMode.Manual), JournalingAttribute(JournalingMode.NoCommandData)>
Public Class keyParamMapper
    Implements IExternalCommand

    Public Function [Execute](ByVal commandData As ExternalCommandData, ByRef message As String, ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute
        Dim uiapp As Autodesk.Revit.UI.UIApplication = commandData.Application
        Dim app As Autodesk.Revit.ApplicationServices.Application = uiapp.Application
        Dim doc As Document = commandData.Application.ActiveUIDocument.Document
        ' Key schedules and project parameters exist only in project files, so family documents
        ' are rejected before any setup runs.
        If doc.IsFamilyDocument Then
            MsgBox("This command works only with Revit Project files.")
            Return Result.Failed
        End If

        ' This runs before the helpers, and getElementsByCategory reads MYactiveDoc.doc rather
        ' than the local doc.
        myDocInit(commandData)
        regularCheckLicense()

        Dim schList = getSchedules(Nothing, Nothing, True)
        If schList.Count = 0 Then
            MsgBox("No Key Schedules found in project. Routine aborted.")
            Return Result.Succeeded
        End If
        ' Each schedule adds "id{key{category}", so "}" ends a row and "{" splits its columns. For
        ' example, id 5 with key "Room Style" on Rooms gives "5{Room Style{Rooms}".
        Dim keyInfo As String = ""
        For Each sch In schList
            Dim paramName As String = sch.KeyScheduleParameterName
            Dim catID As ElementId = sch.Definition.CategoryId
            Dim cat As Category = getCatbyID(CType(catID.IntegerValue, Global.Autodesk.Revit.DB.BuiltInCategory), doc)
            keyInfo &= catID.IntegerValue.ToString & "{" & paramName & "{" & cat.Name & "}"
        Next

        Dim keyForm As New keyParamMapperForm
        formControls.dataGridViewStuffer(ZentaDex.Utils.stringToArray(keyInfo, False, "}", "{", -1, -1), keyForm.dgView, False, 64, True, Nothing, True, False, False, False, Nothing, True)
        dgAddFilters.addFilters(keyForm.dgView, Nothing, False, True, 0, False)
        If Windows.Forms.DialogResult.OK = keyForm.ShowDialog Then
            transStart("ReplicateKeys", False) 'begin main action
            Dim log As String = ""
            ' Cells 0, 1 and 2 are read by position and must match the column order built into
            ' keyInfo above.
            For x As Integer = 0 To keyForm.dgView.SelectedRows.Count - 1
                Dim row As DataGridViewRow = keyForm.dgView.SelectedRows(x)
                Dim catInt As Integer = CType(row.Cells(0).Value, Integer)
                Dim keyName = CType(row.Cells(1).Value, String)
                Dim catName As String = CType(row.Cells(2).Value, String)

                Dim paramName As String = keyForm.tbPrefix.Text & keyName & keyForm.tbSuffix.Text
                ' The replacement applies only when From is not empty and To is not blank, so text cannot be
                ' replaced with nothing. For example, prefix "K_", key "Room Style", suffix "_Txt"
                ' and " " to "_" give "K_Room_Style_Txt".
                If Not String.IsNullOrEmpty(keyForm.tbRepFrm.Text) AndAlso Not String.IsNullOrWhiteSpace(keyForm.tbRepTo.Text) Then
                    paramName = paramName.Replace(keyForm.tbRepFrm.Text, keyForm.tbRepTo.Text)
                End If
                Dim targetCT As CategorySet = New CategorySet
                Dim targetCat As Category = getCatbyID(CType(catInt, BuiltInCategory), doc)
                targetCT.Insert(targetCat)

                ' Passing True collects placed instances only, not element types.
                Dim allElements As List(Of Element) = getElementsByCategory(New List(Of Category) From {targetCat}, True)
                If allElements Is Nothing OrElse allElements.Count = 0 Then
                    MsgBox("No instance items of category " & catName & " exist in this project.")
                    ' Exit For ends the whole loop, so any later selected rows are skipped. The
                    ' transaction is still committed at transStop, which keeps parameters already
                    ' created.
                    Exit For
                End If

                ' The new parameter takes the group of the key parameter on the first instance, so
                ' that element must carry a parameter named keyName.
                Dim parGroup As BuiltInParameterGroup = allElements(0).GetParameters(keyName).First.Definition.ParameterGroup
                Dim errorParam As String = ""
                Utils.chkCreateSharedProjectParameterAndAssociateToProjectOrCatsForge(paramName, True, SpecTypeId.String.Text, True, doc, False, False, targetCT, errorParam, False, parGroup, False, "")
                ' Text from the creation helper becomes one log row. An empty message still adds
                ' an empty row.
                log &= errorParam & "}"
                For Each ele As Element In allElements
                    Dim sourceValue As String = GetSetParVal(ele, keyName, "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                    Dim updated As Boolean = False
                    ' The updated flag reports whether the write took effect, and only those
                    ' elements are logged.
                    Call GetSetParVal(ele, paramName, sourceValue, False, Nothing, False, Nothing, False, -1, updated, False, Nothing, False, False)
                    If updated Then
                        log &= "Updated value for{" & ele.Name & "{to: " & sourceValue & "}"
                    End If
                Next
            Next
            transStop(True, False, False)

            ' The "{" and "}" passed here match the column and row separators used to build the
            ' log.
            advancedErrorlogbox(log, "Key Mapper Log", "OK", "{", "}", Nothing, False, "KEY PARAMETER CLONER", False, 1.0, 0, 0, Nothing, False, True, Nothing, False, True, True, "", False, False, Nothing, False, Nothing, False)

        End If
        Return Result.Succeeded
    End Function
    ''' <summary>
    ''' Collects elements of the given categories from the shared active document, instances or
    ''' types depending on byInstance. Nothing entries are skipped, and results are appended in
    ''' category order. An empty list returns an empty result.
    ''' </summary>
    Public Shared Function getElementsByCategory(cats As List(Of Category), byInstance As Boolean) As List(Of Element)
        Dim outList As IList(Of Element) = New List(Of Element)
        For Each c As Category In cats
            If c Is Nothing Then Continue For
            Dim collector As FilteredElementCollector = New FilteredElementCollector(MYactiveDoc.doc)
            Dim eleCol As List(Of Element)
            If byInstance Then
                eleCol = CType(collector.OfCategory(CType(c.Id.IntegerValue, BuiltInCategory)).WhereElementIsNotElementType().ToElements, List(Of Element))
            Else
                eleCol = CType(collector.OfCategory(CType(c.Id.IntegerValue, BuiltInCategory)).WhereElementIsElementType().ToElements, List(Of Element))
            End If
            For Each ele As Element In eleCol
                outList.Add(ele)
            Next

        Next

        Return CType(outList, List(Of Element))
    End Function

End Class
