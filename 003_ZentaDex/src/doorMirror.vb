' A Revit external command that stores two text values on every door instance: whether it is
' mirrored, and the number of the room it opens into. Execute sets up shared utility state, checks
' the licence and then runs doormirror through master. doormirror first makes sure both parameters
' are bound to the Doors category, asking the user before adding them in their own transaction. It
' then opens a second transaction and writes the values door by door. A write that returns
' "NotFound" stops the loop and shows a clash message naming the parameter involved.
Imports System.IO
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI.Selection
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB.Mechanical
Imports ZentaDex.ExtensionsModule
Imports ZentaDex.Utils
''' <summary>
''' Manual transaction mode means Revit opens no transaction for this command, so every model change
''' here sits between transStart and transStop calls.
''' </summary>
<Transaction(TransactionMode.Manual)>
<Regeneration(RegenerationOption.Manual)>
<Journaling(JournalingMode.UsingCommandData)>
Public Class doorMirror
    Implements IExternalCommand


    ''' <summary>
    ''' Holds the active UI document for doormirror, which reads it but never sets it, so Execute
    ''' must assign it before master runs.
    ''' </summary>
    Public Shared mdoc As UIDocument
    Public Shared app As Autodesk.Revit.ApplicationServices.Application
    Public Shared commandData As ExternalCommandData
    Public Function Execute(ByVal commandData As ExternalCommandData, ByRef message As String, ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute
        Dim uiapp As UIApplication = commandData.Application
        Dim app As Autodesk.Revit.ApplicationServices.Application = uiapp.Application
        Dim udoc As UIDocument = commandData.Application.ActiveUIDocument
        Dim adoc As Autodesk.Revit.DB.Document = udoc.Document
        mdoc = commandData.Application.ActiveUIDocument

        'Utility: Called here to assign the uiapp, app, udoc and doc variables
        ' that are used in many functions. Must be called first
        ' in each Revit command (IExternal Command)
        myDocInit(commandData)

        regularCheckLicense()
        master()
        ' On the clash path doormirror jumps past its own transStop, so this call is the only one
        ' that closes the update transaction in that case.
        transStop(True, False, False)
        Return Result.Succeeded
    End Function
    Sub master()
        doormirror()
    End Sub

    Function doormirror() As Boolean
        ' Or, not OrElse, so both checks always run; the setup block runs when either one returns
        ' False.
        If Not chkDeleteProjParameter("DoorOpensInto_ZentaDex", False, Nothing) Or Not chkDeleteProjParameter("Mirrored_ZentaDex", False, Nothing) Then
            ' Answering No returns before any transaction is started, and the door loop below is
            ' skipped as well.
            If MsgBoxResult.Yes <> MsgBox("This command adds the parameters 'Mirrored_ZentaDex' and " & vbCrLf &
                        "'DoorOpensInto_ZentaDex' parameters to your project" & vbCrLf &
                        "and then assigns it to the door category." & vbCrLf & "If you alter doors you must run this command again." & vbCrLf & vbCrLf &
                        "Proceed?", MsgBoxStyle.YesNo) Then Return False
            transStart("Adding Mirror Door Parameters", False)
            setSharedParameterFileToZentaDex(False, True, False)
            setSharedParameterFileToZentaDex(False, False, False)
            'write calls to setup shared param file
            ParameterChkAddSharedParamToFileForge("Mirrored_ZentaDex",
                                                  "ZentaDex",
                                                  True, True, Nothing, False, False, False, "")
            ParameterChkAddSharedParamToFileForge("Mirrored_ZentaDex",
                                                  "ZentaDex",
                                                  False, True,
                                                  SpecTypeId.Boolean.YesNo, False, False, False, "")
            ParameterChkAddSharedParamToFileForge("DoorOpensInto_ZentaDex",
                                                  "ZentaDex",
                                                  False, True, Nothing, False, False, False, "")

            'And add to the fx parameter
            Dim catProj As Categories = mdoc.Document.Settings.Categories
            ' The set holds only the Doors category, so both parameters are bound to doors alone.
            Dim cats As CategorySet = mdoc.Document.Application.Create.NewCategorySet
            cats.Insert(catProj(BuiltInCategory.OST_Doors))
            ParameterAssociateToCategories(ParameterGetSharedDefinition("Mirrored_ZentaDex", ""), cats, True, Nothing, BuiltInParameterGroup.INVALID)
            ParameterAssociateToCategories(ParameterGetSharedDefinition("DoorOpensInto_ZentaDex", ""), cats, True, Nothing, BuiltInParameterGroup.INVALID)

            setSharedParameterFileToZentaDex(True, False, False)

            transStop(True, False, False)
        End If

        Dim catFilter As New ElementCategoryFilter(BuiltInCategory.OST_Doors)
        ' WhereElementIsNotElementType keeps placed doors and drops door types; the loop then
        ' treats each element as a FamilyInstance.
        Dim eleList As IList(Of Element) = New FilteredElementCollector(mdoc.Document).WherePasses(catFilter).WhereElementIsNotElementType().ToElements()
        Dim fLRM As Boolean = False
        transStart("Update DoorMirror Values", False)
        For Each fam As FamilyInstance In eleList
            ' The mirrored state is written as the text "True" or "False". A "NotFound" result
            ' counts as a clash and leaves the loop at once, with fLRM still False, so the message
            ' names Mirrored_ZentaDex.
            If "NotFound" = GetSetParVal(fam, "Mirrored_ZentaDex", fam.Mirrored.ToString, False, Nothing, False, Nothing, True, -1, False, False, Nothing, False, False) Then
                GoTo ParameterClash
            End If
            ' If no midpoint is found, the door is logged and skipped. Its Mirrored_ZentaDex value
            ' has already been written, but DoorOpensInto_ZentaDex keeps its previous value.
            Dim doorMidPoint As New XYZ
            doorMidPoint = minMaxMid(fam, True, True)
            If doorMidPoint Is Nothing Then
                writelog("Mid point not found for door ID:" & fam.Id.IntegerValue.ToString, "", False, False, False, False, False, False)
                Continue For
            End If
            ' The room is looked up first in the phase the door was created in. If that finds
            ' nothing, the overload without a phase is tried at the same point.
            Dim rm As Architecture.Room = mdoc.Document.GetRoomAtPoint(doorMidPoint, fam.Parameter(Autodesk.Revit.DB.BuiltInParameter.PHASE_CREATED).AsElementId.myGetElement(Nothing))
            If rm Is Nothing Then
                rm = mdoc.Document.GetRoomAtPoint(doorMidPoint)
            End If
            Dim rmNumb As String = ""
            If Not rm Is Nothing Then
                ' Writes a log line pairing the door's Mark value with the name of the room found
                ' at its midpoint.
                writelog(GetSetParVal(fam, "Mark", "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False) & " : " & rm.Name, "", False, False, False, False, False, False)
                rmNumb = GetSetParVal(fam, "DoorOpensInto_ZentaDex", rm.Number, False, Nothing, False, Nothing, True, -1, False, False, Nothing, False, False)
            Else
                ' When no room contains the midpoint, the door's ToRoom is tried before its
                ' FromRoom. For example, a door with no room at its midpoint, no ToRoom and
                ' FromRoom "101" gets "101".
                If Not fam.myGetRoom(roomType.ToRoom, False, True) Is Nothing Then
                    rm = fam.myGetRoom(roomType.ToRoom, False, True)
                    rmNumb = GetSetParVal(fam, "DoorOpensInto_ZentaDex", rm.Number, False, Nothing, False, Nothing, True, -1, False, False, Nothing, False, False)
                ElseIf Not fam.myGetRoom(roomType.FromRoom, False, True) Is Nothing Then
                    rm = fam.myGetRoom(roomType.FromRoom, False, True)
                    rmNumb = GetSetParVal(fam, "DoorOpensInto_ZentaDex", rm.Number, False, Nothing, False, Nothing, True, -1, False, False, Nothing, False, False)
                Else
                    ' Only when the point lookups, ToRoom and FromRoom all find nothing is this
                    ' fixed text stored in place of a room number.
                    rmNumb = GetSetParVal(fam, "DoorOpensInto_ZentaDex", "No associated room", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                End If
            End If
            ' Setting fLRM makes the clash message name DoorOpensInto_ZentaDex instead of
            ' Mirrored_ZentaDex.
            If rmNumb = "NotFound" Then
                fLRM = True
                GoTo ParameterClash
            End If
        Next
        ' Reached only when no write returned "NotFound", so the success message is shown only
        ' after every door was visited without a clash.
        transStop(True, False, False)
        MsgBox(myAddRet("Mirrored_ZentaDex and DoorOpensInto_ZentaDex parameters have been " &
                        "set for all doors.", 2, False) &
                        myAddRet("Note that doors and rooms are PHASE dependent, so " &
                        "a door created in Phase1", 1, False) &
                        "will only be associated to a room created in the same phase.")
        Return True
' Reached only through GoTo. After the message the function ends without an explicit Return, so it
' yields False, and the open transaction is left for Execute to close.
ParameterClash:
        Dim param As String = "Mirrored_ZentaDex"
        If fLRM = True Then
            param = "DoorOpensInto_ZentaDex"
        End If
        MsgBox("A parameter clash has occurred for '" & param & "'" & vbCrLf &
               "This is likely caused by multiple use of the parameter." &
               "Use the 'ZentaDex Parameter Manager' to identify where " &
               "else the parameter is in use.")
    End Function

End Class
