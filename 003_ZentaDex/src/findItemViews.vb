' A Revit external command that finds the views holding instances of a picked element's family
' type. Execute stores the active UI document, calls myDocInit, runs the license check, then calls
' RunMain and finally transStop. RunMain collects the elements that share the picked element's
' symbol, type or category. It groups their ids by owner view and lists them in a dialog. Choosing
' a row makes that view active, then shows and selects its elements. findRequest is separate and
' just holds one string.
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Selection
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit
Imports System.Collections.Generic
Imports System.Threading
Public Class findRequest
    Private m_findRequest As String = "mystring"

    ''' <summary>
    ''' Swapping the field with its own value returns the stored string and leaves the field
    ''' unchanged.
    ''' </summary>
    Public Function Take() As String
        Return Interlocked.Exchange(Of String)(m_findRequest, m_findRequest)
    End Function

    Public Sub make(ByVal findRequest As String)
        m_findRequest = findRequest
        Interlocked.Exchange(Of String)(m_findRequest, m_findRequest)
    End Sub
End Class

<Transaction(TransactionMode.Manual)><Journaling(JournalingMode.NoCommandData)>
Public Class findItemViews : Implements IExternalCommand
    ''' <summary>
    ''' Set on each Execute to the active UI document.
    ''' </summary>
    Public Shared mdoc As Autodesk.Revit.UI.UIDocument
    Public Shared app As Autodesk.Revit.ApplicationServices.Application
    Public Shared commandData As ExternalCommandData
    Public Function Execute(ByVal commandData As ExternalCommandData, ByRef message As String, ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute
        Dim app = commandData.Application.Application
        Dim doc = commandData.Application.ActiveUIDocument.Document
        mdoc = commandData.Application.ActiveUIDocument

        Dim breakOutOfCommand As Boolean

        myDocInit(commandData)
        timedLicenseCheck.regularCheckLicense()
        RunMain()
        ' Runs after RunMain whatever it returned, and the command always reports Succeeded, even
        ' after a cancelled pick.
        transStop(True, False, breakOutOfCommand)
        Return Result.Succeeded
    End Function

    Public Shared Function RunMain()
        Dim items As List(Of Element)
        Dim re As Reference, el As Element
        Try
            ' PickObject throws when the user cancels the pick, so the catch ends the command
            ' quietly with Nothing.
            re = MYactiveUIDoc.uidoc.Selection.PickObject(ObjectType.Element, New viewSpecificSelectionFilter(), "Select view specific item")
        Catch ex As Exception
            transStop(True, False, False)
            Return Nothing
        End Try
        el = MYactiveDoc.doc.GetElement(re.ElementId)

        Dim fm As FamilyInstance = TryCast(el, FamilyInstance)
        Dim et As String = ""
        ' Non-family elements are matched by their type, labelled "FamilyName : TypeName"; untyped
        ' ones fall back to every instance in their category, labelled with the category name.
        If fm Is Nothing Then
            Dim tp As ElementType = MYactiveDoc.doc.GetElement(el.GetTypeId)
            Try
                If tp Is Nothing Then
                    items = New FilteredElementCollector(MYactiveDoc.doc).OfCategoryId(el.Category.Id).WhereElementIsNotElementType().ToElements
                    et = el.Category.Name
                Else
                    et = tp.FamilyName + " : " + tp.Name
                    items = GetAllElementsUsingType(MYactiveDoc.doc, tp, Nothing).ToElements
                End If
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try
        Else
            Dim col As FilteredElementCollector = New FilteredElementCollector(MYactiveDoc.doc)
            ' Matches every instance of the picked symbol, whatever its view.
            Dim filter As FamilyInstanceFilter = New FamilyInstanceFilter(MYactiveDoc.doc, fm.Symbol.Id)

            et = fm.Symbol.FamilyName + " : " + fm.Symbol.Name
            items = col.WherePasses(filter).ToElements
        End If

        Dim ms As String = ""
        ' Each view maps to the ids of its matching elements, joined by colons, so two elements
        ' 101 and 205 in one view give "101:205".
        Dim d As Dictionary(Of View, String) = New Dictionary(Of View, String)(New IDEqualityComparer())
        Try

            Dim bs As Element, v As View
            For i As Integer = 0 To items.Count - 1
                bs = items(i)
                ' Model elements have no owner view, so GetElement returns Nothing and they are
                ' skipped.
                v = MYactiveDoc.doc.GetElement(bs.OwnerViewId)

                If v IsNot Nothing Then

                    If d.ContainsKey(v) Then
                        d(v) = d(v) + ":" + bs.Id.IntegerValue.ToString
                    Else
                        d.Add(v, bs.Id.IntegerValue.ToString)
                    End If

                End If
            Next

            For i As Integer = 0 To d.Count - 1
                Dim p As KeyValuePair(Of View, String) = d.ElementAt(i)
                Dim ds() As String = p.Value.Split(":")
                p = d.ElementAt(i)
                Dim bb As View = p.Key
                ' Builds one row per view as Name{ViewId{Count{Ids}, where "}" ends the row; for
                ' view "Level 1" with id 3120 this gives "Level 1{3120{2{101:205}".
                ms = ms + bb.Name + "{" + bb.Id.IntegerValue.ToString() + "{" & (ds.GetUpperBound(0) + 1) & "{" + d.ElementAt(i).Value + "}"
            Next

            ' The header names the four fields, with "{" between fields and "}" between rows,
            ' matching the rows built above.
            Dim result As String = advancedErrorlogbox(ms, et + " used in these views", "Goto View", "{", "}", "View{ID{Cnt{EIDS", True,
            "FIND ITEM IN VIEWS",
            True, 1,
            3, 0, Nothing, False, True,
            Nothing, True, True, True, "", False, False, Nothing, False, Nothing, False)


            ' A result of "2" ends the command without changing the view.
            If result = "2" Then
                Exit Function
            End If

            ' The chosen row is split back into fields, where field 1 is the view id and field 3
            ' is the colon-joined element ids.
            Dim arr(,) As String = stringToArray(result, False, "}", "{", -1, -1)
            Dim bs1 As View = MYactiveDoc.doc.GetElement(New ElementId(CInt(arr(0, 1))))
            ' The view is switched before ShowElements, so the elements are shown in the chosen
            ' view.
            MYactiveUIDoc.uidoc.ActiveView = bs1
            Dim ids As List(Of ElementId) = New List(Of ElementId)
            Dim idso As List(Of ElementId) = New List(Of ElementId)
            Dim ss As String() = arr(0, 3).Split(":")

            For i As Integer = 0 To ss.GetUpperBound(0)
                Dim eid As ElementId = New ElementId(CInt(ss(i)))
                ids.Add(eid)
                idso.Add(eid)
            Next

            MYactiveUIDoc.uidoc.ShowElements(ids)

            If Command.noGoodView Then
                Command.noGoodView = False
            End If

            ' Selects the same ids that were just shown.
            MYactiveUIDoc.uidoc.Selection.SetElementIds(idso)


        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function

End Class
