' Runs a family finder inside Revit. A command opens a form, and the form passes work to
' findfamRequestHandler through an external event. The request text is stored with
' findfamRequest.make and read back with Take in the handler's Execute, which splits it into a 2D
' array for RunMain. Row 0 column 0 holds the request code, and each later row holds a family path
' and a name. Depending on the code, RunMain loads and places the family, opens its file in the
' explorer, or opens it as a document, and the form is woken in a Finally once the request has
' run.
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Structure
Imports System.Collections.Generic
Imports System.Linq
Imports System.Threading


Imports ZentaDex.Utils
Imports ZentaDex.findRequestHandler
Imports ZentaDex.MYactiveDoc
Imports ZentaDex.MYactiveUIDoc
Imports ZentaDex.WallSelectionFilter

''' <summary>
''' Entry command that shows the find-family form; all later work happens in the event handler
''' below, not here.
''' </summary>
<Transaction(TransactionMode.Manual), Regeneration(RegenerationOption.Manual)>
Public Class modalfindfamForm
    Implements IExternalCommand
    Public Function Execute(ByVal commandData As ExternalCommandData, _
                            ByRef message As String, _
                            ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute
        ' This call sits before the Try, so an exception here reaches Revit directly instead of
        ' being turned into Result.Failed with a message.
        myDocInit(commandData)
        timedLicenseCheck.regularCheckLicense()

        Try
            Command.showfindfamform(commandData.Application)
            Execute = Result.Succeeded
        Catch ex As Exception
            message = ex.Message
            Execute = Result.Failed
        End Try
    End Function

End Class

''' <summary>
''' Holds the most recent request string passed between the form and the handler; make replaces it
''' and Take returns it while leaving it stored, so it can be read again.
''' </summary>
Public Class findfamRequest
    Private m_findfamRequest As String = "mystring"

    Public Function Take() As String
        Return Interlocked.Exchange(m_findfamRequest, m_findfamRequest)
    End Function
    Public Sub make(findfamRequest As String)
        m_findfamRequest = findfamRequest
        Interlocked.Exchange(m_findfamRequest, m_findfamRequest)
    End Sub
End Class
Public Class findfamRequestHandler
    Implements IExternalEventHandler

    ''' <summary>
    ''' One request holder per handler instance, reached from outside through the read-only
    ''' findfamRequest property.
    ''' </summary>
    Private m_findfamRequest As New findfamRequest

    ''' <summary>
    ''' These shared fields are reassigned at the start of every handled event; the placement
    ''' helpers read mdoc for the document, selection and active view.
    ''' </summary>
    Public Shared mdoc As UIDocument
    Public Shared doc As Document
    Public Shared commandData As ExternalCommandData
    Public Shared favFile As String
    ''' <summary>
    ''' Same character that Execute passes to stringToArray as a separator when it parses the
    ''' request.
    ''' </summary>
    Public Const splitChar As String = "{"
    ''' <summary>
    ''' Read only by compareStrings, which switches between case-sensitive and case-insensitive
    ''' matching on it.
    ''' </summary>
    Public Shared ignoreCase As Boolean ' compare regardless of case

    Public Shared uiapp As UIApplication

    Public ReadOnly Property findfamRequest() As findfamRequest
        Get
            Return m_findfamRequest
        End Get
    End Property
    Public Sub Execute(ByVal app As UIApplication) Implements IExternalEventHandler.Execute
        myDocInit(app)
        Try
            doc = MYactiveDoc.doc
            mdoc = MYactiveUIDoc.uidoc
            uiapp = app
            Dim vals(,) As String
            ' The request is split on "}" and "{" into a 2D array; RunMain reads the request code
            ' at (0,0), a family path in column 0 and a name in column 1.
            vals = Utils.stringToArray(Me.findfamRequest.Take, False, "}", "{", -1, -1)
            Me.RunMain(vals)
        Finally
            ' Runs after the request has been handled, even if it threw, so the form is never left
            ' waiting.
            Command.WakeUpfindfamform()
        End Try
    End Sub
    Public Function GetName() As String Implements IExternalEventHandler.GetName
        Return "ZentaDex FindFamForm request Handler"
    End Function


    ''' <summary>
    ''' Codes 4 and 5 are handled before the loop and exit at once: 4 closes the form, and 5 opens
    ''' the explorer at vals(1,0). The loop starts at row 1, so for codes 1 to 3 a request
    ''' containing only the code row does nothing.
    ''' </summary>
    Sub RunMain(vals(,) As String)
        Dim itemToFind, fam As String
        Dim requestType = vals(0, 0)
        If vals(0, 0) = "4" Then
            Command.killFindfamform()
            Exit Sub
        End If
        If vals(0, 0) = "5" Then
            Utils.ArExplorer(vals(1, 0))
            Exit Sub
        End If

        For row As Integer = 1 To vals.GetUpperBound(0)
            fam = vals(row, 0)
            itemToFind = vals(row, 1)
            Select Case requestType
                ' Loads the family with the no-overwrite options inside its own transaction; the
                ' code treats a False result as meaning the family is already in the document.
                Case "1" ' load family if not loaded
                    Dim options As New ArFamilyLoadOptionsNoOverwrite
                    Dim fload As Family
                    transStart("LoadFamily", False)
                    Dim loaded As Boolean = mdoc.Document.LoadFamily(fam, options, fload)
                    transStop(False, False, False)
                    If loaded Then
                        Dim str As String = "Family Loaded: " & fload.Name & vbCrLf & "Category: " & fload.FamilyCategory.Name
                        ' Any non-blank string returned by processItem is treated as a failure to
                        ' place the new family, and the file is then shown in the explorer
                        ' instead.
                        If Not String.IsNullOrWhiteSpace(processItem(fload.Id.ToString, mdoc, False, False)) Then
                            MsgBox(str & ExtensionsModule.myRepeat(vbCrLf, 2) & "Unable to place this family in this situation." & vbCrLf &
                                  "Will open explorer to the file.")
                            Utils.ArExplorerSelFile(fam, 0)
                        End If
                    Else
                        MsgBox("Family already loaded: " & fam)
                        ' For a family already present, the search order is: an existing instance
                        ' of it, then the loaded but unplaced family through placeNewFamily, and
                        ' finally the explorer. Each lookup uses the name after triml removes 4
                        ' characters.
                        Dim fi As FamilyInstance = findUsedFamily(triml(itemToFind, 4))
                        If fi Is Nothing Then
                            fload = findLoadedFamily(Utils.triml(itemToFind, 4))
                            If Not fload Is Nothing Then
                                If Not placeNewFamily(fload) Then
                                    MsgBox("Unable to place this family in this situation." & vbCrLf &
                                                   "Will open explorer to the file.")
                                    Utils.ArExplorerSelFile(wrap(fam, False, False, ","), 0)
                                End If
                            Else
                                MsgBox("Unable to get this family." & vbCrLf &
                                              "Will open explorer to the file.")
                                Utils.ArExplorerSelFile(wrap(fam, False, False, ","), 0)
                            End If
                        Else
                            If Not String.IsNullOrWhiteSpace(processItem(fi.Id.ToString, mdoc, False, False)) Then
                                MsgBox("Myfind.process item was unable to handle this item. " & vbCrLf &
                                 "Will open explorer to the file.")
                                Utils.ArExplorerSelFile(wrap(fam, False, False, ","), 0)
                            End If
                        End If
                    End If
                ' Codes 2 and 3 only act on the path in column 0; the name column is ignored.
                Case "2" ' open file with explorer
                    Utils.ArExplorerSelFile(wrap(fam, False, False, ","), 0)
                Case "3" ' open family
                    uiapp.OpenAndActivateDocument(fam)
            End Select
        Next
    End Sub
    ''' <summary>
    ''' Returns the first family whose name equals vName ignoring case, or Nothing if none matches;
    ''' compare findFamily, which accepts a partial match.
    ''' </summary>
    Function findLoadedFamily(vName As String) As Family
        Dim famfilter As New ElementClassFilter(GetType(Family))
        Dim fec As New FilteredElementCollector(mdoc.Document)
        fec.WherePasses(famfilter)
        Dim coll1 As ICollection(Of Element) = fec.ToElements
        For Each fam As Family In coll1
            If fam.Name.ToLower = vName.ToLower Then
                Return fam
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Scans every family instance in the document and returns the first one whose family name
    ''' equals vName ignoring case. On an exception the message is shown and Nothing, or the match
    ''' found so far, is returned.
    ''' </summary>
    Function findUsedFamily(vName As String) As FamilyInstance
        Dim flist As List(Of Element)
        Dim fi As FamilyInstance = Nothing
        flist = New FilteredElementCollector(mdoc.Document).OfClass(GetType(FamilyInstance)).ToElements
        Try
            If flist.Count > 0 Then
                For Each f As FamilyInstance In flist
                    If LCase(f.Symbol.Family.Name) = LCase(vName) Then
                        fi = f
                        Exit For
                    End If
                Next
            End If
        Catch ex As Exception
            MsgBox(ex.Message & ex.StackTrace)
        End Try
        Return fi
    End Function
    ''' <summary>
    ''' Lists the family's type names one per line and lets the user pick one. The placement method
    ''' then depends on the type: view-specific, hosted by the Host parameter, door or window, or
    ''' anything else. When the pick is cancelled no branch returns a value, so the Boolean default
    ''' False comes back.
    ''' </summary>
    Function placeNewFamily(fam As Family) As Boolean
        Dim fsym As FamilySymbol
        Dim picklist = ""
        For Each fsid In fam.GetFamilySymbolIds
            Dim listSym As FamilySymbol = fam.Document.GetElement(fsid)
            picklist &= listSym.Name & vbCrLf
        Next
        Dim picked As String = mypickList(picklist)
        If Not picked Is Nothing Then
            Dim symids As ISet(Of ElementId) = fam.GetFamilySymbolIds
            For Each symid As ElementId In symids
                Dim sym As FamilySymbol = fam.Document.GetElement(symid)
                ' The picked name is compared exactly, including case, and the first type that
                ' matches wins.
                If sym.Name = picked Then
                    fsym = sym
                    Exit For
                End If
            Next
            If Not fsym.Category Is Nothing Then
                Dim av As View = mdoc.ActiveView
                Dim idoorlevel = av.LevelId 'find startframe for this level
                Dim plevel As Level = getLevelbyID(idoorlevel, Nothing)


                ' View-specific types are placed at a picked point in the active view, inside a
                ' transaction created here.
                If fsym.ViewSpecific.Equals(True) Then ' If the element is a view specific element.
                    Dim loc = mdoc.Selection.PickPoint("Pick Point")
                    If Not loc Is Nothing Then
                        Try
                            Using t As New Autodesk.Revit.DB.Transaction(mdoc.Document, "Place Family")
                                t.Start()
                                mdoc.Document.Create.NewFamilyInstance(loc, fsym, av)
                                t.Commit()
                            End Using
                            Return True
                        Catch ex As Exception
                            MsgBox("Active placement has failed for " & fsym.Name)
                            Return False
                        End Try
                    End If
                Else
                    ' The family's "Host" parameter is read, and a value of "1" or "True" hands
                    ' placement to processItem; a blank result from it counts as success.
                    If GetSetParVal(fsym.Family, "Host", "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False) = "1" Or GetSetParVal(fsym.Family, "Host", "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False) = "True" Then
                        Return String.IsNullOrWhiteSpace(processItem(fsym.Id.ToString, mdoc, False, False))
                    ElseIf fsym.Category.Name = "Doors" Or fsym.Category.Name = "Windows" Then
                        Dim filter As Selection.ISelectionFilter = New WallSelectionFilter()
                        Dim pickedRefrence As Reference = mdoc.Selection.PickObject(Selection.ObjectType.Element, filter)
                        Dim wall As Wall = CType(MYactiveDoc.doc.GetElement(pickedRefrence.ElementId), Wall)
                        Dim loc = mdoc.Selection.PickPoint("Pick Point")
                        Try
                            Using t As New Autodesk.Revit.DB.Transaction(mdoc.Document, "Place Family")
                                t.Start()
                                mdoc.Document.Create.NewFamilyInstance(loc, fsym, wall, plevel, StructuralType.NonStructural)
                                t.Commit()
                            End Using
                            Return True
                        Catch ex As Exception
                            MsgBox("Active placement has failed for " & fsym.Name)
                            Return False
                        End Try
                    Else
                        Try
                            ' Returns False without any message when Revit reports that the type
                            ' cannot be placed in the active view.
                            If Not mdoc.CanPlaceElementType(fsym) Then
                                Return False
                            Else
                                ' This only queues interactive placement, which starts after the
                                ' handler returns, so True here means the request was posted, not
                                ' that an instance exists.
                                mdoc.PostRequestForElementTypePlacement(fsym)
                                Return True
                            End If
                        Catch ex As Exception
                            ' After an exception the message is shown and the function falls
                            ' through, returning the default False.
                            MsgBox(ex.Message)
                        End Try
                    End If
                End If
            Else
                MsgBox("Unhandled placement of " & fam.Name)
                Return False
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns the first family in collector order whose name contains vName ignoring case; for
    ''' example, "door" matches "Double Door".
    ''' </summary>
    Function findFamily(vName As String) As Family
        Dim famfilter As New ElementClassFilter(GetType(Family))
        Dim fec As New FilteredElementCollector(mdoc.Document)
        fec.WherePasses(famfilter)
        Dim coll1 As ICollection(Of Element) = fec.ToElements
        For Each fam As Family In coll1

            If InStr(fam.Name.ToLower, vName.ToLower) > 0 Then
                Return fam
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Substring test honouring the shared ignoreCase flag; for example, findin "Door-A" with find
    ''' "door" is True only when ignoreCase is set.
    ''' </summary>
    Public Shared Function compareStrings(findin As String, find As String) As Boolean
        If ignoreCase Then
            If findin.ToLower.Contains(find.ToLower) Then
                Return True
            Else
                Return False
            End If
        Else
            If findin.Contains(find) Then
                Return True
            Else
                Return False
            End If
        End If
    End Function

End Class

''' <summary>
''' Load options that let a reload go ahead while keeping the parameter values already in the
''' project; the shared-family callback does the same.
''' </summary>
Public Class ArFamilyLoadOptionsNoOverwrite
    Implements IFamilyLoadOptions

    Public Function OnFamilyFound(
                    ByVal familyInUse As Boolean, ByRef overwriteParameterValues As Boolean
                    ) As Boolean Implements IFamilyLoadOptions.OnFamilyFound
        overwriteParameterValues = False
        Return True
    End Function


    Public Function OnSharedFamilyFound(
                    ByVal sharedFamily As Family,
                    ByVal familyInUse As Boolean,
                    ByRef source As FamilySource,
                    ByRef overwriteParameterValues As Boolean
                    ) As Boolean Implements IFamilyLoadOptions.OnSharedFamilyFound
        overwriteParameterValues = False
        Return True
    End Function
End Class
''' <summary>
''' Same as the class above, except that existing parameter values are replaced by those in the
''' loaded file.
''' </summary>
Public Class ArFamilyLoadOptionsOverwritePars
    Implements IFamilyLoadOptions

    Public Function OnFamilyFound(
                    ByVal familyInUse As Boolean, ByRef overwriteParameterValues As Boolean
                    ) As Boolean Implements IFamilyLoadOptions.OnFamilyFound
        overwriteParameterValues = True
        Return True
    End Function


    Public Function OnSharedFamilyFound(
                    ByVal sharedFamily As Family,
                    ByVal familyInUse As Boolean,
                    ByRef source As FamilySource,
                    ByRef overwriteParameterValues As Boolean
                    ) As Boolean Implements IFamilyLoadOptions.OnSharedFamilyFound
        overwriteParameterValues = True
        Return True
    End Function
End Class
