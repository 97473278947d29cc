' Two Revit commands that gather every copyable model and detail group in the active document.
' Each builds a list of unique "family: name" labels and makes sure a Groups folder exists under
' the project path. It then starts rvtGroups.exe from the install folder with that list and
' folder, and posts a Revit command. reloadgrpsProc adds a "/r" argument and posts a different
' command id. grpsProc reuses reloadgrpsProc.createGroupsDir. Each Execute sets the shared app
' field before Main, because Main builds its UIApplication from app.
Imports System.IO
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Group
Imports Autodesk.Revit.UI

<Transaction(TransactionMode.Manual)>
<Regeneration(RegenerationOption.Manual)>
<Journaling(JournalingMode.UsingCommandData)>
Public Class grpsProc
    Implements IExternalCommand


    ''' <summary>
    ''' Shared fields, so each run of either command overwrites them.
    ''' </summary>
    Public Shared doc As Document
    Public Shared commandData As ExternalCommandData
    Public Shared app As Autodesk.Revit.ApplicationServices.Application

    Public Function Execute(ByVal commandData As ExternalCommandData, ByRef message As String, ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute
        app = commandData.Application.Application
        myDocInit(commandData)
        timedLicenseCheck.regularCheckLicense()
        Main()
    End Function

    Sub Main()
        setActiveView(Nothing, Nothing)
        doc = MYactiveDoc.doc
        Dim uiapp As New UIApplication(app)

        Dim allgroups As List(Of Element) = getallGroups()
        ' No Group elements at all ends the run before any folder is made or process started.
        If allgroups.Count <= 0 Then
            MsgBox("There are no groups to save. Routine exitted.")
            Exit Sub
        End If

        Dim grpcroplist As String = ""

        ' We have the list of everything. Only want model and detail groups
        Dim checkList As New List(Of String)

        For Each modelGrp As Group In allgroups
            If modelGrp.GroupType.CanBeCopied Then
                Dim strModelGrp As String = modelGrp.GroupType.FamilyName
                If strModelGrp.Equals("Model Group") Or strModelGrp.Equals("Detail Group") Then
                    Dim grpName As String = strModelGrp & ": " & modelGrp.Name
                    ' Duplicate labels are skipped, so each label is passed only once.
                    If Not checkList.Contains(grpName) Then
                        checkList.Add(grpName)
                    End If
                End If
            End If
        Next

        ' For "Model Group: A" and "Detail Group: B" this gives "Model Group: A{Detail Group: B{"
        ' before trimEnd.
        For Each groups As String In checkList
            grpcroplist = grpcroplist & groups & "{"
        Next
        grpcroplist = trimEnd(grpcroplist, "{")
        Dim postCmd As Autodesk.Revit.UI.RevitCommandId = Autodesk.Revit.UI.RevitCommandId.LookupPostableCommandId(33696)


        Dim dd As String = reloadgrpsProc.createGroupsDir()
        ' An empty result means the folder could not be made. Nothing is launched or posted then,
        ' and the user has already been told.
        If Not String.IsNullOrEmpty(dd) Then
            Dim strExe As String = Command.arInstall & "\rvtGroups.exe"
            Dim groupsArg As String = wrap(grpcroplist, False, False, ",")
            ' The folder argument is "/p" followed by the folder path, trimmed by trimEnd of the
            ' trailing backslash that createGroupsDir adds.
            Dim diStr As String = wrap("/p" & trimEnd(dd, "\"), False, False, ",")
            ' Shell starts the process without waiting. The posted command only runs after this
            ' external command returns.
            Shell(strExe & " " & groupsArg & " " & diStr, AppWinStyle.NormalFocus)
            uiapp.PostCommand(postCmd)
        End If
    End Sub

    ''' <summary>
    ''' Defaults to the active document. Collecting by the Group class yields group instances, not
    ''' group types.
    ''' </summary>
    Function getallGroups(Optional ByVal doc As Document = Nothing) As List(Of Element)
        If doc Is Nothing Then
            doc = MYactiveDoc.doc
        End If
        Dim groupCollector As New FilteredElementCollector(doc)

        groupCollector.OfClass(GetType(Group))
        Dim idList As New List(Of ElementId)

        Return groupCollector.ToElements
    End Function

End Class
<Transaction(TransactionMode.Manual)>
<Regeneration(RegenerationOption.Manual)>
<Journaling(JournalingMode.UsingCommandData)>
Public Class reloadgrpsProc
    Implements IExternalCommand


    Public Shared doc As Document
    Public Shared commandData As ExternalCommandData
    Public Shared app As Autodesk.Revit.ApplicationServices.Application

    Public Function Execute(ByVal commandData As ExternalCommandData, ByRef message As String, ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute
        app = commandData.Application.Application
        myDocInit(commandData)
        timedLicenseCheck.regularCheckLicense()
        Main()
    End Function

    Sub Main()
        setActiveView(Nothing, Nothing)
        doc = MYactiveDoc.doc
        Dim uiapp As New UIApplication(app)

        Dim allgroups As List(Of Element) = getallGroups()
        If allgroups.Count <= 0 Then
            MsgBox("There are no groups to save. Routine exitted.")
            Exit Sub
        End If

        Dim grpcroplist As String = ""

        ' We have the list of everything. Only want model and detail groups
        Dim checkList As New List(Of String)

        For Each modelGrp As Group In allgroups
            If modelGrp.GroupType.CanBeCopied Then
                Dim strModelGrp As String = modelGrp.GroupType.FamilyName
                If strModelGrp.Equals("Model Group") Or strModelGrp.Equals("Detail Group") Then
                    Dim grpName As String = strModelGrp & ": " & modelGrp.Name
                    If Not checkList.Contains(grpName) Then
                        checkList.Add(grpName)
                    End If
                End If
            End If
        Next

        For Each groups As String In checkList
            grpcroplist = grpcroplist & groups & "{"
        Next
        grpcroplist = trimEnd(grpcroplist, "{")
        Dim postCmd As Autodesk.Revit.UI.RevitCommandId
        ' A different command id from the one grpsProc posts.
        postCmd = Autodesk.Revit.UI.RevitCommandId.LookupPostableCommandId(33695)


        Dim dd As String = createGroupsDir()
        If Not String.IsNullOrEmpty(dd) Then
            Dim strExe As String = Command.arInstall & "\rvtGroups.exe"
            Dim groupsArg As String = wrap(grpcroplist, False, False, ",")
            Dim diStr As String = wrap("/p" & trimEnd(dd, "\"), False, False, ",")
            ' The extra "/r" argument is the only launch difference from grpsProc.
            Dim reloadstr As String = wrap("/r", False, False, ",")
            Shell(strExe & " " & groupsArg & " " & diStr & " " & reloadstr, AppWinStyle.NormalFocus)
            uiapp.PostCommand(postCmd)
        End If

    End Sub

    ''' <summary>
    ''' Returns the Groups folder path with a trailing backslash, or an empty string on failure. The
    ''' name is joined to the project path by plain concatenation, so the project path must already
    ''' end in a separator.
    ''' </summary>
    Public Shared Function createGroupsDir() As String
        Dim projPath = getRevitProjectPath(Nothing, False)
        Dim fName As String = "Groups"
        Dim exportDir = projPath & fName
        If Not Directory.Exists(exportDir) Then
            Try
                Directory.CreateDirectory(exportDir)
            Catch ex As UnauthorizedAccessException
            Catch ex As IOException
            End Try
            ' Permission and IO errors are swallowed, so whether the folder now exists is checked
            ' again to decide success.
            If Not Directory.Exists(exportDir) Then
                MsgBox("Unable to create Groups folder in Project folder. Check permissions and try again.")
                Return ""
            End If
        End If
        createGroupsDir = exportDir & "\"
    End Function
    Function getallGroups(Optional ByVal doc As Document = Nothing) As List(Of Element)
        If doc Is Nothing Then
            doc = MYactiveDoc.doc
        End If
        Dim groupCollector As New FilteredElementCollector(doc)

        groupCollector.OfClass(GetType(Group))
        Dim idList As New List(Of ElementId)

        Return groupCollector.ToElements
    End Function

End Class
