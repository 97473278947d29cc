' Runs a Revit command that keeps a per-document favourites list in a text file and lets the user
' manage it through a pick-list dialog. Execute stores the active UI document and document in
' shared fields, initialises Utils, runs the licence check, resolves the favourites file path and
' then calls myFavs. myFavs reopens the dialog in a loop and acts on the menu choice the form
' records after each OK: it removes rows, opens an item by its element id, or appends the active
' view or picked elements. Each file line holds three pipe-separated fields (name, category or
' view type, and integer element id), and the list view mirrors those columns.
#Region "Namespaces"
Imports System
Imports System.Collections.Generic
Imports System.Linq
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.DB.Events
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Events
Imports System.Windows
Imports Autodesk.Revit.Creation

Imports System.IO
Imports VB = Microsoft.VisualBasic

#End Region

<Transaction(TransactionMode.Manual), Regeneration(RegenerationOption.Manual), Journaling(JournalingMode.UsingCommandData)> _
Public Class myFavourites
    Implements Autodesk.Revit.UI.IExternalCommand
    ''' <summary>
    ''' Shared so that the document set in Execute is visible to myFavs; each run of the command
    ''' overwrites it.
    ''' </summary>
    Public Shared mdoc As UIDocument
    Public Shared doc As Document
    Public Shared app As Autodesk.Revit.ApplicationServices.Application
    Public Shared commandData As ExternalCommandData

    ''' <summary>
    ''' Favourites file path for the current document, set in Execute before myFavs runs and used by
    ''' the remove and add branches.
    ''' </summary>
    Public Shared favfile As String
    ''' <summary>
    ''' Separator written between the fields of a favourites line; the reading and removing code
    ''' below uses a literal pipe, so the two must stay equal.
    ''' </summary>
    Private splitchar As String = "|"
    Public Function Execute(ByVal commandData As Autodesk.Revit.UI.ExternalCommandData, _
                 ByRef message As String, ByVal elements As Autodesk.Revit.DB.ElementSet) _
              As Autodesk.Revit.UI.Result Implements Autodesk.Revit.UI.IExternalCommand.Execute

        Dim app = commandData.Application.Application
        mdoc = commandData.Application.ActiveUIDocument
        doc = mdoc.Document

        Utils.myDocInit(commandData)
        timedLicenseCheck.regularCheckLicense()

        ' Must be set before myFavs, because the remove and add branches write to favfile rather
        ' than recomputing the path.
        favfile = Utils.favfilename(doc)
        myFavs()


    End Function

    Private Sub myFavs()

        Dim stpath As String = Utils.favfilename(doc)
        ' A Nothing path means no favourites file is assigned to the document, so the dialog is
        ' never shown.
        If stpath Is Nothing Then
            MsgBox("No favourites have been assigned for this file")
            Exit Sub
        End If
        Dim aName(100) As String
        Dim cnt As Integer = 0
        Dim idx As Integer = 0

        Dim flForm As New FavFileMultipicklist
        Dim rVw As ListView = flForm.lvFind
        Dim x As String = Utils.getFileNameOrPath(mdoc.Document.PathName, False, False)
        flForm.Text = "Favourites"
        ' The dialog is shown again after every OK, so several actions can be done in one session;
        ' any other dialog result ends the loop.
        Do
            If Forms.DialogResult.OK = flForm.ShowDialog Then

                Select Case flForm.cMenuItem
                    Case 1, 3
                        Dim h As String = flForm.lvFind.SelectedItems(0).SubItems(2).Text
                        ' The form is hidden before acting, and the next ShowDialog at the top of
                        ' the loop shows it again.
                        flForm.Hide()
                        Select Case flForm.cMenuItem
                            Case 1 'Remove from Favs List
                                Dim selectedCount As Integer = flForm.lvFind.SelectedItems.Count
                                Dim columnCount As Integer = flForm.lvFind.Columns.Count
                                Dim sLine(selectedCount - 1) As String
                                Dim y As Integer = selectedCount - 1
                                cnt = 0
                                ' Rebuilds each selected row from its first three columns in the
                                ' form the add branches write. For example, Level 1, FloorPlan and
                                ' 312 become Level 1|FloorPlan|312 for textFileRemoveLines.
                                Do Until cnt > y
                                    Dim sinputline As String = ""
                                    idx = 0
                                    Do
                                        Dim aaa As String = flForm.lvFind.SelectedItems(cnt).SubItems(idx).Text
                                        sinputline = sinputline & aaa
                                        If idx <> 2 Then sinputline = sinputline & "|"
                                        idx = idx + 1
                                    Loop Until idx > 2
                                    sLine(cnt) = sinputline
                                    cnt = cnt + 1
                                Loop

                                Utils.textFileRemoveLines(favfile, sLine, False)
                                ' Removing index 0 repeatedly empties the selection, since each
                                ' removal shifts the remaining selected items down.
                                Do While flForm.lvFind.SelectedItems.Count > 0
                                    flForm.lvFind.SelectedItems(0).Remove()
                                Loop
                                flForm.cMenuItem = 0
                            Case 3 'Open family'
                                Dim selectedCount As Integer = flForm.lvFind.SelectedItems.Count
                                cnt = 0
                                ' Only the first selected item is handled: after it, the code
                                ' either exits the whole sub or jumps to endOfThis.
                                Do Until cnt > selectedCount - 1
                                    Dim elemid As String = flForm.lvFind.SelectedItems(0).SubItems(2).Text
                                    ' The third column holds the integer element id written by the
                                    ' add branches, and quotes are stripped before conversion.
                                    Dim revElemId As New ElementId(CInt(Utils.stripQuote(elemid)))
                                    If mdoc.Document.GetElement(revElemId) IsNot Nothing Then
                                        Dim elemName As String = elemid
                                        ' An element that exists is passed to
                                        ' findRequestHandler.processItem and the returned message
                                        ' is shown, then Exit Sub ends the dialog session.
                                        Dim mes As String = findRequestHandler.processItem(elemName, mdoc, False, False)
                                        Utils.advancedErrorlogbox(mes, "Process Error", "OK", "{", "}", "Message", False, Nothing, False, 1, 0, 0, Nothing, False, True, Nothing, True, True, True, "", False, True, Nothing, False, Nothing, False)
                                        Exit Sub
                                    End If

                                    ' When the id is not found in this document, the user may
                                    ' delete the favourite; declining leaves the file and the list
                                    ' untouched.
                                    Dim b As MsgBoxResult = MsgBox("Favourite item with ID: " & elemid & ", does not exist in this file." & vbCrLf & "Delete Favourite?", MsgBoxStyle.YesNo)
                                    If b <> vbYes Then GoTo endOfThis
                                    Dim cnt1 As Integer = flForm.lvFind.Columns.Count
                                    Dim sline(0) As String
                                    Dim sinputline As String = ""
                                    Dim y As Integer = cnt1 - 1
                                    idx = 0
                                    ' Joins every list-view column with pipes and then trims the
                                    ' trailing pipe, so the row and its file line can be removed
                                    ' together.
                                    Do Until idx > y
                                        Dim aaa As String = flForm.lvFind.SelectedItems(cnt).SubItems(idx).Text
                                        sinputline = sinputline & aaa & "|"
                                        idx = idx + 1
                                    Loop
                                    sline(0) = Left(sinputline, sinputline.Length - 1)
                                    Dim index = flForm.lvFind.SelectedItems(cnt).Index
                                    flForm.lvFind.Items(index).Remove()
                                    ' Recomputes the path from the document instead of using
                                    ' favfile; both come from Utils.favfilename.
                                    Utils.textFileRemoveLines(Utils.favfilename(mdoc.Document), sline, False)
                                    GoTo endOfThis
                                Loop
endOfThis:
                        End Select
                        '*****************************************************
                    Case 4 'Add View
                        ' Stores the view returned by Utils.setActiveView as name|ViewType|id. For
                        ' example, a floor plan named Level 1 with id 312 gives Level
                        ' 1|FloorPlan|312.
                        Dim av As Autodesk.Revit.DB.View = Utils.setActiveView(Nothing, Nothing)
                        Dim ary As String = av.Name & splitchar & av.ViewType.ToString & splitchar & av.Id.IntegerValue.ToString & vbCrLf
                        Utils.textFileWrite(favfile, ary, True, True, False, False, False)
                        ' After appending, the whole file is reread, split into rows on CRLF and
                        ' fields on pipes, and used to refill the list view.
                        ary = Utils.textFileRead(favfile, True)
                        Dim list = Utils.stringToArray(ary, False, vbCrLf, "|", -1, -1)
                        Utils.ListViewStuffer(list, flForm.lvFind, False, False)
                    Case 5 'Add Item
                        Dim ary As String
                        Dim ok As Boolean
                        ok = False
                        ' Picking repeats until pickAnElement returns Nothing, and one line is
                        ' appended per picked element.
                        Do
                            ary = ""
                            Dim elem As Element = Utils.pickAnElement("Select item to add to favourites", Nothing)
                            If elem Is Nothing Then Exit Do
                            Dim typ As ElementType = elem.GetTypeId.myGetElement(Nothing)
                            Dim TypeId As ElementId = Nothing
                            ' An element with a type is stored by its type id, otherwise by its
                            ' own id, so instances of one type get the same stored id.
                            If typ IsNot Nothing Then TypeId = typ.Id Else TypeId = elem.Id
                            If elem.Category IsNot Nothing Then
                                ary = elem.Name & splitchar & elem.Category.Name & splitchar & TypeId.IntegerValue.ToString & vbCrLf
                            Else
                                ' Elements without a category use their .NET class name as the
                                ' second field.
                                ary = elem.Name & splitchar & elem.GetType.Name & splitchar & TypeId.IntegerValue.ToString & vbCrLf
                            End If
                            Utils.textFileWrite(favfile, ary, True, True, False, False, False)
                            ok = True
                        Loop
                        ' If nothing was picked, the dialog is shown again without rereading the
                        ' file.
                        If ok = False Then Continue Do
                        ary = Utils.textFileRead(favfile, True)
                        Dim list = Utils.stringToArray(ary, False, vbCrLf, "|", -1, -1)
                        Utils.ListViewStuffer(list, flForm.lvFind, False, False)

                    Case Else
                        ' Menu choices not handled above, including the 0 set after a removal,
                        ' only show a message and reopen the dialog.
                        MsgBox("This option is not available")
                        Continue Do
                End Select

            Else
                Exit Do
            End If
        Loop
        Exit Sub

    End Sub

End Class
